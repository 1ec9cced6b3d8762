' Issue jobs through Functions.Execute, as the handlers call the global functions of 002_part.
Imports Foxtable

<Collection("project")>
Public Class FunctionTests
    Inherits HostCulture

    Public Sub New()
        TestProject.OpenCopy()
    End Sub

    <Fact>
    Public Sub GeneratedIdsTellTheirKind()
        Assert.Matches("^room-\w{3}-\w{3}-\w{3}-\d{10}$", Functions.Execute("GenerateID", "房间ID"))
        Assert.StartsWith("buld-", Functions.Execute("GenerateID", "楼房ID"))
        Assert.StartsWith("cost-", Functions.Execute("GenerateID", "费用项目ID"))
        Assert.NotEqual(Functions.Execute("GenerateID", "房间ID"), Functions.Execute("GenerateID", "房间ID"))
    End Sub

    <Fact>
    Public Sub MonthBoundsAreTheFirstAndLastDayOfThisMonth()
        Dim first As Date = Functions.Execute("_Dates", "本月头")
        Dim last As Date = Functions.Execute("_Dates", "本月尾")
        Assert.Equal(New Date(Date.Today.Year, Date.Today.Month, 1), first)
        Assert.Equal(first.AddMonths(1).AddDays(-1), last)
    End Sub

    <Fact>
    Public Sub ConfigValuesAreWrittenReadWithDefaultsAndKeptWithTheData()
        Assert.Equal(30, Functions.Execute("Config", "保存数量", 30, 0))
        Assert.Equal("默认", Functions.Execute("Config", "未设置", "默认", 2))
        Functions.Execute("Config", "展开第一栋", True, 0)
        Functions.Execute("Config", "TableFontSize", 12, 0)
        Functions.Execute("Config", "TableFontSize", 14, 0)
        Project.Open(OO_00oOO.ProjectPath)
        Assert.Equal(True, Functions.Execute("Config", "展开第一栋", False, 2))
        Assert.Equal(14, Functions.Execute("Config", "TableFontSize", 10, 2))
        Assert.Equal("", Functions.Execute("Config", "admin的密码", "", 3))
        Assert.Equal(1, DataTables("sys_Config").Select("Name='TableFontSize'").Count)
    End Sub

    <Fact>
    Public Sub TreesAreBuiltFromTheBuildingRowsWithRoomsOnRequest()
        AddRow("tb_HousGroup", "ID", "a", "ParentID", "0", "GroupName", "A区", "IsUseing", True, "GroupSort", 1)
        AddRow("tb_HousGroup", "ID", "b", "ParentID", "a", "GroupName", "1栋", "IsUseing", True, "GroupSort", 1)
        AddRow("tb_HousGroup", "ID", "f", "ParentID", "b", "GroupName", "1层", "IsUseing", True, "GroupSort", 1)
        AddRow("tb_HousGroup", "ID", "x", "ParentID", "a", "GroupName", "旧楼", "IsUseing", False, "GroupSort", 2)
        AddRow("tb_RoomInfo", "ID", "r", "GroupID", "f", "RoomName", "101", "IsUseing", True)
        Dim tree As New WinForm.TreeView()
        Functions.Execute("BuildTree", tree)
        Assert.Equal(1, tree.Nodes("a").Nodes.Count)
        Assert.Equal(0, tree.Nodes("a").Nodes("b").Nodes("f").Nodes.Count)
        Functions.Execute("BuildTree", tree, True)
        Dim room = tree.Nodes("a").Nodes("b").Nodes("f").Nodes("r")
        Assert.Equal("101", room.Text)

        tree.SelectedNode = room
        Functions.Execute("SelectRoomTree", tree)
        Assert.Equal("A区 1栋 1层 101", Vars("rms"))
        tree.CheckBoxes = True
        tree.Nodes("a").Checked = True
        Functions.Execute("TreeCheckNode", tree.Nodes("a"), tree)
        Assert.True(room.Checked)
    End Sub

    <Fact>
    Public Sub RoomsInArrearsAreCounted()
        For Each room In {"r1", "r2", "r3", "r4"}
            AddRow("tb_RoomInfo", "ID", room, "IsUseing", True)
        Next
        For Each room In {"r1", "r2", "r3"}
            AddRow("tb_RentManage", "ID", "rent-" & room, "RoomID", room, "RentStatus", "在租", "StartDate", Date.Today.AddMonths(-3))
        Next
        AddRow("tb_RoomCost", "RoomID", "r1", "CostSelect", True, "CostName", "押金", "CostType", "押金")
        AddRow("tb_RoomCost", "RoomID", "r2", "CostSelect", True, "CostName", "租金", "CostType", "按月计费", "FeeAging", "后收费", "CostCycle", 1)
        AddRow("tb_Bill", "roomID", "r2", "rentID", "rent-r2", "CostName", "租金", "State", "正常", "Enddate", Date.Today.AddDays(-7))
        AddRow("tb_RoomCost", "RoomID", "r3", "CostSelect", True, "CostName", "物业费", "CostType", "按月计费", "FeeAging", "先收费", "CostCycle", 1)
        AddRow("tb_RoomCost", "RoomID", "r4", "CostSelect", True, "CostName", "押金", "CostType", "押金")
        Assert.Equal(2, Functions.Execute("TJ_qianfei"))
    End Sub

    <Fact>
    Public Sub OnlyADemoLoginIsStoppedWithANotice()
        Dialogs.Watch()
        Dialogs.Shown.Clear()
        OO_00oOO.User.Name = "admin"
        Assert.False(Functions.Execute("Yanshi"))
        OO_00oOO.User.Name = "demo"
        Try
            Assert.True(Functions.Execute("Yanshi"))
        Finally
            OO_00oOO.User.Name = "User"
        End Try
        Assert.Equal(1, Dialogs.Shown.Count)
    End Sub

    <Fact>
    Public Sub APrintedTableShowsItsTitleVisibleColumnsAndRows()
        AddRow("sys_Report", "rptGroup", "财务统计", "rptName", "<script>", "rptIco", "a.png")
        Dim table = Tables("sys_Report")
        table.SetColVisibleWidth("rptGroup|100|rptName|100")
        Dim output As New IO.StringWriter()
        PrintDoc.Output = output
        Try
            Functions.Execute("PrintTable", table, "", "")
        Finally
            PrintDoc.Output = Console.Out
        End Try
        Dim lines = output.ToString().Split({Environment.NewLine}, StringSplitOptions.None)
        Assert.Equal("sys_Report", lines(0))
        Assert.Equal("rptGroup" & vbTab & "rptName", lines(1))
        Assert.Equal("财务统计" & vbTab & "<script>", lines(6))
    End Sub

    <Fact>
    Public Sub UpdateCannotTellWhenTheMakersSiteIsOutOfReach()
        NetworkInfo.HostMap("www.lorvedex.com") = "127.0.0.1:9"
        Try
            Assert.Equal("", Functions.Execute("_Update"))
        Finally
            NetworkInfo.HostMap.Clear()
        End Try
    End Sub

End Class
