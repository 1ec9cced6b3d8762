' Event handlers for several Foxtable forms. They cover a date-range label, saving a group tree,
' config-driven combo lists with a "管理..." entry, the fee-standard table setup, search-box
' placeholder text and generating floor rows. Handlers share state through Vars: ANYgK8NeY8nwI8hsu
' must store Vars("OldValue") before AYAaNeI1KkqKkNcUL can restore it when "管理..." is picked.
' Settings are read from and written to config through Functions.Execute("Config", ...), with 2 as
' the last argument when reading and 0 when writing. Option Compare Text makes the string
' comparisons below case-insensitive.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    ''' <summary>
    ''' 下拉列表改变事件
    ''' 通用于收据模版选择的事件
    ''' </summary>
    Sub Ab1FzA0ya50JgHNE4(ByVal e As Foxtable.ControlEventArgs)
        '打印收据:联动收据备注
        If e.Sender.SelectedIndex = 2 Then
            ' The three fields are loaded from config only when the third entry (index 2) is
            ' selected; other selections leave their current values in place.
            e.Form.Controls("收款人").Value = Functions.Execute("Config", "收款人", "收款人", 2)
            e.Form.Controls("收款单位").Value = Functions.Execute("Config", "收款单位", "收款单位", 2)
            e.Form.Controls("收据备注").Value = Functions.Execute("Config", "收据备注", "收据备注内容", 2)
        End If
    End Sub

    ''' <summary>
    ''' 上一个月查看
    ''' </summary>
    ''' <param name="e">事件参数，可通过此参数得到当前窗体等信息</param>    
    Sub AU2VREFpvjc12wqLc(ByVal e As Foxtable.ControlEventArgs)
        Dim cal1, cal2 As Foxtable.WinForm.Calendar
        cal1 = e.Form.Controls("Calendar1")
        cal2 = e.Form.Controls("Calendar2")
        ' Calendar2 is the anchor, and the start is set a fixed 30 days before it rather than one
        ' calendar month, which keeps the "(30天内)" label accurate.
        Dim day1 As Date = cal2.Value()
        cal1.Value = day1.AddDays(-30)
        e.Form.DropDownBox.Value = "日期范围: " & Format(cal1.Value(), "yyyy 年 MM 月 dd 日") & " 至 " & Format(cal2.Value(), "yyyy 年 MM 月 dd 日") & " (30天内)"
    End Sub

    ''' <summary>
    ''' 保存节点关系
    ''' </summary>
    ''' <param name="e">事件参数，可通过此参数得到当前窗体等信息</param>    
    Sub ArG7PkV21h8zM32hm(ByVal e As Foxtable.ControlEventArgs)

        '保存数据
        Dim mTreeView As Foxtable.WinForm.TreeView
        ' Each node's Name holds the tb_HousGroup row ID, and every ReplaceFor targets that single
        ' row with an ID='...' filter.
        mTreeView = e.Form.Controls("TreeView1")
        Dim rootNode, node2, node3 As Foxtable.WinForm.TreeNode
        ' Only three levels are walked, so nodes below the third level are not written. Root nodes
        ' get a name and sort but no ParentID change.
        For Each rootNode In mTreeView.Nodes
            DataTables("tb_HousGroup").ReplaceFor("GroupName", rootNode.Text, "ID='" & rootNode.Name & "'")
            ' GroupSort takes the node's position among its siblings, so dragging a node to second
            ' place stores 1.
            DataTables("tb_HousGroup").ReplaceFor("GroupSort", rootNode.Index, "ID='" & rootNode.Name & "'")
            For Each node2 In rootNode.Nodes
                DataTables("tb_HousGroup").ReplaceFor("ParentID", rootNode.Name, "ID='" & node2.Name & "'")
                DataTables("tb_HousGroup").ReplaceFor("GroupName", node2.Text, "ID='" & node2.Name & "'")
                DataTables("tb_HousGroup").ReplaceFor("GroupSort", node2.Index, "ID='" & node2.Name & "'")
                For Each node3 In node2.Nodes
                    DataTables("tb_HousGroup").ReplaceFor("ParentID", node2.Name, "ID='" & node3.Name & "'")
                    DataTables("tb_HousGroup").ReplaceFor("GroupName", node3.Text, "ID='" & node3.Name & "'")
                    DataTables("tb_HousGroup").ReplaceFor("GroupSort", node3.Index, "ID='" & node3.Name & "'")
                Next
            Next
        Next
        ' Saving once after all replacements commits the whole tree together; the message is shown
        ' after the save call returns.
        DataTables("tb_HousGroup").Save()

        MessageBox.Show("保存成功!")
    End Sub

    ''' <summary>
    ''' 计算日期，给违约天数赋值。
    ''' </summary>
    ''' <param name="e">事件参数，可通过此参数得到当前窗体等信息</param>    
    Sub AhRuCNradcPvPDT0z(ByVal e As Foxtable.ControlEventArgs)
        Dim date11, date2 As DateTime
        Dim ts31 As TimeSpan
        Dim startPicker As Foxtable.WinForm.DateTimePicker
        startPicker = e.Form.Controls("开始日期")
        date11 = startPicker.Value()

        date2 = DateTime.Today
        ' Subtracting gives a TimeSpan, and Days keeps whole days only. A start 2.5 days before
        ' midnight today yields 2, and a future start date yields a negative count.
        ts31 = date2 - date11
        e.Form.Controls("违约天数_").Value() = ts31.Days
    End Sub

    ''' <summary>
    ''' 提示类显示，列表 注册提示。
    ''' </summary>
    ''' <param name="e">事件参数，可通过此参数得到当前窗体等信息</param>    
    Sub A17wwlVL29cAs0svY(ByVal e As Foxtable.ControlEventArgs)
        Forms("用户注册").Open(Int32.MaxValue, Int32.MaxValue)
    End Sub

    ''' <summary>
    ''' 户型 字典管理调出属性值
    ''' </summary>
    Sub AYAaNeI1KkqKkNcUL(ByVal e As Foxtable.ControlEventArgs)
        '字典管理中的属性
        If e.Sender.SelectedValue = "管理..." Then
            ' Putting the recorded value back stops "管理..." from staying as the chosen text, and
            ' the control name tells the dictionary form which list to manage.
            e.Sender.Text = Vars("OldValue")
            Vars("zdName") = e.Sender.Name
            Forms("字典管理").Open(Int32.MaxValue, Int32.MaxValue)
        End If
    End Sub

    ''' <summary>
    ''' 变更户型-下拉框变更之前：
    ''' 记录当前值；修改下拉框，增加一行--管理...
    ''' </summary>
    Sub ANYgK8NeY8nwI8hsu(ByVal e As Foxtable.ControlEventArgs)
        Vars("OldValue") = e.Sender.Value
        ' The list is rebuilt on every call from config keyed by the control's name, with "管理..."
        ' appended, so "A|B" becomes "A|B|管理...". OldValue is captured first so the other handler
        ' can restore it.
        e.Sender.ComboList = (Functions.Execute("Config", e.Sender.Name, "", 2)) & "|管理..."
    End Sub

    ''' <summary>
    ''' 写入配置并刷新出租管理
    ''' </summary>
    Sub Am3PbxFgH5d5z7uJ6(ByVal e As Foxtable.ControlEventArgs)
        '写Config表
        Functions.Execute("Config", e.Sender.Name, e.Sender.Checked, 0)
        '调用刷新
        Forms("出租管理").Controls("zd_btn_初始化").PerformClick()
        ' The initialise button is clicked before the refresh button, so the refresh runs on the
        ' re-initialised state.
        Forms("出租管理").Controls("ht_btn_刷新").PerformClick()
    End Sub

    Sub AIG7jpDqjF5KFVVn2(ByVal e As Foxtable.ControlEventArgs)
        Dim mbtn As Foxtable.WinForm.Button
        mbtn = e.Form.Controls("刷新")
        ' The handler only triggers the form's 刷新 button, so the refresh logic lives in that
        ' button's handler.
        mbtn.PerformClick()
    End Sub

    ''' <summary>
    ''' 收费标准--生成流水表(缓冲表，种子表)，初始化。local
    ''' </summary>
    ''' <param name="e">事件参数，可通过此参数得到当前窗体等信息</param>    
    Sub A5ruYa8XwKpWCuOTP(ByVal e As Foxtable.ControlEventArgs)
        Dim mDataTable As Foxtable.DataTable = DataTables("tb_CostItem")
        Dim btn1 As Foxtable.WinForm.Button
        Dim tbFee, tbCostItem As Foxtable.Table
        Dim Rows As List(Of Foxtable.DataRow)
        Dim drowNode As Foxtable.DataRow

        'tables
        Dim gebuilder As New Foxtable.DataTableBuilder("gt")
        ' Defines the in-memory table "gt". The last argument of each AddDef is the caption shown
        ' in the grid.
        With gebuilder
            .AddDef("ID", GetType(String), "", "ID")
            .AddDef("roomID", GetType(String), "", "roomID")
            .AddDef("ItemID", GetType(String), "", "ItemID")
            .AddDef("CostSelect", GetType(Boolean), "", "启用")
            .AddDef("状态", GetType(String), "", "开启收费")
            .AddDef("build", GetType(String), "", "所在楼层")
            .AddDef("roomName", GetType(String), "", "房间名称")
            .AddDef("CostName", GetType(String), "", "费用名称")
            .AddDef("CostPrice", GetType(Double), "", "费用单价")
            .AddDef("CostType", GetType(String), "", "费用类型")
            .AddDef("CostUnit", GetType(String), "", "单位")
            .AddDef("CostCycle", GetType(String), "", "计费周期")
            .AddDef("Precision", GetType(String), "", "计算精度")
            .AddDef("FeeAging", GetType(String), "", "计费时效")
            .AddDef("CalCost", GetType(String), "", "计费对象")
            .AddDef("Multiple", GetType(Double), "", "倍数")
            .AddDef("CostSort", GetType(Int32), "", "排序")
            .AddDef("isChange", GetType(Boolean), "", "是否修改")
        End With
        Dim mTitle As String = e.Form.Name & "_Table_收费标准"
        ' The grid name comes from the form name, so the same handler works for any form that
        ' follows the naming.
        tbFee = Tables(mTitle)
        tbCostItem = Tables("tb_CostItem")

        With tbFee
            '数据源
            .DataSource = gebuilder.BuildDataSource
            '设置可见列及列宽
            .SetColVisibleWidth("build|100|状态|70|roomName|100|CostName|100|CostPrice|100|CostUnit|90|CostType|100|CostCycle|90|Precision|90|FeeAging|90|CalCost|90|Multiple|90|CostSort|90")
            ' Choices are copied from tb_CostItem's own columns so both grids offer the same
            ' values. Where AllowDirectType is False, entries are limited to those lists.
            .Cols("CostName").ComboList = tbCostItem.Cols("CostName").ComboList
            .Cols("CostType").AllowDirectType = False
            .Cols("CostType").ComboList = tbCostItem.Cols("CostType").ComboList
            .Cols("FeeAging").AllowDirectType = False
            .Cols("FeeAging").ComboList = tbCostItem.Cols("FeeAging").ComboList
            .Cols("CalCost").ComboList = tbCostItem.Cols("CalCost").ComboList
            .Cols("CostUnit").ComboList = tbCostItem.Cols("CostUnit").ComboList
            .Cols("CostCycle").DataMap = tbCostItem.Cols("CostCycle").DataMap
            .Cols("Precision").DataMap = tbCostItem.Cols("Precision").DataMap
            ' Called after the column setup, with the table name rather than the table object.
            Functions.Execute("DrowTable", e.Form.Name & "_Table_收费标准")
            .SetHeaderRowHeight(26, 0)
            .DefaultRowHeight = 36
            .ExtendLastCol = False
            .Grid.Styles("CurrentRow").BackColor = System.Drawing.Color.MintCream '设置选中行背景色
            .Grid.Styles("CurrentRow").ForeColor = System.Drawing.Color.Red '设置选中行文字颜色为红色
            '禁止拖动列宽
            .AllowResizeColumn = False
        End With

        '右侧的锁定项目tree_费用项目
        Dim tree_费用项目 As Foxtable.WinForm.TreeView
        tree_费用项目 = e.Form.Controls("tree_费用项目")
        Rows = New List(Of Foxtable.DataRow)()
        ' Only 常规 cost items are listed, ordered by CostSort. Each node's Name is the row ID and
        ' its Text the cost name.
        Rows = mDataTable.Select("BookType='常规'", "CostSort")
        tree_费用项目.Nodes.Clear()
        For Each drowNode In Rows
            tree_费用项目.Nodes.Add(drowNode("ID"), drowNode("CostName"))
        Next
        ' With no matching rows the tree stays empty and nothing is selected.
        If tree_费用项目.Nodes.Count > 0 Then
            tree_费用项目.SelectedNode = tree_费用项目.Nodes(0)
        End If

        Dim tree_楼房费用 As Foxtable.WinForm.TreeView
        tree_楼房费用 = e.Form.Controls("tree_楼房费用")
        '生成楼房费用树状节点
        Functions.Execute("BuildTree", tree_楼房费用)

        '调用 生成费用流水表
        btn1 = e.Form.Controls("生成费用列表")
        ' This runs last, so the fee list is generated only after the grid and both trees have
        ' been set up.
        btn1.PerformClick()

    End Sub

    Sub AoaicgVZGWFV2mNFf(ByVal e As Foxtable.ControlEventArgs)
        Dim btn1 As Foxtable.WinForm.Button
        btn1 = e.Form.Controls("查找")
        btn1.PerformClick()
    End Sub

    ''' <summary>
    ''' 搜索控件-获取焦点时，
    ''' 若输入框的值等于初始文本，则清空。
    ''' 光标下click时，全选所有文本。
    ''' </summary>
    ''' <param name="e">事件参数，可通过此参数得到当前窗体等信息</param>    
    Sub AgFq2Vsn71Vk4k12R(ByVal e As Foxtable.ControlEventArgs)
        ' The placeholder is cleared only when it is still showing; real input is selected
        ' instead, so typing replaces it.
        If e.Sender.Text = "输入房号,租客姓名或电话查找" Then
            e.Sender.Text = ""
        Else
            e.Sender.SelectAll()
        End If
    End Sub

    ''' <summary>
    ''' 搜索控件-失去焦点，
    ''' 若为空的情况，给输入框赋初始文本
    ''' </summary>
    ''' <param name="e">事件参数，可通过此参数得到当前窗体等信息</param>    
    Sub AjLhLIFImClCaWHN0(ByVal e As Foxtable.ControlEventArgs)
        If e.Sender.Text = "" Then
            ' Pairs with the focus handler: an empty box gets the placeholder back, which the
            ' focus handler then clears again.
            e.Sender.Text = "输入房号,租客姓名或电话查找"
        End If
    End Sub

    Sub AuTzFtDrFvBP7TBCk(ByVal e As Foxtable.ControlEventArgs)
        '保存
        Tables(e.Form.Name & "_Table1").DataTable.Save()
        ' Saves the whole DataTable behind the form's Table1 grid, not just the current row.
        MessageBox.Show("保存成功!")
    End Sub

    Sub A7EGfvxRhvYlfXAOQ(ByVal e As Foxtable.ControlEventArgs)
        ' The value is stored in Vars("bzs") before the control is emptied, so it remains
        ' available elsewhere after clearing.
        Vars("bzs") = e.Sender.Value

        e.Sender.Value = ""
    End Sub

    Sub ALQQDQn0MoccO0RW7(ByVal e As Foxtable.ControlEventArgs)
        '写Config表
        Functions.Execute("Config", e.Sender.Name, e.Sender.Value, 0)

    End Sub

    ''' <summary>
    ''' 生成楼层class： 楼层标准表生成一个表格，包括from和to之间的多行
    ''' </summary>
    Sub Aamz8fPRAdPF1Xo3N(ByVal e As Foxtable.ControlEventArgs)
        '小于0，
        If (e.Sender.Value < 0) Then
            ' The count is clamped to 0–30 before use, so 45 becomes 30 and -3 becomes 0.
            e.Sender.Value = 0
        ElseIf (e.Sender.Value > 30) Then
            e.Sender.Value = 30
        End If
        Dim mtable As Foxtable.Table
        Dim i0 As Integer
        mtable = Tables(e.Form.Name & "_Table1")
        '先删除再加入
        mtable.DataTable.DeleteFor("")
        ' One row per floor: 3 gives "第 1 层" to "第 3 层", each with unit "套". A value of 0 runs the
        ' loop 0 To -1 and adds no rows.
        For i0 = 0 To e.Sender.Value - 1
            Dim drow As Foxtable.Row
            drow = mtable.AddNew()
            drow.Item("楼层名称") = "第 " & i0 + 1 & " 层"
            drow.Item("单位") = "套"
        Next
    End Sub

End Module
