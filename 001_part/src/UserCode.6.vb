' Holds form and control event handlers: toggling row selection, tooltips, building a fee-item
' grid from tb_CostItem, printing, saving settings through the Config function, rebuilding a
' navigation ListView and a tree, saving room records, and filling contract dates and remembered
' passwords. Each handler reads its sender or the form's controls, and many hand the work to named
' functions run through Functions.Execute, so what they do depends on those functions. Option
' Compare Text makes the module's = and Select Case string comparisons case-insensitive.
Option Compare Text

Partial Public Module UserCode

    Public Sub AMyEzXSaP3le3VqeU(ByVal e As Foxtable.ControlEventArgs)
        '列选择
        Dim colName As String = "select"
        ' The filter argument is empty, so no row condition is given, and the select column of the
        ' form's _ChTable is set to the checkbox state.
        Foxtable.DataTables(e.Form.Name & "_ChTable").ReplaceFor(colName, e.Sender.Checked, "")
    End Sub

    Public Sub AWjJxMaRXS6Sd8reb(ByVal e As Foxtable.ControlEventArgs)
        e.Sender.ShowToolTip("请输入身份证号码!")
    End Sub

    Public Sub A2T2pSGBX0qDt38x4(ByVal e As Foxtable.ControlEventArgs)
        e.Sender.HideToolTip()
    End Sub

    Public Sub Ai2siirKM6pcqfbsQ(ByVal e As Foxtable.ControlEventArgs)
        '价格表
        Dim Tb2 As Foxtable.Table = Foxtable.Tables(e.Form.Name & "_Table_收费项目")
        Dim TbSet As Foxtable.Table = Foxtable.Tables("tb_CostItem")
        ' Defines an in-memory table named gt whose columns mirror tb_CostItem; the last AddDef
        ' argument is the caption shown in the grid.
        Dim Builder As New Foxtable.DataTableBuilder("gt")
        With Builder
            .AddDef("ID", GetType(String), "", "ID")
            .AddDef("CostName", GetType(String), "", "费用名称")
            .AddDef("CostPrice", GetType(Double), "", "费用单价")
            .AddDef("CostType", GetType(String), "", "费用类型")
            .AddDef("CostUnit", GetType(String), "", "单位")
            .AddDef("CostCycle", GetType(String), "", "计费周期")
            .AddDef("Precision", GetType(String), "", "计算精度")
            .AddDef("FeeAging", GetType(String), "", "计费时效")
            .AddDef("CalCost", GetType(String), "", "计费对象")
            .AddDef("Multiple", GetType(Double), "", "倍数")
            .AddDef("CostSort", GetType(Integer), "", "排序")
        End With
        With Tb2
            '给表格指定数据源及显示列
            .DataSource = Builder.BuildDataSource()
            ' The string alternates column name and width; ID is not listed, so it is kept in the
            ' data but not shown.
            .SetColVisibleWidth("CostName|120|CostPrice|90|CostType|90|CostUnit|70|CostCycle|70|Precision|70|FeeAging|70|CalCost|70|Multiple|60|CostSort|60")
            ' Column editors reuse the combo lists and data maps of tb_CostItem, so the grid
            ' offers the same choices as the settings table; CostType also forbids free typing.
            .Cols("CostName").ComboList = TbSet.Cols("CostName").ComboList
            .Cols("CostType").AllowDirectType = False
            .Cols("CostType").ComboList = TbSet.Cols("CostType").ComboList
            .Cols("CostUnit").ComboList = TbSet.Cols("CostUnit").ComboList
            .Cols("CostCycle").DataMap = TbSet.Cols("CostCycle").DataMap
            .Cols("Precision").DataMap = TbSet.Cols("Precision").DataMap
            .Cols("FeeAging").ComboList = TbSet.Cols("FeeAging").ComboList
            .Cols("CalCost").ComboList = TbSet.Cols("CalCost").ComboList
            ' The sort is set before rows are added, so the copied rows appear ordered by
            ' CostSort.
            .Sort = "CostSort"
            Foxtable.Functions.Execute("DrowTable", e.Form.Name & "_Table_收费项目")
            .SetHeaderRowHeight(26, 0)
            .DefaultRowHeight = 36
        End With
        Dim dt As New List(Of Foxtable.DataRow)
        dt = Foxtable.DataTables("tb_CostItem").Select("BookType='常规'")
        ' Copies each tb_CostItem row whose BookType is 常规 into the new grid, field by field;
        ' other book types are left out.
        For Each Row1 As Foxtable.DataRow In dt
            Dim Row2 As Foxtable.Row
            Row2 = Tb2.AddNew
            Row2("ID") = Row1("ID")
            Row2("CostName") = Row1("CostName")
            Row2("CostPrice") = Row1("CostPrice")
            Row2("CostType") = Row1("CostType")
            Row2("CostUnit") = Row1("CostUnit")
            Row2("CostCycle") = Row1("CostCycle")
            Row2("Precision") = Row1("Precision")
            Row2("FeeAging") = Row1("FeeAging")
            Row2("Multiple") = Row1("Multiple")
            Row2("CalCost") = Row1("CalCost")
            Row2("CostSort") = Row1("CostSort")
        Next
    End Sub

    Public Sub AOTxNdefQKY5rGqgi(ByVal e As Foxtable.ControlEventArgs)
        Foxtable.Functions.Execute("Tosite", "http://lorvedex.example/customer.html")
    End Sub

    Public Sub ASL50zlwSvKbecpma(ByVal e As Foxtable.ControlEventArgs)
        '打印
        Foxtable.Functions.Execute("PrintTable", Foxtable.Tables(e.Form.Name & "_ht_Table2"), "", "")
    End Sub

    Public Sub AwsIWeuvmLvKqt2Gj(ByVal e As Foxtable.ControlEventArgs)
        Dim Web As Foxtable.WinForm.WebBrowser
        Web = e.Form.Controls("WebBrowser1")
        ' Prints whatever page WebBrowser1 currently shows.
        Web.Print()
    End Sub

    Public Sub AaqgFj6ejhioXzhdz(ByVal e As Foxtable.FormEventArgs)
        e.Form.Controls("TextBox1").Select()
        e.Form.Controls("官网说明").Text = "2010 - " & DateTime.Today.Year & " 优服科技版权所有,www.lorvedex.example"
    End Sub

    Public Sub AuKz8d9pSnvBi06oS(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    Public Sub AdpDhImRR87YisVLB(ByVal e As Foxtable.ControlEventArgs)
        ' Stores the checkbox state under the control's own name, then mirrors it into the
        ' room-chart building-name checkbox.
        Foxtable.Functions.Execute("Config", e.Sender.Name, e.Sender.Checked, 0)
        e.Form.Controls("开启房态图楼房名称").Checked = e.Sender.Checked
    End Sub

    Public Sub AaHRBkdDvrWqlLmbA(ByVal e As Foxtable.ControlEventArgs)
        ' Rebuilds TreeView1 on the 出租管理 form and then clicks its btn_生成图标 button, so that
        ' button's handler runs after the tree has been refreshed.
        Foxtable.Functions.Execute("BuildTree", Foxtable.Forms("出租管理").Controls("TreeView1"), True)
        Dim Btn1 As Foxtable.WinForm.Button
        Btn1 = Foxtable.Forms("出租管理").Controls("btn_生成图标")
        Btn1.PerformClick()
    End Sub

    Public Sub Am2bGeXaLlio1R2Gf(ByVal e As Foxtable.FormEventArgs)
    End Sub

    '导航菜单
    Public Sub A5XpOjIy5JzaU42eW(ByVal e As Foxtable.ControlEventArgs)
        ' Index 0 does nothing, index 1 runs the 初始化 button, and index 2 rebuilds the menu
        ' ListView from the active rows of sys_FunMenu.
        Select Case e.Sender.SelectedIndex
            Case 0
            Case 1

                e.Form.Controls("初始化").PerformClick()
            Case 2

                Dim LV As Foxtable.WinForm.ListView = e.Form.Controls("ListView1")
                LV.Groups.Clear()
                LV.Rows.Clear()
                LV.Images.Clear()
                LV.Images.SmallSize = New System.Drawing.Size(32, 32)
                Dim Menu As Foxtable.DataTable = Foxtable.DataTables("sys_FunMenu")
                Dim Groups As New List(Of String)
                Groups = Menu.GetValues("GroupName", "State='正常'", "Sort")
                Dim Title As New List(Of Foxtable.DataRow)
                Title = Menu.Select("State='正常'", "Sort")
                ' Groups are created first, so each row's Group assignment below finds a group of
                ' the same name.
                For Each Group As String In Groups
                    Dim Grp As Foxtable.WinForm.ListViewGroup = LV.Groups.Add()
                    Grp.Name = Group
                    Grp.Text = Group
                Next
                For Each Row As Foxtable.DataRow In Title
                    ' Each image is keyed by its Ico value, which is then used as the row's
                    ' ImageKey; rows that share an icon add it again under the same key.
                    LV.Images.AddImage(Row.Item("Ico"), Row.Item("Ico"), Row.Item("Ico"))
                    Dim Row1 As Foxtable.WinForm.ListViewRow = LV.Rows.Add
                    Row1.Text = Row.Item("Title")
                    Row1.ImageKey = Row.Item("Ico")
                    Row1.Group = Row.Item("GroupName")
                Next
        End Select

    End Sub

    Public Sub A5fJ8Up6CVUlSXGJn(ByVal e As Foxtable.ControlEventArgs)
        '打印
        Foxtable.Functions.Execute("PrintTable", Foxtable.Tables(e.Form.Name & "_Table1"), "", "")
    End Sub

    Public Sub AgoXn0DEZ7oTCmAva(ByVal e As Foxtable.ControlEventArgs)
        ' Keeps the value positive: an entry of 0 or -3 becomes 1.
        If e.Sender.Value <= 0 Then e.Sender.Value = 1
    End Sub

    Public Sub AuZ0ELxl5nZoWmsGr(ByVal e As Foxtable.ControlEventArgs)
        Foxtable.Functions.Execute("Config", e.Sender.Name, e.Sender.Checked, 0)
    End Sub

    Public Sub Ad7hgN88NJQXzAjwp(ByVal e As Foxtable.ControlEventArgs)
        Foxtable.Functions.Execute("BuildTree", Foxtable.Forms("出租管理").Controls("TreeView1"), True)
    End Sub

    Public Sub Ae4tjIB5IGj52FsOS(ByVal e As Foxtable.ControlEventArgs)
        ' Opens the 界面个性化 form, passing Integer.MaxValue for both arguments.
        Foxtable.Forms("界面个性化").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub AaqQZc6clpM3CrFoV(ByVal e As Foxtable.ControlEventArgs)
        Dim Rw1 As Foxtable.Row
        ' When the fjgl variable is 新建房屋, a new row is added with a generated ID and the building
        ' held in the build variable; otherwise the fields below overwrite the grid's current row.
        If Foxtable.Vars.Var("fjgl") = "新建房屋" Then
            Rw1 = Foxtable.Tables("基础设置_Table_房间管理").AddNew
            Rw1("ID") = Foxtable.Functions.Execute("GenerateID", "房间ID")
            Rw1("GroupID") = Foxtable.Vars.Var("build")
        Else
            Rw1 = Foxtable.Tables("基础设置_Table_房间管理").Current
        End If

        Rw1("RoomName") = e.Form.Controls("roomName").Value
        Rw1("roomType") = e.Form.Controls("roomType").Value
        Rw1("RoomArea") = e.Form.Controls("RoomArea").Value
        Rw1("IcoType") = e.Form.Controls("IcoType").Value
        Rw1("Remarks") = e.Form.Controls("Remarks").Value

        ' Saves the row at once; answering No closes the form, while Yes leaves it open for the
        ' next entry.
        Rw1.DataRow.Save()
        Dim result As DialogResult = MessageBox.Show("添加完成,是否继续添加", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        If result = DialogResult.No Then
            e.Form.Close()
        End If

    End Sub

    Public Sub AVUHR6SHOJmv9HAI5(ByVal e As Foxtable.ControlEventArgs)
        Dim SplC As Foxtable.WinForm.SplitContainer = e.Form.Controls("SplitContainer1")
        SplC.Panel1.Collapsed = True
    End Sub

    Public Sub AY2HPbQ3kFWZdiG2l(ByVal e As Foxtable.FormEventArgs)
        Foxtable.Vars.Var("补录合同") = False
    End Sub

    Public Sub AysppbpFs6Il2egR7(ByVal e As Foxtable.ControlEventArgs)

        Dim str As String = e.Sender.Text
        ' A choice whose text contains 年 sets the end date; its control Name is used as the year
        ' count, so a control named 2 gives the start date plus two years minus one day.
        If str.Contains("年") Then
            Dim startdate As Date
            Dim dte1 As Foxtable.WinForm.DateTimePicker = e.Form.Controls("inday")

            startdate = dte1.Value
            e.Form.Controls("outDay").Value = startdate.AddYears(e.Sender.name).AddDays(-1)

        End If

        ' The save button's caption follows the chosen action, and any other text leaves the
        ' caption unchanged.
        Select Case e.Sender.Text
            Case "出租"
                e.Form.Controls("btnSave").Text = "确认出租"
            Case "预定"
                e.Form.Controls("btnSave").Text = "确认预定"
            Case "续约"
                e.Form.Controls("btnSave").Text = "确认续约"
            Case "更新"
                e.Form.Controls("btnSave").Text = "确认更新"
        End Select

    End Sub

    Public Sub AfsDtUZ5Yd64wtf1r(ByVal e As Foxtable.ControlEventArgs)
        Foxtable.Functions.Execute("Config", e.Sender.Name, e.Sender.Value, 0)
    End Sub

    Public Sub AUIq3EvXaDY0Kf4jf(ByVal e As Foxtable.TreeNodeEditEventArgs)
        '修改租赁集团名称
        Dim TbName As String = "tb_HousGroup"
        ' The tree node's Name holds the group's ID, so the edited text becomes GroupName only for
        ' the matching tb_HousGroup row.
        Foxtable.DataTables(TbName).ReplaceFor("GroupName", e.NewText, "ID='" & e.Node.Name & "'")
    End Sub

    Public Sub A9G5V4I46jycA34DE(ByVal e As Foxtable.TreeViewEventArgs)
        '允许在节点双击时直接修改文字
        e.Sender.Select()
        e.Sender.BeginEdit()
    End Sub

    Public Sub Au3p8gpfbX0dwbtjm(ByVal e As Foxtable.ControlEventArgs)
        Foxtable.Functions.Execute("OpenHelpFile", "lorvedex.exe", True)
    End Sub

    Public Sub AhY2BQ8Zqvb4nT77B(ByVal e As Foxtable.ControlEventArgs)
        ' The user name is part of the keys, so each user has their own remember flag and stored
        ' password, both read through Config with modes 2 and 3.
        e.Form.Controls("记住密码").Checked = Foxtable.Functions.Execute("Config", e.Sender.Value & "记住密码", False, 2)
        Dim userPwd As Object = e.Form.Controls("userPwd")
        If e.Form.Controls("记住密码").Checked Then
            userPwd.Text = Foxtable.Functions.Execute("Config", e.Sender.Value & "的密码", "", 3)
        Else
            userPwd.Text = ""
        End If

        ' An empty, unfocused box shows the word 密码 as a placeholder, with the mask cleared so it
        ' stays readable; any real text is masked with asterisks.
        If userPwd.Text = "" Then
            If userPwd.Focused = False Then
                userPwd.PasswordChar = ""
                userPwd.Text = "密码"
            End If
        Else
            userPwd.PasswordChar = "*"
        End If
        userPwd = Nothing
    End Sub

    Public Sub ATLT13iPcv1togVI0(ByVal e As Foxtable.ControlEventArgs)
        ' Opens hetong.html from a fixed folder with the program the system associates with that
        ' file.
        Dim FileDir = "C:\lorvedex\soure\"
        Dim Prs As New Foxtable.Process()
        Prs.File = FileDir & "hetong.html"
        Prs.Start()
    End Sub

End Module
