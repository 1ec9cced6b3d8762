' The project events of 018_My, raised as the project opens, saves and right-clicks.
Imports Foxtable

''' <summary>
''' Tests in the "project" collection are not run in parallel with one another, because each of them
''' reopens the single project that the tables, forms and variables belong to.
''' </summary>
<Collection("project")>
Public Class ProjectEventTests
    Inherits HostCulture

    <Fact>
    Public Sub OpeningFindsTheDataThroughTheConnectionThatTheProjectEventGives()
        TestProject.OpenCopy()
        ' The menu table starts with six rows and the building table starts empty in the opened
        ' copy, so any count differing here comes from the opening event.
        Assert.Equal(6, DataTables("sys_FunMenu").DataRows.Count)
        Assert.Equal(0, DataTables("tb_HousGroup").DataRows.Count)
    End Sub

    <Fact>
    Public Sub SavedRowsAreStampedAndComeBackWhenTheProjectIsOpenedAgain()
        Dim folder = TestProject.OpenCopy()
        Dim row = DataTables("tb_HousGroup").AddNew()
        row("ID") = "buld-1"
        row("GroupName") = "A栋"
        DataTables("tb_HousGroup").Save()
        Dim config = DataTables("sys_Config").AddNew()
        config("Name") = "展开第一栋"
        config.Save()

        ' Opening the same folder again reloads what Save wrote, so the row only comes back if it
        ' was saved, and its RefreshDate must have been stamped within the last minute.
        Project.Open(folder)
        Dim reopened = DataTables("tb_HousGroup").Find("ID='buld-1'")
        Assert.Equal("A栋", reopened("GroupName"))
        Assert.InRange(CDate(reopened("RefreshDate")), Date.Now.AddMinutes(-1), Date.Now)
        Assert.Equal(1, DataTables("sys_Config").DataRows.Count)
    End Sub

    <Fact>
    Public Sub EveryTableContextMenuIsCancelled()
        TestProject.OpenCopy()
        ' ShowContextMenu returns False when the project's right-click handling cancels the menu.
        Assert.False(Tables("tb_Bill").ShowContextMenu())
    End Sub

End Class
