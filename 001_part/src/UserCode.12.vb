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
    '记账的房间：出租管理中的当前房间
    Private Function 记账房间() As Foxtable.DataRow
        Dim R As Foxtable.Row = Tables("出租管理_Table1").Current
        Return If(R Is Nothing, Nothing, R.DataRow)
    End Function

    '抄表表格与tb_MeterRead共有的列
    Private ReadOnly 读数列 As String() = {"ID", "本次读数", "上次读数", "用量", "抄表日期", "开始", "结束", "状态"}

    '刷新：房间的收费标准生成收费明细，临时项目保留；表头填标题、今天和经手人
    '开始日期为该费用最后账单的截止日期后一天(同TJ_qianfei)，没有账单时为合同开始日期
    Public Sub 记账管理刷新_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim H As Foxtable.Row = Tables(e.Form.Name & "_Table_账单").Rows(0)
        For Each Name As String In {"字号", "记账日期", "支付方式", "账单号", "经手人"}
            H(Name & "-") = Name
        Next
        If H.IsNull("记账日期") Then H("记账日期") = Date.Today
        If H.IsNull("经手人") Then H("经手人") = CStr(Functions.Execute("Config", "经手人", "", 2)).Split("|")(0)
        Dim T As Foxtable.Table = Tables(e.Form.Name & "_ChTable")
        T.DataTable.DeleteFor("ItemID<>costID") '临时项目的costID就是费用项目ID
        Dim Room As Foxtable.DataRow = 记账房间()
        If Room Is Nothing Then Exit Sub
        Dim Rent As Foxtable.DataRow = DataTables("tb_RentManage").Find("RoomID='" & Room("ID") & "' and RentStatus='在租'")
        Dim RentID As String = If(Rent Is Nothing, "", Rent("ID"))
        For Each Cost As Foxtable.DataRow In DataTables("tb_RoomCost").Select("RoomID='" & Room("ID") & "' and CostSelect=1", "CostSort")
            Dim Bill As Foxtable.DataRow = DataTables("tb_Bill").Find("[roomID] = '" & Room("ID") & "' and [CostName] = '" & Cost("CostName") & "' and rentID = '" & RentID & "' and State = '正常'", "Enddate DESC")
            Dim L As Foxtable.Row = T.AddNew()
            L("ItemID") = Cost("ItemID")
            L("costID") = Cost("ID")
            L("CostName") = Cost("CostName")
            L("CostType") = Cost("CostType")
            L("CostUnit") = Cost("CostUnit")
            L("Precision") = Cost("Precision")
            L("Price") = Cost("CostPrice")
            L("shuliang") = If(Cost("CostType") = "面积计费", Room("RoomArea"), If(Cost("CostType") = "用量计费", 0, 1))
            L("xiaoji") = Round2(L("Price") * L("shuliang"), Cost("Precision"))
            L("StartDate") = If(Bill IsNot Nothing, CDate(Bill("Enddate")).AddDays(1), If(Rent IsNot Nothing, Rent("StartDate"), Date.Today))
            L("EndDate") = CDate(L("StartDate")).AddMonths(Cost("CostCycle")).AddDays(-1)
        Next
    End Sub

    '记账：选中的收费行写入tb_Bill，同一个账单号；dy为真时打印收据
    Public Sub 记账_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim H As Foxtable.Row = Tables(e.Form.Name & "_Table_账单").Rows(0)
        Dim Room As Foxtable.DataRow = 记账房间()
        If Room Is Nothing Then Exit Sub
        Dim Rent As Foxtable.DataRow = DataTables("tb_RentManage").Find("RoomID='" & Room("ID") & "' and RentStatus='在租'")
        Dim Floor As Foxtable.DataRow = DataTables("tb_HousGroup").Find("ID='" & Room("GroupID") & "'")
        Vars("Serial") = Functions.Execute("GenerateID", "收费记录ID")
        For Each L As Foxtable.DataRow In DataTables(e.Form.Name & "_ChTable").Select("select=True")
            Dim B As Foxtable.DataRow = DataTables("tb_Bill").AddNew()
            B("Serial") = Vars("Serial")
            For Each Name As String In {"CostName", "CostType", "Price", "CostUnit"}
                B(Name) = L(Name)
            Next
            B("Subtotal") = L("xiaoji")
            B("Enddate") = L("EndDate")
            B("roomID") = Room("ID")
            B("rentID") = If(Rent Is Nothing, "", Rent("ID"))
            B("louID") = If(Floor Is Nothing, "", Floor("ParentID"))
            B("BookType") = H("字号")
            B("AddDate") = H("记账日期")
            B("Payment") = H("支付方式")
            B("Manager") = H("经手人")
            B("State") = "正常"
            B("IsHouston") = False
            B("IsOK") = False
        Next
        DataTables("tb_Bill").Save()
        If Vars("dy") = True Then
            Vars("dy") = False
            e.Form.Controls("打印操作").PerformClick()
        End If
    End Sub

    '抄表刷新：房间当前计量项目的读数，另加一行新读数，上次读数为最后的本次读数
    Public Sub 抄表刷新_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim T As Foxtable.Table = Tables(e.Form.Name & "_Table_抄表")
        Dim Line As Foxtable.Row = Tables("记账管理_ChTable").Current
        Dim Room As Foxtable.DataRow = 记账房间()
        T.DataTable.DataRows.Clear()
        If Line Is Nothing OrElse Room Is Nothing Then Exit Sub
        Dim Last As Double = 0
        For Each M As Foxtable.DataRow In DataTables("tb_MeterRead").Select("RoomID='" & Room("ID") & "' and ItemID='" & Line("ItemID") & "'", "抄表日期")
            Dim R As Foxtable.Row = T.AddNew()
            For Each Name As String In 读数列
                R(Name) = M(Name)
            Next
            Last = M("本次读数")
        Next
        Dim N As Foxtable.Row = T.AddNew()
        N("ID") = Functions.Execute("GenerateID", "抄表记录ID")
        N("上次读数") = Last
        N("抄表日期") = Date.Today
        N("状态") = "未记账"
    End Sub

    '抄表表格：保存把读数写入tb_MeterRead；记账先把用量和金额写入当前收费行，读数标为已记账
    Public Sub Table_抄表_Click(ByVal e As Foxtable.CellClickEventArgs)
        If (e.Col.Name <> "记账" AndAlso e.Col.Name <> "保存") OrElse e.Row("状态") <> "未记账" Then Exit Sub
        Dim Line As Foxtable.Row = Tables("记账管理_ChTable").Current
        If e.Col.Name = "记账" Then
            Line("shuliang") = e.Row("用量")
            Line("xiaoji") = Round2(e.Row("用量") * Line("Price"), Line("Precision"))
            Line("select") = True
            e.Row("状态") = "已记账"
        End If
        Dim M As Foxtable.DataRow = DataTables("tb_MeterRead").Find("ID='" & e.Row("ID") & "'")
        If M Is Nothing Then M = DataTables("tb_MeterRead").AddNew()
        For Each Name As String In 读数列
            M(Name) = e.Row(Name)
        Next
        M("RoomID") = 记账房间()("ID")
        M("ItemID") = Line("ItemID")
        M.Save()
    End Sub

    '账单详情刷新：重新读取账单，入账、结账和状态框取自账单；窗体加载时也执行
    Public Sub 账单详情刷新_Click(ByVal e As Foxtable.ControlEventArgs)
        DataTables(e.Form.Name & "_Table1").Load()
        DataTables(e.Form.Name & "_ChTable").Load()
        Dim Bill As Foxtable.DataRow = DataTables("tb_Bill").Find("Serial='" & Vars("Serial") & "'")
        e.Form.Controls("入账").Checked = Bill("IsHouston")
        e.Form.Controls("结账").Checked = Bill("IsOK")
        e.Form.Controls("作废-").Checked = Bill("State") = "作废"
        e.Form.Controls("坏账").Checked = Bill("State") = "坏账"
        e.Form.Controls("正常").Checked = Bill("State") = "正常"
    End Sub

    '管理账单模式：重新读取账单列表，按金额列(stol)汇总
    Public Sub btn_管理账单模式_Click(ByVal e As Foxtable.ControlEventArgs)
        Vars("stol") = "Subtotal"
        DataTables("账单管理_Table_已收账单").Load()
        e.Form.Controls("汇总模式").PerformClick()
    End Sub
    '#End Region 记账管理

    '#Region 出租管理、入住登记、租客信息
    '#End Region 出租管理

    '#Region 报表
    '#End Region 报表

    '#Region 楼房与房间
    '#End Region 楼房与房间
End Module
