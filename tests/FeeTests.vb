' Fee items, fee standards and bookkeeping, driven as the start drives them.
Imports Foxtable

<Collection("project")>
Public Class FeeTests
    Inherits HostCulture

    ''' <summary>
    ''' Every test starts from the opened project, which holds the two fee items 租金 and 押金.
    ''' </summary>
    Public Sub New()
        TestProject.OpenCopy()
    End Sub

    Private Shared Function Column(table As String, name As String) As String
        ' CStr formats in the culture set by HostCulture.
        Return String.Join(",", Tables(table).Rows.Select(Function(r) CStr(r(name))))
    End Function

    <Fact>
    Public Sub RegularFeeItemsGetDefaultsAndOnlyNamedOnesAreSaved()
        ' The new row keeps the placeholder name and takes CostSort 3, one past the two stored
        ' items. Saving refuses it and stores nothing.
        Assert.Equal({"未设置费用名称的费用将不会保持!"}, Act("open 费用设置", "click 费用设置.添加", "click 费用设置.保存"))
        Assert.Equal("请选择或输入", Tables("费用设置_Table_收费项目").Rows(2)("CostName"))
        Assert.Equal(3, Tables("费用设置_Table_收费项目").Rows(2)("CostSort"))
        Assert.Equal(2, DataTables("tb_CostItem").DataRows.Count)
        Act("edit 费用设置_Table_收费项目 2 CostName 水费")
        Dim row = Tables("费用设置_Table_收费项目").Rows(2)
        ' Naming the item fills its unit, type, timing, payer and multiple.
        Assert.Equal({"元/立方", "用量计费", "后收费", "租客", "1"}, {row("CostUnit"), row("CostType"), row("FeeAging"), row("CalCost"), CStr(row("Multiple"))})
        ' Type 押金 sets cycle 0; 按天计费 sets cycle 1.
        Act("edit 费用设置_Table_收费项目 2 CostType 押金")
        Assert.Equal("0", row("CostCycle"))
        Act("edit 费用设置_Table_收费项目 2 CostType 按天计费")
        Assert.Equal("1", row("CostCycle"))
        ' A name blanked in code is refused on save just as a new unnamed row is.
        row("CostName") = ""
        Assert.Equal({"未设置费用名称的费用将不会保持!"}, Act("click 费用设置.保存"))
        Assert.Equal({"保存成功!"}, Act("edit 费用设置_Table_收费项目 2 CostName 电费", "click 费用设置.保存"))
        Dim saved = DataTables("tb_CostItem").Find("CostName='电费'")
        ' The unit follows the final name 电费 (元/度), not the earlier 水费. Items saved here are 常规.
        Assert.Equal({"常规", "元/度", "3"}, {saved("BookType"), saved("CostUnit"), CStr(saved("CostSort"))})
        Dim tree As WinForm.TreeView = Forms("基础设置").Controls("tree_费用项目")
        ' The tree on 基础设置 is refreshed, so the new item follows 租金 and 押金.
        Assert.Equal("租金,押金,电费", String.Join(",", tree.Nodes.Cast(Of WinForm.TreeNode).Select(Function(n) n.Text)))
    End Sub

    <Fact>
    Public Sub TemporaryItemsGoIntoTheChargeLinesOnce()
        Assert.Equal({"保存成功!"}, Act("open 记账管理", "open 设置费用项", "click 设置费用项.新增", "edit 设置费用项_Table_收费项目 0 CostName 工本费",
                                     "edit 设置费用项_Table_收费项目 0 CostType 按次收费", "edit 设置费用项_Table_收费项目 0 CostPrice 20", "click 设置费用项.保存"))
        ' Items saved through 设置费用项 are stored as 临时.
        Assert.Equal("临时", DataTables("tb_CostItem").Find("CostName='工本费'")("BookType"))
        Act("edit 设置费用项_Table_收费项目 0 select True", "click 设置费用项.确定")
        Assert.False(Forms("设置费用项").Opened)
        ' Ticking the same item again still leaves a single line, priced 20.
        Act("open 设置费用项", "edit 设置费用项_Table_收费项目 0 select True", "click 设置费用项.确定")
        Assert.Equal("工本费", Column("记账管理_ChTable", "CostName"))
        Assert.Equal("20", Column("记账管理_ChTable", "xiaoji"))
        ' Confirming with nothing ticked removes the temporary line.
        Act("open 设置费用项", "click 设置费用项.确定")
        Assert.Empty(Tables("记账管理_ChTable").Rows)
    End Sub

    <Fact>
    Public Sub FeeStandardsPerRoomInBulkAndOnlyChangedRowsSaved()
        ' One floor of three rooms gives the standards grid rows 101, 102 and 103.
        Act("open 房屋设置", "click 房屋设置.btn_集中式楼房", "set 集中式楼房.Com_quyu 东区", "set 集中式楼房.Txt_lfName A栋", "set 集中式楼房.Num_lcNum 1",
            "set 集中式楼房.TabControl 1", "set 集中式楼房.Num_fjNum 3", "click 集中式楼房.btnAdd", "open 基础设置")
        Assert.Equal("101,102,103", Column("基础设置_Table_收费标准", "roomName"))
        ' Turning on 批量设置 shows one notice.
        Assert.Equal(1, Act("set 基础设置.批量设置 True").Count)
        ' In bulk mode, ticking 状态 and pricing 650 on row 0 reaches all three rows; row 1 is then
        ' set to 700.
        Act("cell 基础设置_Table_收费标准 0 状态", "edit 基础设置_Table_收费标准 0 CostPrice 650",
            "cell 基础设置_Table_收费标准 1 CostPrice", "edit 基础设置_Table_收费标准 1 CostPrice 700")
        Assert.Equal("True,True,True", Column("基础设置_Table_收费标准", "CostSelect"))
        Assert.Equal("650,700,650", Column("基础设置_Table_收费标准", "CostPrice"))
        ' Every room now has the item, so 未设置的房间 leaves no rows.
        Act("set 基础设置.房间筛选 未设置的房间")
        Assert.Empty(Tables("基础设置_Table_收费标准").Rows)
        Assert.Equal({"保存成功!"}, Act("set 基础设置.房间筛选 全部房间", "click 基础设置.保存收费标准"))
        Assert.Equal("650,700,650", String.Join(",", DataTables("tb_RoomCost").Select("", "_Identify").Select(Function(r) r("CostPrice"))))
        ' Stored rows come back unchanged; a changed one alone is written.
        Act("set 基础设置.批量设置 False", "click 基础设置.生成费用列表", "edit 基础设置_Table_收费标准 2 CostPrice 800")
        ' Stored prices are overwritten to 1 behind the form. The following save then shows which
        ' rows it writes.
        DataTables("tb_RoomCost").ReplaceFor("CostPrice", 1.0, "")
        Act("click 基础设置.保存收费标准")
        ' Only the edited row 2 is written as 800; the unchanged rows keep the 1.
        Assert.Equal("1,1,800", String.Join(",", DataTables("tb_RoomCost").Select("", "_Identify").Select(Function(r) r("CostPrice"))))
        ' An unticked item with no stored row adds nothing; 同步 pushes an item's values to its rows.
        Act("node 基础设置.tree_费用项目 押金", "edit 基础设置_Table_收费标准 0 CostPrice 300", "click 基础设置.保存收费标准")
        Assert.Equal(3, DataTables("tb_RoomCost").DataRows.Count)
        ' Row 1 of the items grid is 押金. 同步 pushes its new price to the rows shown for it on 基础设置.
        Act("open 费用设置", "edit 费用设置_Table_收费项目 1 CostPrice 1000", "cell 费用设置_Table_收费项目 1 同步")
        Assert.Equal("1000,1000,1000", Column("基础设置_Table_收费标准", "CostPrice"))
        ' In 房间费用, CostName does not open an editor on click; CostPrice does.
        Act("cell 基础设置_Table_房间费用 0 CostName")
        Assert.False(Tables("基础设置_Table_房间费用").Editing)
        Act("cell 基础设置_Table_房间费用 0 CostPrice")
        Assert.True(Tables("基础设置_Table_房间费用").Editing)
    End Sub

    <Fact>
    Public Sub ChargeLineButtonsAndTheScheduleOpenWhatTheyShould()
        Act("open 记账管理", "add 记账管理_ChTable CostName=电费|CostType=用量计费|select=False", "add 记账管理_ChTable CostName=预存|CostType=预先充值|select=False",
            "add 记账管理_ChTable CostName=滞纳金|CostType=滞纳金|select=False", "cell 记账管理_ChTable 0 select", "cell 记账管理_ChTable 0 anniu")
        ' Pressing anniu does not tick lines; only row 0 was ticked by hand.
        Assert.Equal("True,False,False", Column("记账管理_ChTable", "select"))
        ' anniu on a metered line switches TabControl1 to the readings page.
        Assert.Equal(1, Forms("记账管理").Controls("TabControl1").SelectedIndex)
        Assert.Equal({"充值业务"}, Act("cell 记账管理_ChTable 1 anniu"))
        ' anniu on a late-fee line opens 滞纳金管理, and 全选 ticks every line.
        Act("cell 记账管理_ChTable 2 anniu", "set 记账管理.全选 True")
        Assert.True(Forms("滞纳金管理").Opened)
        Assert.Equal("True,True,True", Column("记账管理_ChTable", "select"))
        ' 操作 on a charge plan row opens 记账管理.
        Act("close 记账管理", "open 收费计划", "add 收费计划_Table1 起始日期=2026-01-01|收费周期=3", "add 收费计划_Table1 起始日期=2026-02-01|收费周期=3", "cell 收费计划_Table1 1 操作")
        Assert.True(Forms("记账管理").Opened)
        Dim table = Tables("收费计划_Table1")
        Using picture As New Drawing.Bitmap(10, 10), graphics = Drawing.Graphics.FromImage(picture)
            ' The DrawCell event is raised by hand on the cycle column with text "3", and the
            ' handler rewrites it as months.
            Dim e As New DrawCellEventArgs(table, table.Rows(0), table.Cols("收费周期"), graphics, New Drawing.Rectangle(0, 0, 10, 10), "3")
            table.Raise("DrawCell", e)
            Assert.Equal("3个月", e.Text)
        End Using
    End Sub

    <Fact>
    Public Sub LateFeeIsDaysTimesAmountTimesRatioOverMultiple()
        Act("open 记账管理", "add 记账管理_ChTable CostName=滞纳金|CostType=滞纳金|select=False", "cell 记账管理_ChTable 0 anniu",
            "set 滞纳金管理.开始日期 " & Date.Today.AddDays(-10).ToString("yyyy-MM-dd"))
        Assert.Equal(10.0, Forms("滞纳金管理").Controls("违约天数_").Value)
        ' A negative amount is turned positive. With 百分比, 10 days × 1000 × 5 / 100 = 500.
        Act("click 滞纳金管理.百分比", "set 滞纳金管理.计算金额_ -1000", "set 滞纳金管理.计算比例_ 5")
        Assert.Equal(1000.0, Forms("滞纳金管理").Controls("计算金额_").Value)
        Assert.Equal(500.0, Forms("滞纳金管理").Controls("应缴金额").Value)
        ' 千分比 divides by 1000 instead: 10 × 1000 × 5 / 1000 = 50.
        Act("click 滞纳金管理.千分比")
        Assert.Equal(50.0, Forms("滞纳金管理").Controls("应缴金额").Value)
        Act("click 滞纳金管理.确定")
        Dim row = Tables("记账管理_ChTable").Rows(0)
        ' Confirming writes the fee as both amount and price, notes the days, ticks the line,
        ' stores the ratio in sys_Config and closes the form.
        Assert.Equal({"50", "50", "违约了 10 天 ", "True"}, {CStr(row("xiaoji")), CStr(row("Price")), row("beizhu"), CStr(row("select"))})
        Assert.Equal("5", DataTables("sys_Config").Find("Name='滞纳金比率'")("Value"))
        Assert.False(Forms("滞纳金管理").Opened)
    End Sub

    <Fact>
    Public Sub MeterUsageIsCurrentLessPreviousAndReadingsDelete()
        ' m1 is stored first so that deleting the grid row also has a stored row to remove.
        Dim stored = DataTables("tb_MeterRead").AddNew()
        stored("ID") = "m1"
        DataTables("tb_MeterRead").Save()
        Act("open 记账管理", "add 记账管理_Table_抄表 ID=m1|上次读数=120|状态=未记账", "edit 记账管理_Table_抄表 0 本次读数 150.5")
        ' Usage is 150.5 − 120 = 30.5.
        Assert.Equal("30.5", Column("记账管理_Table_抄表", "用量"))
        ' Answering No keeps the row.
        Act("answer No", "click 记账管理.删除读数")
        Assert.Single(Tables("记账管理_Table_抄表").Rows)
        Assert.Equal({"您确认要删除该数据行吗?"}, Act("answer Yes", "click 记账管理.删除读数"))
        Assert.Empty(Tables("记账管理_Table_抄表").Rows)
        Assert.Equal(0, DataTables("tb_MeterRead").DataRows.Count)
        ' With no rows left, 删除读数 asks for a selection.
        Assert.Equal({"请选择要删除的数据行!"}, Act("click 记账管理.删除读数"))
        Act("click 记账管理.抄表")
        Assert.False(Vars("dy"))
    End Sub

    <Fact>
    Public Sub ReceiptIsDepositOnlyForOneDepositLine()
        ' A single 押金 line selects the deposit receipt.
        Act("open 记账管理", "add 记账管理_ChTable CostName=押金|CostType=押金|Price=500")
        ' Choosing 自动打印 prints at once and puts the mode on the 打印操作 button.
        Assert.StartsWith("押金收据", Printed("set 记账管理.打印方式 自动打印"))
        Assert.Equal("自动打印", Forms("记账管理").Controls("打印操作").Text)
        ' Once a rent line is present, the general receipt is used.
        Assert.StartsWith("收款收据", Printed("add 记账管理_ChTable CostName=租金|CostType=按月计费|Price=800", "click 记账管理.打印操作"))
        Act("open 收据设置", "set 收据设置.收据模版 模版二")
        ' 模版二 clears 收款人, and 模版三 fills 收据备注 with its default text.
        Assert.Null(Forms("收据设置").Controls("收款人").Value)
        Act("set 收据设置.收据模版 模版三")
        Assert.Equal("收据备注内容", Forms("收据设置").Controls("收据备注").Value)
        ' Codes insert only after a text box has taken focus.
        Assert.Equal({"请选择要插入内容的位置"}, Act("set 收据设置.插入代码 [金额]"))
        Act("set 收据设置.默认内容 收到", "event 收据设置.默认内容 GotFocus", "set 收据设置.插入代码 [金额]", "set 收据设置.插入代码 [line]", "set 收据设置.插入代码 [line]")
        Assert.Equal({"已存在该项目!"}, Act("set 收据设置.插入代码 [金额]"))
        ' Each code lands at the start, ahead of earlier inserts. [line] may repeat, but a second
        ' [金额] is refused.
        Assert.Equal("[line][line][金额]收到", Forms("收据设置").Controls("默认内容").Text)
        Act("click 收据设置.默认")
        Assert.Equal("", Forms("收据设置").Controls("默认内容").Text)
        ' 默认 clears the text; 载入 finds no file and says so.
        Assert.Equal({"文件不存在或已经被删除!"}, Act("click 收据设置.载入"))
    End Sub

    <Fact>
    Public Sub BillHeaderOffersListsWithManageAndEditsItsFields()
        DataTables("sys_Config").AddNew()("Name") = "支付方式"
        DataTables("sys_Config").Find("Name='支付方式'")("Value") = "现金|微信"
        Act("open 记账管理", "cell 记账管理_Table_账单 0 支付方式")
        ' The payment list is split from the sys_Config value on "|", and 管理... is appended.
        Assert.Equal("现金|微信|管理...", Tables("记账管理_Table_账单").Cols("支付方式").ComboList)
        Assert.True(Tables("记账管理_Table_账单").Editing)
        Tables("记账管理_Table_账单").Editing = False
        ' 账单模板 does not start editing on click, unlike 支付方式.
        Act("cell 记账管理_Table_账单 0 账单模板")
        Assert.False(Tables("记账管理_Table_账单").Editing)
        Try
            Act("edit 记账管理_Table_账单 0 经手人 管理...")
        Catch ex As Exception ' 字典管理 is another test's form; only the list chosen is checked here
        End Try
        ' Choosing 管理... records which list to manage in Vars("zdName") before the other form
        ' fails.
        Assert.Equal("经手人", Vars("zdName"))
        ' 账单类型 keeps a typed value.
        Act("edit 记账管理_Table_账单 0 账单类型 收款")
        Assert.Equal("收款", Column("记账管理_Table_账单", "账单类型"))
    End Sub
End Class
