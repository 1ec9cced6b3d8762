' Rules that hold only as the host runs the forms: a form opened again starts anew, the tree editor
' moves the chosen floor and saves a name edited in place, a deleted room stays unused, the bill list
' totals the rows a filter leaves, and the case report button hides the second page.
Imports Foxtable

<Collection("project")>
Public Class FormRuleTests
    Inherits HostCulture

    ''' <summary>
    ''' The folder is kept so that a test can reopen the same project from disk.
    ''' </summary>
    Private ReadOnly _folder As String = TestProject.OpenCopy()

    Private Shared Sub Building(name As String, floors As Integer, rooms As Integer)
        ' Builds a building in 东区 and closes the form afterwards.
        Act("open 集中式楼房", "set 集中式楼房.Com_quyu 东区", "set 集中式楼房.Txt_lfName " & name, "set 集中式楼房.Num_lcNum " & floors,
            "set 集中式楼房.TabControl 1", "set 集中式楼房.Num_fjNum " & rooms, "click 集中式楼房.btnAdd", "close 集中式楼房")
    End Sub

    Private Shared Function Names(filter As String, column As String, table As String) As String
        ' Groups are sorted by GroupSort so that the order saved by the tree editor can be
        ' checked; room rows stay unsorted.
        Return String.Join(",", DataTables(table).Select(filter, If(table = "tb_HousGroup", "GroupSort", "")).Select(Function(r) r(column)))
    End Function

    <Fact>
    Public Sub TheDetailOfABillOpenedAfterAVoidedOneRefusesDeleting()
        ' B1 is voided and its detail is closed, then the detail for B2 is opened.
        Act("add tb_Bill Serial=B1|CostName=房租|Subtotal=1000|State=正常", "add tb_Bill Serial=B2|CostName=押金|Subtotal=2000|State=正常",
            "open 账单管理", "cell 账单管理_Table_已收账单 0 详情", "answer Yes", "click 账单详情.作废-", "close 账单详情", "cell 账单管理_Table_已收账单 1 详情")
        ' B2 is still 正常, so the voided state of B1 does not carry over and the delete is refused.
        Assert.Equal({"只有作废的账单才可以删除,如要删除,请先作废账单!"}, Act("click 账单详情.删除"))
        Assert.Single(DataTables("tb_Bill").Select("Serial='B2'"))
    End Sub

    <Fact>
    Public Sub TheTreeEditorMovesTheChosenFloorAndSavesANameEditedInPlace()
        Act("open 房屋新建", "answer 东区", "click 房屋新建.AddArea", "node 房屋新建.TreeView1 东区", "answer A栋", "click 房屋新建.AddBuilding")
        For Each floor In {"1层", "2层", "3层"}
            Act("node 房屋新建.TreeView1 A栋", "answer " & floor, "click 房屋新建.AddFloor")
        Next
        ' 3层 is moved up twice, to the top, then the building is renamed in place before Save.
        Act("node 房屋新建.TreeView1 3层", "click 房屋新建.MoveUp", "click 房屋新建.MoveUp",
            "node 房屋新建.TreeView1 A栋", "event 房屋新建.TreeView1 AfterLabelEdit 甲栋", "click 房屋新建.Save")
        Assert.Equal("3层,1层,2层", Names("Level='层'", "GroupName", "tb_HousGroup"))
        Assert.Equal("甲栋", Names("Level='楼'", "GroupName", "tb_HousGroup"))
    End Sub

    <Fact>
    Public Sub ADeletedRoomStaysUnusedWhenTheProjectIsOpenedAgain()
        Building("A栋", 1, 2)
        Act("open 房屋设置", "answer Yes", "cell 房屋设置_Table1 0 RoomName", "click 房屋设置.删除")
        ' Reopening from the folder reads what was saved to disk, so deleted room 101 stays out of
        ' use.
        Project.Open(_folder)
        Assert.Equal("102", Names("IsUseing = True", "RoomName", "tb_RoomInfo"))
    End Sub

    <Fact>
    Public Sub TheBillListTotalsTheRowsAFilterLeaves()
        Act("add tb_Bill Serial=B1|Subtotal=1000|State=正常", "add tb_Bill Serial=B2|Subtotal=2000|State=正常", "open 账单管理")
        ' stol is set directly, the same value manage mode sets.
        Vars("stol") = "Subtotal"
        Act("set 账单管理_Table_已收账单.Filter Serial = 'B2'")
        Dim total = Tables("账单管理_Table_已收账单").Rows.Last()
        ' The filter leaves only B2, so the total row sums just its 2000.
        Assert.Equal({"总计", "2000"}, {total("Caption"), total("Subtotal").ToString()})
    End Sub

    <Fact>
    Public Sub TheCaseReportButtonHidesTheSecondPageAndShowsItAgain()
        Dim shown As New List(Of String)
        For i = 1 To 2
            ' The form is opened and clicked twice. The first click hides Page2 and the second
            ' shows it again.
            Act("open 实景案例", "click 实景案例.实景报告")
            ' Pages lists page names joined by "|".
            shown.Add(Forms("实景案例").Controls("TabControl1").Pages)
        Next
        Assert.Equal({"Page1", "Page1|Page2"}, shown)
    End Sub
End Class
