' Statistics, reports and printing, on rooms, leases and bills made in each test.
Imports Foxtable

''' <summary>
''' These tests share the "project" collection, so they do not run in parallel with the other tests
''' that reopen the project.
''' </summary>
<Collection("project")>
Public Class ReportTests
    Inherits HostCulture

    ''' <summary>
    ''' Taken once per test instance, so all the dates built within one test agree with each other.
    ''' </summary>
    Private ReadOnly Today As Date = Date.Today

    Public Sub New()
        ' xUnit builds a new instance for each test, so every test starts from its own freshly
        ' opened copy of the project.
        TestProject.OpenCopy()
        ' The "*" entry maps every host name to port 9 on the local machine.
        NetworkInfo.HostMap("*") = "127.0.0.1:9"
    End Sub

    ''' <summary>
    ''' By default a bill is paid in cash, in the normal state and in building lou1. Amounts are
    ''' signed, so expense bills pass 付 with a negative amount.
    ''' </summary>
    Private Sub Bill(cost As String, book As String, amount As Double, day As Date, Optional paid As Boolean = True, Optional payment As String = "现金", Optional state As String = "正常", Optional lou As String = "lou1", Optional room As String = "", Optional manager As String = "", Optional serial As String = "")
        AddRow("tb_Bill", "CostName", cost, "BookType", book, "Subtotal", amount, "AddDate", day, "IsHouston", paid, "Payment", payment, "State", state, "louID", lou, "roomID", room, "Manager", manager, "Serial", serial)
    End Sub

    ''' <summary>东区 A栋 1层 with rooms 101-103 (r101-r103), the tenant 张三 (c1).</summary>
    Private Shared Sub Building()
        ' The groups chain through ParentID: 区 qu1 is the root ("0"), 楼 lou1 sits under it and 层
        ' ceng1 under that. Rooms hang from the floor through GroupID.
        AddRow("tb_HousGroup", "ID", "qu1", "ParentID", "0", "GroupName", "东区", "Level", "区", "IsUseing", True)
        AddRow("tb_HousGroup", "ID", "lou1", "ParentID", "qu1", "GroupName", "A栋", "Level", "楼", "IsUseing", True)
        AddRow("tb_HousGroup", "ID", "ceng1", "ParentID", "lou1", "GroupName", "1层", "Level", "层", "IsUseing", True)
        For Each room In {"101", "102", "103"}
            AddRow("tb_RoomInfo", "ID", "r" & room, "GroupID", "ceng1", "RoomName", room, "IsUseing", True)
        Next
        AddRow("tb_CustInfo", "ID", "c1", "CustName", "张三")
    End Sub

    Private Shared Sub Lease(room As String, start As Date, [end] As Date)
        AddRow("tb_RentManage", "RoomID", room, "CustID", "c1", "StartDate", start, "EndDate", [end])
    End Sub

    ''' <summary>The fee catalogue holds just these items.</summary>
    Private Shared Sub Costs(ParamArray names() As String)
        ' The catalogue is emptied first, so the fee reports list only the names given here.
        DataTables("tb_CostItem").DeleteFor("")
        For Each name In names
            AddRow("tb_CostItem", "CostName", name)
        Next
    End Sub

    Private Shared Function Cells(table As String, ParamArray columns() As String) As String()
        ' Each shown row becomes its listed cells joined with commas, with null cells as empty
        ' text, so whole rows compare as strings.
        Return Tables(table).Rows.Select(Function(r) String.Join(",", columns.Select(Function(c) CStr(If(r(c), ""))))).ToArray()
    End Function

    Private Shared Function Printed(ParamArray actions() As String) As String()
        ' Blank lines are dropped. As the print test shows, a printed table appears as its name, a
        ' tab-separated header row, and then its rows.
        Return TestProject.Printed(actions).Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ''' <summary>
    ''' r4 is out of use, so only three rooms count. r1 is rented, r2 is unrented and flagged 维修,
    ''' and r3 is 逾期. r1's lease starts today, r3's ends today, and r2's lies around this month.
    ''' </summary>
    Private Sub Rooms()
        AddRow("tb_RoomInfo", "ID", "r1", "RoomName", "101", "IsUseing", True, "RentalStatus", "已租")
        AddRow("tb_RoomInfo", "ID", "r2", "RoomName", "102", "IsUseing", True, "RentalStatus", "未租", "FlagType", "维修")
        AddRow("tb_RoomInfo", "ID", "r3", "RoomName", "103", "IsUseing", True, "RentalStatus", "逾期")
        AddRow("tb_RoomInfo", "ID", "r4", "RoomName", "104", "IsUseing", False, "RentalStatus", "已租")
        AddRow("tb_CustInfo", "ID", "c1", "CustName", "张三")
        AddRow("tb_CustInfo", "ID", "c2", "CustName", "李四")
        AddRow("tb_RentManage", "RoomID", "r1", "CustID", "c1", "StartDate", Today, "EndDate", Today.AddYears(1))
        AddRow("tb_RentManage", "RoomID", "r3", "CustID", "c2", "StartDate", Today.AddYears(-1), "EndDate", Today)
        AddRow("tb_RentManage", "RoomID", "r2", "CustID", "c2", "StartDate", Today.AddYears(-2), "EndDate", Today.AddYears(2))
    End Sub

    <Fact>
    Public Sub FinancialReportSumsByFeePaymentAndDayOverTheLast30Days()
        Costs("水费", "租金")
        Bill("租金", "收", 500, Today)
        Bill("水费", "付", -200, Today.AddDays(-1), payment:="微信")
        Bill("租金", "收", 300, Today.AddDays(-30))
        Bill("租金", "收", 700, Today, paid:=False)
        Bill("水费", "收", 100, Today, state:="作废")
        ' Only the first two bills count. The 300 lies 30 days back, one day before the window
        ' that begins 29 days ago. The 700 is unpaid and the 100 is void. That leaves 租金 at 500
        ' and 水费 at -200, a profit of 300.
        Act("open 财务报表")
        Assert.Equal({"水费,0,-200,-200", "租金,500,0,500"}, Cells("财务报表_Table1", "费用名称", "收入合计", "支出合计", "利润合计"))
        Assert.Equal("利润合计 : 300", Forms("财务报表").Controls("Lab_实收合计").Text)
        Assert.Equal({"微信,-200", "现金,500"}, Cells("财务报表_Tab_lx", "收费方式", "金额汇总"))
        Dim days = Tables("财务报表_Tab_按天统计")
        ' The day table has one column per day, numbered 1 to 30, with today in column 30 and 29
        ' days ago in column 1. Row 0 holds the month-day label and row 1 holds the sum.
        Assert.Equal({Today.Month & "-" & Today.Day, "500"}, {days.Rows(0)("30"), days.Rows(1)("30")})
        Assert.Equal({Today.AddDays(-29).Month & "-" & Today.AddDays(-29).Day, "0"}, {days.Rows(0)("1"), days.Rows(1)("1")})
        Dim pie As WinForm.Chart = Forms("财务报表").Controls("fk0")
        Assert.Equal({"水费(-200)", "租金(500)"}, pie.SeriesList.Select(Function(s) s.Text))
        Assert.Equal(20, pie.SeriesList(1).Offset)
        Dim bars As WinForm.Chart = Forms("财务报表").Controls("Chart_按天")
        ' Point 30 of the bar series is today, matching column 30 of the day table.
        Assert.Equal(500, bars.SeriesList(0).Y(30))
    End Sub

    <Fact>
    Public Sub ARangeStartingAfterItsEndIsRefusedAndOneOver30DaysCut()
        Costs("租金")
        Bill("租金", "收", 500, Today.AddDays(-40))
        Act("open 财务报表", "click 财务报表.DropBox1")
        Dim range = Forms("财务报表_日期")
        Assert.True(range.Opened)
        ' Before anything is chosen, the range form offers today through one month ahead.
        Assert.Equal({Today, Today.AddMonths(1)}, {range.Controls("Calendar1").Value, range.Controls("Calendar2").Value})
        Assert.Equal({"请将时间段设置在30天内!"}, Act("set 财务报表_日期.Calendar1 2030-01-01", "set 财务报表_日期.Calendar2 2030-02-15", "click 财务报表_日期.确定"))
        ' The over-long range 2030-01-01 to 2030-02-15 is cut by moving the start to 2030-01-17,
        ' 29 days before the end.
        Assert.Equal(#1/17/2030#, range.Controls("Calendar1").Value)
        Assert.Equal({"开始日期不可大于结束日期"}, Act("set 财务报表_日期.Calendar1 2030-01-10", "set 财务报表_日期.Calendar2 2030-01-01", "click 财务报表_日期.确定"))
        ' A start after the end is refused and leaves the range form open.
        Assert.True(range.Opened)
        Act("click 财务报表_日期.上一个月")
        Assert.Equal(#12/2/2029#, range.Controls("Calendar1").Value)
        ' The chosen range is written back into DropBox1 as its display text.
        Assert.Equal("日期范围: 2029 年 12 月 02 日 至 2030 年 01 月 01 日 (30天内)", Forms("财务报表").Controls("DropBox1").Value)
        Dim start = Today.AddDays(-45).ToString("yyyy-MM-dd")
        ' Here the valid range runs from 45 to 35 days ago, so the form closes and the start is
        ' kept in Vars("Fd"). The bill from 40 days ago falls on day 6, since the start is day 1.
        Assert.Empty(Act("set 财务报表_日期.Calendar2 " & Today.AddDays(-35).ToString("yyyy-MM-dd"), "set 财务报表_日期.Calendar1 " & start, "click 财务报表_日期.确定"))
        Assert.False(range.Opened)
        Assert.Equal(Today.AddDays(-45), Vars("Fd"))
        Assert.Equal({"租金,500"}, Cells("财务报表_Table1", "费用名称", "收入合计"))
        Assert.Equal("500", Tables("财务报表_Tab_按天统计").Rows(1)("6"))
    End Sub

    <Fact>
    Public Sub HomeListsTheLeasesInAndOutOfTheMonthAndCountsTheRooms()
        Rooms()
        Act("open 首页")
        ' 出租 lists leases starting this month (r1 today) and 退租 lists those ending this month (r3
        ' today). r2's lease lies around the month and appears in neither.
        Assert.Equal({"出租,101,张三", "退租,103,李四"}, Cells("首页_Tab_收支统计", "类型", "房屋名称", "租户名称"))
        ' r4 is out of use and so is not counted among the three rooms. The counts come from the
        ' room states: r1 rented, r2 unrented and flagged, r3 overdue.
        Assert.Equal({"总房屋数,3", "已租房屋,1", "未租房屋,1", "合同到期,1", "标记房屋,1"}, Cells("首页_Tab_待办提醒", "提醒项目", "数量"))
        Dim chart As WinForm.Chart = Forms("首页").Controls("Chart1")
        Assert.Equal({"首页_Tab_待办提醒", "提醒项目", "数量"}, {chart.DataSource, chart.SeriesList(0).X.DataField, chart.SeriesList(0).Y.DataField})
        Assert.Equal(1, Forms("首页").Controls("TabControl1").SelectedIndex)
        Assert.Equal(10, Tables("首页_Table1").Rows.Count)
    End Sub

    <Fact>
    Public Sub SumsEachFeeByTodayMonthQuarterAndYearWithSubtotals()
        Costs("租金", "水费")
        ' This is the first day of the current quarter. For month 5, 3 * ((5 - 1) \ 3) + 1 gives
        ' 4, that is April 1.
        Dim quarter = New Date(Today.Year, 3 * ((Today.Month - 1) \ 3) + 1, 1)
        ' The ten dates are: today, the month's first and last days, the quarter's first and last
        ' days, the day before the quarter, the year's first and last days, the last day of last
        ' year and the first day of next year.
        Dim days = {Today, New Date(Today.Year, Today.Month, 1), New Date(Today.Year, Today.Month, 1).AddMonths(1).AddDays(-1), quarter, quarter.AddMonths(3).AddDays(-1),
                    quarter.AddDays(-1), New Date(Today.Year, 1, 1), New Date(Today.Year, 12, 31), New Date(Today.Year, 1, 1).AddDays(-1), New Date(Today.Year + 1, 1, 1)}
        ' sums(3) holds four totals, in the column order 今天, 本月, 本季度, 本年.
        Dim amount As Double = 1, sums(3) As Double
        For Each d As Date In days
            ' The amounts double with each date (1, 2, 4, ... 512), so every total is a sum of
            ' distinct powers of two and shows exactly which dates were counted.
            Bill("租金", "收", amount, d)
            Bill("水费", "收", amount * 1000, d, paid:=False)
            Dim hits = {d = Today, d.Year = Today.Year AndAlso d.Month = Today.Month, d >= quarter AndAlso d < quarter.AddMonths(3), d.Year = Today.Year}
            For i As Integer = 0 To 3
                If hits(i) Then sums(i) += amount
            Next
            amount *= 2
        Next
        Act("open 待办提醒")
        Dim expected = String.Join(",", sums)
        Dim owed = String.Join(",", sums.Select(Function(s) s * 1000))
        ' The paid 租金 lands only in 实收, and the unpaid 水费, a thousand times larger, lands only in
        ' 应收. The total row therefore holds 1001 times each sum.
        Assert.Equal({"实收,水费,0,0,0,0", "实收,租金," & expected, "实收 小计,," & expected, "应收,水费," & owed, "应收,租金,0,0,0,0", "应收 小计,," & owed, ",," & String.Join(",", sums.Select(Function(s) s * 1001))},
                     Cells("待办提醒_Table1", "类型", "费用名称", "今天", "本月", "本季度", "本年"))
        Assert.Equal("总计", Tables("待办提醒_Table1").Rows.Last()("Caption"))
    End Sub

    <Fact>
    Public Sub FeeAndLeaseStatisticsFollowTheChosenPeriod()
        Rooms()
        Bill("押金", "收", 1000, Today)
        Bill("租金", "收", 500, Today)
        Bill("租金", "收", 300, Today, paid:=False)
        Bill("租金", "收", 900, Today.AddDays(-40))
        Bill("水费", "付", -50, Today, state:="作废")
        ' before a period is chosen, the statistics are of this month
        Act("open 待办提醒", "click 待办提醒.tj_sx")
        ' The 1800 is 1000 deposit, 500 paid rent and 300 unpaid rent. The 900 from 40 days ago is
        ' outside this month, and the void 水费 is left out.
        Assert.Equal(1800.0, Tables("待办提醒_Tab_收支统计").Rows.Last()("小计金额"))
        Act("click 待办提醒.tj_sx1", "set 待办提醒.Rd近30天 True")
        Assert.Equal("近30天", Vars("tjTime"))
        Assert.Equal({"出租,101", "退租,103"}, Cells("待办提醒_Tab_收支统计", "类型", "房屋名称"))
        Act("click 待办提醒.tj_sx")
        ' Fees are grouped by type, with a subtotal row after each group and a grand total at the
        ' end. 已进账 is the paid part and 待进账 the unpaid part.
        Assert.Equal({"押金/订金费用,押金,收,1000,0,1000", "押金/订金费用 小计,,,1000,0,1000", "房屋租金等费用,租金,收,500,300,800", "房屋租金等费用 小计,,,500,300,800", ",,,1500,300,1800"},
                     Cells("待办提醒_Tab_收支统计", "类型", "项目", "操作", "已进账金额", "待进账金额", "小计金额"))
        Act("set 待办提醒.Rd今天 True")
        Assert.Equal("今天", Vars("tjTime"))
        ' Every counted bill is dated today, so narrowing to 今天 keeps the same 1800.
        Assert.Equal(1800.0, Tables("待办提醒_Tab_收支统计").Rows.Last()("小计金额"))
        Act("click 待办提醒.tj_sx1")
        Assert.Equal({"出租,101", "退租,103"}, Cells("待办提醒_Tab_收支统计", "类型", "房屋名称"))
    End Sub

    <Fact>
    Public Sub IncomeAndExpenseColumnsPerFeeOfTheChosenBuilding()
        AddRow("tb_HousGroup", "ID", "lou1", "GroupName", "A栋", "Level", "楼", "IsUseing", True)
        AddRow("tb_HousGroup", "ID", "lou2", "GroupName", "B栋", "Level", "楼", "IsUseing", True)
        Bill("租金", "收费", 500, Today)
        Bill("维修费", "付", -80, Today)
        Bill("水费", "收费", 60, Today, lou:="lou2")
        Act("open 财务中心")
        Dim shown = Tables("财务中心_Table_时段").Cols.Where(Function(c) c.Visible)
        ' Only fees of the first building appear. The 维修费 expense column is named with a trailing
        ' dot, and the captions tell expense (支出_) from income (收入_).
        Assert.Equal({"所在楼层", "房间名称", "维修费.", "租金", "合计"}, shown.Select(Function(c) c.Name))
        Assert.Equal({"支出_维修费", "收入_租金"}, shown.Skip(2).Take(2).Select(Function(c) c.Caption))
        Forms("财务中心").Controls("Comb_sdlf").SelectedIndex = 1
        Act("set 财务中心.TabControl1 1", "click 财务中心.返回")
        ' With the second entry chosen, only 水费, billed to lou2, remains as an income column. 返回
        ' brings the tab control back to the first page.
        Assert.Equal({"水费"}, Tables("财务中心_Table_时段").Cols.Where(Function(c) c.Visible AndAlso c.Caption.StartsWith("收入_")).Select(Function(c) c.Name))
        Assert.Equal(0, Forms("财务中心").Controls("TabControl1").SelectedIndex)
    End Sub

    <Fact>
    Public Sub TheReportListOpensReportFormsOnTheLast30Days()
        AddRow("tb_HousGroup", "ID", "qu1", "ParentID", "0", "GroupName", "东区", "Level", "区", "IsUseing", True)
        Act("open 报表中心")
        Dim list As WinForm.ListView = Forms("报表中心").Controls("ListView1")
        Assert.Equal({"财务统计", "账单统计"}, list.Groups.Select(Function(g) g.Name))
        Assert.Equal({"财务报表:财务统计", "应收实收汇总报表:财务统计", "账单明细报表:账单统计", "经手人统计报表:账单统计"}, list.Rows.Select(Function(r) r.Text & ":" & r.Group))
        Act("set 报表中心.TopicBar1 流水明细报表")
        For Each name In {"账单明细报表", "合同到期汇总", "收入管理"}
            ' Choosing 流水明细报表 in the topic bar already opens 账单明细报表, so only the other two are
            ' opened directly.
            If name <> "账单明细报表" Then Act("open " & name)
            Assert.True(Forms(name).Opened)
            Assert.Equal(Today.AddDays(-30), Forms(name).Controls("开始日期").Value)
            Assert.Equal(Today, Forms(name).Controls("结束日期").Value)
            Assert.Equal("东区", Forms(name).Controls("TreeView1").Nodes(0).Text)
        Next
        Act("set 报表中心.TopicBar1 经手人统计报表", "set 报表中心.TopicBar1 应收实收汇总报表", "open 年度统计表", "click 年度统计表.抄表账单", "open 月账单", "set 月账单.月份 -3")
        Assert.True(Forms("经手人统计报表").Opened AndAlso Forms("应收实收汇总报表").Opened)
        Assert.Equal("抄表账单数据", Forms("年度统计表").Controls("执行").Text)
        ' After 月份 is set to -3, the control reads 3.
        Assert.Equal(3.0, Forms("月账单").Controls("月份").Value)
    End Sub

    <Fact>
    Public Sub PrintTablePutsTheTitleHeaderRowsAndTotalsOnThePage()
        Costs("租金")
        Bill("租金", "收", 500, Today)
        Bill("租金", "收", 200, Today, paid:=False)
        Dim page = Printed("open 待办提醒", "click 待办提醒.打印")
        Assert.Equal({"待办提醒_Table1", "类型" & vbTab & "费用名称" & vbTab & "今天" & vbTab & "本月" & vbTab & "本季度" & vbTab & "本年",
                      "实收" & vbTab & "租金" & vbTab & "500" & vbTab & "500" & vbTab & "500" & vbTab & "500",
                      "实收 小计" & vbTab & vbTab & "500" & vbTab & "500" & vbTab & "500" & vbTab & "500"}, page.Take(4))
        ' The total row sums 500 paid and 200 unpaid into 700 for each period.
        Assert.Equal(vbTab & vbTab & "700" & vbTab & "700" & vbTab & "700" & vbTab & "700", page.Last())
        Assert.Equal({"财务报表_Table1", "费用名称" & vbTab & "收入合计" & vbTab & "支出合计" & vbTab & "利润合计", "租金" & vbTab & "500" & vbTab & "0" & vbTab & "500", "合计" & vbTab & "500" & vbTab & "0" & vbTab & "500"},
                     Printed("open 财务报表", "set 财务报表.菜单 刷新", "set 财务报表.菜单 打印"))
        page = Printed("click 财务报表.打印", "open 月账单", "click 月账单.打印")
        Assert.Equal({"财务报表_Table1", "月账单_Table1"}, page.Where(Function(l) l.EndsWith("_Table1")))
        ' 财务报表's 租金 row begins with the name and has no tab before it, so it is not among these
        ' matches.
        Assert.Equal(2, page.Count(Function(l) l.Contains(vbTab & "租金" & vbTab)))
    End Sub

    <Fact>
    Public Sub BillDetailAndManagerReportsTakeTheNormalBillsOfTheRangeAndTheChosenRooms()
        Building()
        Bill("租金", "收", 1500, Today, room:="r101", manager:="王五", serial:="S1")
        Bill("押金", "收", 1000, Today, room:="r101", manager:="王五", serial:="S1")
        Bill("水费", "收", 80, Today.AddDays(-30), room:="r103", manager:="O'Neil", serial:="S2")
        Bill("维修费", "付", -30, Today, paid:=False, room:="r103", manager:="王五", serial:="S3")
        Bill("租金", "收", 900, Today, state:="作废", room:="r101", manager:="王五", serial:="S4")
        Bill("租金", "收", 700, Today.AddDays(-31), room:="r103", manager:="O'Neil", serial:="S5")
        Act("open 报表中心", "set 报表中心.TopicBar1 流水明细报表")
        ' The range covers the last 30 days. S5 at 31 days back and the void S4 drop out, while
        ' the unpaid S3 stays: 80 + 1500 + 1000 - 30 = 2550.
        Assert.Equal({"S2,103,水费,80", "S1,101,租金,1500", "S1,101,押金,1000", "S3,103,维修费,-30", ",,,2550"}, Cells("账单明细报表_Table1", "Serial", "RoomName", "CostName", "Subtotal"))
        Act("node 账单明细报表.TreeView1 r103")
        ' Choosing node r103 keeps only that room's bills: 80 - 30 = 50.
        Assert.Equal({"S2,水费,80", "S3,维修费,-30", ",,50"}, Cells("账单明细报表_Table1", "Serial", "CostName", "Subtotal"))
        Act("set 报表中心.TopicBar1 经手人统计报表")
        ' 账单数 counts serials, so 王五's three bills under S1 and S3 count as 2. O'Neil carries an
        ' apostrophe, the character that also delimits text in the filter strings this project
        ' uses.
        Assert.Equal({"O'Neil,1,80,0", "王五,2,2500,-30", ",3,2580,-30"}, Cells("经手人统计报表_Table1", "Manager", "账单数", "收入", "支出"))
    End Sub

    <Fact>
    Public Sub LeaseExpiryListsTheLeasesOfTheChosenRoomsEndingInTheRange()
        Building()
        Lease("r101", Today.AddYears(-1), Today.AddDays(-30))
        Lease("r102", Today.AddYears(-1), Today)
        Lease("r103", Today.AddYears(-1), Today.AddDays(-31))
        Lease("r101", Today, Today.AddDays(1))
        Act("open 合同到期汇总")
        ' Leases ending between 30 days ago and today are listed. r103's lease ended 31 days ago
        ' and r101's second lease ends tomorrow, so both are left out.
        Assert.Equal({"101,张三", "102,张三"}, Cells("合同到期汇总_Table1", "RoomName", "CustName"))
        Act("node 合同到期汇总.TreeView1 r102")
        Assert.Equal({"102,张三"}, Cells("合同到期汇总_Table1", "RoomName", "CustName"))
    End Sub

    <Fact>
    Public Sub IncomePerRoomAndFeeAndDueAndReceivedPerFeeWithTheirTotals()
        Building()
        Bill("租金", "收", 1500, Today, room:="r101")
        Bill("水费", "收", 80, Today, room:="r101")
        Bill("租金", "收", 1200, Today, room:="r103")
        Bill("租金", "收", 300, Today, paid:=False, room:="r103")
        Bill("押金", "收", 900, Today, state:="作废", room:="r101")
        Bill("水费", "收", 60, Today.AddDays(-40), room:="r103")
        Act("open 收入管理")
        Assert.Equal({"101,80,1500,1580", "103,0,1200,1200", ",80,2700,2780"}, Cells("收入管理_Table1", "RoomName", "水费", "租金", "合计"))
        Act("open 应收实收汇总报表")
        ' 应收实收汇总报表 counts the 60 from 40 days ago in 水费's 140. 租金's unpaid 300 goes to 应收, and the
        ' void 押金 appears nowhere.
        Assert.Equal({"水费,0,140", "租金,300,2700", ",300,2840"}, Cells("应收实收汇总报表_Table1", "CostName", "应收", "实收"))
    End Sub

    <Fact>
    Public Sub TheMainMenuOpensTheBillsOfThisOrLastMonthOrAll()
        Dim month = New Date(Today.Year, Today.Month, 1)
        Bill("租金", "收", 500, month)
        Bill("水费", "收", 80, month.AddDays(-1))
        ' This bill sits in last month's calendar month one year earlier, so 上月账单 must match the
        ' year as well as the month to leave it out.
        Bill("押金", "收", 900, month.AddMonths(-1).AddYears(-1))
        Act("open 主界面", "set 主界面.查询账单 本月账单")
        Assert.Equal(CDbl(Today.Month), Forms("月账单").Controls("月份").Value)
        Assert.Equal({"租金"}, Cells("月账单_Table1", "CostName"))
        Act("set 主界面.查询账单 上月账单")
        Assert.Equal({"水费"}, Cells("月账单_Table1", "CostName"))
        Act("set 主界面.查询账单 全部账单")
        Assert.True(Forms("账单管理").Opened)
    End Sub

    <Fact>
    Public Sub EachRoomOfTheBuildingGetsItsPostedSumPerFeeColumn()
        Building()
        Bill("租金", "收费", 500, Today, room:="r101")
        Bill("租金", "收费", 200, Today, paid:=False, room:="r101")
        Bill("维修费", "付", -80, Today, room:="r103")
        Bill("水费", "收费", 60, Today, state:="作废", room:="r102")
        Act("open 财务中心")
        ' Each room of the building gets a row, even one with no posted bill. The unpaid 200 and
        ' the void 水费 are left out.
        Assert.Equal({"A栋,1层,101,500,0,0,500", "A栋,1层,102,0,0,0,0", "A栋,1层,103,0,0,-80,-80"}, Cells("财务中心_Table_时段", "楼房名称", "所在楼层", "房间名称", "租金", "水费", "维修费.", "合计"))
    End Sub

    <Fact>
    Public Sub TheYearTableSumsEachMonthOfTheDataThatExecuteNames()
        Dim jan = New Date(Today.Year, 1, 15), dec = New Date(Today.Year, 12, 15)
        Bill("租金", "收", 1000, jan)
        Bill("租金", "收", 500, dec)
        Bill("租金", "收", 700, jan.AddYears(-1))
        Bill("水费", "收", 30, jan, state:="作废")
        ' This 用量计费 row is the only 抄表 bill. Its 80 in January is what the 抄表账单 view keeps.
        AddRow("tb_Bill", "CostName", "水费", "CostType", "用量计费", "Subtotal", 80, "AddDate", jan, "State", "正常")
        Lease("r1", jan, dec)
        Lease("r2", jan.AddYears(-1), jan)
        Act("open 年度统计表")
        ' The 700 from last year and the void 30 are left out, so 水费 shows only the 80.
        Assert.Equal({"水费,80,0,80", "租金,1000,500,1500"}, Cells("年度统计表_Table1", "项目", "1月", "12月", "合计"))
        Act("click 年度统计表.抄表账单")
        Assert.Equal({"水费,80,0,80"}, Cells("年度统计表_Table1", "项目", "1月", "12月", "合计"))
        Act("click 年度统计表.合同客户")
        ' Only r1's lease starts this year, so 新签合同 is 1 in January. r2's lease ends in January
        ' and r1's in December, which gives 到期合同 a total of 2.
        Assert.Equal({"新签合同,1,0,1", "到期合同,1,1,2"}, Cells("年度统计表_Table1", "项目", "1月", "12月", "合计"))
    End Sub

    <Fact>
    Public Sub HomeCountsTheLeasesBegunAndEndedPerMonthOrYear()
        Building()
        Dim y = Today.Year
        Lease("r101", New Date(y, 1, 10), New Date(y, 12, 20))
        Lease("r102", New Date(y - 2, 3, 1), New Date(y - 1, 3, 1))
        Act("open 首页", "set 首页.月 True")
        Dim rows = Cells("首页_Tab_收支统计", "时间", "出租", "退租")
        ' By month there are twelve rows. r101 starts in January and ends in December, while
        ' r102's dates lie in earlier years and leave March empty.
        Assert.Equal({"12", "1月,1,0", "3月,0,0", "12月,0,1"}, {CStr(rows.Length), rows(0), rows(2), rows(11)})
        Dim chart As WinForm.Chart = Forms("首页").Controls("Chart1")
        Assert.Equal({"首页_Tab_收支统计", "时间", "出租", "退租"}, {chart.DataSource, chart.SeriesList(0).X.DataField, chart.SeriesList(0).Y.DataField, chart.SeriesList(1).Y.DataField})
        Act("set 首页.年 True")
        ' By year the rows run from the earliest lease year to this one. y - 2 has r102's start, y
        ' - 1 its end, and y both of r101's dates.
        Assert.Equal({y - 2 & "年,1,0", y - 1 & "年,0,1", y & "年,1,1"}, Cells("首页_Tab_收支统计", "时间", "出租", "退租"))
        Act("click 首页.tj_sx")
        ' tj_sx switches the table back to the lease list, whose first column is 类型.
        Assert.Equal("类型", Tables("首页_Tab_收支统计").Cols(0).Name)
    End Sub
End Class
