' Charge lines, booking, meter readings, the bill detail's state and the bill list's total, driven as the start drives them.
Imports Foxtable

<Collection("project")>
Public Class BookkeepingTests
    Inherits HostCulture

    ' A leased room (20 m²) with rent billed to 01-31, a fee by area and a metered item with an earlier reading.
    Public Sub New()
        ' Each test builds on the project opened here, and the Act steps below add their rows on
        ' top of it, so the tests do not share state.
        TestProject.OpenCopy()
        ' Floor f1 hangs under building b1, which is how booked lines end up with louID b1. The
        ' old rent bill ends 01-31, so the next rent period starts 02-01. Reading m0 is already
        ' 已记账, so its 120 serves only as the previous reading. The last step puts the cursor on
        ' the room's row of 出租管理_Table1 before any test opens 记账管理.
        Act("add tb_HousGroup ID=b1|GroupName=A栋|Level=楼", "add tb_HousGroup ID=f1|ParentID=b1|GroupName=第1层|Level=层",
            "add tb_RoomInfo ID=r1|GroupID=f1|RoomName=101|RoomArea=20|IsUseing=True",
            "add tb_RentManage ID=rent1|RoomID=r1|RentStatus=在租|StartDate=2026-01-01",
            "add tb_RoomCost ID=c1|RoomID=r1|ItemID=cost-zj|CostSelect=True|CostName=租金|CostType=按月计费|CostPrice=800|CostCycle=1|Precision=2|CostSort=1",
            "add tb_RoomCost ID=c2|RoomID=r1|ItemID=i2|CostSelect=True|CostName=物业费|CostType=面积计费|CostPrice=2.555|CostCycle=3|Precision=1|CostSort=2",
            "add tb_RoomCost ID=c3|RoomID=r1|ItemID=i3|CostSelect=True|CostName=电费|CostType=用量计费|CostPrice=1.2|CostCycle=1|Precision=2|CostSort=3",
            "add tb_Bill Serial=old|roomID=r1|rentID=rent1|CostName=租金|State=正常|Enddate=2026-01-31|Subtotal=800",
            "add tb_MeterRead ID=m0|RoomID=r1|ItemID=i3|本次读数=120|抄表日期=2026-11-01|状态=已记账",
            "add sys_Config Name=经手人|Value=王五", "cell 出租管理_Table1 0 RoomName")
    End Sub

    Private Shared Function Column(table As String, name As String) As String
        ' Values are formatted with the invariant culture, so 51.1 and 36.6 compare with a dot
        ' whatever culture HostCulture sets.
        Return String.Join(",", Tables(table).Rows.Select(Function(r) Convert.ToString(r(name), Globalization.CultureInfo.InvariantCulture)))
    End Function

    <Fact>
    Public Sub FeeStandardsBecomeLinesAndBookingWritesOneSerialThatIsListedAndPrinted()
        ' 工本费 is added by hand, and 刷新 then appends the room's fee standards in CostSort order
        ' after it.
        Act("open 记账管理", "add 记账管理_ChTable CostName=工本费|ItemID=t1|costID=t1", "click 记账管理.刷新")
        Assert.Equal("工本费,租金,物业费,电费", Column("记账管理_ChTable", "CostName"))
        ' Rent counts one month and the area fee counts RoomArea 20. Both the hand-added line and
        ' the metered line stay 0 until a reading is booked.
        Assert.Equal("0,1,20,0", Column("记账管理_ChTable", "shuliang"))
        ' 800 × 1 = 800; 2.555 × 20 = 51.1, shown with Precision 1. The three-month CostCycle
        ' changes the period, not the amount.
        Assert.Equal("0,800,51.1,0", Column("记账管理_ChTable", "xiaoji"))
        Dim rent = Tables("记账管理_ChTable").Rows(1)
        ' Rent continues the day after the old bill's Enddate of 01-31 and runs one month. The
        ' area fee has no bill yet, so it starts at the lease's 01-01 and its three-month cycle
        ' ends on 03-31.
        Assert.Equal(#2/1/2026#, rent("StartDate"))
        Assert.Equal(#2/28/2026#, rent("EndDate"))
        Assert.Equal(#3/31/2026#, Tables("记账管理_ChTable").Rows(2)("EndDate"))
        Dim header = Tables("记账管理_Table_账单").Rows(0)
        Assert.Equal({"字号", Date.Today, "王五"}, {header("字号-"), header("记账日期"), header("经手人")})
        ' With no 字号 and no line ticked, 抄表 prints nothing and writes no bill, so only the old
        ' bill remains.
        Assert.Equal("", Printed("click 记账管理.抄表"))
        Assert.Equal(1, DataTables("tb_Bill").Select("").Count)
        ' Only rent and the area fee are ticked, so only those two become bill lines under one
        ' serial.
        Act("edit 记账管理_Table_账单 0 字号 收", "edit 记账管理_Table_账单 0 支付方式 现金", "cell 记账管理_ChTable 1 select", "cell 记账管理_ChTable 2 select")
        Dim receipt = Printed("click 记账管理.抄表")
        Dim serial As String = Vars("Serial")
        Dim lines = DataTables("tb_Bill").Select("Serial='" & serial & "'")
        Assert.Equal("租金,物业费", String.Join(",", lines.Select(Function(b) b("CostName"))))
        ' Every line takes the header's type and payment, the 经手人 from sys_Config, the room and
        ' lease, and the building above the room's floor.
        Assert.All(lines, Sub(b) Assert.Equal({"收", "现金", "王五", "正常", "r1", "rent1", "b1", "False", "False"},
                                                {b("BookType"), b("Payment"), b("Manager"), b("State"), b("roomID"), b("rentID"), b("louID"), CStr(b("IsHouston")), CStr(b("IsOK"))}))
        Assert.Equal(#3/31/2026#, lines(1)("Enddate"))
        ' The receipt total is 800 + 51.1 = 851.10.
        Assert.Contains("合计" & vbTab & "851.10", receipt)
        Assert.False(Vars("dy"))
        Act("open 账单管理")
        Assert.Contains(serial, Column("账单管理_Table_已收账单", "Serial"))
        Act("click 记账管理.刷新")
        ' After booking, rent ends 02-28, so a refresh moves its start to 03-01.
        Assert.Equal(#3/1/2026#, Tables("记账管理_ChTable").Rows(1)("StartDate"))
    End Sub

    <Fact>
    Public Sub AReadingSavedAndBookedPutsUsageTimesPriceOnTheLine()
        ' anniu on the metered line lists the stored reading m0 and a new row whose 上次读数 is m0's
        ' 120.
        Act("open 记账管理", "cell 记账管理_ChTable 2 anniu")
        Assert.Equal("m0,120", Tables("记账管理_Table_抄表").Rows(0)("ID") & "," & Tables("记账管理_Table_抄表").Rows(1)("上次读数"))
        Act("edit 记账管理_Table_抄表 1 本次读数 150.5", "cell 记账管理_Table_抄表 1 保存")
        Dim saved = DataTables("tb_MeterRead").Find("本次读数=150.5")
        Assert.Equal({"r1", "i3", "未记账"}, {saved("RoomID"), saved("ItemID"), saved("状态")})
        ' Booking the saved reading gives quantity 150.5 − 120 = 30.5 and amount 30.5 × 1.2 =
        ' 36.6. It also ticks the line and marks the reading 已记账.
        Act("cell 记账管理_Table_抄表 1 记账")
        Dim line = Tables("记账管理_ChTable").Rows(2)
        Assert.Equal("30.5,36.6,True", String.Join(",", {line("shuliang"), line("xiaoji"), line("select")}))
        Assert.Equal("已记账", saved("状态"))
        ' Booking the already-booked m0 row and refreshing leaves the quantity from the newer
        ' reading in place.
        Act("cell 记账管理_Table_抄表 0 记账", "click 记账管理.刷新")
        line = Tables("记账管理_ChTable").Rows(2)
        Assert.Equal("30.5,36.6", line("shuliang") & "," & line("xiaoji"))
        Act("open 抄表")
        ' The 抄表 form lists both readings plus a blank row (shown as 0) whose previous reading is
        ' the latest, 150.5.
        Assert.Equal("120,150.5,0", Column("抄表_Table_抄表", "本次读数"))
        Assert.Equal(150.5, Tables("抄表_Table_抄表").Rows(2)("上次读数"))
        Act("cell 记账管理_ChTable 2 select", "click 记账管理.记账", "click 记账管理.刷新")
        ' Once the line is booked, no unbooked reading is left, so a refresh shows a quantity of
        ' 0.
        Assert.Equal(0.0, Tables("记账管理_ChTable").Rows(2)("shuliang"))
    End Sub

    <Fact>
    Public Sub TheChargePlanOpenedFromTheMainWindowListsTheNextStartOfEachFeeAndOpensBookkeeping()
        Act("open 主界面", "click 主界面.收费计划")
        ' Rows pair each fee's next start with its cycle. The area fee (3) and the metered fee (1)
        ' start at the lease's 01-01 because they have no bill. Rent starts 02-01, after its bill.
        Assert.Equal("2026-01-01:3,2026-01-01:1,2026-02-01:1", String.Join(",", Tables("收费计划_Table1").Rows.Select(Function(r) Format(r("起始日期"), "yyyy-MM-dd") & ":" & r("收费周期"))))
        Act("cell 收费计划_Table1 0 操作")
        Assert.True(Forms("记账管理").Opened)
    End Sub

    <Fact>
    Public Sub TheDetailOpensWithTheBillsStateAndTheListTotalsInManagementMode()
        Act("add tb_Bill Serial=B1|CostName=房租|Subtotal=1000|State=正常|IsHouston=True|IsOK=False",
            "add tb_Bill Serial=B2|CostName=押金|Subtotal=2000|State=坏账|IsHouston=False|IsOK=False", "open 账单管理", "dclick 账单管理_Table_已收账单 1 Serial")
        ' Reads the four check boxes in a fixed order: 入账, 结账, 正常, 坏账.
        Dim Boxes = Function() String.Join(",", {"入账", "结账", "正常", "坏账"}.Select(Function(n) Forms("账单详情").Controls(n).Checked))
        Assert.Equal("True,False,True,False", Boxes())
        ' A second B1 line is added while the detail is open. After the Yes answer, 结账 ticks the
        ' 结账 box and the detail lists both B1 lines.
        Act("add tb_Bill Serial=B1|CostName=水费|Subtotal=50|State=正常|IsHouston=True", "answer Yes", "click 账单详情.结账")
        Assert.Equal("True,True,True,False", Boxes())
        Assert.Equal("房租,水费", Column("账单详情_ChTable", "CostName"))
        Act("close 账单详情", "dclick 账单管理_Table_已收账单 2 Serial")
        ' B2 is 坏账 and not IsHouston, so only the last box is ticked.
        Assert.Equal("False,False,False,True", Boxes())
        Act("add tb_Bill Serial=B3|CostName=电费|Subtotal=7|State=正常", "click 账单管理.btn_管理账单模式")
        Assert.Equal("Subtotal", Vars("stol"))
        ' The list shows one row per serial; the two B1 lines appear once. It ends with a total
        ' row whose Serial is empty.
        Assert.Equal("old,B1,B2,B3,", Column("账单管理_Table_已收账单", "Serial"))
        ' The total is 800 + 1000 + 50 + 2000 + 7 = 3857, which includes both B1 lines.
        Assert.Equal(3857.0, Tables("账单管理_Table_已收账单").Rows.Last()("Subtotal"))
    End Sub
End Class
