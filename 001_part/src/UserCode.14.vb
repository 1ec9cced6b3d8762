' Event handlers for the rental forms. They save and soft-delete building and floor rows in
' tb_HousGroup and tb_RoomInfo and keep the tree views in step. They also filter the house table
' by topic link and drive dictionary-backed dropdowns. The handlers share state through the global
' Vars collection: JLCs and build choose edit versus add and the target row, OldValue carries a
' dropdown's value from DropDownOpening to SelectedValueChanged, and tjTime, lx and moshi decide
' which refresh button gets clicked. Much of the work is delegated by calling PerformClick on
' other buttons or Functions.Execute on named functions, so those controls and functions must
' exist.
Option Compare Text
Imports Foxtable
Imports C1.Win.C1FlexGrid
Partial Module UserCode

#Region "保存  Click 事件一"
    Public Sub ArX0R0CNP2wgEV8vf(ByVal e As Foxtable.ControlEventArgs)
        '将在房屋新建窗体的 保存 按钮上的鼠标单击事件中编写代码
        If e.Form.Controls("楼房名称").Value = "" Then
            MessageBox.Show("楼房名称不可以为空!")
            Exit Sub
        Else
            Dim dr As DataRow
            Dim dt As DataTable = DataTables("tb_HousGroup")
            Dim tree As Foxtable.WinForm.TreeView = Forms("基础设置").Controls("TreeView2")
            ' If JLCs contains 修改 the form is editing, and build holds the ID of the existing row;
            ' otherwise build is the parent ID under which a new row is added.
            If Vars("JLCs").contains("修改") Then
                dr = dt.Find("ID='" & Vars("build") & "'", "", 0)
                ' The selected tree node is renamed here, before the row is saved; in edit mode no
                ' node is added further down.
                tree.SelectedNode.Text = e.Form.Controls("楼房名称").Value
            Else
                dr = dt.AddNew(1)
                dr("ID") = Functions.Execute("GenerateID", "楼房ID")
                dr("ParentID") = Vars("build")
                ' The sort number is the count of rows that already have this ParentID, so
                ' numbering grows as children are added under one parent.
                dr("GroupSort") = dt.Compute("count(ID)", "ParentID='" & Vars("build") & "'")           '获取序列号
            End If
            ' Find returns Nothing when build matches no ID; in that case nothing is written or
            ' saved.
            If Not dr Is Nothing Then
                dr("GroupName") = e.Form.Controls("楼房名称").Value  '目录名称
                dr("BuildingType") = e.Form.Controls("楼房类型").Value
                dr("BuildingAddress") = e.Form.Controls("楼房地址").Value
                dr("Owner") = e.Form.Controls("业主名称").Value
                dr("Remarks") = e.Form.Controls("备注").Value
                dr.Save()
            End If
            '************************刷新主菜单
            If Forms("基础设置").Opened = True Then
                ' Only the exact JLCs values 新建楼房 and 新建楼层 add a node. A building goes to the root
                ' and a floor goes under the selected node. The node key is the row ID, which the
                ' delete handler later reads back as the node's Name.
                If Vars("JLCs") = "新建楼房" Then
                    tree.Nodes.Add(dr("ID"), dr("GroupName"))
                ElseIf Vars("JLCs") = "新建楼层" Then
                    tree.SelectedNode.Nodes.Add(dr("ID"), dr("GroupName"))
                    tree.SelectedNode.ExpandAll()
                End If
            End If

            If Forms("出租管理").Opened = True Then
                ' The 出租管理 tree is rebuilt completely rather than patched.
                Functions.Execute("BuildTree", Forms("出租管理").Controls("TreeView1"))
            End If
            e.Form.Close()
        End If
    End Sub
#End Region

#Region "招租通知  MouseEnter 事件一"
    ''' <summary>
    ''' The tip is hidden again by the matching MouseLeave handler.
    ''' </summary>
    Public Sub A5MiniVQuvzP7XqtS(ByVal e As Foxtable.ControlEventArgs)
        '将在招租通知 按钮上的鼠标进入事件中编写代码
        e.Sender.ShowToolTip("请输入11位的手机号码!")
    End Sub
#End Region

#Region "招租通知  MouseLeave 事件一"
    Public Sub AIs9IyjYJLDuE7eoZ(ByVal e As Foxtable.ControlEventArgs)
        '将在招租通知 按钮上的鼠标离开事件中编写代码
        e.Sender.HideToolTip()
    End Sub
#End Region

#Region "主界面房屋状态跳转  Click 事件一"
    Public Sub AjoNq29Zsq2tHxix1(ByVal e As Foxtable.TopicLinkEventArgs)
        '将在 通用主题链接表 上的主题链接点击事件中编写代码
        Dim filter As String
        Select Case e.Link.Name
            Case "全部房屋" : filter = ""
            Case "已租房屋" : filter = "RentalStatus='已租'"
            Case "未租房屋" : filter = "RentalStatus='未租'"
            Case "预定房屋" : filter = "RentalStatus='预定'"
            Case "星标房屋" : filter = "FlagType<>''"
            Case "已欠费提醒" : filter = "IsArrears=1 and RentalStatus='已租'"
            Case "待进账提醒" : filter = "IsHouston=1"
            Case "未欠费提醒" : filter = "IsArrears=0 and RentalStatus='已租'"
            Case "合同逾期提醒" : filter = "RentalStatus='逾期'"
            Case "租金递增提醒"
                ' Example: if today is the 10th, rows whose DZdate is the 7th or earlier match.
                ' The date is placed in the filter as text between # marks.
                filter = "DZdate<=#" & DateTime.Today.AddDays(-3) & "#"
        End Select
        Tables(e.Form.Name & "_Table1").Filter = filter
        ' The filter must be set first, because outside table mode btn_生成图标 regenerates the icon
        ' view from the filtered table.
        If Vars("moshi") <> "表格模式" Then
            Dim btn As Foxtable.WinForm.Button = e.Form.Controls("btn_生成图标")
            btn.PerformClick()
        End If
        e.Form.Controls("biaoti").Text = Vars("rms") & " - " & e.Link.Text
    End Sub
#End Region

#Region "关闭  Click 事件一"
    Public Sub A4ErhD0BFAe0G6MUV(ByVal e As Foxtable.ControlEventArgs)
        '将在房屋新建窗体的 关闭 按钮上的鼠标单击事件中编写代码
        e.Form.Close()
    End Sub
#End Region

#Region "出租方式  SelectedValueChanged 事件一"
    Public Sub AJMgXmUpYrGBUv94f(ByVal e As Foxtable.ControlEventArgs)
        '将在 出租方式 下拉列表上的选择项改变后事件中编写代码
        If e.Sender.SelectedValue = "管理..." Then
            e.Sender.Text = Vars("OldValue")
            Vars("zdName") = "与租户关系"
            Forms("字典管理").Open(Integer.MaxValue, Integer.MaxValue)
        End If
    End Sub
#End Region

#Region "出租方式  DropDownOpening 事件一"
    Public Sub A4rVrbbgyqr2vaTLO(ByVal e As Foxtable.ControlEventArgs)
        '将在 出租方式 下拉列表上的下拉打开事件中编写代码
        e.Sender.ComboList = Functions.Execute("Config", "与租户关系", "", 2) & "|管理..." '设置下拉列表项
        ' OldValue is shared by every dropdown, so it is set each time, an empty box too.
        Vars("OldValue") = e.Sender.Value '记录列表项改变
    End Sub
#End Region

#Region "主界面删除按钮  Click 事件一"
    Public Sub AGok5fhlg71oN5fDb(ByVal e As Foxtable.ControlEventArgs)
        '将在房屋新建窗体的 Delete 按钮上的鼠标单击事件中编写代码
        Dim ret As DialogResult = MessageBox.Show("您确定删除该数据吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If ret = DialogResult.Yes Then
            Dim tree As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")
            ' Deletion is refused while the node has children, so floors must be removed before
            ' their building.
            If tree.SelectedNode.Nodes.Count > 0 Then
                MessageBox.Show("请先删除下级目录")
                Return
            End If
            ' For a floor, its rooms are flagged IsUseing False. Rows are only flagged, never
            ' removed from either table.
            If tree.SelectedNode.Level = 2 Then '楼层
                DataTables("tb_RoomInfo").ReplaceFor("IsUseing", False, "GroupID='" & tree.SelectedNode.Name & "'")
            End If
            DataTables("tb_HousGroup").ReplaceFor("IsUseing", False, "ID='" & tree.SelectedNode.Name & "'")
            ' The node is removed from the tree before the tables are saved. Both tables are saved
            ' even when only one changed.
            tree.SelectedNode.Delete()   '删除本身
            DataTables("tb_HousGroup").Save()   '执行保存
            DataTables("tb_RoomInfo").Save()
        End If
    End Sub
#End Region

#Region "选择房屋  Click 事件一"
    Public Sub AtmU6emuJ5gfgWNyI(ByVal e As Foxtable.ControlEventArgs)
        '将在 选择房屋 按钮上的鼠标单击事件中编写代码
        Dim dt As Table = Tables(e.Form.Name & "_Table1")
        If dt.Current IsNot Nothing Then
            ' Moves the current row to the next position, one place further down the table.
            dt.Current.Move(dt.Position + 1)
        End If
        dt = Nothing
    End Sub
#End Region

#Region "抄表  Click 事件一"
    Public Sub Ac7GMSsp7bPSJ9Pd0(ByVal e As Foxtable.ControlEventArgs)
        '将在 抄表 按钮上的鼠标单击事件中编写代码
        Vars("dy") = True
        Dim btn As Foxtable.WinForm.Button = e.Form.Controls("记账")
        btn.PerformClick()
    End Sub
#End Region

#Region "关闭  Click 事件一"
    Public Sub A64hcHrtdJ5RjWIJ4(ByVal e As Foxtable.ControlEventArgs)
        '将在 抄表 窗体的 关闭 按钮上的鼠标单击事件中编写代码
        e.Form.Close()
    End Sub
#End Region

#Region "收入管理  Load 事件一"
    Public Sub AAD3YT196nhxzqL3b(ByVal e As Foxtable.FormEventArgs)
        '将在 收入管理 窗体的 Load 事件中编写代码
        Dim startdate As Foxtable.WinForm.DateTimePicker = e.Form.Controls("开始日期")
        Dim enddate As Foxtable.WinForm.DateTimePicker = e.Form.Controls("结束日期")
        ' The default range is the last 30 days, ending today.
        startdate.Value = Date.Today.AddDays(-30)
        enddate.Value = Date.Today
        Dim tree As Foxtable.WinForm.TreeView
        tree = e.Form.Controls("TreeView1")
        Functions.Execute("BuildTree", tree, True)
        ' 刷新 is clicked only after the dates and the tree are filled, so the refresh sees them.
        e.Form.Controls("刷新").PerformClick()
        e.Form.BaseForm.WindowState = FormWindowState.Maximized
    End Sub
#End Region

#Region " Split.PanelCollapsedChanged "
    Public Sub AgYVC9JrHCRLp08cj(ByVal e As Foxtable.ControlEventArgs)
        '将在 切换模式 按钮上的鼠标单击事件中编写代码
        '将在 切换模式 下拉列表上的选择项改变后事件中编写代码
        If Vars("允许刷新") = True Then
            Functions.Execute("Config", e.Sender.Name, e.Sender.Value, 0)
            Dim sp As Foxtable.WinForm.SplitContainer = Forms("出租管理").Controls("Split_综合2")
            ' Table mode shows Panel2. Any other value regenerates the icons first and then shows
            ' Panel1.
            If e.Sender.Value = "表格模式" Then
                sp.Panel2.Collapsed = False
                sp.Panel1.Collapsed = True
            Else
                Dim btn As Foxtable.WinForm.Button = Forms("出租管理").Controls("btn_生成图标")
                btn.PerformClick()
                sp.Panel2.Collapsed = True
                sp.Panel1.Collapsed = False
            End If
        End If
    End Sub
#End Region

#Region "基础设置  Load 事件一"
    Public Sub Am7l2gFCoaPHQU0uz(ByVal e As Foxtable.FormEventArgs)
        '将在 基础设置 窗体的 Load 事件中编写代码
        If FoxTable.User.Type = UserTypeEnum.Developer Then
            ' Com_类型 is visible only when the logged-in user is a developer.
            e.Form.Controls("Com_类型").Visible = True
        Else
            e.Form.Controls("Com_类型").Visible = False
        End If
    End Sub
#End Region

#Region " ComboBox.SelectedValueChanged "
    Public Sub ACQ8CaGsdJzIo3jpQ(ByVal e As Foxtable.ControlEventArgs)
        '将在 收款方式 下拉列表上的选择项改变后事件中编写代码
        '将在 付款方式 下拉列表上的选择项改变后事件中编写代码
        If e.Sender.SelectedValue = "管理..." Then
            e.Sender.Text = Vars("OldValue")
            Vars("zdName") = e.Sender.Name
            Forms("字典管理").Open(Integer.MaxValue, Integer.MaxValue)
        End If
    End Sub
#End Region

#Region " ComboBox.DropDownOpening "
    Public Sub A83SKKSB15Iz4GJA7(ByVal e As Foxtable.ControlEventArgs)
        '将在 收款方式 下拉列表上的下拉打开事件中编写代码
        Vars("OldValue") = e.Sender.Value '记录列表项改变
        '将在 付款方式 下拉列表上的下拉打开事件中编写代码
        e.Sender.ComboList = Functions.Execute("Config", e.Sender.Name, "", 2) & "|管理..." '设置下拉列表项
    End Sub
#End Region

#Region "首页  Load 事件一"
    Public Sub AhjUOv08vZQ6navZ2(ByVal e As Foxtable.FormEventArgs)
        '将在 首页 窗体的 Load 事件中编写代码
        Functions.Execute("OpenHelpFile", "gongao.html", False)
        Functions.Execute("OpenHelpFile", "dayi.html", False)

        Functions.Execute("web", e.Form.Controls("WebBrowser2"), ProjectPath & "help/gongao.html")
        Functions.Execute("web", e.Form.Controls("WebBrowser3"), ProjectPath & "help/dayi.html")

        Dim dtOld As Table
        Dim dtBuilder As Foxtable.DataTableBuilder
        dtOld = Tables(e.Form.Name & "_Table1")
        ' An in-memory three-column string table replaces the grid's data source, and ten blank
        ' rows are added to fill it.
        dtBuilder = New Foxtable.DataTableBuilder("表格")

        With dtBuilder
            .AddDef("标记", GetType(String))
            .AddDef("日期", GetType(String))
            .AddDef("标题", GetType(String))
        End With
        With dtOld
            .DataSource = dtBuilder.BuildDataSource
            '设置列可见性
            .SetColVisibleWidth("日期|100|标题|120")
            .AddNew(10)
            .Grid.Styles("Normal").BackColor = Color.FromArgb(255, 255, 255)
            .Grid.Styles("Normal").ForeColor = Color.FromArgb(0, 0, 0)
            .Grid.Styles("EmptyArea").BackColor = Color.FromArgb(255, 255, 255)
            .Grid.Styles("Alternate").BackColor = Color.FromArgb(250, 250, 250)
            .Grid.Styles("Fixed").BackColor = Color.FromArgb(70, 128, 216)
            .Grid.Styles("Fixed").ForeColor = Color.FromArgb(250, 250, 250)
            .SetHeaderCellBackColor("日期", Color.FromArgb(70, 128, 216), 0)
            .SetHeaderCellBackColor("标题", Color.FromArgb(70, 128, 216), 0)
            .Grid.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
            .Grid.Styles.Normal.Border.Style = BorderStyleEnum.None
            .Grid.Styles.EmptyArea.Border.Style = BorderStyleEnum.None
            ' The header row height is set to 0, and each row is 28 high.
            .SetHeaderRowHeight(New Integer() {0})
            .ExtendLastCol = True
            .DefaultRowHeight = 28
        End With
        ' tjTime is set to 本月 before the clicks, so the first statistics load covers the current
        ' month.
        Vars("tjTime") = "本月"
        e.Form.Controls("tj_sx").PerformClick()
        e.Form.Controls("sxtj").PerformClick()
    End Sub
#End Region

#Region "专业租赁服务  Resize 事件一"
    Public Sub AToUZG1zbIVPW5q1U(ByVal e As Foxtable.FormEventArgs)
        '将在 专业租赁服务 窗体的 Resize 事件中编写代码
        Dim sp As Foxtable.WinForm.SplitContainer
        sp = e.Form.Controls("SplitContainer1")
        ' Panel2 is shown only when the main window is maximized.
        If FoxTable.BaseMainForm.WindowState = FormWindowState.Maximized Then
            sp.Panel2.Collapsed = False
        Else
            sp.Panel2.Collapsed = True
        End If
        Dim pan As Foxtable.WinForm.Panel = e.Form.Controls("方块")
        '方块区域调整超过6个
        Dim 左边距, 间距, 宽度 As Double
        左边距 = 10
        间距 = 8
        宽度 = Math.Ceiling((pan.Width - 左边距 * 2) / 6) + 1
        ' Controls fk0 through fk5 must all exist on the form.
        For i = 0 To 5
            e.Form.Controls("fk" & i).Width = 宽度 - 间距
            e.Form.Controls("fk" & i).Left = 左边距 + 宽度 * i
        Next
    End Sub
#End Region

#Region " RadioButton.CheckedChanged "
    Public Sub AinLqGrRE1UeGHY3n(ByVal e As Foxtable.ControlEventArgs)
        '将在 年 单选按钮上的选中状态改变时事件中编写代码
        '将在 月 单选按钮上的选中状态改变时事件中编写代码
        If e.Sender.Checked = True Then
            ' Names containing Rd are time-range buttons: their text becomes tjTime, and lx
            ' selects which statistics button to click. Any other radio button refreshes the
            ' rental-status statistics.
            If e.Sender.name.contains("Rd") Then
                Vars("tjTime") = e.Sender.Text
                If Vars("lx") = "收费统计" Then
                    Dim btn As Foxtable.WinForm.Button = e.Form.Controls("tj_sx")
                    btn.PerformClick()
                Else
                    Dim btn1 As Foxtable.WinForm.Button = e.Form.Controls("tj_sx1")
                    btn1.PerformClick()
                End If
            Else
                Dim btn2 As Foxtable.WinForm.Button = e.Form.Controls("tj_租赁情况统计")
                btn2.PerformClick()
            End If
        End If
    End Sub
#End Region

#Region "Label  Click 事件一"
    Public Sub A9xifn31gFCMi1WMZ(ByVal e As Foxtable.ControlEventArgs)
        '将在 Label6 上的鼠标单击事件中编写代码
        Dim p As New Foxtable.Process
        p.File = "tencent://message/?uin= 123456789"
        p.Start()
    End Sub
#End Region

#Region "添加目录  MouseEnter 事件一"
    ''' <summary>
    ''' The tip is hidden again by the matching MouseLeave handler.
    ''' </summary>
    Public Sub A8bGSxxyrQ9vPXz8L(ByVal e As Foxtable.ControlEventArgs)
        '将在 添加目录 按钮上的鼠标进入事件中编写代码
        e.Sender.ShowToolTip("单元名称可以根据实际情况修改!")
    End Sub
#End Region

#Region "添加目录  MouseLeave 事件一"
    Public Sub APa3CXkVp61VRssvY(ByVal e As Foxtable.ControlEventArgs)
        '将在 添加目录 按钮上的鼠标离开事件中编写代码
        e.Sender.HideToolTip()
    End Sub
#End Region

#Region "保存  Click 事件一"
    Public Sub A9e0PB0wVUx5rGDMD(ByVal e As Foxtable.ControlEventArgs)
        '将在 保存 按钮上的鼠标单击事件中编写代码
        MessageBox.Show("保存成功!")
    End Sub
#End Region

End Module
