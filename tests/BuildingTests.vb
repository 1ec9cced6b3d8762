' Buildings, floors and rooms, driven through the forms as the start drives them.
Imports Foxtable

<Collection("project")>
Public Class BuildingTests
    Inherits HostCulture

    ''' <summary>
    ''' Every test starts from the opened project with no buildings added.
    ''' </summary>
    Public Sub New()
        TestProject.OpenCopy()
    End Sub

    ''' <summary>
    ''' Picks the name column by table and also sorts by it, so the result is in name order.
    ''' </summary>
    Private Shared Function Names(table As String, filter As String) As String
        Dim column = If(table = "tb_RoomInfo", "RoomName", "GroupName")
        Return String.Join(",", DataTables(table).Select(filter, column).Select(Function(r) r(column)))
    End Function

    ''' <summary>Through the start: area 东区, building A栋 with 3 floors of 2 rooms.</summary>
    Private Shared Function AddBuilding(area As String, name As String, floors As String) As List(Of String)
        ' Returns the notices shown. TabControl 1 moves to the rooms page, where the room count
        ' per floor (2) is set before btnAdd.
        Return Act("open 集中式楼房", "set 集中式楼房.Com_quyu " & area, "set 集中式楼房.Txt_lfName " & name,
                   "set 集中式楼房.Num_lcNum " & floors, "set 集中式楼房.TabControl 1", "set 集中式楼房.Num_fjNum 2", "click 集中式楼房.btnAdd")
    End Function

    <Fact>
    Public Sub ACentralizedBuildingGetsItsAreaFloorsAndRooms()
        Act("open 房屋设置", "click 房屋设置.btn_集中式楼房")
        ' A building goes through 房屋设置 into 集中式楼房, which reports success and then closes.
        Assert.Equal({"添加楼房成功!"}, AddBuilding("东区", "A栋", "3"))
        Assert.Equal("东区", Names("tb_HousGroup", "Level='区'"))
        Assert.Equal("A栋", Names("tb_HousGroup", "Level='楼'"))
        Assert.Equal(3, DataTables("tb_HousGroup").Select("Level='层'").Count)
        ' Room names are floor number then room index, so 3 floors × 2 rooms gives 101 to 302. All
        ' start as 未租.
        Assert.Equal("101,102,201,202,301,302", Names("tb_RoomInfo", "RentalStatus='未租'"))
        Assert.False(Forms("集中式楼房").Opened)
        ' TreeView2 gets a single root node, for the area 东区.
        Assert.Equal(1, Forms("房屋设置").Controls("TreeView2").Nodes.Count)
        ' A second building with 11 floors in the same area is accepted; 30 is the upper bound.
        Assert.Equal({"添加楼房成功!"}, AddBuilding("东区", "B栋", "11"))
    End Sub

    <Fact>
    Public Sub TheBuildingIsRefusedWithoutAnAreaWithBadFloorCountsOrADuplicateName()
        ' Each refusal returns one notice and adds nothing. 0 and 2.5 both fail the whole-number 1
        ' to 30 rule.
        Assert.Equal({"区域名称不可以为空!"}, AddBuilding("", "A栋", "3"))
        Assert.Equal({"楼层数量须为1~30的整数!"}, AddBuilding("东区", "A栋", "0"))
        Assert.Equal({"楼层数量须为1~30的整数!"}, AddBuilding("东区", "A栋", "2.5"))
        AddBuilding("东区", "A栋", "1")
        ' Only the name is compared, so a second A栋 with the same area is refused and just one 楼
        ' row remains.
        Assert.Equal({"已经存在相同名称的楼房,请使用其它名称!"}, AddBuilding("东区", "A栋", "1"))
        Assert.Equal("A栋", Names("tb_HousGroup", "Level='楼'"))
    End Sub

    <Fact>
    Public Sub TheFloorCountIsKeptWithin0To30WithOneGridRowPerFloor()
        ' 40 is clamped to 30, and the floor grid is rebuilt with one row per floor, named 第 n 层.
        Act("open 集中式楼房", "set 集中式楼房.Num_lcNum 40")
        Assert.Equal(30.0, Forms("集中式楼房").Controls("Num_lcNum").Value)
        Assert.Equal(30, Tables("集中式楼房_Table1").Rows.Count)
        Assert.Equal("第 30 层", Tables("集中式楼房_Table1").Rows(29)("楼层名称"))
        ' A negative count empties the floor grid.
        Act("set 集中式楼房.Num_lcNum -2")
        Assert.Equal(0, Tables("集中式楼房_Table1").Rows.Count)
    End Sub

    <Fact>
    Public Sub ABuildingIsAddedAndEditedThroughItsFormButNotWithoutAName()
        ' 新建楼房 reuses the 分散式楼房 form and sets its title.
        Act("open 基础设置", "open 房屋设置", "click 房屋设置.btn_新建楼房")
        Assert.Equal("新建楼房", Forms("分散式楼房").Text)
        Assert.Equal({"楼房名称不可以为空!"}, Act("click 分散式楼房.保存"))
        Act("set 分散式楼房.楼房名称 C栋", "set 分散式楼房.楼房地址 长街1号", "click 分散式楼房.保存")
        Dim row = DataTables("tb_HousGroup").Find("GroupName='C栋'")
        ' A building saved here is a top-level group with ParentID "0", and its tree node on 基础设置
        ' is keyed by its ID.
        Assert.Equal("0", row("ParentID"))
        Assert.Equal("长街1号", row("BuildingAddress"))
        Assert.Equal("C栋", Forms("基础设置").Controls("TreeView2").Nodes(row("ID")).Text)
        ' Saving closes the form.
        Assert.False(Forms("分散式楼房").Opened)
    End Sub

    <Fact>
    Public Sub TheTreeEditorAddsRenamesMovesSavesAndDeletesOnlyLeaves()
        ' With no area chosen, AddBuilding refuses, so the queued answer A栋 adds nothing.
        Assert.Equal({"请选择要添加楼房的区域"}, Act("open 房屋新建", "answer A栋", "click 房屋新建.AddBuilding"))
        Assert.Equal("", Names("tb_HousGroup", "Level='楼'"))
        ' Each answer feeds the input box of the click after it. The selected node decides the
        ' parent of the new group.
        Dim shown = Act("answer 东区", "click 房屋新建.AddArea", "answer 西区", "click 房屋新建.AddArea",
                        "node 房屋新建.TreeView1 东区", "answer A栋", "click 房屋新建.AddBuilding",
                        "node 房屋新建.TreeView1 A栋", "answer 1层", "click 房屋新建.AddFloor",
                        "node 房屋新建.TreeView1 1层", "answer 一层", "click 房屋新建.Rename",
                        "node 房屋新建.TreeView1 西区", "click 房屋新建.MoveUp", "click 房屋新建.Save")
        Assert.Equal("保存成功!", shown.Last())
        ' MoveUp on 西区 puts it ahead of 东区 in GroupSort once saved.
        Assert.Equal("西区,东区", String.Join(",", DataTables("tb_HousGroup").Select("Level='区'", "GroupSort").Select(Function(r) r("GroupName"))))
        Assert.Equal("一层", Names("tb_HousGroup", "Level='层'"))
        ' A label edited in the tree is written to the table at once, without Save.
        Act("node 房屋新建.TreeView1 A栋", "event 房屋新建.TreeView1 AfterLabelEdit 甲栋")
        Assert.Equal("甲栋", Names("tb_HousGroup", "Level='楼'"))
        ' A building that still has a floor is refused after the confirmation.
        Assert.Equal({"您确定删除该数据吗?", "请先删除下级目录"}, Act("answer Yes", "click 房屋新建.Delete"))
        Act("node 房屋新建.TreeView1 一层", "answer Yes", "click 房屋新建.Delete")
        ' A deleted leaf keeps its row and is only flagged IsUseing False.
        Assert.False(DataTables("tb_HousGroup").Find("GroupName='一层'")("IsUseing"))
    End Sub

    <Fact>
    Public Sub RoomsAreAddedOnlyUnderAFloorAndDeletedAsUnused()
        AddBuilding("东区", "A栋", "1")
        Act("open 房屋设置")
        ' With no floor chosen, 增加 shows this notice and then the 分散式楼房 form, which is filled and
        ' saved next as a top-level building.
        Assert.Equal({"请在楼盘字典中添加楼房和楼层"}, Act("click 房屋设置.增加"))
        Act("set 分散式楼房.楼房名称 花园小区", "click 分散式楼房.保存")
        Assert.Equal("0", DataTables("tb_HousGroup").Find("GroupName='花园小区'")("ParentID"))
        ' A building node is refused; rooms need a floor node.
        Assert.Equal({"请选择要添加房屋的楼层"}, Act("node 房屋设置.TreeView1 A栋", "click 房屋设置.增加"))
        Dim floor = DataTables("tb_HousGroup").Find("Level='层'")("ID")
        ' 增加 under 第1层 appends a grid row after 101 and 102, which is named 103 and saved with
        ' that floor as GroupID.
        Act("node 房屋设置.TreeView1 第1层", "click 房屋设置.增加", "edit 房屋设置_Table1 2 RoomName 103", "click 房屋设置.保存")
        Assert.Equal("101,102,103", Names("tb_RoomInfo", "GroupID='" & floor & "'"))
        ' The 新房屋 caption names the area and floor chosen.
        Assert.Equal("更换到 : 东区 第1层", Forms("房屋设置").Controls("新房屋").Text)
        Assert.Equal({"您确定删除这条数据吗?", "删除成功"}, Act("answer Yes", "cell 房屋设置_Table1 0 RoomName", "click 房屋设置.删除"))
        ' 101 is deleted, which only clears IsUseing, so 102 and 103 remain in use.
        Assert.Equal("102,103", Names("tb_RoomInfo", "IsUseing = True"))
    End Sub

    <Fact>
    Public Sub TheDropDownTreesPickABuildingOrAnArea()
        AddBuilding("东区", "A栋", "1")
        ' The building picker needs a double click. It writes "area - building" into the field,
        ' puts the building ID in Vars("build"), and closes itself.
        Act("open 房间信息", "click 房间信息.楼层", "node 楼盘选择.TreeView1 A栋", "event 楼盘选择.TreeView1 DoubleClick")
        Assert.Equal("东区 - A栋", Forms("房间信息").Controls("楼层").Value)
        Assert.Equal(DataTables("tb_HousGroup").Find("GroupName='A栋'")("ID"), Vars("build"))
        Assert.False(Forms("楼盘选择").Opened)
        ' The area picker takes a node as soon as it is selected.
        Act("open 房屋设置", "click 房屋设置.区域", "node 区域选择.TreeView1 东区")
        Assert.Equal("东区", Forms("房屋设置").Controls("区域").Value)
    End Sub

    <Fact>
    Public Sub TheRoomGridShowsTheAreaInSquareMetres()
        AddBuilding("东区", "A栋", "1")
        ' Only room 101 gets an area. Room 102 keeps 0, which is drawn without the unit.
        DataTables("tb_RoomInfo").ReplaceFor("RoomArea", 35, "RoomName='101'")
        Dim texts As New List(Of String)
        ' Collects the text of every drawn RoomArea cell; snap renders the form to a temp file so
        ' that the cells are drawn.
        Tables("基础设置_Table_房间管理").Handlers.Bind("DrawCell", Sub(e) If CType(e, DrawCellEventArgs).Col.Name = "RoomArea" Then texts.Add(CType(e, DrawCellEventArgs).Text))
        Act("open 基础设置", "snap 基础设置 " & IO.Path.GetTempFileName())
        Assert.Contains("35 ㎡", texts)
        Assert.Contains("0", texts)
    End Sub

    <Fact>
    Public Sub TheBuildingPageAddsAFloorUnderTheSelectedBuildingAndEditsTheSelectedNode()
        AddBuilding("东区", "A栋", "1")
        ' With no node chosen, 新建楼层 refuses.
        Assert.Equal({"请选择要添加楼层的楼房"}, Act("open 基础设置", "click 基础设置.新建楼层"))
        ' The new floor 第2层 is saved under A栋. 修改 on A栋 then loads its current name into the form.
        Act("node 基础设置.TreeView2 A栋", "click 基础设置.新建楼层", "set 分散式楼房.楼房名称 第2层", "click 分散式楼房.保存",
            "node 基础设置.TreeView2 A栋", "click 基础设置.修改")
        Assert.Equal("A栋", Forms("分散式楼房").Controls("楼房名称").Value)
        Act("set 分散式楼房.楼房名称 B栋", "click 分散式楼房.保存")
        Dim building = DataTables("tb_HousGroup").Find("GroupName='B栋'")
        ' Renaming the building keeps its ID, so the floor still points at it.
        Assert.Equal(building("ID"), DataTables("tb_HousGroup").Find("GroupName='第2层'")("ParentID"))
        ' The building node sits under the area node, keyed by ID, and shows the new name with
        ' both floors.
        Dim node As Foxtable.WinForm.TreeNode = Forms("基础设置").Controls("TreeView2").Nodes(0).Nodes(CStr(building("ID")))
        Assert.Equal("B栋:第1层,第2层", node.Text & ":" & String.Join(",", node.Nodes.Select(Function(n) n.Text)))
        Act("node 基础设置.TreeView2 第2层", "click 基础设置.修改")
        ' On a floor node, 修改 opens the same form titled for a floor.
        Assert.Equal("修改楼层", Forms("分散式楼房").Text)
        Act("click 分散式楼房.关闭", "click 基础设置.新建楼房", "set 分散式楼房.楼房名称 C栋", "click 分散式楼房.保存", "node 基础设置.TreeView2 C栋", "click 基础设置.新建楼层")
        Assert.Equal("新建楼层", Forms("分散式楼房").Text)
        Act("set 分散式楼房.楼房名称 一层", "click 分散式楼房.保存")
        ' Both a floor node and an area node are refused by 新建楼层; only a building node is
        ' accepted.
        Assert.Equal({"请选择要添加楼层的楼房", "请选择要添加楼层的楼房"}, Act("node 基础设置.TreeView2 一层", "click 基础设置.新建楼层", "node 基础设置.TreeView2 东区", "click 基础设置.新建楼层"))
        ' a building removed while its form is open is not saved, and the form closes
        Act("node 基础设置.TreeView2 C栋", "click 基础设置.修改")
        DataTables("tb_HousGroup").Find("GroupName='C栋'").Delete()
        Act("click 分散式楼房.保存")
        Assert.False(Forms("分散式楼房").Opened)
    End Sub

    <Fact>
    Public Sub TheRoomPageAddsARoomThroughTheRoomDialog()
        AddBuilding("东区", "A栋", "1")
        ' Answering No to the continue prompt closes the room dialog after the room is added.
        Assert.Equal({"添加完成,是否继续添加"}, Act("open 基础设置", "click 基础设置.新建房屋", "click 房间信息.楼层", "node 楼盘选择.TreeView1 A栋",
            "event 楼盘选择.TreeView1 DoubleClick", "set 房间信息.roomName 103", "set 房间信息.RoomArea 35", "answer No", "click 房间信息.确定"))
        Dim room = DataTables("tb_RoomInfo").Find("RoomName='103'")
        ' Because a building was picked and not a floor, the room's GroupID is the building's ID.
        Assert.Equal(DataTables("tb_HousGroup").Find("GroupName='A栋'")("ID"), room("GroupID"))
        Assert.Equal(35.0, room("RoomArea"))
        Assert.False(Forms("房间信息").Opened)
    End Sub
End Class
