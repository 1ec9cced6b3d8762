' Jobs H1-H5 (navigation, menu, web, refresh to server) and J3-J5 (pinyin, borderless window, the
' functions no part calls). The maker's site is a listener on this machine; links and files open
' with a recording opener.
Imports System.Drawing
Imports Foxtable

<Collection("project")>
Public Class NavigationTests
    Inherits HostCulture
    Implements IDisposable

    Private ReadOnly _folder As String
    Private ReadOnly _log As String
    Private _site As Net.HttpListener

    Public Sub New()
        _folder = TestProject.OpenCopy()
        _log = IO.Path.Combine(_folder, "opened.txt")
        Dim opener = IO.Path.Combine(_folder, "opener.sh")
        IO.File.WriteAllText(opener, "#!/bin/sh" & vbLf & "echo ""$1"" >> '" & _log & "'" & vbLf)
        Diagnostics.Process.Start("chmod", "+x """ & opener & """").WaitForExit()
        Foxtable.Process.Opener = opener
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Foxtable.Process.Opener = ""
        NetworkInfo.HostMap.Clear()
        _site?.Close()
    End Sub

    ''' <summary>The files and links opened so far, once there are as many as expected.</summary>
    Private Function Opened(count As Integer) As String()
        Dim watch = Diagnostics.Stopwatch.StartNew()
        Do
            If IO.File.Exists(_log) AndAlso IO.File.ReadAllLines(_log).Length >= count Then Return IO.File.ReadAllLines(_log)
            Threading.Thread.Sleep(10)
        Loop While watch.ElapsedMilliseconds < 10000
        Return If(IO.File.Exists(_log), IO.File.ReadAllLines(_log), {})
    End Function

    ''' <summary>Serves the files (path below the site, text) as the maker's site, on this machine.</summary>
    Private Sub Site(files As Dictionary(Of String, String))
        Dim port = New Random().Next(20000, 60000)
        _site = New Net.HttpListener()
        _site.Prefixes.Add("http://127.0.0.1:" & port & "/")
        _site.Start()
        NetworkInfo.HostMap("www.lorvedex.com") = "127.0.0.1:" & port
        Dim serve As AsyncCallback = Nothing
        serve = Sub(result)
                    Dim context As Net.HttpListenerContext
                    Try
                        context = _site.EndGetContext(result)
                        _site.BeginGetContext(serve, Nothing)
                    Catch ex As Exception
                        Return
                    End Try
                    Dim body As String = Nothing
                    context.Response.StatusCode = If(files.TryGetValue(context.Request.Url.AbsolutePath, body), 200, 404)
                    Dim bytes = System.Text.Encoding.UTF8.GetBytes(If(body, ""))
                    context.Response.OutputStream.Write(bytes, 0, bytes.Length)
                    context.Response.Close()
                End Sub
        _site.BeginGetContext(serve, Nothing)
    End Sub

    Private Shared Function Control(path As String) As Object
        Dim names = path.Split("."c)
        Return Forms(names(0)).Controls(names(1))
    End Function

    <Fact>
    Public Sub NavigationShowsTheFormOfTheClickedButtonAndHighlightsIt()
        Act("open 主界面", "click 主界面.实景案例")
        Assert.True(Forms("实景案例").Opened)
        Assert.Equal("tb_HousGroup", MainTable.Name)
        Assert.Equal(Color.FromArgb(10, 132, 255), Control("主界面.实景案例").BackColor)
        Act("click 主界面.首页")
        Assert.Equal(Color.FromArgb(10, 132, 255), Control("主界面.首页").BackColor)
        Assert.Equal(Color.FromArgb(0, 114, 198), Control("主界面.实景案例").BackColor)
        Assert.Equal(Color.FromArgb(0, 114, 198), Control("主界面.注册提示").BackColor)
        Assert.NotEqual(Color.FromArgb(0, 114, 198), Control("主界面.案例演示").BackColor)
        Assert.Equal("2010 - " & Date.Today.Year & " 优服科技版权所有,www.lorvedex.example", Control("主界面.官网说明").Text)
    End Sub

    <Fact>
    Public Sub ButtonsAndMenuButtonsOpenTheirForms()
        Dim opens = {"主界面.注册提示|用户注册", "账户管理.免费注册|用户注册", "主界面.天气|天气预报详情", "主界面.账户管理|账户管理",
                     "主界面.界面个性化|界面个性化", "主界面.系统初始化|初始化系统", "用户注册.读卡|身份证读卡", "初始化系统.帮助|在线帮助"}
        For Each pair In opens
            Dim parts = pair.Split("|"c)
            Forms(parts(1)).Close()
            Act("click " & parts(0))
            Assert.True(Forms(parts(1)).Opened, pair)
        Next
        Act("click 主界面.快速入门")
        Assert.True(Forms("快速入门").Opened)
        Assert.Equal("设备参数", MainTable.Name)
        Forms("在线帮助").Close()
        Forms("初始化系统").Close()
        Act("menu 在线帮助", "menu 初始化系统")
        Assert.True(Forms("在线帮助").Opened)
        Assert.True(Forms("初始化系统").Opened)
    End Sub

    <Fact>
    Public Sub ReloadingTheProjectDropsWhatWasNotSaved()
        DataTables("tb_HousGroup").AddNew()("GroupName") = "未保存"
        Act("open 主界面", "menu 重新加载")
        Assert.Empty(DataTables("tb_HousGroup").Select("GroupName='未保存'"))
        Assert.False(Forms("主界面").Opened)
    End Sub

    <Fact>
    Public Sub UpgradeSaysUpToDateOnlyWhenTheSiteHasNoNewerVersion()
        IO.File.WriteAllText(IO.Path.Combine(_folder, "Version.txt"), "2.1.0")
        Dim files As New Dictionary(Of String, String) From {{"/sour/update/Version.txt", "2.1.0"}}
        Site(files)
        Assert.Equal({"您正在使用的《优房管家》已经是最新版本!"}, Act("menu 升级"))
        files("/sour/update/Version.txt") = "2.2.0"
        Assert.Empty(Act("menu 升级"))
        Assert.Equal("有升级", Functions.Execute("_Update"))
    End Sub

    <Fact>
    Public Sub CloseButtonsCloseTheirForms()
        Dim closes = {"用户注册", "身份证读卡", "天气预报详情", "天气预报详情.收起", "在线帮助", "在线帮助.收起", "实景案例", "账户管理",
                      "界面个性化", "界面样式", "初始化系统", "快速入门", "抄表", "基本设置"}
        For Each name In closes
            Dim path = If(name.Contains("."), name, name & ".关闭")
            Dim form = Forms(path.Split("."c)(0))
            form.Open()
            Act("click " & path)
            Assert.False(form.Opened, path)
        Next
        Assert.Equal(True, Vars("guanbi"))
    End Sub

    <Fact>
    Public Sub PanelsAndTabsFollowTheirButtons()
        Act("open 用户注册")
        Dim height = Forms("用户注册").BaseForm.Height
        Act("click 用户注册.MorePic")
        Assert.True(Control("用户注册.Panel1").Visible)
        Assert.Equal(180, Control("用户注册.Panel2").Top)
        Assert.Equal("    填写详细信息", Control("用户注册.MorePic").Text)
        Assert.Equal(height + 110, Forms("用户注册").BaseForm.Height)
        Act("click 用户注册.MorePic")
        Assert.Equal(50, Control("用户注册.Panel2").Top)
        Assert.Equal("    更多", Control("用户注册.MorePic").Text)
        Assert.Equal(height, Forms("用户注册").BaseForm.Height)

        Dim side = Control("界面个性化.SplitContainer1").Panel1
        Act("click 界面个性化.收起")
        Assert.True(side.Collapsed)
        Act("click 界面个性化.展开")
        Assert.False(side.Collapsed)
        Act("click 界面个性化.收起", "click 界面个性化.展开设置")
        Assert.False(side.Collapsed)
        Control("账单管理.SplitContainer1").Panel1.Collapsed = True
        Act("click 账单管理.车辆收费管理")
        Assert.False(Control("账单管理.SplitContainer1").Panel1.Collapsed)

        Act("open 租客信息", "click 租客信息.详细信息")
        Assert.Equal(888, Forms("租客信息").BaseForm.Width)
        Assert.False(Control("租客信息.SplitContainer1").Panel2.Collapsed)
        Assert.True(Control("租客信息.SplitContainer2").Panel2.Collapsed)
        Act("click 租客信息.简要信息")
        Assert.Equal(488, Forms("租客信息").BaseForm.Width)
        Assert.Equal((SysInfo.ScreenWidth - 488) \ 2, Forms("租客信息").BaseForm.Left)
        Assert.True(Control("租客信息.SplitContainer1").Panel2.Collapsed)

        ' Page2 is found by name and its Visible flipped (Mono's tab pages keep showing whatever is set).
        Act("open 实景案例", "set 实景案例.TabControl1 1", "click 实景案例.实景报告", "click 实景案例.返回")
        Assert.Equal(0, Control("实景案例.TabControl1").Value)
    End Sub

    <Fact>
    Public Sub BlocksShareTheirPanelsWidthOnResize()
        Act("event 租客信息 Resize")
        Assert.Equal({145, 145}, {Control("租客信息.fk0").Width, Control("租客信息.fk1").Width})
        Assert.Equal({0, 151}, {Control("租客信息.fk0").Left, Control("租客信息.fk1").Left})
        BaseMainForm.WindowState = Windows.Forms.FormWindowState.Normal
        Act("event 专业租赁服务 Resize")
        Assert.True(Control("专业租赁服务.SplitContainer1").Panel2.Collapsed)
        Assert.Equal(93, Control("专业租赁服务.fk5").Width)
        Assert.Equal(10 + 101 * 5, Control("专业租赁服务.fk5").Left)
    End Sub

    <Fact>
    Public Sub LookSettingsFollowTheirControls()
        Act("open 界面个性化", "click 界面个性化.选择样式")
        Assert.True(Forms("界面样式").Opened)
        Act("event 界面个性化.字体 DoubleClick")
        Assert.Equal("微软雅黑", Control("界面个性化.字体").Value)
        Assert.Equal("2.jpg", Control("界面个性化.Picture").ImageFile)
        Act("set 界面个性化.显示图标- True", "set 界面个性化.显示网格 True")
        Assert.Equal("打钩20.png", Control("界面个性化.显示图标-").ImageFile)
        Assert.Equal("", Control("界面个性化.显示网格").ImageFile)
        Act("set 界面个性化.显示图标- False")
        Assert.Equal("打钩20-.png", Control("界面个性化.显示图标-").ImageFile)
        Act("set 界面个性化.自定义按钮 True")
        Assert.True(Control("界面个性化.Button4").Enabled)
        Act("set 界面个性化.自定义按钮 False")
        Assert.False(Control("界面个性化.Button1").Enabled)
        Act("set 界面个性化.设置签字区 True")
        Assert.True(Control("界面个性化.签字区面板").Visible)
        Act("click 界面个性化.隐藏签字区")
        Assert.False(Control("界面个性化.签字区面板").Visible)
        Assert.False(Control("界面个性化.设置签字区").Checked)
        Act("event 主界面.弹窗按钮 MouseEnter")
        Assert.Equal("弹窗按钮_.png", Control("主界面.弹窗按钮").ImageFile)
        Act("event 主界面.弹窗按钮 MouseLeave")
        Assert.Equal("弹窗按钮.png", Control("主界面.弹窗按钮").ImageFile)
        Act("event 账单管理 TimerTick")
        Assert.Equal(Color.Red, Control("账单管理.空置管理").ForeColor)
        Act("event 账单管理 TimerTick")
        Assert.Equal(Color.Green, Control("账单管理.空置管理").ForeColor)
        Act("open 主界面", "click 主界面.查询")
        Assert.True(Forms("主界面").Strips("查询账单").Visible)
        Forms("主界面").Strips("查询账单").Close()
        Dim reminders As New DataTableBuilder("提醒")
        reminders.AddDef("beizhu", GetType(String))
        reminders.Build()
        Control("主界面.日历").Rows.Add().Tag = DataTables("提醒").AddNew()
        Control("主界面.日历").Rows(0).Tag("beizhu") = "交租提醒"
        Act("set 主界面.日历 0", "event 主界面.日历 DoubleClick")
        Assert.Equal("交租提醒", Control("主界面.TextBox1").Value)
        Act("open 快速入门", "set 快速入门.备注 空调", "event 快速入门.备注 Leave")
        Assert.Equal("空调", Vars("bzs"))
        Assert.Equal("", Control("快速入门.备注").Text)
    End Sub

    <Fact>
    Public Sub HintsShowOnEnterAndHideOnLeave()
        Dim hints = {"用户注册.手机号码|Enter|Leave|请输入11位的手机号码!", "用户注册.身份证号码|Enter|Leave|请输入身份证号码!",
                     "身份证读卡.身份证号|Enter|Leave|请输入身份证号码!", "主界面.招租通知|MouseEnter|MouseLeave|请输入11位的手机号码!",
                     "初始化系统.添加目录|MouseEnter|MouseLeave|单元名称可以根据实际情况修改!"}
        For Each hint In hints
            Dim parts = hint.Split("|"c)
            Dim box = Control(parts(0)).BaseControl
            Act("event " & parts(0) & " " & parts(1))
            Assert.Equal(parts(3), WinForm.Control.Tip.GetToolTip(box))
            Act("event " & parts(0) & " " & parts(2))
            Assert.Equal("", WinForm.Control.Tip.GetToolTip(box))
        Next
    End Sub

    <Fact>
    Public Sub TheCaseListShowsDemoAndPracticeCasesAndOpensTheChosenLink()
        Dim shown = Act("open 实景案例", "click 实景案例.查看案例")
        Assert.Equal({"请选择要查看的案例"}, shown)
        Dim list = Control("实景案例.ListView1")
        Assert.Equal({"演示案例", "练习案例"}, DirectCast(list.Groups, List(Of WinForm.ListViewGroup)).Select(Function(g) g.Text))
        Assert.Equal({"demo", "practice"}, DirectCast(list.Rows, List(Of WinForm.ListViewRow)).Select(Function(r) r.Name))
        Act("click 实景案例.刷新", "click 实景案例.重新载入", "click 实景案例.更新案例")
        Assert.Equal(2, list.Rows.Count)
        Act("set 实景案例.ListView1 1", "event 实景案例.ListView1 DoubleClick")
        Assert.Equal({"http://lorvedex.example/anli/practice.html"}, Opened(1))
        Act("click 主界面.官网")
        Act("click 主界面.客户中心")
        Act("click 主界面.Label6")
        Assert.Equal({"http://lorvedex.com", "http://lorvedex.example/customer.html", "tencent://message/?uin= 123456789"}, Opened(4).Skip(1))
    End Sub

    <Fact>
    Public Sub HelpFilesComeFromTheSiteAndAreFetchedAgainWhenNewer()
        Dim files As New Dictionary(Of String, String) From {
            {"/sour/helpFile/Version.txt", "help.exe_2024/1/1" & vbCrLf & "lorvedex.exe_2024/1/1"},
            {"/sour/helpFile/help.exe", "old"}, {"/sour/helpFile/lorvedex.exe", "tool"}}
        Site(files)
        Dim help = IO.Path.Combine(_folder, "help")
        Act("open 主界面", "click 主界面.帮助")
        Assert.Equal("old", IO.File.ReadAllText(IO.Path.Combine(help, "help.exe")))
        Assert.Equal(IO.Path.Combine(help, "help.exe"), Opened(1)(0).Replace("\", IO.Path.DirectorySeparatorChar))
        files("/sour/helpFile/Version.txt") = "help.exe_2025/6/1" & vbCrLf & "lorvedex.exe_2024/1/1"
        files("/sour/helpFile/help.exe") = "new"
        Act("click 主界面.帮助")
        Assert.Equal("new", IO.File.ReadAllText(IO.Path.Combine(help, "help.exe")))
        Assert.Equal("help.exe_2025/6/1" & vbCrLf & "lorvedex.exe_2024/1/1", IO.File.ReadAllText(IO.Path.Combine(help, "Version.txt")))
        Assert.False(IO.File.Exists(IO.Path.Combine(help, "Version1.txt")))
        Act("click 在线帮助.远程协助")
        Assert.Equal("tool", IO.File.ReadAllText(IO.Path.Combine(help, "lorvedex.exe")))
        ' A name that leaves the help folder is refused, and a site out of reach gives nothing.
        Functions.Execute("OpenHelpFile", "../Project.xml", True)
        NetworkInfo.HostMap("www.lorvedex.com") = "127.0.0.1:9"
        Act("click 主界面.使用手册")
        Assert.False(IO.File.Exists(IO.Path.Combine(help, "youfoeguanjia.pdf")))
        Assert.Equal(3, Opened(3).Length)
    End Sub

    <Fact>
    Public Sub WebPagesLoadWithoutMenusOrScrollBars()
        Act("open 天气预报详情")
        Dim weather = Control("天气预报详情.WebBrowser1")
        Assert.Equal("http://i.tianqi.com/index.php?c=code&id= 57&py=zhongshan", weather.Address)
        Assert.False(DirectCast(weather.BaseControl, Windows.Forms.WebBrowser).ScrollBarsEnabled)
        Assert.Equal(0.95, Forms("天气预报详情").BaseForm.Opacity, 2)
        Dim page = Control("在线帮助.WebBrowser1")
        Functions.Execute("web", page, ProjectPath & "help/gongao.html")
        Assert.Equal(ProjectPath & "help/gongao.html", page.Address)
        Assert.False(DirectCast(page.BaseControl, Windows.Forms.WebBrowser).IsWebBrowserContextMenuEnabled)
        Act("click 在线帮助.打印")
    End Sub

    <Fact>
    Public Sub RefreshToServerSavesEveryTable()
        DataTables("tb_HousGroup").AddNew()("GroupName") = "B栋"
        Act("open 主界面", "click 主界面.同步数据")
        Project.Open(_folder)
        Assert.Single(DataTables("tb_HousGroup").Select("GroupName='B栋'"))
    End Sub

    <Fact>
    Public Sub PinyinIsWrittenInFullThroughTheConverterOrAsInitials()
        Assert.Equal("AB 1", UserCode.GetPY("AB 1"))
        Assert.Equal("中 国", UserCode.GetPY("中国"))
        Assert.Equal("ab1", UserCode.GetPY("ab1", True))
    End Sub

    <Fact>
    Public Sub ABorderlessWindowShowsTheResizeCursorAtItsEdges()
        UserCode.myform = New Windows.Forms.Form() With {.Width = 300, .Height = 200}
        Dim points = {New Point(2, 2), New Point(2, 198), New Point(298, 198), New Point(298, 2), New Point(2, 100), New Point(298, 100), New Point(150, 2), New Point(150, 198), New Point(150, 100)}
        Dim cursors = {Windows.Forms.Cursors.SizeNWSE, Windows.Forms.Cursors.SizeNESW, Windows.Forms.Cursors.SizeNWSE, Windows.Forms.Cursors.SizeNESW,
                       Windows.Forms.Cursors.SizeWE, Windows.Forms.Cursors.SizeWE, Windows.Forms.Cursors.SizeNS, Windows.Forms.Cursors.SizeNS, Windows.Forms.Cursors.Default}
        For i = 0 To points.Length - 1
            UserCode.myform_MouseMove(Nothing, New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.None, 0, points(i).X, points(i).Y, 0))
            Assert.Equal(cursors(i), UserCode.myform.Cursor)
        Next
        Assert.Equal(UserCode.ResizeDirection.None, UserCode.resizeDir)
        ' Inside the window nothing is asked of the system; at an edge the system's window calls are reached.
        UserCode.myform_MouseDown(Nothing, New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, 150, 100, 0))
        UserCode.myform_MouseMove(Nothing, New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.None, 0, 2, 100, 0))
        Assert.ThrowsAny(Of Exception)(Sub() UserCode.myform_MouseDown(Nothing, New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, 2, 100, 0)))
        Assert.ThrowsAny(Of Exception)(Sub() UserCode.MoveForm())
    End Sub
    Private Shared Function AddRow(table As String, ParamArray pairs() As Object) As Foxtable.DataRow
        Dim row = DataTables(table).AddNew()
        For i = 0 To pairs.Length - 1 Step 2
            row(pairs(i)) = pairs(i + 1)
        Next
        row.Save()
        Return row
    End Function

    <Fact>
    Public Sub FunctionsThatNoPartCallsDoTheirWork()
        AddRow("tb_HousGroup", "ID", "q", "ParentID", "0", "GroupName", "东区", "GroupSort", 1)
        AddRow("tb_HousGroup", "ID", "b", "ParentID", "q", "GroupName", "A栋", "GroupSort", 1)
        AddRow("tb_HousGroup", "ID", "f", "ParentID", "b", "GroupName", "3层", "GroupSort", 3)
        AddRow("tb_RoomInfo", "ID", "r", "GroupID", "f", "RoomName", "301")
        Assert.Equal("A栋 3层-301", Functions.Execute("AiPLTFGslLXyYO8V9", "r"))
        Functions.Execute("Config", "开启分区模式", True, 0)
        Assert.Equal("东区-A栋 3层-301", Functions.Execute("AiPLTFGslLXyYO8V9", "r"))

        ' 填充数据 reloads the rows of a filter from the store; 获取一条记录 loads what is missing and returns one.
        Dim houses = DataTables("tb_HousGroup")
        houses.Find("ID='b'")("GroupName") = "改名"
        Functions.Execute("AE38f97QGlwHkm7On", "tb_HousGroup", "ID='b'")
        Assert.Equal("A栋", houses.Find("ID='b'")("GroupName"))
        houses.RemoveFor("ID<>'q'")
        Assert.Equal("3层", Functions.Execute("AWQv40R0rF6nD4gl7", "tb_HousGroup", "ParentID<>'0'", "GroupSort DESC")("GroupName"))
        Assert.Equal(3, houses.DataRows.Count)
        Assert.Equal("A栋", Functions.Execute("AWQv40R0rF6nD4gl7", "tb_HousGroup", "ParentID<>'0'", "GroupSort DESC", 1)("GroupName"))

        ' 主界面显示 puts a form inside a panel; the other function leaves only the named form in view.
        Act("open 主界面", "open 实景案例")
        Dim panel = Control("界面个性化.效果图_BG")
        Functions.Execute("ArQ0Q1MaWK0ACMeHA", panel, "快速入门")
        Assert.Same(Forms("快速入门").BaseForm, panel.BaseControl.Controls(0))
        Assert.False(Forms("快速入门").BaseForm.TopLevel)
        Functions.Execute("AidwjClwV8WgrU1qd", "主界面")
        Assert.True(Forms("实景案例").Opened)
        Assert.True(Forms("实景案例").BaseForm.Left > SysInfo.ScreenWidth)
        Assert.True(Forms("主界面").BaseForm.Left < SysInfo.ScreenWidth)

        ' 打印或预览: a preview and a print show the document; a PDF preview writes a new file and opens it.
        Dim doc As New PrintDoc()
        doc.Lines.Add("收据")
        Dim output As New IO.StringWriter()
        PrintDoc.Output = output
        Try
            Functions.Execute("AXIMN4Gy2cOlf5yVY", doc, "基础预览")
            Functions.Execute("AXIMN4Gy2cOlf5yVY", doc, "自动打印")
        Finally
            PrintDoc.Output = Console.Out
        End Try
        Assert.Equal("收据" & vbCrLf & "收据" & vbCrLf, output.ToString().Replace(vbCr, "").Replace(vbLf, vbCrLf))
        Dim pdfs = IO.Path.Combine(_folder, "单据PDF文件")
        IO.Directory.CreateDirectory(pdfs)
        IO.File.WriteAllText(IO.Path.Combine(pdfs, "old.PDF"), "")
        Functions.Execute("AXIMN4Gy2cOlf5yVY", doc, "PDF预览")
        Dim file = Assert.Single(IO.Directory.GetFiles(pdfs))
        Assert.Matches("费用单据-\d{4}-\d\d-\d\d-\d{6}\.PDF$", file)
        Assert.Equal(file, Opened(1)(0).Replace("\", IO.Path.DirectorySeparatorChar))

        ' The floating total row sums the grand-total columns of a table that shows its grand total.
        Dim sums As New DataTableBuilder("合计表")
        sums.AddDef("名称", GetType(String))
        sums.AddDef("金额", GetType(Double))
        sums.Build()
        DataTables("合计表").AddNew()("金额") = 10
        DataTables("合计表").AddNew()("金额") = 20.5
        Dim table = Tables("合计表")
        Dim grid = table.Grid
        Assert.Null(Functions.Execute("Au4XI9aSDCCXe3tZ0", grid, Nothing))
        grid.Name = "合计表"
        grid.Height = 100
        grid.Rows.Count = 4
        grid.Cols.Count = 3
        grid.Rows(3).Height = 24
        grid.Rows(3).Top = 80
        table.GrandTotal = True
        table.Cols("金额").GrandTotal = True
        Functions.Execute("Au4XI9aSDCCXe3tZ0", grid, Nothing)
        Dim total As C1.Win.C1FlexGrid.C1FlexGrid = grid.Controls("Myhuizong")
        Assert.Equal({"合计", "30.5"}, {total(1, 1), total(1, 2).ToString()})
        Assert.Equal(100 - 1 - 24 - 1, total.Top)
        table.GrandTotal = False
        Functions.Execute("Au4XI9aSDCCXe3tZ0", grid, Nothing)
        Assert.False(grid.Controls.ContainsKey("Myhuizong"))

        Assert.Matches("^user-\w{3}-\w{3}-\d{8}-0007$", Functions.Execute("GenerateID", "用户ID", 7))
        Dim kinds = {"房间费用ID|fee-", "合同ID|rent-", "租户ID|cust-", "收费记录ID|bill-"}
        For Each kind In kinds
            Assert.Matches("^" & kind.Split("|"c)(1) & "\w{3}-\w{3}-\w{3}-\d{10}$", Functions.Execute("GenerateID", kind.Split("|"c)(0)))
        Next
        Assert.Matches("^meter-\w{3}-\w{3}-\w{3}-\d{14}$", Functions.Execute("GenerateID", "抄表记录ID"))
        Assert.Null(Functions.Execute("GenerateID", "收费流水号"))
    End Sub
End Class
