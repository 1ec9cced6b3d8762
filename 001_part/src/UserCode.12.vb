Option Compare Text
Imports Foxtable

Partial Public Module UserCode
    '生成费用列表：tree_费用项目中选中的费用项目，每个房间一行
    '已保存的收费标准取自tb_RoomCost，未保存的取费用项目的值，未启用
    Public Sub 生成费用列表_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim Tree As Foxtable.WinForm.TreeView = e.Form.Controls("tree_费用项目")
        Dim T As Foxtable.Table = Tables(e.Form.Name & "_Table_收费标准")
        ' The rows are cleared before the selection check, so with no selected node the grid is
        ' left empty rather than still showing the previous item's rooms.
        T.DataTable.DataRows.Clear()
        If Tree.SelectedNode Is Nothing Then Exit Sub
        ' The selected node's Name is used as the tb_CostItem ID, so the tree's node names must
        ' carry item IDs.
        Dim Item As Foxtable.DataRow = DataTables("tb_CostItem").Find("ID='" & Tree.SelectedNode.Name & "'")
        ' Only rooms with IsUseing=1 are listed, one generated row per room, in RoomName order.
        For Each Room As Foxtable.DataRow In DataTables("tb_RoomInfo").Select("IsUseing=1", "RoomName")
            ' A saved tb_RoomCost row for this item and room decides where every price field comes
            ' from; when it is missing, the values fall back to the cost item itself.
            Dim Cost As Foxtable.DataRow = DataTables("tb_RoomCost").Find("ItemID='" & Item("ID") & "' and RoomID='" & Room("ID") & "'")
            Dim Floor As Foxtable.DataRow = DataTables("tb_HousGroup").Find("ID='" & Room("GroupID") & "'")
            Dim R As Foxtable.Row = T.AddNew()
            ' Reusing the saved row's ID keeps the grid row tied to its tb_RoomCost record;
            ' GenerateID supplies a fresh ID only for rooms that have no saved standard yet.
            R("ID") = If(Cost Is Nothing, Functions.Execute("GenerateID", "房间费用ID"), Cost("ID"))
            R("roomID") = Room("ID")
            R("ItemID") = Item("ID")
            ' CostSelect is True only when a saved row exists and is itself selected, so rooms
            ' with no saved standard start unselected.
            R("CostSelect") = Cost IsNot Nothing AndAlso Cost("CostSelect") = True
            R("build") = If(Floor Is Nothing, "", Floor("GroupName"))
            R("roomName") = Room("RoomName")
            For Each Name As String In {"CostName", "CostPrice", "CostType", "CostUnit", "CostCycle", "Precision", "FeeAging", "CalCost", "Multiple", "CostSort"}
                ' If(Cost, Item) takes Cost when it is not Nothing, otherwise Item; for example, a
                ' room without a saved row gets CostPrice from tb_CostItem. Every name in the list
                ' must exist in tb_RoomCost, tb_CostItem and this grid.
                R(Name) = If(Cost, Item)(Name)
            Next
            ' Every generated row starts with isChange False, so any edit made after generation
            ' can be told apart from the loaded values.
            R("isChange") = False
        Next
        ' Moves the grid to its first row.
        T.Position = 0
    End Sub

    '#Region 记账管理、抄表、账单详情、账单管理
    '记账的房间：出租管理中的当前房间
    Private Function 记账房间() As Foxtable.DataRow
        ' The billing room is whatever row is current in 出租管理_Table1 on the rental form; with no
        ' current row the result is Nothing, and most callers exit on that.
        Dim R As Foxtable.Row = Tables("出租管理_Table1").Current
        Return If(R Is Nothing, Nothing, R.DataRow)
    End Function

    '抄表表格与tb_MeterRead共有的列
    Private ReadOnly 读数列 As String() = {"ID", "本次读数", "上次读数", "用量", "抄表日期", "开始", "结束", "状态"}

    '费用的下期开始日期：该费用最后账单的截止日期后一天(同TJ_qianfei)，没有账单时为合同开始日期
    Private Function 下期开始(ByVal Room As Foxtable.DataRow, ByVal Cost As Foxtable.DataRow) As Date
        ' Only the room's lease with RentStatus 在租 is considered; reserved or ended leases are
        ' ignored.
        Dim Rent As Foxtable.DataRow = DataTables("tb_RentManage").Find("RoomID='" & Room("ID") & "' and RentStatus='在租'")
        ' The latest normal bill for this room, cost name and current lease is found by sorting
        ' Enddate descending; with no lease the rentID test is against an empty string, so only
        ' bills stored without a lease match.
        Dim Bill As Foxtable.DataRow = DataTables("tb_Bill").Find("[roomID] = '" & Room("ID") & "' and [CostName] = '" & Cost("CostName") & "' and rentID = '" & If(Rent Is Nothing, "", Rent("ID")) & "' and State = '正常'", "Enddate DESC")
        ' Example: a last bill ending on the 31st gives the 1st of the next month; with no bill
        ' the lease's StartDate is used, and with neither the result is today.
        Return If(Bill IsNot Nothing, CDate(Bill("Enddate")).AddDays(1), If(Rent IsNot Nothing, Rent("StartDate"), Date.Today))
    End Function

    '刷新：房间的收费标准生成收费明细，开始日期为下期开始日期，用量为本期已记账读数的用量；临时项目保留；表头填标题、今天和经手人
    Public Sub 记账管理刷新_Click(ByVal e As Foxtable.ControlEventArgs)
        ' The header grid's first row holds the bill header; each "name-" column is filled with
        ' its own label text.
        Dim H As Foxtable.Row = Tables(e.Form.Name & "_Table_账单").Rows(0)
        For Each Name As String In {"字号", "记账日期", "支付方式", "账单号", "经手人"}
            H(Name & "-") = Name
        Next
        ' Date and handler are defaulted only when still empty, so values the user has already
        ' entered survive a refresh.
        If H.IsNull("记账日期") Then H("记账日期") = Date.Today
        ' The 经手人 setting is split on "|" and only its first entry becomes the default handler.
        If H.IsNull("经手人") Then H("经手人") = CStr(Functions.Execute("Config", "经手人", "", 2)).Split("|")(0)
        Dim T As Foxtable.Table = Tables(e.Form.Name & "_ChTable")
        ' Rows built from room standards carry a tb_RoomCost ID in costID, which differs from
        ' ItemID, so they are removed and rebuilt below; temporary lines survive and no standard
        ' line is duplicated.
        T.DataTable.DeleteFor("ItemID<>costID") '临时项目的costID就是费用项目ID
        Dim Room As Foxtable.DataRow = 记账房间()
        If Room Is Nothing Then Exit Sub
        ' One charge line per selected standard of the room, in CostSort order.
        For Each Cost As Foxtable.DataRow In DataTables("tb_RoomCost").Select("RoomID='" & Room("ID") & "' and CostSelect=1", "CostSort")
            Dim L As Foxtable.Row = T.AddNew()
            L("ItemID") = Cost("ItemID")
            L("costID") = Cost("ID")
            L("CostName") = Cost("CostName")
            L("CostType") = Cost("CostType")
            L("CostUnit") = Cost("CostUnit")
            L("Precision") = Cost("Precision")
            L("Price") = Cost("CostPrice")
            L("StartDate") = 下期开始(Room, Cost)
            Dim 用量 As Object = DataTables("tb_MeterRead").Compute("Sum(用量)", "RoomID='" & Room("ID") & "' and ItemID='" & Cost("ItemID") & "' and 状态='已记账' and 开始=#" & Format(L("StartDate"), "yyyy-MM-dd") & "#")
            ' Quantity is the room area for 面积计费, the booked usage for 用量计费, and 1 for any other
            ' type; for example, area 40 at price 2.5 gives a subtotal of 100 before rounding.
            L("shuliang") = If(Cost("CostType") = "面积计费", Room("RoomArea"), If(Cost("CostType") = "用量计费", If(用量, 0), 1))
            ' The subtotal is rounded by Round2 to the standard's Precision.
            L("xiaoji") = Round2(L("Price") * L("shuliang"), Cost("Precision"))
            ' The period covers CostCycle months ending the day before; a start on the 1st with
            ' CostCycle 3 ends on the last day of the third month.
            L("EndDate") = CDate(L("StartDate")).AddMonths(Cost("CostCycle")).AddDays(-1)
        Next
    End Sub

    '记账：选中的收费行写入tb_Bill，同一个账单号；dy为真时打印收据，没有选中的行时不记账也不打印
    Public Sub 记账_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim H As Foxtable.Row = Tables(e.Form.Name & "_Table_账单").Rows(0)
        Dim Room As Foxtable.DataRow = 记账房间()
        Dim Lines As List(Of Foxtable.DataRow) = DataTables(e.Form.Name & "_ChTable").Select("select=True")
        ' The print flag is read and then reset before the exit test, so a pending print request
        ' is cleared even when nothing gets booked.
        Dim dy As Boolean = Vars("dy") = True
        Vars("dy") = False
        ' Without a current room or at least one ticked line (select=True), nothing is written and
        ' nothing is printed.
        If Room Is Nothing OrElse Lines.Count = 0 Then Exit Sub
        ' Lease and group are looked up once and shared by every bill line in this booking.
        Dim Rent As Foxtable.DataRow = DataTables("tb_RentManage").Find("RoomID='" & Room("ID") & "' and RentStatus='在租'")
        Dim Floor As Foxtable.DataRow = DataTables("tb_HousGroup").Find("ID='" & Room("GroupID") & "'")
        ' A single serial is generated for the whole booking and kept in Vars("Serial"), which
        ' 账单详情刷新_Click later uses to find the bill.
        Vars("Serial") = Functions.Execute("GenerateID", "收费记录ID")
        For Each L As Foxtable.DataRow In Lines
            Dim B As Foxtable.DataRow = DataTables("tb_Bill").AddNew()
            B("Serial") = Vars("Serial")
            For Each Name As String In {"CostName", "CostType", "Price", "CostUnit"}
                B(Name) = L(Name)
            Next
            B("Subtotal") = L("xiaoji")
            B("Enddate") = L("EndDate")
            B("roomID") = Room("ID")
            B("rentID") = If(Rent Is Nothing, "", Rent("ID"))
            ' louID is the ParentID of the room's group, the level above the group the room
            ' belongs to; it is empty when the group is not found.
            B("louID") = If(Floor Is Nothing, "", Floor("ParentID"))
            B("BookType") = H("字号")
            B("AddDate") = H("记账日期")
            B("Payment") = H("支付方式")
            B("Manager") = H("经手人")
            ' New bills start as 正常, neither entered (IsHouston) nor settled (IsOK); the queries
            ' and reports below derive 应收/实收 and 结账 from these flags.
            B("State") = "正常"
            B("IsHouston") = False
            B("IsOK") = False
        Next
        ' All lines are saved together after the loop, and printing is triggered only after that
        ' save.
        DataTables("tb_Bill").Save()
        If dy Then e.Form.Controls("打印操作").PerformClick()
    End Sub

    '抄表刷新：房间当前计量项目的读数，另加一行新读数，上次读数为最后的本次读数
    Public Sub 抄表刷新_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim T As Foxtable.Table = Tables(e.Form.Name & "_Table_抄表")
        ' The meter grid shows readings for the item of the charge line that is current in
        ' 记账管理_ChTable.
        Dim Line As Foxtable.Row = Tables("记账管理_ChTable").Current
        Dim Room As Foxtable.DataRow = 记账房间()
        ' The grid is cleared before the checks, so with no charge line or room it stays empty.
        T.DataTable.DataRows.Clear()
        If Line Is Nothing OrElse Room Is Nothing Then Exit Sub
        Dim Last As Double = 0
        ' Readings are read in 抄表日期 order, so Last ends as the 本次读数 of the latest reading.
        For Each M As Foxtable.DataRow In DataTables("tb_MeterRead").Select("RoomID='" & Room("ID") & "' and ItemID='" & Line("ItemID") & "'", "抄表日期")
            Dim R As Foxtable.Row = T.AddNew()
            For Each Name As String In 读数列
                R(Name) = M(Name)
            Next
            Last = M("本次读数")
        Next
        ' A blank new reading is always appended; its 上次读数 continues from the latest reading, or 0
        ' for the first reading of this item.
        Dim N As Foxtable.Row = T.AddNew()
        N("ID") = Functions.Execute("GenerateID", "抄表记录ID")
        N("上次读数") = Last
        N("抄表日期") = Date.Today
        N("状态") = "未记账"
    End Sub

    '抄表表格：保存把读数写入tb_MeterRead；记账先把用量和金额写入当前收费行，读数标为已记账，开始、结束为收费行的期间
    Public Sub Table_抄表_Click(ByVal e As Foxtable.CellClickEventArgs)
        ' Clicks act only on the 记账 and 保存 columns and only on readings still 未记账, so a booked
        ' reading can neither be saved again nor booked twice.
        If (e.Col.Name <> "记账" AndAlso e.Col.Name <> "保存") OrElse e.Row("状态") <> "未记账" Then Exit Sub
        Dim Line As Foxtable.Row = Tables("记账管理_ChTable").Current
        If e.Col.Name = "记账" Then
            ' Booking copies the reading's usage into the current charge line and recomputes its
            ' subtotal; for example, usage 120 at price 0.6 gives 72, rounded to the line's
            ' Precision. The line is also ticked so 记账_Click will include it.
            Line("shuliang") = e.Row("用量")
            Line("xiaoji") = Round2(e.Row("用量") * Line("Price"), Line("Precision"))
            Line("select") = True
            e.Row("状态") = "已记账"
            ' Stamping the reading with the line's period lets 记账管理刷新_Click later find it by
            ' matching 开始 to the next start date.
            e.Row("开始") = Line("StartDate")
            e.Row("结束") = Line("EndDate")
        End If
        ' The reading is matched by its ID (generated in 抄表刷新_Click for new rows), so an existing
        ' record is updated and a new one is added only once.
        Dim M As Foxtable.DataRow = DataTables("tb_MeterRead").Find("ID='" & e.Row("ID") & "'")
        If M Is Nothing Then M = DataTables("tb_MeterRead").AddNew()
        For Each Name As String In 读数列
            M(Name) = e.Row(Name)
        Next
        ' Room and item are taken from the current billing room and charge line, not from the
        ' grid, and the record is saved at once.
        M("RoomID") = 记账房间()("ID")
        M("ItemID") = Line("ItemID")
        M.Save()
    End Sub

    '账单详情刷新：重新读取账单，入账、结账和状态框取自账单；窗体加载时也执行
    Public Sub 账单详情刷新_Click(ByVal e As Foxtable.ControlEventArgs)
        ' Both detail grids are reloaded before the flags are read, so they reflect the latest
        ' stored data.
        DataTables(e.Form.Name & "_Table1").Load()
        DataTables(e.Form.Name & "_ChTable").Load()
        ' Only the first bill with the current serial is read; the check boxes show that bill's
        ' entered, settled and state values for the whole serial.
        Dim Bill As Foxtable.DataRow = DataTables("tb_Bill").Find("Serial='" & Vars("Serial") & "'")
        e.Form.Controls("入账").Checked = Bill("IsHouston")
        e.Form.Controls("结账").Checked = Bill("IsOK")
        e.Form.Controls("作废-").Checked = Bill("State") = "作废"
        e.Form.Controls("坏账").Checked = Bill("State") = "坏账"
        e.Form.Controls("正常").Checked = Bill("State") = "正常"
    End Sub

    '管理账单模式：重新读取账单列表，按金额列(stol)汇总
    Public Sub btn_管理账单模式_Click(ByVal e As Foxtable.ControlEventArgs)
        ' Vars("stol") names the column that the summary mode totals; it must be set before 汇总模式
        ' is clicked.
        Vars("stol") = "Subtotal"
        DataTables("账单管理_Table_已收账单").Load()
        e.Form.Controls("汇总模式").PerformClick()
    End Sub

    '空置管理：在用的未租房间，每间一行，所在的区域-楼宇和楼层-房屋
    Public Sub 空置管理_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim T As Foxtable.DataTable = DataTables(e.Form.Name & "_Table_空置")
        ' The vacancy list is rebuilt from scratch: rooms in use whose RentalStatus is 未租, in
        ' RoomName order.
        T.DataRows.Clear()
        For Each Room As Foxtable.DataRow In DataTables("tb_RoomInfo").Select("IsUseing=1 and RentalStatus='未租'", "RoomName")
            ' RoomPlace returns the two halves of the room's group path: area-building first, then
            ' floor-room.
            Dim Place() As String = RoomPlace(Room("ID"))
            Dim R As Foxtable.DataRow = T.AddNew()
            R("GroupName") = Place(0)
            R("RoomName") = Place(1)
        Next
    End Sub

    '收费计划：出租管理当前房间的每项收费标准一行，下期开始日期和收费周期，开始早的在前
    Public Sub 收费计划_AfterLoad(ByVal e As Foxtable.FormEventArgs)
        Dim T As Foxtable.Table = Tables(e.Form.Name & "_Table1")
        Dim Room As Foxtable.DataRow = 记账房间()
        If Room Is Nothing Then Exit Sub
        ' One plan row per selected standard, with its start date from 下期开始 so it matches the
        ' start 记账管理刷新_Click would use.
        For Each Cost As Foxtable.DataRow In DataTables("tb_RoomCost").Select("RoomID='" & Room("ID") & "' and CostSelect=1", "CostSort")
            Dim R As Foxtable.Row = T.AddNew()
            R("起始日期") = 下期开始(Room, Cost)
            R("收费周期") = Cost("CostCycle")
        Next
        ' Sorting by 起始日期 puts the cost that falls due earliest first.
        T.Sort = "起始日期"
    End Sub
    '#End Region 记账管理

    '#Region 出租管理、入住登记、租客信息
    '出租管理加载：生成楼房树，按保存的切换模式显示表格或房态图，此后切换模式才起作用
    Public Sub 出租管理_AfterLoad(ByVal e As Foxtable.FormEventArgs)
        ' The building tree is built into TreeView1 by the BuildTree function, passing True as its
        ' second argument.
        Functions.Execute("BuildTree", e.Form.Controls("TreeView1"), True)
        ' The display mode is read from the 切换模式 setting, with 表格模式 as the default.
        Vars("moshi") = Functions.Execute("Config", "切换模式", "表格模式", 2)
        Vars("允许刷新") = True
        ' Showing the saved mode in the selector keeps the control consistent with Vars("moshi").
        e.Form.Controls("切换模式").Value = Vars("moshi")
    End Sub

    '切换模式改变后记下显示的模式，表格筛选后按它重建房态图
    Public Sub 切换模式_SelectedIndexChanged(ByVal e As Foxtable.ControlEventArgs)
        Vars("moshi") = e.Sender.Value
    End Sub

    '生成表格：房间表只显示树中勾选(没有勾选时为选中)节点下的房间，图标模式时房态图随之重建
    Public Sub btn_生成表格_Click(ByVal e As Foxtable.ControlEventArgs)
        ' The room grid is filtered by TreeRooms on its ID column; an empty result clears the
        ' filter and shows every room.
        Tables(e.Form.Name & "_Table1").Filter = TreeRooms(e.Form, "ID")
        ' In any mode other than 表格模式, the room-status buttons are rebuilt to match the newly
        ' filtered rows.
        If Vars("moshi") <> "表格模式" Then e.Form.Controls("btn_生成图标").PerformClick()
    End Sub

    '生成图标：房态图，房间表中显示的房间每间一个按钮，按出租状态着色
    Public Sub 生成图标_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim sp As Foxtable.WinForm.SplitContainer = e.Form.Controls("Split_综合2")
        ' Every existing fj_ button is hidden first, so rooms dropped by the filter disappear
        ' while their buttons are kept for reuse.
        For Each c As Foxtable.WinForm.Control In e.Form.Controls
            If c.Name.StartsWith("fj_") Then c.Visible = False
        Next
        Dim 楼房名称 As Boolean = Functions.Execute("Config", "开启房态图楼房名称", False, 2)
        For Each R As Foxtable.Row In Tables(e.Form.Name & "_Table1").Rows
            Dim b As Foxtable.WinForm.Button
            ' A button named fj_ plus the room ID is reused when present; otherwise it is created
            ' in the left panel of Split_综合2.
            If e.Form.Controls.Contains("fj_" & R("ID")) Then
                b = e.Form.Controls("fj_" & R("ID"))
            Else
                b = e.Form.CreateControl("fj_" & R("ID"), ControlTypeEnum.Button)
                sp.Panel1.AddControl(b)
            End If
            ' When the 开启房态图楼房名称 setting is on, the area-building part of the room's path is
            ' prefixed to the room name.
            b.Text = If(楼房名称, RoomPlace(R("ID"))(0) & " ", "") & R("RoomName")
            ' Colour by rental status: 已租, 预定 and 逾期 each have their own colour, and any other
            ' status, such as 未租, is shown green.
            Select Case R("RentalStatus")
                Case "已租" : b.BackColor = Color.DarkCyan
                Case "预定" : b.BackColor = Color.Orange
                Case "逾期" : b.BackColor = Color.Crimson
                Case Else : b.BackColor = Color.LimeGreen
            End Select
            ' Buttons form a grid 8 per row, 90 wide and 60 high; row index 10 lands at Left 180
            ' and Top 60.
            b.Left = (R.Index Mod 8) * 90
            b.Top = (R.Index \ 8) * 60
            b.Visible = True
        Next
    End Sub

    '账单页初始化：建账单表，日期默认3个月内，然后查询
    Public Sub zd_btn_初始化_Click(ByVal e As Foxtable.ControlEventArgs)
        ' The bill grid's columns are defined here; _State has no caption.
        Dim gt As New DataTableBuilder("gt")
        gt.AddDef("Serial", GetType(String), "", "账单号")
        gt.AddDef("RoomName", GetType(String), "", "楼层-房屋")
        gt.AddDef("CostName", GetType(String), "", "费用名称")
        gt.AddDef("CostType", GetType(String), "", "计费方式")
        gt.AddDef("Subtotal", GetType(Double), "", "金额")
        gt.AddDef("AddDate", GetType(Date), "", "记账日期")
        gt.AddDef("State", GetType(String), "", "状态")
        gt.AddDef("_State", GetType(String))
        gt.AddDef("caozuoJZ", GetType(String), "", "管理_记账")
        gt.AddDef("caozuoDY", GetType(String), "", "管理_打印")
        Tables(e.Form.Name & "_zd_Table").DataSource = gt.BuildDataSource()
        Functions.Execute("DrowTable", e.Form.Name & "_zd_Table")
        ' The date range defaults to the last 90 days up to today, matching the 3个月内 quick pick,
        ' and the query runs immediately.
        e.Form.Controls("zd_Date_开始").Value = Date.Today.AddDays(-90)
        e.Form.Controls("zd_Date_结束").Value = Date.Today
        e.Form.Controls("zd_Com_日期快选").Value = "3个月内"
        e.Form.Controls("zd_btn_查询").PerformClick()
    End Sub

    '账单查询：所选房间在日期范围内记账的账单；作废坏账为异常，结账，已入账为实收(付)，否则应收(付)
    Public Sub zd_btn_查询_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim T As Foxtable.DataTable = DataTables(e.Form.Name & "_zd_Table")
        T.DataRows.Clear()
        ' Bills are limited to the date range set by the zd_ date controls and to the rooms chosen
        ' in the tree, ordered by AddDate.
        For Each Bill As Foxtable.DataRow In DataTables("tb_Bill").Select(RangeFilter(e.Form, "zd_Date_开始", "zd_Date_结束", "AddDate", "roomID"), "AddDate")
            Dim R As Foxtable.DataRow = T.AddNew()
            For Each Name As String In {"Serial", "CostName", "CostType", "Subtotal", "AddDate"}
                R(Name) = Bill(Name)
            Next
            ' A bill with an empty roomID shows an empty room name instead of looking up a path.
            R("RoomName") = If(Bill("roomID") = "", "", RoomPlace(Bill("roomID"))(1))
            ' State precedence: any state other than 正常 shows 异常; otherwise settled shows 结账;
            ' otherwise 实 or 应 by IsHouston, followed by 付 or 收 by BookType. For example, a
            ' normal, unsettled, entered bill with BookType 付 shows 实付, and any BookType other
            ' than 付 counts as 收.
            R("State") = If(Bill("State") <> "正常", "异常", If(Bill("IsOK"), "结账", If(Bill("IsHouston"), "实", "应") & If(Bill("BookType") = "付", "付", "收")))
        Next
    End Sub

    '合同查询：所选房间中开始日期在日期范围内的合同；在租的为新签或续约，过了结束日期为逾期
    Public Sub ht_btn_查询_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim T As Foxtable.DataTable = DataTables(e.Form.Name & "_ht_Table2")
        T.DataRows.Clear()
        For Each Rent As Foxtable.DataRow In DataTables("tb_RentManage").Select(RangeFilter(e.Form, "ht_Date_开始", "ht_Date_结束", "StartDate", "RoomID"), "StartDate")
            ' LeaseRow adds the row and fills the lease, room and place columns shared with the
            ' customer query.
            Dim R As Foxtable.DataRow = LeaseRow(T, Rent)
            Dim Cust As Foxtable.DataRow = DataTables("tb_CustInfo").Find("ID='" & Rent("CustID") & "'")
            If Cust IsNot Nothing Then R("CustName") = Cust("CustName")
            ' Room area comes from tb_RoomInfo by the lease's RoomID.
            R("RoomArea") = DataTables("tb_RoomInfo").Find("ID='" & Rent("RoomID") & "'")("RoomArea")
            For Each Name As String In {"RentType", "YafuType", "yajin", "zujin"}
                R(Name) = Rent(Name)
            Next
            ' An active lease past its EndDate shows 逾期, otherwise its SignType (新签 or 续约); any
            ' other lease shows its own RentStatus.
            R("RentStatus") = If(Rent("RentStatus") = "在租", If(Rent("EndDate") < Date.Today, "逾期", Rent("SignType")), Rent("RentStatus"))
        Next
    End Sub

    '客户查询：所选房间中开始日期在日期范围内的合同的租客
    Public Sub kh_btn_查询_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim T As Foxtable.DataTable = DataTables(e.Form.Name & "_kh_Table")
        T.DataRows.Clear()
        For Each Rent As Foxtable.DataRow In DataTables("tb_RentManage").Select(RangeFilter(e.Form, "kh_Date_开始", "kh_Date_结束", "StartDate", "RoomID"), "StartDate")
            Dim Cust As Foxtable.DataRow = DataTables("tb_CustInfo").Find("ID='" & Rent("CustID") & "'")
            ' Leases whose customer cannot be found are skipped entirely, so no half-filled row is
            ' added.
            If Cust Is Nothing Then Continue For
            Dim R As Foxtable.DataRow = LeaseRow(T, Rent)
            For Each Name As String In {"CustNum", "CustName", "IDNumber", "IDAddress", "Sex", "Age", "Tell", "CustIdentity", "CustRelation", "CustType", "CarNumber"}
                R(Name) = Cust(Name)
            Next
            R("IsIn") = If(Rent("RentStatus") = "在租", "是", "否")
            '实际租期：从开始日期到结束日期或今天(取早的)的天数
            R("zuqi") = DateDiff(DateInterval.Day, Rent("StartDate"), If(Rent("EndDate") < Date.Today, Rent("EndDate"), Date.Today)) & "天"
        Next
    End Sub

    '租金改变时记入Vars("租金")，租金递增按它计算
    Public Sub 租金_ValueChanged(ByVal e As Foxtable.ControlEventArgs)
        Vars("租金") = e.Sender.Value
    End Sub

    '保存租金递增：递增表的行写入tb_RentIncrease
    Public Sub SaveRentIncrease_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim dt As Foxtable.DataTable = DataTables("tb_RentIncrease")
        dt.DeleteFor("")
        For Each R As Foxtable.Row In Tables(e.Form.Name & "_租金递增").Rows
            ' Only 递增比例 and 递增后金额 are written for each grid row; the single Save at the end stores
            ' the removals and additions together.
            Dim N As Foxtable.DataRow = dt.AddNew()
            N("递增比例") = R("递增比例")
            N("递增后金额") = R("递增后金额")
        Next
        dt.Save()
    End Sub

    '确认出租/预定/续约：出租管理当前房间的合同和租客，房间的出租状态、租客和电话
    '续约沿用在租合同的租客，原合同退租
    Public Sub btnSave_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim Room As Foxtable.Row = Tables("出租管理_Table1").Current
        ' The room's active lease, if any, decides whether renewal can reuse its tenant.
        Dim Old As Foxtable.DataRow = DataTables("tb_RentManage").Find("RoomID='" & Room("ID") & "' and RentStatus='在租'")
        Dim Cust As Foxtable.DataRow
        ' Renewal applies only when the button text is 确认续约 and an active lease exists; the old
        ' lease is marked 退租 and saved before the new one is created.
        If e.Sender.Text = "确认续约" AndAlso Old IsNot Nothing Then
            Cust = DataTables("tb_CustInfo").Find("ID='" & Old("CustID") & "'")
            Old("RentStatus") = "退租"
            Old.Save()
        Else
            ' Every other case, including a renewal with no active lease, creates a new tenant
            ' with a generated ID.
            Cust = DataTables("tb_CustInfo").AddNew()
            Cust("ID") = Functions.Execute("GenerateID", "租户ID")
        End If
        ' The tenant's name and phone are overwritten from the form even when an existing tenant
        ' is reused.
        Cust("CustName") = e.Form.Controls("租客姓名").Value
        Cust("Tell") = e.Form.Controls("联系电话").Value
        Cust.Save()
        Dim Rent As Foxtable.DataRow = DataTables("tb_RentManage").AddNew()
        Rent("ID") = Functions.Execute("GenerateID", "合同ID")
        Rent("RoomID") = Room("ID")
        Rent("CustID") = Cust("ID")
        Rent("RentType") = "租客"
        ' 确认预定 gives a reserved lease; any other button gives an active one. SignType is 续约 only
        ' for 确认续约.
        Rent("RentStatus") = If(e.Sender.Text = "确认预定", "预定", "在租")
        Rent("SignType") = If(e.Sender.Text = "确认续约", "续约", "新签")
        Rent("StartDate") = e.Form.Controls("inday").Value
        Rent("EndDate") = e.Form.Controls("outDay").Value
        Rent("YafuType") = e.Form.Controls("押付方式").Value
        Rent("yajin") = e.Form.Controls("应收押金").Value
        Rent("zujin") = e.Form.Controls("租金").Value
        Rent.Save()
        ' Room status mirrors the lease: 预定 for a reservation, otherwise 已租, and the room also
        ' keeps the tenant's name and phone.
        Room("RentalStatus") = If(e.Sender.Text = "确认预定", "预定", "已租")
        Room("CustName") = Cust("CustName")
        Room("Tell") = Cust("Tell")
        Room.Save()
        e.Form.Close()
    End Sub

    '树中勾选的节点(没有勾选时为选中节点及其下级)中房间的条件，Col为房间ID列；都没有时为空(全部房间)
    Private Function TreeRooms(ByVal Form As Foxtable.WinForm.Form, ByVal Col As String) As String
        Dim Tree As Foxtable.WinForm.TreeView = Form.Controls("TreeView1")
        Dim Names As New List(Of String)
        ' Checked nodes anywhere in the tree take priority over the selected node.
        AddNodeNames(Tree.Nodes, Names, False)
        ' With nothing checked, the selected node and all of its descendants are used instead.
        If Names.Count = 0 AndAlso Tree.SelectedNode IsNot Nothing Then
            Names.Add(Tree.SelectedNode.Name)
            AddNodeNames(Tree.SelectedNode.Nodes, Names, True)
        End If
        ' With no checked or selected node, an empty condition is returned and callers apply no
        ' room filter.
        If Names.Count = 0 Then Return ""
        Dim List As String = "('" & String.Join("','", Names) & "')"
        ' Names are matched against both room IDs and group IDs, so a room node picks that room
        ' and a group node picks the rooms directly under it.
        Dim Rooms As List(Of Foxtable.DataRow) = DataTables("tb_RoomInfo").Select("ID In " & List & " or GroupID In " & List)
        ' Example: for Col RoomID and rooms A and B the result is RoomID In ('A','B').
        Return Col & " In ('" & String.Join("','", Rooms.Select(Function(r) CStr(r("ID")))) & "')"
    End Function

    Private Sub AddNodeNames(ByVal Nodes As Foxtable.WinForm.TreeNodeCollection, ByVal Names As List(Of String), ByVal All As Boolean)
        For Each Node As Foxtable.WinForm.TreeNode In Nodes
            ' Depth-first walk; with All false only checked nodes are added, but the children of
            ' unchecked nodes are still searched.
            If All OrElse Node.Checked Then Names.Add(Node.Name)
            AddNodeNames(Node.Nodes, Names, All)
        Next
    End Sub

    '日期列在开始、结束日期控件的日期之间(含结束日)，且房间在树中所选房间内
    Private Function RangeFilter(ByVal Form As Foxtable.WinForm.Form, ByVal StartName As String, ByVal EndName As String, ByVal DateCol As String, ByVal RoomCol As String) As String
        Dim Rooms As String = TreeRooms(Form, RoomCol)
        ' The upper bound is the day after the end date, exclusive, so bills anywhere on the end
        ' day are included; an end on the 10th gives < the 11th.
        Return DateCol & " >= #" & Format(Form.Controls(StartName).Value, "yyyy-MM-dd") & "# and " & DateCol & " < #" & _
            Format(Form.Controls(EndName).Value.AddDays(1), "yyyy-MM-dd") & "#" & If(Rooms = "", "", " and " & Rooms)
    End Function

    '合同表、客户表的一行：合同、房间和所在的区域-楼宇、楼层-房屋
    Private Function LeaseRow(ByVal T As Foxtable.DataTable, ByVal Rent As Foxtable.DataRow) As Foxtable.DataRow
        Dim R As Foxtable.DataRow = T.AddNew()
        ' The place halves come from RoomPlace: area-building first, floor-room second.
        Dim Place() As String = RoomPlace(Rent("RoomID"))
        R("RentID") = Rent("ID")
        R("RoomID") = Rent("RoomID")
        R("CustID") = Rent("CustID")
        R("GroupName") = Place(0)
        R("RoomName") = Place(1)
        R("StartDate") = Rent("StartDate")
        R("EndDate") = Rent("EndDate")
        Return R
    End Function

    '房间所在的区域-楼宇，和楼层-房屋名称
    Private Function RoomPlace(ByVal RoomID As String) As String()
        Dim Room As Foxtable.DataRow = DataTables("tb_RoomInfo").Find("ID='" & RoomID & "'")
        ' The list starts with the room name, and each parent group is inserted in front, walking
        ' up by ParentID until no group is found.
        Dim Names As New List(Of String) From {Room("RoomName")}
        Dim G As Foxtable.DataRow = DataTables("tb_HousGroup").Find("ID='" & Room("GroupID") & "'")
        Do While G IsNot Nothing
            Names.Insert(0, G("GroupName"))
            G = DataTables("tb_HousGroup").Find("ID='" & G("ParentID") & "'")
        Loop
        ' The last two names form the second half; for 区A, 楼1, 3层, 301 the result is {"区A-楼1",
        ' "3层-301"}, and a room with no group gives an empty first half.
        Dim n As Integer = Math.Max(Names.Count - 2, 0)
        Return {String.Join("-", Names.Take(n)), String.Join("-", Names.Skip(n))}
    End Function
    '#End Region 出租管理

    '#Region 报表
    '报表的制表、刷新：按窗口名称生成各报表的表格
    '账单明细报表、经手人统计报表、收入管理取开始日期到结束日期间、树中所选房间的正常账单，合同到期汇总取期间内到期的合同
    '也用于月账单的月份改变、财务中心的加载和刷新(在AlcxfYqUiXHyPTVv4生成列之后)、年度统计表的生成表格和执行、首页的租赁情况统计
    Public Sub 报表刷新_Click(ByVal e As Foxtable.FormEventArgs)
        Dim Bills As Foxtable.DataTable = DataTables("tb_Bill")
        ' Every bill report starts from normal bills only; each case appends its own conditions.
        Dim Filter As String = "State='正常'"
        Dim B As New DataTableBuilder(e.Form.Name)
        ' The target grid depends on the form: 财务中心 and 首页 use their own grids, and every other
        ' form uses _Table1.
        Dim T As Foxtable.Table = Tables(e.Form.Name & If(e.Form.Name = "财务中心", "_Table_时段", If(e.Form.Name = "首页", "_Tab_收支统计", "_Table1")))
        Select Case e.Form.Name
            Case "账单明细报表"
                B.AddDef("AddDate", GetType(Date), "", "日期")
                B.AddDef("Serial", GetType(String), "", "账单号")
                B.AddDef("RoomName", GetType(String), "", "房间")
                B.AddDef("CostName", GetType(String), "", "费用名称")
                B.AddDef("BookType", GetType(String), "", "收付")
                B.AddDef("Subtotal", GetType(Double), "", "金额")
                B.AddDef("Payment", GetType(String), "", "支付方式")
                B.AddDef("Manager", GetType(String), "", "经手人")
                T.DataSource = B.BuildDataSource()
                ' Bills in the period and the chosen rooms, ordered by date and then serial.
                For Each Bill As Foxtable.DataRow In Bills.Select(Filter & " and " & 报表期间(e, "AddDate"), "AddDate,Serial")
                    Dim R As Foxtable.Row = T.AddNew()
                    For Each Name As String In {"AddDate", "Serial", "CostName", "BookType", "Subtotal", "Payment", "Manager"}
                        R(Name) = Bill(Name)
                    Next
                    R("RoomName") = 报表名称("tb_RoomInfo", Bill("roomID"), "RoomName")
                Next
                报表总计(T, "Subtotal")
            Case "经手人统计报表"
                '每个经手人的账单数(账单号个数)、收入和支出合计
                B.AddDef("Manager", GetType(String), "", "经手人")
                B.AddDef("账单数", GetType(Integer))
                B.AddDef("收入", GetType(Double))
                B.AddDef("支出", GetType(Double))
                T.DataSource = B.BuildDataSource()
                Filter = Filter & " and " & 报表期间(e, "AddDate")
                ' One row per distinct handler among the filtered bills.
                For Each Name As String In Bills.GetValues("Manager", Filter)
                    Dim R As Foxtable.Row = T.AddNew()
                    ' Single quotes in the handler name are doubled so the name can be embedded in
                    ' the filter string.
                    Dim Mine As String = Filter & " and Manager='" & Name.Replace("'", "''") & "'"
                    R("Manager") = Name
                    ' The bill count is the number of distinct serials, so a multi-line booking
                    ' counts once.
                    R("账单数") = Bills.GetValues("Serial", Mine).Count
                    R("收入") = Bills.Compute("Sum(Subtotal)", Mine & " and BookType='收'")
                    R("支出") = Bills.Compute("Sum(Subtotal)", Mine & " and BookType='付'")
                Next
                报表总计(T, "账单数,收入,支出")
            Case "合同到期汇总"
                B.AddDef("RoomName", GetType(String), "", "房间")
                B.AddDef("CustName", GetType(String), "", "客户")
                B.AddDef("StartDate", GetType(Date), "", "合同开始日期")
                B.AddDef("EndDate", GetType(Date), "", "合同结束日期")
                B.AddDef("RentStatus", GetType(String), "", "合同状态")
                T.DataSource = B.BuildDataSource()
                ' Contracts are chosen by EndDate in the period, with no state filter, so ended
                ' and reserved leases are included.
                For Each Lease As Foxtable.DataRow In DataTables("tb_RentManage").Select(报表期间(e, "EndDate"), "EndDate")
                    Dim R As Foxtable.Row = T.AddNew()
                    R("RoomName") = 报表名称("tb_RoomInfo", Lease("RoomID"), "RoomName")
                    R("CustName") = 报表名称("tb_CustInfo", Lease("CustID"), "CustName")
                    For Each Name As String In {"StartDate", "EndDate", "RentStatus"}
                        R(Name) = Lease(Name)
                    Next
                Next
            Case "收入管理"
                '已入账的收入：每个房间一行，每个费用一列，合计
                Filter = Filter & " and IsHouston=1 and BookType='收' and " & 报表期间(e, "AddDate")
                ' Each distinct cost name becomes a column, so the column set changes with the
                ' data in the period.
                Dim Costs As List(Of String) = Bills.GetValues("CostName", Filter)
                B.AddDef("RoomName", GetType(String), "", "房间")
                For Each Cost As String In Costs
                    B.AddDef(Cost, GetType(Double))
                Next
                B.AddDef("合计", GetType(Double))
                T.DataSource = B.BuildDataSource()
                ' One row per distinct roomID among the filtered bills, with a per-cost sum and a
                ' room total.
                For Each Room As String In Bills.GetValues("roomID", Filter)
                    Dim R As Foxtable.Row = T.AddNew()
                    R("RoomName") = 报表名称("tb_RoomInfo", Room, "RoomName")
                    For Each Cost As String In Costs
                        R(Cost) = Bills.Compute("Sum(Subtotal)", Filter & " and roomID='" & Room & "' and CostName='" & Cost & "'")
                    Next
                    R("合计") = Bills.Compute("Sum(Subtotal)", Filter & " and roomID='" & Room & "'")
                Next
                报表总计(T, String.Join(",", Costs) & ",合计")
            Case "应收实收汇总报表"
                '每个费用的应收(未入账)和实收(已入账)
                B.AddDef("CostName", GetType(String), "", "费用名称")
                B.AddDef("应收", GetType(Double))
                B.AddDef("实收", GetType(Double))
                T.DataSource = B.BuildDataSource()
                For Each Cost As String In Bills.GetValues("CostName", Filter)
                    Dim R As Foxtable.Row = T.AddNew()
                    R("CostName") = Cost
                    ' 应收 sums unentered bills and 实收 sums entered bills for each cost.
                    R("应收") = Bills.Compute("Sum(Subtotal)", Filter & " and CostName='" & Cost & "' and IsHouston=0")
                    R("实收") = Bills.Compute("Sum(Subtotal)", Filter & " and CostName='" & Cost & "' and IsHouston=1")
                Next
                报表总计(T, "应收,实收")
            Case "月账单"
                '月份为最近的该月(大于本月时为去年的)，未填时为本月
                Dim M As Integer = If(e.Form.Controls("月份").Value, 0)
                Dim D As New Date(Date.Today.Year, If(M = 0, Date.Today.Month, M), 1)
                ' A month later than today rolls back a year; when viewing in March with 月份 11,
                ' the bills shown are from last November.
                If D > Date.Today Then D = D.AddYears(-1)
                ' The monthly view filters the existing grid rather than rebuilding it: from the
                ' 1st of the month up to, but not including, the 1st of the next month.
                T.Filter = "AddDate >= #" & D & "# and AddDate < #" & D.AddMonths(1) & "#"
            Case "财务中心"
                '所选楼房每个房间一行，收入、支出各列为该房间该费用已入账的合计
                Dim Lou As Foxtable.DataRow = e.Form.Controls("Comb_sdlf").SelectedItem
                ' Floors in use under the selected building, in GroupSort order, then rooms in use
                ' on each floor.
                For Each Floor As Foxtable.DataRow In DataTables("tb_HousGroup").Select("ParentID='" & Lou("ID") & "' and IsUseing=1", "GroupSort")
                    For Each Room As Foxtable.DataRow In DataTables("tb_RoomInfo").Select("GroupID='" & Floor("ID") & "' and IsUseing=1", "RoomName")
                        Dim R As Foxtable.Row = T.AddNew()
                        R("楼房名称") = Lou("GroupName")
                        R("所在楼层") = Floor("GroupName")
                        R("房间名称") = Room("RoomName")
                        R("合计") = 0
                        ' Only columns whose caption starts with 收入_ or 支出_ are filled; their
                        ' columns must already exist in the grid.
                        For Each C As Foxtable.Col In T.Cols
                            If C.Caption.StartsWith("收入_") OrElse C.Caption.StartsWith("支出_") Then
                                ' Substring(3) strips the three-character prefix to get the cost
                                ' name; income matches BookType 收费 and expense matches any other
                                ' BookType. Only entered bills count.
                                R(C.Name) = Bills.Compute("Sum(Subtotal)", Filter & " and IsHouston=1 and roomID='" & Room("ID") & "' and CostName='" & C.Caption.Substring(3) & "' and BookType" & If(C.Caption.StartsWith("收入_"), "=", "<>") & "'收费'")
                                ' 合计 starts at 0 and adds each filled column as it goes.
                                R("合计") = R("合计") + R(C.Name)
                            End If
                        Next
                    Next
                Next
            Case "年度统计表"
                '本年各月：全部数据、抄表账单数据为各费用的账单合计，合同客户数据为新签和到期的合同数
                B.AddDef("项目", GetType(String))
                For M As Integer = 1 To 12
                    B.AddDef(M & "月", GetType(Double))
                Next
                B.AddDef("合计", GetType(Double))
                T.DataSource = B.BuildDataSource()
                ' Y is January 1 of the current year, the base for every month window.
                Dim Y As New Date(Date.Today.Year, 1, 1)
                Dim Items As New List(Of String()) '项目、表、日期列、条件、统计
                If e.Form.Controls("执行").Text = "合同客户数据" Then
                    ' Contract rows have an empty condition prefix, so only the month window
                    ' filters them.
                    Items.Add({"新签合同", "tb_RentManage", "StartDate", "", "Count(StartDate)"})
                    Items.Add({"到期合同", "tb_RentManage", "EndDate", "", "Count(EndDate)"})
                Else
                    If e.Form.Controls("执行").Text = "抄表账单数据" Then Filter = Filter & " and CostType='用量计费'"
                    ' Only cost names with bills this year become rows; 抄表账单数据 also limits them to
                    ' 用量计费.
                    For Each Cost As String In Bills.GetValues("CostName", Filter & " and AddDate >= #" & Y & "# and AddDate < #" & Y.AddYears(1) & "#")
                        ' The condition ends with "and " so the month window can be appended
                        ' directly after it.
                        Items.Add({Cost, "tb_Bill", "AddDate", Filter & " and CostName='" & Cost & "' and ", "Sum(Subtotal)"})
                    Next
                End If
                For Each Item As String() In Items
                    Dim R As Foxtable.Row = T.AddNew()
                    R("项目") = Item(0)
                    R("合计") = 0
                    For M As Integer = 1 To 12
                        ' Month M covers Y plus M-1 months up to Y plus M months; M=2 gives
                        ' February 1 up to March 1.
                        R(M & "月") = DataTables(Item(1)).Compute(Item(4), Item(3) & Item(2) & " >= #" & Y.AddMonths(M - 1) & "# and " & Item(2) & " < #" & Y.AddMonths(M) & "#")
                        R("合计") = R("合计") + R(M & "月")
                    Next
                Next
            Case "首页"
                '租赁情况统计：按月(本年各月)或按年(第一份合同的年份到本年)统计起租和退租的合同数，填入收支统计表和图表
                B.AddDef("时间", GetType(String))
                B.AddDef("出租", GetType(Integer))
                B.AddDef("退租", GetType(Integer))
                T.DataSource = B.BuildDataSource()
                Dim Leases As Foxtable.DataTable = DataTables("tb_RentManage")
                Dim ByYear As Boolean = e.Form.Controls("年").Checked
                Dim D As New Date(Date.Today.Year, 1, 1)
                ' Yearly mode starts at the year of the earliest StartDate, or at this year when
                ' there are no leases; monthly mode gives 12 rows for this year.
                If ByYear AndAlso Leases.Compute("Count(StartDate)") > 0 Then D = New Date(CDate(Leases.Compute("Min(StartDate)")).Year, 1, 1)
                ' The loop stops once D passes this year; yearly mode with the earliest lease
                ' three years back gives 4 rows.
                Do While D.Year <= Date.Today.Year
                    Dim N As Date = If(ByYear, D.AddYears(1), D.AddMonths(1))
                    Dim R As Foxtable.Row = T.AddNew()
                    R("时间") = If(ByYear, D.Year & "年", D.Month & "月")
                    R("出租") = Leases.Compute("Count(StartDate)", "StartDate >= #" & D & "# and StartDate < #" & N & "#")
                    R("退租") = Leases.Compute("Count(EndDate)", "EndDate >= #" & D & "# and EndDate < #" & N & "#")
                    D = N
                Loop
                Dim Chart As Foxtable.WinForm.Chart = e.Form.Controls("Chart1")
                ' The chart is bound by grid name and gets two bar series, 出租 and 退租, over 时间.
                Chart.DataSource = T.Name
                Chart.SeriesList.Clear()
                Chart.ChartType = Foxtable.ChartTypeEnum.Bar
                For Each Name As String In {"出租", "退租"}
                    Dim S As Foxtable.WinForm.ChartSeries = Chart.SeriesList.Add()
                    S.Text = Name
                    S.X.DataField = "时间"
                    S.Y.DataField = Name
                Next
                e.Form.Controls("TabControl1").SelectedIndex = 0
        End Select
    End Sub

    '开始日期到结束日期间(Col为日期列)、树中所选房间的筛选条件；树没有选中时为全部房间
    Private Function 报表期间(ByVal e As Foxtable.FormEventArgs, ByVal Col As String) As String
        ' Reports read the range from their 开始日期 and 结束日期 controls and use RoomID as the room
        ' column.
        Return RangeFilter(e.Form, "开始日期", "结束日期", Col, "RoomID")
    End Function

    '按ID查名称，找不到时为空
    Private Function 报表名称(ByVal Table As String, ByVal ID As String, ByVal Col As String) As String
        Dim Row As Foxtable.DataRow = DataTables(Table).Find("ID='" & ID & "'")
        ' A missing row gives an empty name rather than an error.
        Return If(Row Is Nothing, "", Row(Col))
    End Function

    '表格末尾加一行总计
    Private Sub 报表总计(ByVal T As Foxtable.Table, ByVal Cols As String)
        Dim G As New SubtotalGroup()
        G.Aggregate = AggregateEnum.Sum
        ' GroupOn "*" makes a single grand-total row; the old groups are cleared first so repeated
        ' refreshes do not stack totals.
        G.GroupOn = "*"
        G.TotalOn = Cols
        G.Caption = "总计"
        T.SubtotalGroups.Clear()
        T.SubtotalGroups.Add(G)
        T.Subtotal(False)
    End Sub

    '主界面查询账单菜单：本月账单、上月账单打开该月的月账单，全部账单打开账单管理
    Public Sub 查询账单_Click(ByVal e As Foxtable.StripItemEventArgs)
        If e.StripItem.Name = "全部账单" Then
            Forms("账单管理").Open()
        Else
            Forms("月账单").Open()
            ' Only the month number is set; the 月账单 logic then resolves it to the most recent such
            ' month, so 上月账单 in January gives 12, meaning last December.
            Forms("月账单").Controls("月份").Value = Date.Today.AddMonths(If(e.StripItem.Name = "上月账单", -1, 0)).Month
        End If
    End Sub
    '#End Region 报表

    '#Region 楼房与房间
    '基础设置加载：楼房页的TreeView2按tb_HousGroup生成
    Public Sub BasicSettings_AfterLoad(ByVal e As Foxtable.FormEventArgs)
        ' TreeView2 is built without the extra True argument that the rental form passes.
        Functions.Execute("BuildTree", e.Form.Controls("TreeView2"))
    End Sub

    '新建楼层：加在TreeView2选中的楼房下
    Public Sub 新建楼层_Click(ByVal e As Foxtable.ControlEventArgs)
        ' When Yanshi returns true, the action stops before anything opens.
        If Functions.Execute("Yanshi") Then Exit Sub
        Dim tree As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView2")
        Dim node As Foxtable.WinForm.TreeNode = tree.SelectedNode
        '楼房：不是区域的顶层节点，或区域下的节点
        Dim 是区域 As Func(Of String, Boolean) = Function(ID) DataTables("tb_HousGroup").Find("ID='" & ID & "' and Level='区'") IsNot Nothing
        ' Valid buildings are a top-level node that is not a 区, or a level-1 node whose parent is
        ' a 区; deeper nodes are rejected.
        If node Is Nothing OrElse If(node.Level = 0, 是区域(node.Name), node.Level > 1 OrElse Not 是区域(node.ParentNode.Name)) Then
            MessageBox.Show("请选择要添加楼层的楼房")
            Return
        End If
        ' The mode and building ID are passed to the 分散式楼房 form through Vars, so they must be set
        ' before it opens.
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
        ' A level-2 node is treated as a floor, and any other level as a building.
        Vars("JLCs") = IIf(tree.SelectedNode.Level = 2, "修改楼层", "修改楼房")
        Vars("build") = tree.SelectedNode.Name
        Forms("分散式楼房").Open()
    End Sub

    '新建房屋：打开房间信息，楼层在其中选择
    Public Sub 新建房屋_Click(ByVal e As Foxtable.ControlEventArgs)
        ' The 房间信息 form is told through Vars("fjgl") that it is creating a room.
        Vars("fjgl") = "新建房屋"
        Forms("房间信息").Open()
    End Sub
    '#End Region 楼房与房间
End Module
