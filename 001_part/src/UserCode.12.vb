Option Compare Text
Imports Foxtable

Partial Public Module UserCode
    '生成费用列表：tree_费用项目中选中的费用项目，每个房间一行
    '已保存的收费标准取自tb_RoomCost，未保存的取费用项目的值，未启用
    Public Sub 生成费用列表_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim Tree As Foxtable.WinForm.TreeView = e.Form.Controls("tree_费用项目")
        Dim T As Foxtable.Table = Tables(e.Form.Name & "_Table_收费标准")
        T.DataTable.DataRows.Clear()
        If Tree.SelectedNode Is Nothing Then Exit Sub
        Dim Item As Foxtable.DataRow = DataTables("tb_CostItem").Find("ID='" & Tree.SelectedNode.Name & "'")
        For Each Room As Foxtable.DataRow In DataTables("tb_RoomInfo").Select("IsUseing=1", "RoomName")
            Dim Cost As Foxtable.DataRow = DataTables("tb_RoomCost").Find("ItemID='" & Item("ID") & "' and RoomID='" & Room("ID") & "'")
            Dim Floor As Foxtable.DataRow = DataTables("tb_HousGroup").Find("ID='" & Room("GroupID") & "'")
            Dim R As Foxtable.Row = T.AddNew()
            R("ID") = If(Cost Is Nothing, Functions.Execute("GenerateID", "房间费用ID"), Cost("ID"))
            R("roomID") = Room("ID")
            R("ItemID") = Item("ID")
            R("CostSelect") = Cost IsNot Nothing AndAlso Cost("CostSelect") = True
            R("build") = If(Floor Is Nothing, "", Floor("GroupName"))
            R("roomName") = Room("RoomName")
            For Each Name As String In {"CostName", "CostPrice", "CostType", "CostUnit", "CostCycle", "Precision", "FeeAging", "CalCost", "Multiple", "CostSort"}
                R(Name) = If(Cost, Item)(Name)
            Next
            R("isChange") = False
        Next
        T.Position = 0
    End Sub

    '#Region 记账管理、抄表、账单详情、账单管理
    '#End Region 记账管理

    '#Region 出租管理、入住登记、租客信息
    '#End Region 出租管理

    '#Region 报表
    '#End Region 报表

    '#Region 楼房与房间
    '基础设置加载：楼房页的TreeView2按tb_HousGroup生成
    Public Sub BasicSettings_AfterLoad(ByVal e As Foxtable.FormEventArgs)
        Functions.Execute("BuildTree", e.Form.Controls("TreeView2"))
    End Sub

    '新建楼层：加在TreeView2选中的楼房下
    Public Sub 新建楼层_Click(ByVal e As Foxtable.ControlEventArgs)
        If Functions.Execute("Yanshi") Then Exit Sub
        Dim tree As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView2")
        If tree.SelectedNode Is Nothing OrElse tree.SelectedNode.Level <> 1 Then
            MessageBox.Show("请选择要添加楼层的楼房")
            Return
        End If
        Vars("JLCs") = "新建楼层"
        Vars("build") = tree.SelectedNode.Name
        Forms("分散式楼房").Open()
    End Sub

    '修改TreeView2选中的楼房或楼层
    Public Sub 修改_Click(ByVal e As Foxtable.ControlEventArgs)
        If Functions.Execute("Yanshi") Then Exit Sub
        Dim tree As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView2")
        If tree.SelectedNode Is Nothing Then
            MessageBox.Show("请选择要修改的楼房或楼层")
            Return
        End If
        Vars("JLCs") = IIf(tree.SelectedNode.Level = 2, "修改楼层", "修改楼房")
        Vars("build") = tree.SelectedNode.Name
        Forms("分散式楼房").Open()
    End Sub

    '新建房屋：打开房间信息，楼层在其中选择
    Public Sub 新建房屋_Click(ByVal e As Foxtable.ControlEventArgs)
        Vars("fjgl") = "新建房屋"
        Forms("房间信息").Open()
    End Sub
    '#End Region 楼房与房间
End Module
