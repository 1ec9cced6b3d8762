' Jobs A1-A5: buildings, floors and rooms, driven through the forms as the start drives them.
Imports Foxtable

<Collection("project")>
Public Class BuildingTests
    Inherits HostCulture

    Public Sub New()
        TestProject.OpenCopy()
    End Sub

    Private Shared Function Names(table As String, filter As String) As String
        Dim column = If(table = "tb_RoomInfo", "RoomName", "GroupName")
        Return String.Join(",", DataTables(table).Select(filter, column).Select(Function(r) r(column)))
    End Function

    <Fact>
    Public Sub ACentralizedBuildingGetsItsAreaFloorsAndRooms()
        Dim shown = Act("open 房屋设置", "click 房屋设置.btn_集中式楼房", "set 集中式楼房.Com_quyu 东区", "set 集中式楼房.Txt_lfName A栋",
                        "set 集中式楼房.Num_lcNum 3", "set 集中式楼房.TabControl 1", "set 集中式楼房.Num_fjNum 2", "click 集中式楼房.btnAdd")
        Assert.Equal({"添加楼房成功!"}, shown)
        Assert.Equal("东区", Names("tb_HousGroup", "Level='区'"))
        Assert.Equal("A栋", Names("tb_HousGroup", "Level='楼'"))
        Assert.Equal(3, DataTables("tb_HousGroup").Select("Level='层'").Count)
        Assert.Equal("101,102,201,202,301,302", Names("tb_RoomInfo", ""))
        Assert.False(Forms("集中式楼房").Opened)
        Assert.Equal(1, Forms("房屋设置").Controls("TreeView2").Nodes.Count)
    End Sub
End Class
