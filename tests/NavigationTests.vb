' Navigation, menu, web and help, the borderless window and the functions no part calls. The maker's site is a listener on this machine;
' links and files open with a recording opener.
Imports System.Drawing
Imports System.Windows.Forms
Imports Foxtable

''' <summary>
''' The collection keeps these tests from running alongside the lease tests on the same shared
''' project state.
''' </summary>
<Collection("project")>
Public Class NavigationTests
    Inherits HostCulture
    Implements IDisposable
    ''' <summary>
    ''' _folder is this test's project copy, and _log is the file the opener script appends each
    ''' opened path to.
    ''' </summary>
    Private ReadOnly _folder, _log As String
    ''' <summary>
    ''' Stays Nothing unless a test calls Site; Dispose closes it only if it was started.
    ''' </summary>
    Private _site As Net.HttpListener

    Public Sub New()
        _folder = TestProject.OpenCopy()
        _log = IO.Path.Combine(_folder, "opened.txt")
        ' Links and files are handed to Process.Opener, so pointing it at the script records them
        ' instead of showing them.
        Process.Opener = IO.Path.Combine(_folder, "opener.sh")
        ' The script appends its first argument as one line. The log path sits in single quotes so
        ' spaces in the folder name survive.
        IO.File.WriteAllText(Process.Opener, "#!/bin/sh" & vbLf & "echo ""$1"" >> '" & _log & "'" & vbLf)
        ' chmod makes the script executable and is waited on, so the script can run before the
        ' first test step.
        Diagnostics.Process.Start("chmod", "+x " & Process.Opener).WaitForExit()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Resetting the opener and the host map keeps later tests in the collection from being
        ' redirected to this one's script or listener.
        Process.Opener = ""
        NetworkInfo.HostMap.Clear()
        ' Closing the listener makes the worker's blocked GetContext throw, which ends its loop.
        _site?.Close()
    End Sub

    ' The files and links opened, once there are that many (opened in other processes).
    Private Function Opened(count As Integer) As String()
        Dim watch = Diagnostics.Stopwatch.StartNew()
        ' Polls every 10 ms until the log holds count lines or 10 seconds pass. On timeout it
        ' returns whatever is there, and if no file was ever written, ReadAllLines throws.
        Do Until IO.File.Exists(_log) AndAlso IO.File.ReadAllLines(_log).Length >= count OrElse watch.ElapsedMilliseconds > 10000
            Threading.Thread.Sleep(10)
        Loop
        ' Backslashes become the platform separator, so paths built either way compare equal.
        Return IO.File.ReadAllLines(_log).Select(Function(f) f.Replace("\", IO.Path.DirectorySeparatorChar)).ToArray()
    End Function

    ' The maker's site, on this machine.
    Private Sub Site(files As Dictionary(Of String, String))
        ' Random.Next excludes its upper bound, so the port falls in 20000 to 59999.
        Dim port = New Random().Next(20000, 60000)
        _site = New Net.HttpListener()
        _site.Prefixes.Add("http://127.0.0.1:" & port & "/")
        _site.Start()
        ' The "*" key sends every host name the project asks for to this listener.
        NetworkInfo.HostMap("*") = "127.0.0.1:" & port
        Dim worker As New Threading.Thread(
            Sub()
                Try
                    Do
                        ' GetContext blocks until a request arrives. Only the URL's path picks the
                        ' reply.
                        Dim context = _site.GetContext(), path = context.Request.Url.AbsolutePath
                        ' An .exe with no entry of its own is served the "*.exe" body.
                        If Not files.ContainsKey(path) AndAlso path.EndsWith(".exe") Then path = "*.exe"
                        Dim body = System.Text.Encoding.UTF8.GetBytes(If(files.ContainsKey(path), files(path), ""))
                        ' Unknown paths get 404 with an empty body.
                        context.Response.StatusCode = If(files.ContainsKey(path), 200, 404)
                        context.Response.OutputStream.Write(body, 0, body.Length)
                        context.Response.Close()
                    Loop
                Catch ex As Exception ' the listener was closed
                End Try
            End Sub) With {.IsBackground = True}
        ' The thread is a background thread, so it never keeps the test process alive.
        worker.Start()
    End Sub

    Private Shared Function C(path As String) As Object
        ' path is "form.control". The part before the first dot picks the form and the part after
        ' it the control.
        Return Forms(path.Split("."c)(0)).Controls(path.Split("."c)(1))
    End Function

    <Fact>
    Public Sub NavigationShowsTheFormOfTheClickedButtonAndHighlightsIt()
        Act("open 主界面", "click 主界面.实景案例")
        Assert.True(Forms("实景案例").Opened)
        ' Opening 实景案例 also makes tb_HousGroup the main table.
        Assert.Equal("tb_HousGroup", MainTable.Name)
        Assert.Equal(Color.FromArgb(10, 132, 255), C("主界面.实景案例").BackColor)
        Act("click 主界面.首页")
        Dim colors = {"首页", "实景案例", "注册提示", "案例演示"}.Select(Function(n) C("主界面." & n).BackColor)
        ' The clicked button takes the brighter blue, the other navigation buttons the darker one,
        ' and 案例演示 keeps the system colour.
        Assert.Equal({Color.FromArgb(10, 132, 255), Color.FromArgb(0, 114, 198), Color.FromArgb(0, 114, 198), SystemColors.Control}, colors)
        ' The text starts with a year range that ends with the current year.
        Assert.StartsWith("2010 - " & Date.Today.Year & " ", C("主界面.官网说明").Text)
    End Sub

    <Fact>
    Public Sub ButtonsAndMenuButtonsOpenTheirForms()
        For Each pair In {"主界面.注册提示 用户注册", "账户管理.免费注册 用户注册", "主界面.天气 天气预报详情", "主界面.账户管理 账户管理",
                          "主界面.界面个性化 界面个性化", "主界面.系统初始化 初始化系统", "用户注册.读卡 身份证读卡", "初始化系统.帮助 在线帮助"}
            ' Each entry is "form.button target-form". The target is closed first, so Opened
            ' proves the click opened it, and the pair is the failure message.
            Dim form = Forms(pair.Split(" "c)(1))
            form.Close()
            Act("click " & pair.Split(" "c)(0))
            Assert.True(form.Opened, pair)
        Next
        Forms("在线帮助").Close()
        ' 快速入门 followed by the 在线帮助 menu makes 设备参数 the main table.
        Act("click 主界面.快速入门", "menu 在线帮助")
        Assert.Equal("设备参数", MainTable.Name)
        Assert.True(Forms("在线帮助").Opened)
    End Sub

    <Fact>
    Public Sub ReloadingTheProjectDropsWhatWasNotSaved()
        ' The row is added but not saved, so reloading from the store drops it.
        DataTables("tb_HousGroup").AddNew()("GroupName") = "未保存"
        Act("open 主界面", "menu 重新加载")
        Assert.Empty(DataTables("tb_HousGroup").Select("GroupName='未保存'"))
        Assert.False(Forms("主界面").Opened)
    End Sub

    <Fact>
    Public Sub UpgradeSaysUpToDateOnlyWhenTheSiteHasNoNewerVersion()
        ' The local version file and the site's match, so the check finds nothing newer.
        IO.File.WriteAllText(IO.Path.Combine(_folder, "Version.txt"), "2.1.0")
        Dim files As New Dictionary(Of String, String) From {{"/sour/update/Version.txt", "2.1.0"}}
        Site(files)
        ' Single fails unless exactly one message was shown.
        Assert.EndsWith("》已经是最新版本!", Act("menu 升级").Single())
        files("/sour/update/Version.txt") = "2.2.0"
        ' With a newer version on the site, no "up to date" message is shown.
        Assert.Empty(Act("menu 升级"))
    End Sub

    <Fact>
    Public Sub CloseButtonsCloseTheirForms()
        For Each name In {"用户注册", "身份证读卡", "天气预报详情", "天气预报详情.收起", "在线帮助", "在线帮助.收起", "实景案例", "账户管理",
                          "界面个性化", "界面样式", "初始化系统", "快速入门", "抄表", "基本设置"}
            ' A name with no dot closes through its own 关闭 button. A dotted name names the closing
            ' button directly.
            Dim path = If(name.Contains("."), name, name & ".关闭")
            Dim form = Forms(path.Split("."c)(0))
            form.Open()
            Act("click " & path)
            Assert.False(form.Opened, path)
        Next
        ' Some closing button sets Vars("guanbi") to True along the way.
        Assert.Equal(True, Vars("guanbi"))
    End Sub

    <Fact>
    Public Sub PanelsAndTabsFollowTheirButtons()
        Act("open 用户注册")
        Dim height = Forms("用户注册").BaseForm.Height
        ' The first click of MorePic shows Panel1, moves Panel2 to 180 and grows the form by 110.
        ' The second click puts everything back and relabels it 更多.
        For Each expected In {"True 180 110 填写详细信息", "False 50 0 更多"}
            Act("click 用户注册.MorePic")
            Dim form = Forms("用户注册").BaseForm
            Assert.Equal(expected, String.Join(" ", C("用户注册.Panel1").Visible, C("用户注册.Panel2").Top, form.Height - height, C("用户注册.MorePic").Text.Trim()))
        Next

        Dim side = C("界面个性化.SplitContainer1").Panel1
        For Each pair In {"收起 True", "展开 False"}
            Act("click 界面个性化." & pair.Split(" "c)(0))
            Assert.Equal(CBool(pair.Split(" "c)(1)), side.Collapsed)
        Next
        ' The panel is forced shut first, so the assertion shows the button opened it.
        C("账单管理.SplitContainer1").Panel1.Collapsed = True
        Act("click 账单管理.车辆收费管理")
        Assert.False(C("账单管理.SplitContainer1").Panel1.Collapsed)

        Act("open 租客信息", "click 租客信息.详细信息", "click 租客信息.简要信息")
        ' 简要信息 narrows the form to 488 and centres it; for example, a 1920-wide screen gives (1920
        ' − 488) \ 2 = 716.
        Assert.Equal({488, (SysInfo.ScreenWidth - 488) \ 2}, {Forms("租客信息").BaseForm.Width, Forms("租客信息").BaseForm.Left})
        Assert.True(C("租客信息.SplitContainer1").Panel2.Collapsed)

        ' Page2 is found by name and its Visible flipped (Mono's tab pages keep showing whatever is set).
        Act("open 实景案例", "set 实景案例.TabControl1 1", "click 实景案例.实景报告", "click 实景案例.返回")
        Assert.Equal(0, C("实景案例.TabControl1").Value)
    End Sub

    <Fact>
    Public Sub BlocksShareTheirPanelsWidthOnResize()
        ' Resize is raised by hand. fk1 ends up 145 wide at left 151.
        Act("event 租客信息 Resize")
        Assert.Equal({145, 151}, {C("租客信息.fk1").Width, C("租客信息.fk1").Left})
        ' The main window is made Normal before the second form's Resize, which then collapses
        ' Panel2.
        BaseMainForm.WindowState = FormWindowState.Normal
        Act("event 专业租赁服务 Resize")
        Assert.True(C("专业租赁服务.SplitContainer1").Panel2.Collapsed)
        ' Blocks sit 101 apart from a left edge of 10, so fk5 starts at 10 + 101 × 5 = 515 and is
        ' 93 wide.
        Assert.Equal({93, 10 + 101 * 5}, {C("专业租赁服务.fk5").Width, C("专业租赁服务.fk5").Left})
    End Sub

    <Fact>
    Public Sub LookSettingsFollowTheirControls()
        ' Double-clicking 字体 fills in its font name, and the preview picture is 2.jpg.
        Act("open 界面个性化", "click 界面个性化.选择样式", "event 界面个性化.字体 DoubleClick")
        Assert.True(Forms("界面样式").Opened)
        Assert.Equal({"微软雅黑", "2.jpg"}, {C("界面个性化.字体").Value, C("界面个性化.Picture").ImageFile})
        Act("set 界面个性化.显示图标- True", "set 界面个性化.显示网格 True")
        ' A ticked box shows the tick image. 显示网格 shows no image.
        Assert.Equal({"打钩20.png", ""}, {C("界面个性化.显示图标-").ImageFile, C("界面个性化.显示网格").ImageFile})
        ' Unticking switches the image to the version with a trailing hyphen, and ticking 自定义按钮
        ' enables Button4.
        Act("set 界面个性化.显示图标- False", "set 界面个性化.自定义按钮 True")
        Assert.Equal("打钩20-.png", C("界面个性化.显示图标-").ImageFile)
        Assert.True(C("界面个性化.Button4").Enabled)
        ' Unticking 自定义按钮 disables the custom buttons. Ticking 设置签字区 shows the signature panel.
        Act("set 界面个性化.自定义按钮 False", "set 界面个性化.设置签字区 True")
        Assert.False(C("界面个性化.Button1").Enabled)
        Assert.True(C("界面个性化.签字区面板").Visible)
        Act("click 界面个性化.隐藏签字区")
        ' 隐藏签字区 both hides the panel and unticks its box.
        Assert.False(C("界面个性化.签字区面板").Visible OrElse C("界面个性化.设置签字区").Checked)
        ' MouseEnter swaps the button image, the timer tick turns 空置管理 red, and leaving 备注 stores
        ' its text in Vars("bzs") and clears the box.
        Act("event 主界面.弹窗按钮 MouseEnter", "event 账单管理 TimerTick", "open 快速入门", "set 快速入门.备注 空调", "event 快速入门.备注 Leave")
        Assert.Equal({"弹窗按钮_.png", "空调", ""}, {C("主界面.弹窗按钮").ImageFile, Vars("bzs"), C("快速入门.备注").Text})
        Assert.Equal(Color.Red, C("账单管理.空置管理").ForeColor)
        ' Each calendar row carries a data row in its Tag. Double-clicking a row copies that row's
        ' beizhu into TextBox1.
        Dim reminders As New DataTableBuilder("提醒")
        reminders.AddDef("beizhu", GetType(String))
        C("主界面.日历").Rows.Add().Tag = reminders.BuildDataSource().AddNew()
        C("主界面.日历").Rows(0).Tag("beizhu") = "交租"
        Act("set 主界面.日历 0", "event 主界面.日历 DoubleClick")
        Assert.Equal("交租", C("主界面.TextBox1").Value)
    End Sub

    <Fact>
    Public Sub HintsShowOnEnterAndHideOnLeave()
        For Each hint In {"用户注册.身份证号码 Enter Leave 请输入身份证号码!", "初始化系统.添加目录 MouseEnter MouseLeave 单元名称可以根据实际情况修改!"}
            ' Each hint is "control show-event hide-event text". The text itself must hold no
            ' spaces, or the split would cut it.
            Dim parts = hint.Split(" "c)
            Act("event " & parts(0) & " " & parts(1))
            ' Both hints go through the one shared WinForm.Control.Tip. The hide event must clear
            ' it to "".
            Assert.Equal(parts(3), WinForm.Control.Tip.GetToolTip(C(parts(0)).BaseControl))
            Act("event " & parts(0) & " " & parts(2))
            Assert.Equal("", WinForm.Control.Tip.GetToolTip(C(parts(0)).BaseControl))
        Next
    End Sub

    <Fact>
    Public Sub TheCaseListShowsDemoAndPracticeCasesAndOpensTheChosenLink()
        ' 查看案例 with no row selected only asks the user to choose one.
        Assert.Equal({"请选择要查看的案例"}, Act("open 实景案例", "click 实景案例.查看案例"))
        Dim list As WinForm.ListView = C("实景案例.ListView1")
        Act("click 实景案例.刷新", "click 实景案例.重新载入", "click 实景案例.更新案例")
        Assert.Equal({"演示案例", "练习案例"}, list.Groups.Select(Function(g) g.Text))
        Assert.Equal({"demo", "practice"}, list.Rows.Select(Function(r) r.Name))
        ' Row 1 is the practice case. Double-clicking it opens that case's page through the
        ' opener.
        Act("set 实景案例.ListView1 1", "event 实景案例.ListView1 DoubleClick")
        Assert.Equal({"http://localhost/anli/practice.html"}, Opened(1))
        Act("click 主界面.官网", "click 主界面.客户中心", "click 主界面.Label6")
        ' Opened(4) waits for all four lines; the first is the practice page already checked.
        Dim links = Opened(4).Skip(1).ToArray()
        Assert.Equal(3, links.Length)
        Assert.Contains(links, Function(f) f.EndsWith("/customer.html"))
        Assert.Contains("tencent://message/?uin= 123456789", links)
    End Sub

    <Fact>
    Public Sub HelpFilesComeFromTheSiteAndAreFetchedAgainWhenNewer()
        ' The site publishes a version line naming the help file, the file itself, and one body
        ' for any other .exe.
        Dim files As New Dictionary(Of String, String) From {{"/sour/helpFile/Version.txt", "help.exe_2024/1/1"},
            {"/sour/helpFile/help.exe", "old"}, {"*.exe", "tool"}}
        Site(files)
        Dim help = _folder & "/help/"
        Act("open 主界面", "click 主界面.帮助")
        ' The first click fetches help.exe into the help folder and opens it there.
        Assert.Equal({"old", help & "help.exe"}, {IO.File.ReadAllText(help & "help.exe"), Opened(1)(0)})
        files("/sour/helpFile/Version.txt") = "help.exe_2025/6/1"
        files("/sour/helpFile/help.exe") = "new"
        ' A newer version line makes the next click fetch help.exe again, and 远程协助 fetches another
        ' .exe into the same folder.
        Act("click 主界面.帮助", "click 在线帮助.远程协助")
        ' The files are compared by content, sorted, so their names and order do not matter.
        Assert.Equal({"help.exe_2025/6/1", "new", "tool"}, IO.Directory.GetFiles(help).Select(Function(f) IO.File.ReadAllText(f)).OrderBy(Function(f) f))
        Assert.False(IO.File.Exists(help & "Version1.txt"))
        ' A name that leaves the help folder is refused, and a site out of reach gives nothing.
        Functions.Execute("OpenHelpFile", "../Project.xml", True)
        NetworkInfo.HostMap("*") = "127.0.0.1:9"
        Act("click 主界面.使用手册")
        ' Opened(3) waits its full 10 seconds if nothing more comes. Three lines mean neither call
        ' opened anything.
        Assert.Equal(3, Opened(3).Length)
    End Sub

    <Fact>
    Public Sub WebPagesLoadWithoutMenusOrScrollBars()
        Act("open 天气预报详情", "click 在线帮助.打印")
        Assert.Equal("http://i.tianqi.com/index.php?c=code&id= 57&py=zhongshan", C("天气预报详情.WebBrowser1").Address)
        ' The weather page loads with its scroll bars switched off.
        Assert.False(C("天气预报详情.WebBrowser1").BaseControl.ScrollBarsEnabled)
        ' The web function loads the given page and switches off the browser's context menu.
        Functions.Execute("web", C("在线帮助.WebBrowser1"), ProjectPath & "help/gongao.html")
        Assert.Equal(ProjectPath & "help/gongao.html", C("在线帮助.WebBrowser1").Address)
        Assert.False(C("在线帮助.WebBrowser1").BaseControl.IsWebBrowserContextMenuEnabled)
    End Sub

    <Fact>
    Public Sub RefreshToServerSavesEveryTable()
        DataTables("tb_HousGroup").AddNew()("GroupName") = "B栋"
        ' 同步数据 saves to the store, so reopening the folder reloads the new row exactly once.
        Act("open 主界面", "click 主界面.同步数据")
        Project.Open(_folder)
        Assert.Single(DataTables("tb_HousGroup").Select("GroupName='B栋'"))
    End Sub

    <Fact>
    Public Sub ABorderlessWindowShowsTheResizeCursorAtItsEdges()
        ' A 300 × 200 form: the corner point sits 2 pixels from the left and bottom edges, the
        ' second point 2 pixels below the top, and the third in the middle.
        UserCode.myform = New Form() With {.Width = 300, .Height = 200}
        Dim expected = {Cursors.SizeNESW, Cursors.SizeNS, Cursors.Default}
        Dim points = {New Point(2, 198), New Point(150, 2), New Point(150, 100)}
        For i = 0 To points.Length - 1
            UserCode.myform_MouseMove(Nothing, New MouseEventArgs(0, 0, points(i).X, points(i).Y, 0))
            Assert.Equal(expected(i), UserCode.myform.Cursor)
        Next
        ' Inside the window nothing is asked of the system; at an edge and for a move the user32 calls are reached.
        Dim press As New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)
        ' After the last move no edge is under the pointer, so this press returns without error.
        UserCode.myform_MouseDown(Nothing, press)
        ' With a resize direction set, the same press and a move both throw on this platform.
        UserCode.resizeDir = UserCode.ResizeDirection.Left
        Assert.ThrowsAny(Of Exception)(Sub() UserCode.myform_MouseDown(Nothing, press))
        Assert.ThrowsAny(Of Exception)(Sub() UserCode.MoveForm())
    End Sub

    <Fact>
    Public Sub FunctionsThatNoPartCallsDoTheirWork()
        ' Each row is saved, so the later reloads find it in the store. Rows 东区, A栋 and 3层 nest
        ' through ParentID, and room r sits under 3层.
        AddRow("tb_HousGroup", "ID", "q", "ParentID", "0", "GroupName", "东区", "GroupSort", 1).Save()
        AddRow("tb_HousGroup", "ID", "b", "ParentID", "q", "GroupName", "A栋", "GroupSort", 1).Save()
        AddRow("tb_HousGroup", "ID", "f", "ParentID", "b", "GroupName", "3层", "GroupSort", 3).Save()
        AddRow("tb_RoomInfo", "ID", "r", "GroupID", "f", "RoomName", "301").Save()
        ' Without partitions the name is building, floor, then room. Turning partitions on puts
        ' the area and a hyphen in front.
        Assert.Equal("A栋 3层-301", Functions.Execute("AiPLTFGslLXyYO8V9", "r"))
        Functions.Execute("Config", "开启分区模式", True, 0)
        Assert.Equal("东区-A栋 3层-301", Functions.Execute("AiPLTFGslLXyYO8V9", "r"))
        ' 填充数据 reloads a filter's rows from the store; 获取一条记录 loads what is missing and returns one.
        Dim houses = DataTables("tb_HousGroup")
        houses.Find("ID='b'")("GroupName") = "改名"
        ' Reloading rows by filter overwrites the unsaved rename with the stored name.
        Functions.Execute("AE38f97QGlwHkm7On", "tb_HousGroup", "ID='b'")
        Assert.Equal("A栋", houses.Find("ID='b'")("GroupName"))
        ' Only q stays loaded. The call loads the rows its filter is missing and returns the first
        ' under GroupSort DESC, 3层 with GroupSort 3, leaving 3 rows loaded.
        houses.RemoveFor("ID<>'q'")
        Assert.Equal("3层", Functions.Execute("AWQv40R0rF6nD4gl7", "tb_HousGroup", "ParentID<>'0'", "GroupSort DESC")("GroupName"))
        Assert.Equal(3, houses.DataRows.Count)
        ' 主界面显示 puts a form inside a panel; the other closes and reopens the other open forms.
        Act("open 主界面", "open 实景案例")
        Functions.Execute("ArQ0Q1MaWK0ACMeHA", C("界面个性化.效果图_BG"), "快速入门")
        ' The embedded form becomes the panel's first child control.
        Assert.Same(Forms("快速入门").BaseForm, C("界面个性化.效果图_BG").BaseControl.Controls(0))
        ' Called with 主界面, the other open form 实景案例 is reopened, and both end up open.
        Functions.Execute("AidwjClwV8WgrU1qd", "主界面")
        Assert.True(Forms("实景案例").Opened AndAlso Forms("主界面").Opened)
        ' 打印或预览: preview and print show the document; a PDF preview writes a new file and opens it.
        Dim doc As New PrintDoc()
        doc.Lines.Add("收据")
        ' Swapping PrintDoc.Output captures what is printed. Both the preview and the print write
        ' the line, so it appears twice.
        PrintDoc.Output = New IO.StringWriter()
        Functions.Execute("AXIMN4Gy2cOlf5yVY", doc, "基础预览")
        Functions.Execute("AXIMN4Gy2cOlf5yVY", doc, "自动打印")
        Assert.Equal("收据" & Environment.NewLine & "收据" & Environment.NewLine, PrintDoc.Output.ToString())
        PrintDoc.Output = Console.Out
        Dim pdfs = IO.Directory.CreateDirectory(IO.Path.Combine(_folder, "单据PDF文件")).FullName
        ' The older PDF is removed, so the only file left is the new one, named with the date and
        ' time.
        IO.File.WriteAllText(IO.Path.Combine(pdfs, "old.PDF"), "")
        Functions.Execute("AXIMN4Gy2cOlf5yVY", doc, "PDF预览")
        Dim file = Assert.Single(IO.Directory.GetFiles(pdfs))
        Assert.Matches("费用单据-\d{4}-\d\d-\d\d-\d{6}\.PDF$", file)
        Assert.Equal(file, Opened(1)(0))
        ' The floating total row sums the grand-total columns while the table shows its grand total.
        Dim sums As New DataTableBuilder("合计表")
        sums.AddDef("名称", GetType(String))
        sums.AddDef("金额", GetType(Double))
        sums.Build()
        DataTables("合计表").AddNew()("金额") = 10
        DataTables("合计表").AddNew()("金额") = 20.5
        Dim table = Tables("合计表"), grid = table.Grid
        ' Before the grid has bounds and grand totals, the call returns Nothing and adds no row.
        Assert.Null(Functions.Execute("Au4XI9aSDCCXe3tZ0", grid, Nothing))
        grid.SetBounds(0, 0, 300, 60)
        table.GrandTotal = True
        table.Cols("金额").GrandTotal = True
        Functions.Execute("Au4XI9aSDCCXe3tZ0", grid, Nothing)
        Dim total As C1.Win.C1FlexGrid.C1FlexGrid = grid.Controls("Myhuizong")
        ' The floating row labels itself 合计 and shows 10 + 20.5 = 30.5. It is placed 34 pixels
        ' from the grid's top.
        Assert.Equal({"合计", "30.5", "34"}, {total(1, 1), total(1, 2).ToString(), total.Top.ToString()})
        ' The kinds of generated ID that no caller asks for.
        Dim ids = {"用户ID", "房间费用ID", "合同ID", "租户ID", "收费记录ID", "抄表记录ID", "收费流水号"}.Select(Function(k) Functions.Execute("GenerateID", k, 7))
        Assert.Matches("^user-\w{3}-\w{3}-\d{8}-0007 fee-(\w{3}-){3}\d{10} rent-(\w{3}-){3}\d{10} cust-(\w{3}-){3}\d{10} bill-(\w{3}-){3}\d{10} meter-(\w{3}-){3}\d{14} $", String.Join(" ", ids))
    End Sub
End Class
