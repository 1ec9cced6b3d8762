' Bills, the rental-management form and lease entry, driven as the start drives them.
Imports Foxtable

''' <summary>
''' Tests in one xUnit collection never run in parallel. The forms, tables and Vars they reach are
''' shared project state, so two tests running at once would tread on each other.
''' </summary>
<Collection("project")>
Public Class LeaseTests
    Inherits HostCulture

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts on a fresh copy of the
    ''' project. The implicit base constructor runs before this body, so the zh-CN culture is
    ''' already set when the copy opens.
    ''' </summary>
    Public Sub New()
        TestProject.OpenCopy()
    End Sub

    ''' <summary>
    ''' The two B1 rows make one bill with two items, and B2 is a bill with one item. The list shows
    ''' B1 once with Subtotal 1050 (1000 + 50). Column reads rows in the order they were added, so
    ''' "True,True,False" means both B1 rows, then B2.
    ''' </summary>
    Private Shared Sub Bills()
        Act("add tb_Bill Serial=B1|CostName=房租|Subtotal=1000|State=正常|Payment=现金|Price=1000|CostUnit=元/月|IsHouston=False|IsOK=False",
            "add tb_Bill Serial=B1|CostName=水费|Subtotal=50|State=正常|Payment=现金|IsHouston=False|IsOK=False",
            "add tb_Bill Serial=B2|CostName=押金|Subtotal=2000|State=正常|Payment=现金|IsHouston=False|IsOK=False")
    End Sub

    Private Shared Function Column(table As String, name As String) As String
        ' Deleted rows stay in Rows until changes are accepted, and reading a field of one throws.
        ' Filtering them out also lets a removed bill vanish from the result.
        Dim rows = DataTables(table).BaseTable.Rows.Cast(Of Data.DataRow).Where(Function(r) r.RowState <> Data.DataRowState.Deleted)
        ' Convert.ToString turns DBNull into "". A blank cell therefore gives an empty item, as in
        ' ",13812345678", and a table with no rows gives "".
        Return String.Join(",", rows.Select(Function(r) Convert.ToString(r(name))))
    End Function

    Private Shared Function Shown(table As String, name As String) As String
        ' Reads what the grid shows after its filter, not the stored rows. The values are sorted
        ' with the current culture's comparer, so the result does not depend on the grid's own row
        ' order.
        Return String.Join(",", Tables(table).Rows.Select(Function(r) CStr(r(name))).OrderBy(Function(v) v))
    End Function

    <Fact>
    Public Sub TheBillListPostsSettlesOncePrintsAndOpensTheDetail()
        Bills()
        Act("open 账单管理")
        Assert.Equal("B1,B2", Shown("账单管理_Table_已收账单", "Serial"))
        Assert.Equal("1050,2000", Shown("账单管理_Table_已收账单", "Subtotal"))
        ' "answer Yes" queues the reply before the confirmation is raised, so it must come before
        ' the step that asks. Act returns the messages shown, here the single prompt.
        Assert.Equal({"您确认该收费进账吗?"}, Act("answer Yes", "cell 账单管理_Table_已收账单 0 入账"))
        ' Row 0 of the list stands for serial B1 as a whole, so both of its stored rows change and
        ' B2 stays False.
        Assert.Equal("True,True,False", Column("tb_Bill", "IsHouston"))
        Act("answer Yes", "cell 账单管理_Table_已收账单 0 结账")
        Assert.Equal("True,True,False", Column("tb_Bill", "IsOK"))
        ' Once IsOK is set, a second 结账 on the same bill shows no prompt or message at all.
        Assert.Empty(Act("cell 账单管理_Table_已收账单 0 结账"))
        ' Row 1 is B2, whose only item is 押金, so it prints the other receipt heading than B1 does.
        ' Printed returns the printed text.
        Assert.StartsWith("押金收据", Printed("cell 账单管理_Table_已收账单 1 打印"))
        Assert.StartsWith("收款收据", Printed("cell 账单管理_Table_已收账单 0 打印"))
        ' The detail opens with its grid filtered to the serial of the clicked row, B2 here.
        Act("dclick 账单管理_Table_已收账单 1 Serial")
        Assert.True(Forms("账单详情").Opened)
        Assert.Equal("B2", Shown("账单详情_Table1", "Serial"))
    End Sub

    <Fact>
    Public Sub SortingTheBillListAddsTheGrandTotalOfTheColumnInStol()
        Bills()
        Act("open 账单管理")
        ' The AfterSort handler reads the column to total from Vars("stol"). The event is raised
        ' by hand because no real sort happens.
        Vars("stol") = "Subtotal"
        Dim table = Tables("账单管理_Table_已收账单")
        table.Raise("AfterSort", New SortEventArgs(table))
        ' The total appended as the last row is 1000 + 50 + 2000 = 3050, summed over stored items
        ' rather than over the grouped rows.
        Assert.Equal(3050.0, table.Rows.Last()("Subtotal"))
        Assert.Equal("总计", table.Rows.Last()("Caption"))
    End Sub

    <Fact>
    Public Sub TheBillDetailChangesEveryRowOfItsSerialAndSaves()
        Bills()
        ' The 详情 cell of row 0 opens the detail for B1, so ChTable lists only B1's two items.
        Act("open 账单管理", "cell 账单管理_Table_已收账单 0 详情")
        Assert.Equal("房租,水费", Shown("账单详情_ChTable", "CostName"))
        ' The Payment cell is entered before it is edited. The edit on one row is then copied to
        ' every row of the same serial, giving 微信 on both B1 rows while B2 keeps 现金.
        Act("cell 账单详情_Table1 0 Payment", "edit 账单详情_Table1 0 Payment 微信")
        ' Entering the cell sets the column's ComboList so that a 管理... choice follows an empty
        ' first entry.
        Assert.Equal("|管理...", Tables("账单详情_Table1").Cols("Payment").ComboList)
        Assert.Equal("微信,微信,现金", Column("tb_Bill", "Payment"))
        ' Each state button rewrites State on every row of the open serial, and leaves other
        ' serials alone.
        Act("click 账单详情.坏账")
        Assert.Equal("坏账,坏账,正常", Column("tb_Bill", "State"))
        ' 正常 opens ticked, as the bill was: unticking it does nothing, ticking it again restores the state.
        Act("click 账单详情.正常", "click 账单详情.正常")
        Assert.Equal("正常,正常,正常", Column("tb_Bill", "State"))
        ' Saving reports its one message and then closes the form.
        Assert.Equal({"保存成功!"}, Act("click 账单详情.保存"))
        Assert.False(Forms("账单详情").Opened)
    End Sub

    <Fact>
    Public Sub SettlingIsRefusedBeforePostingAndLocksTheBill()
        Bills()
        Act("open 账单管理", "cell 账单管理_Table_已收账单 0 详情")
        ' Before IsHouston is set, 结账 is refused. The checkbox is put back to unticked and nothing
        ' is written.
        Assert.Equal({"请先入账,再结账"}, Act("click 账单详情.结账"))
        Assert.False(Forms("账单详情").Controls("结账").Checked)
        Assert.Equal("False,False,False", Column("tb_Bill", "IsOK"))
        ' Unlike the list's 入账 cell, this button is used here without a queued answer.
        Act("click 账单详情.入账")
        Assert.Equal("True,True,False", Column("tb_Bill", "IsHouston"))
        ' The confirmation for 结账 still needs a queued Yes.
        Act("answer Yes", "click 账单详情.结账")
        Assert.Equal("True,True,False", Column("tb_Bill", "IsOK"))
        ' After settling, entering a cell in either grid must not start editing, so both item
        ' grids are locked.
        Act("cell 账单详情_Table1 0 Payment", "cell 账单详情_ChTable 0 Price")
        Assert.False(Tables("账单详情_Table1").Editing)
        Assert.False(Tables("账单详情_ChTable").Editing)
    End Sub

    <Fact>
    Public Sub DeletingIsRefusedBeforeVoiding()
        Bills()
        Act("open 账单管理", "cell 账单管理_Table_已收账单 0 详情")
        ' While the bill is not 作废, 删除 only shows this message and all three rows remain.
        Assert.Equal({"只有作废的账单才可以删除,如要删除,请先作废账单!"}, Act("click 账单详情.删除"))
        Assert.Equal("B1,B1,B2", Column("tb_Bill", "Serial"))
        ' The button is named with a trailing hyphen. After confirmation it sets 作废 on both B1
        ' rows.
        Act("answer Yes", "click 账单详情.作废-")
        Assert.Equal("作废,作废,正常", Column("tb_Bill", "State"))
        ' Reopening shows no messages, and the checkbox reflects the stored 作废 state.
        Assert.Empty(Act("close 账单详情", "cell 账单管理_Table_已收账单 0 详情"))
        Assert.True(Forms("账单详情").Controls("作废-").Checked)
        Act("answer Yes", "click 账单详情.删除")
        ' Both B1 rows are removed. Column skips rows marked Deleted, so only B2 is listed.
        Assert.Equal("B2", Column("tb_Bill", "Serial"))
    End Sub

    Private Shared Sub Rooms()
        ' Each room covers one status the filters separate. r3's customer name holds an
        ' apostrophe, which the search box must put into a filter expression without breaking it.
        ' r5 is the only room with IsUseing False and a DZdate, set three days ago.
        Act("add tb_RoomInfo ID=r1|RoomName=101|IsUseing=True|RentalStatus=已租|IsArrears=True|CustName=张三|Tips=101张三",
            "add tb_RoomInfo ID=r2|RoomName=102|IsUseing=True|RentalStatus=未租",
            "add tb_RoomInfo ID=r3|RoomName=103|IsUseing=True|RentalStatus=已租|IsArrears=False|IsHouston=True|FlagType=星标|CustName=O'Neil",
            "add tb_RoomInfo ID=r4|RoomName=104|IsUseing=True|RentalStatus=预定",
            "add tb_RoomInfo ID=r5|RoomName=105|IsUseing=False|RentalStatus=逾期|DZdate=today-3")
    End Sub

    <Fact>
    Public Sub TheRoomFiguresCountRoomsLeasesArrearsAndOccupancy()
        ' Before any room exists, every figure is zero and the last one reads 0%.
        Act("open 专业租赁服务")
        Assert.Equal({"0", "0", "0", "0", "0", "0%"}, Figures())
        Rooms()
        Act("add tb_RentManage ID=z1|RoomID=r1|RentStatus=在租|StartDate=today-90|EndDate=today-3",
            "add tb_RentManage ID=z3|RoomID=r3|RentStatus=在租|StartDate=today-90|EndDate=today-2",
            "add tb_RentManage ID=z4|RoomID=r4|RentStatus=预定|StartDate=today-90",
            "add tb_RoomCost RoomID=r1|CostName=押金|CostType=押金|CostSelect=True",
            "add tb_RoomCost RoomID=r1|CostName=房租|CostType=按月计费|FeeAging=后收费|CostCycle=1|CostSelect=True",
            "add tb_RoomCost RoomID=r3|CostName=押金|CostType=押金|CostSelect=True",
            "add tb_RoomCost RoomID=r4|CostName=押金|CostType=押金|CostSelect=True",
            "add tb_Bill roomID=r1|rentID=z1|CostName=押金|State=正常",
            "add tb_Bill roomID=r1|rentID=z1|CostName=房租|State=正常|Enddate=today-62",
            "open 专业租赁服务")
        ' Four rooms have IsUseing True, and two of them are 已租. The last figure matches 2 of 4 as
        ' a percentage.
        Assert.Equal({"4", "2", "1", "2", "1", "50%"}, Figures())
        ' The form is reopened after each add because the figures are computed when it opens. A
        ' voided 押金 bill for r3 leaves the fourth figure at 2.
        Act("add tb_Bill roomID=r3|rentID=z3|CostName=押金|State=作废", "open 专业租赁服务")
        Assert.Equal("2", Figures()(3))
        ' A 押金 bill for r3 in state 正常 takes r3 out of that count.
        Act("add tb_Bill roomID=r3|rentID=z3|CostName=押金|State=正常", "open 专业租赁服务")
        Assert.Equal("1", Figures()(3))
        ' r1's last 房租 bill ended 62 days ago with CostCycle 1. A new 房租 bill ending today takes
        ' r1 out too, leaving 0.
        Act("add tb_Bill roomID=r1|rentID=z1|CostName=房租|State=正常|Enddate=today", "open 专业租赁服务")
        Assert.Equal("0", Figures()(3))
    End Sub

    Private Shared Function Figures() As String()
        ' Labels fk0 to fk5 in order. Range(0, 6) yields indexes 0 through 5.
        Return Enumerable.Range(0, 6).Select(Function(i) CStr(Forms("专业租赁服务").Controls("fk" & i).Text)).ToArray()
    End Function

    <Fact>
    Public Sub EachStatusLinkFiltersTheRoomGrid()
        Rooms()
        Act("open 出租管理")
        ' Each entry is "link text:expected IDs", with the IDs in the sorted order Shown produces.
        ' r3 appears under both 待进账提醒 and 未欠费提醒, and r5 under both of the last two links.
        For Each link In {"全部房屋:r1,r2,r3,r4,r5", "已租房屋:r1,r3", "未租房屋:r2", "预定房屋:r4", "星标房屋:r3", "已欠费提醒:r1",
                          "待进账提醒:r3", "未欠费提醒:r3", "合同逾期提醒:r5", "租金递增提醒:r5"}
            Dim parts = link.Split(":"c)
            Act("set 出租管理.通用主题链接表 " & parts(0))
            Assert.Equal(parts(1), Shown("出租管理_Table1", "ID"))
            ' Choosing a link also appends " - " and the link text to the title label.
            Assert.EndsWith(" - " & parts(0), Forms("出租管理").Controls("biaoti").Text)
        Next
    End Sub

    <Fact>
    Public Sub TheSearchBoxTreeAndTipsFilterTheRooms()
        Rooms()
        ' Entering the box clears its placeholder text, so the first typed character does not join
        ' the hint.
        Act("open 出租管理", "event 出租管理.模糊查找 Enter")
        Assert.Equal("", Forms("出租管理").Controls("模糊查找").Text)
        ' The apostrophe in O'Neil must reach the filter quoted, or the filter would fail instead
        ' of finding r3.
        Act("set 出租管理.模糊查找 O'Neil")
        Assert.Equal("r3", Shown("出租管理_Table1", "ID"))
        ' An empty box on Leave brings the placeholder back and removes the filter, so all five
        ' rooms show again.
        Act("set 出租管理.模糊查找 ", "event 出租管理.模糊查找 Leave")
        Assert.Equal("输入房号,租客姓名或电话查找", Forms("出租管理").Controls("模糊查找").Text)
        Assert.Equal(5, Tables("出租管理_Table1").Rows.Count)
        ' FindRow gives the row's index in the grid. Hovering over RoomName there shows that
        ' room's Tips text as the tooltip.
        Act("hover 出租管理_Table1 " & Tables("出租管理_Table1").FindRow("ID='r1'") & " RoomName")
        Assert.Equal("101张三", Tables("出租管理_Table1").ToolTip)
        ' Builds one area, one building, one floor and one room through the building dialog, then
        ' rebuilds the tree. Picking the room node puts the title back to 全部房屋.
        Act("open 房屋设置", "click 房屋设置.btn_集中式楼房", "set 集中式楼房.Com_quyu 东区", "set 集中式楼房.Txt_lfName A栋",
            "set 集中式楼房.Num_lcNum 1", "set 集中式楼房.TabControl 1", "set 集中式楼房.Num_fjNum 1", "click 集中式楼房.btnAdd",
            "click 出租管理.刷新关联树", "node 出租管理.TreeView1 101")
        Assert.Equal("全部房屋", Forms("出租管理").Controls("biaoti").Text)
        ' In other forms, a tree node sets Vars("rms") to its path of area, building and floor,
        ' joined by spaces.
        Act("open 收入管理", "node 收入管理.TreeView1 A栋")
        Assert.Equal("东区 A栋", Vars("rms"))
        Act("open 合同到期汇总", "node 合同到期汇总.TreeView1 第1层")
        Assert.Equal("东区 A栋 第1层", Vars("rms"))
        Dim tree = Forms("出租管理").Controls("TreeView1")
        ' Checking the top node ticks its descendants down four levels: area, building, floor and
        ' room.
        tree.Nodes(0).Checked = True
        Assert.True(tree.Nodes(0).Nodes(0).Nodes(0).Nodes(0).Checked)
    End Sub

    <Fact>
    Public Sub TheContractAndCustomerTabsBuildTheirGridsAndFilters()
        ' Tab 2 opens with a start date 90 days back and the matching quick pick. The page for
        ' owner contracts is hidden until it is chosen.
        Act("open 出租管理", "set 出租管理.TabControl1 2")
        Dim form = Forms("出租管理")
        Assert.Equal(Date.Today.AddDays(-90), form.Controls("ht_Date_开始").Value)
        Assert.Equal("3个月内", form.Controls("ht_Com_日期快选").Value)
        Assert.False(form.Controls("ht_TopicBar3").Pages("业主合同").Visible)
        Act("add 出租管理_ht_Table2 CustName=张三|RentType=租客|RentStatus=逾期", "add 出租管理_ht_Table2 CustName=李四|RentType=租客|RentStatus=新签",
            "add 出租管理_ht_Table2 CustName=王五|RentType=业主|RentStatus=逾期", "set 出租管理.ht_TopicBar3 租客合同:逾期合同")
        Assert.Equal("张三", Shown("出租管理_ht_Table2", "CustName"))
        Act("set 出租管理.ht_TopicBar3 业主合同:全部合同")
        Assert.Equal("王五", Shown("出租管理_ht_Table2", "CustName"))
        ' The chosen link is marked with Accept.ico.
        Assert.Equal("Accept.ico", form.Controls("ht_TopicBar3").Pages("业主合同").Links("全部合同").ImageFile)
        ' The quick pick moves the start date, here to 7 days back.
        Act("set 出租管理.ht_Com_日期快选 7天内")
        Assert.Equal(Date.Today.AddDays(-7), form.Controls("ht_Date_开始").Value)
        Assert.Contains("王五", Printed("click 出租管理.ht_btn_打印"))
        ' Double-clicking a contract opens 账单管理.
        Act("dclick 出租管理_ht_Table2 0 CustName")
        Assert.True(Forms("账单管理").Opened)
        Act("close 账单管理", "set 出租管理.切换模式 图标模式", "click 出租管理.隐藏管理标签页")
        ' Config with "" and 2 reads the stored setting, so both choices persist. The hidden-tab
        ' flag comes back as the string "True".
        Assert.Equal("图标模式", Functions.Execute("Config", "切换模式", "", 2))
        Assert.Equal("True", Functions.Execute("Config", "隐藏管理标签页", "", 2))
        ' Hiding the management tabs moves the selection back to tab 0.
        Assert.Equal(0, form.Controls("TabControl1").SelectedIndex)
        Act("set 出租管理.TabControl1 4")
        ' The customer tab defaults its start date to 12 months back.
        Assert.Equal(Date.Today.AddMonths(-12), form.Controls("kh_Date_开始").Value)
        ' custype decides which form a double-clicked customer opens: 入住登记 for 租客管理 and 业主信息 for
        ' 业主管理.
        Act("add 出租管理_kh_Table CustName=张三", "set 出租管理.custype 租客管理", "dclick 出租管理_kh_Table 0 CustName")
        Assert.True(Forms("入住登记").Opened)
        Act("set 出租管理.custype 业主管理", "dclick 出租管理_kh_Table 0 CustName")
        Assert.True(Forms("业主信息").Opened)
        ' 账单管理 is closed first, so the final Opened check proves the double-click on the bills tab
        ' opened it again.
        Act("close 账单管理", "add tb_Bill Serial=B1|CostType=用量计费|AddDate=today", "set 出租管理.TabControl1 1", "dclick 出租管理_zd_Table 0 Subtotal")
        Assert.True(Forms("账单管理").Opened)
    End Sub

    <Fact>
    Public Sub TheLeaseEndDateFollowsTheYearsAndTheButtonsNameTheSave()
        ' Clicking 2 sets a two-year term. outDay is the day before the start's second
        ' anniversary, which here falls on a leap day.
        Act("open 入住登记", "set 入住登记.inday 2026-03-01", "click 入住登记.2")
        Assert.Equal(#2/29/2028#, Forms("入住登记").Controls("outDay").Value)
        ' 续约 only relabels the save button, to 确认续约.
        Act("click 入住登记.续约")
        Assert.Equal("确认续约", Forms("入住登记").Controls("btnSave").Text)
        ' A one-year term ends the day before the start's anniversary. 预定登记 relabels the button to
        ' 确认预定.
        Act("open 租客信息", "set 租客信息.inday 2026-01-01", "click 租客信息.1", "click 租客信息.预定登记")
        Assert.Equal(#12/31/2026#, Forms("租客信息").Controls("outDay").Value)
        Assert.Equal("确认预定", Forms("租客信息").Controls("btnSave").Text)
    End Sub

    <Fact>
    Public Sub AnEndDateBeforeTheStartIsRefused()
        Const refused = "合同截至日期不可以小于起始日期!"
        Act("open 入住登记", "set 入住登记.inday 2026-03-01")
        ' A refused end date is replaced by the start date rather than kept.
        Assert.Equal({refused}, Act("set 入住登记.outDay 2026-01-01"))
        Assert.Equal(#3/1/2026#, Forms("入住登记").Controls("outDay").Value)
        Act("open 租客信息", "set 租客信息.inday 2026-03-01", "set 租客信息.outDay 2026-06-30")
        Assert.Equal({refused}, Act("set 租客信息.outDay 2026-01-01"))
        Assert.Equal(#3/1/2026#, Forms("租客信息").Controls("outDay").Value)
        Act("set 租客信息.outDay 2026-06-30")
        ' In 租客信息, moving the start past the end shows a second message and snaps inday back to
        ' outDay.
        Assert.Equal({"合同截至日期不可以小于起始日期000!"}, Act("set 租客信息.inday 2026-07-01"))
        Assert.Equal(#6/30/2026#, Forms("租客信息").Controls("inday").Value)
        Act("open 合同管理", "set 合同管理.inday 2026-03-01")
        ' 合同管理 uses that second message for an end date before the start.
        Assert.Equal({"合同截至日期不可以小于起始日期000!"}, Act("set 合同管理.outDay 2026-01-01"))
        Assert.Equal(#3/1/2026#, Forms("合同管理").Controls("outDay").Value)
    End Sub

    <Fact>
    Public Sub AStatusOutsideTheListedOnesIsStillDrawn()
        ' Puts a row with one status value into each of three grids: the bills tab, the contracts
        ' tab and 抄表.
        Act("open 出租管理", "set 出租管理.TabControl1 1", "add 出租管理_zd_Table State=正常", "set 出租管理.TabControl1 2", "add 出租管理_ht_Table2 RentStatus=在租",
            "open 抄表", "add 抄表_Table_抄表 状态=待定")
        For Each cell In {"出租管理_zd_Table.State", "出租管理_ht_Table2.RentStatus", "抄表_Table_抄表.状态"}
            Dim table = Tables(cell.Split("."c)(0)), col = table.Cols(cell.Split("."c)(1))
            ' The bitmap only supplies a Graphics for the handler to draw on. Using disposes both
            ' the bitmap and the Graphics after each cell.
            Using picture As New Drawing.Bitmap(100, 30), graphics = Drawing.Graphics.FromImage(picture)
                Dim e As New DrawCellEventArgs(table, table.Rows.Last(), col, graphics, New Drawing.Rectangle(0, 0, 100, 30), CStr(table.Rows.Last()(col.Name)))
                table.Raise("DrawCell", e)
                ' Each DrawCell handler must clear e.Text, so the grid draws no text of its own
                ' over the cell.
                Assert.Equal("", e.Text)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub TheDepositDueThePhoneCheckAndTheRentIncrease()
        Act("open 入住登记", "set 入住登记.应收押金 3000", "set 入住登记.已收定金 1000")
        ' 需补押金 is 应收押金 minus 已收定金: 3000 − 1000 = 2000.
        Assert.Equal(2000.0, Forms("入住登记").Controls("需补押金").Value)
        Act("set 入住登记.已收定金 3500")
        ' The difference may go negative: 3000 − 3500 = −500.
        Assert.Equal(-500.0, Forms("入住登记").Controls("需补押金").Value)
        Dim phone = Forms("入住登记").Controls("联系电话")
        ' The two numbers differ only in their second digit. The check runs in Validating, which
        ' is raised by hand, and it reports through the control's Error.
        Act("set 入住登记.联系电话 13812345678", "event 入住登记.联系电话 Validating")
        Assert.Equal("", phone.Error)
        Act("set 入住登记.联系电话 12812345678", "event 入住登记.联系电话 Validating")
        Assert.Equal("请输入正确的手机号码!", phone.Error)
        Act("set 入住登记.租金 1000", "add 入住登记_租金递增 递增后金额=0", "add 入住登记_租金递增 递增后金额=0", "cell 入住登记_租金递增 0 递增比例", "edit 入住登记_租金递增 0 递增比例 0.1",
            "cell 入住登记_租金递增 1 递增比例", "edit 入住登记_租金递增 1 递增比例 0.1")
        ' Each row applies its rate to the amount before it: 1000 × 1.1 = 1100, then 1100 × 1.1 =
        ' 1210.
        Assert.Equal("1100,1210", Shown("入住登记_租金递增", "递增后金额"))
        ' a row that is not the current one takes its own rate and place
        Act("edit 入住登记_租金递增 0 递增比例 0.2")
        Assert.Equal("1200,1210", Shown("入住登记_租金递增", "递增后金额"))
        Act("click 入住登记.保存")
        ' Saving writes the grid's rows to tb_RentIncrease as they stand.
        Assert.Equal("1200,1210", Column("tb_RentIncrease", "递增后金额"))
        ' After confirmation, both the grid rows and the stored rows are removed.
        Act("answer Yes", "click 入住登记.删除递增")
        Assert.Empty(Tables("入住登记_租金递增").Rows)
        Assert.Equal("", Column("tb_RentIncrease", "递增后金额"))
    End Sub

    <Fact>
    Public Sub ALeaseEnteredLetsItsRoomAndShowsOnTheContractAndCustomerPages()
        Act("add tb_RoomInfo ID=r1|RoomName=101", "add tb_RoomInfo ID=r2|RoomName=102", "open 账单管理", "click 账单管理.空置管理")
        ' Both rooms have no lease, so both are listed as 空置.
        Assert.Equal("101,102", Shown("账单管理_Table_空置", "RoomName"))
        ' Selecting row 1, room 102, before opening 入住登记 decides which room the lease is for.
        ' Clicking 1 sets a one-year term.
        Act("open 出租管理",
            "cell 出租管理_Table1 1 RoomName", "open 入住登记", "set 入住登记.租客姓名 张三", "set 入住登记.联系电话 13812345678",
            "set 入住登记.租金 1000", "set 入住登记.应收押金 2000", "click 入住登记.1", "click 入住登记.btnSave")
        ' Only r2 is let. Its phone is copied to the room, and r1's empty Tell gives the leading
        ' comma.
        Assert.Equal("未租,已租", Column("tb_RoomInfo", "RentalStatus"))
        Assert.Equal(",13812345678", Column("tb_RoomInfo", "Tell"))
        ' Changing custype refreshes the vacant list, which now holds only 101.
        Act("set 账单管理.custype 业主管理")
        Assert.Equal("101", Shown("账单管理_Table_空置", "RoomName"))
        Assert.Equal("r2|在租|1000|2000", String.Join("|", {"RoomID", "RentStatus", "zujin", "yajin"}.Select(Function(c) Column("tb_RentManage", c))))
        Act("set 出租管理.TabControl1 2")
        ' The contract grid shows 新签 for the stored 在租 lease.
        Assert.Equal("张三|102|新签", String.Join("|", {"CustName", "RoomName", "RentStatus"}.Select(Function(c) Shown("出租管理_ht_Table2", c))))
        Act("set 出租管理.TabControl1 4")
        Assert.Equal("张三|13812345678|是", String.Join("|", {"CustName", "Tell", "IsIn"}.Select(Function(c) Shown("出租管理_kh_Table", c))))
        ' Renewing closes the old lease as 退租 and adds a new 在租 one. The grid shows them as 续约 and
        ' 退租, and the customer is stored only once.
        Act("open 租客信息", "set 租客信息.租客姓名 张三", "click 租客信息.合同续约", "click 租客信息.btnSave", "click 出租管理.ht_btn_查询")
        Assert.Equal("退租,在租", Column("tb_RentManage", "RentStatus"))
        Assert.Equal("续约,退租", Shown("出租管理_ht_Table2", "RentStatus"))
        Assert.Equal("张三", Column("tb_CustInfo", "CustName"))
        ' Row 0 is room 101. 预定 saves it as reserved.
        Act("cell 出租管理_Table1 0 RoomName", "open 入住登记", "click 入住登记.预定", "click 入住登记.btnSave")
        Assert.Equal("预定,已租", Column("tb_RoomInfo", "RentalStatus"))
    End Sub

    <Fact>
    Public Sub TheTreeFiltersTheRoomGridAndTheIconsShowItsRooms()
        ' Config with a value and 0 writes a setting. These two choose icon mode with the building
        ' name on each icon.
        Functions.Execute("Config", "切换模式", "图标模式", 0)
        Functions.Execute("Config", "开启房态图楼房名称", True, 0)
        AddRow("tb_HousGroup", "ID", "a", "ParentID", "0", "GroupName", "东区")
        AddRow("tb_HousGroup", "ID", "b", "ParentID", "a", "GroupName", "A栋")
        AddRow("tb_HousGroup", "ID", "f", "ParentID", "b", "GroupName", "1层")
        AddRow("tb_RoomInfo", "ID", "r1", "GroupID", "f", "RoomName", "101", "RentalStatus", "已租")
        ' r2 belongs to no group, so only r1 falls under the tree.
        AddRow("tb_RoomInfo", "ID", "r2", "RoomName", "201", "RentalStatus", "未租")
        Act("open 出租管理")
        Dim form = Forms("出租管理")
        Assert.False(form.Controls("Split_综合2").Panel1.Collapsed)
        ' With the building-name setting on, the icon text puts area-building before the room
        ' name. An 已租 room is DarkCyan.
        Assert.Equal("东区-A栋 101", form.Controls("fj_r1").Text)
        Assert.Equal(Drawing.Color.DarkCyan, form.Controls("fj_r1").BackColor)
        Dim tree = form.Controls("TreeView1")
        ' Checking the top node filters the grid to rooms under it and hides the icons of the
        ' other rooms.
        tree.Nodes(0).Checked = True
        Assert.Equal("r1", Shown("出租管理_Table1", "ID"))
        Assert.False(form.Controls("fj_r2").Visible)
        tree.Nodes(0).Checked = False
        Assert.Equal("r1,r2", Shown("出租管理_Table1", "ID"))
        ' Switching to table mode collapses the icon panel, and the mode is kept in Vars("moshi").
        Act("set 出租管理.切换模式 表格模式", "node 出租管理.TreeView1 1层", "click 出租管理.btn_生成表格")
        Assert.Equal("r1", Shown("出租管理_Table1", "ID"))
        Assert.True(form.Controls("Split_综合2").Panel1.Collapsed)
        Assert.Equal("表格模式", Vars("moshi"))
    End Sub

    <Fact>
    Public Sub TheBillsPageListsTheBillsOfItsRangeWithTheirStates()
        Act("add tb_Bill Serial=B1|State=正常|AddDate=today|IsHouston=False|IsOK=False", "add tb_Bill Serial=B2|State=正常|AddDate=today-1|IsHouston=True|IsOK=True",
            "add tb_Bill Serial=B3|State=作废|AddDate=today", "add tb_Bill Serial=B4|State=正常|BookType=付|AddDate=today-100|IsHouston=True|IsOK=False",
            "open 出租管理", "set 出租管理.TabControl1 1")
        ' The shown State is derived: B1, not posted, shows 应收; B2, posted and settled, shows 结账;
        ' B3, voided, shows 异常. B4 is older than the default range.
        Assert.Equal("B1:应收,B2:结账,B3:异常", ZdStates())
        ' Moving the start back 100 days and querying brings in B4. As a posted 付 bill that is not
        ' settled, it shows 实付.
        Act("set 出租管理.zd_Date_开始 " & Date.Today.AddDays(-100).ToString("yyyy-MM-dd"), "click 出租管理.zd_btn_查询")
        Assert.Equal("B1:应收,B2:结账,B3:异常,B4:实付", ZdStates())
    End Sub

    Private Shared Function ZdStates() As String
        ' An ordinal sort keeps the order of the Chinese states fixed whatever the current
        ' culture.
        Return String.Join(",", Tables("出租管理_zd_Table").Rows.Select(Function(r) r("Serial") & ":" & r("State")).OrderBy(Function(v) v, StringComparer.Ordinal))
    End Function
End Class
