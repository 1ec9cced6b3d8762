' Global functions run through Functions.Execute, as the handlers call the global functions of 002_part.
Imports Foxtable

<Collection("project")>
Public Class FunctionTests
    Inherits HostCulture

    Public Sub New()
        TestProject.OpenCopy()
    End Sub

    <Fact>
    Public Sub OnlyADemoLoginIsStoppedWithANotice()
        ' Records every dialog from here on, starting from an empty list.
        Dialogs.Watch()
        Dialogs.Shown.Clear()
        Host.User.Name = "admin"
        ' admin is let through without a dialog; demo is stopped with one notice. The user name is
        ' restored in every case.
        Assert.False(Functions.Execute("Yanshi"))
        Host.User.Name = "demo"
        Try
            Assert.True(Functions.Execute("Yanshi"))
        Finally
            Host.User.Name = "User"
        End Try
        Assert.Equal(1, Dialogs.Shown.Count)
    End Sub

    <Fact>
    Public Sub UpdateCannotTellWhenTheMakersSiteIsOutOfReach()
        ' Sending every host to local port 9 leaves the site unreachable, and _Update then returns
        ' an empty string.
        NetworkInfo.HostMap("*") = "127.0.0.1:9"
        Try
            Assert.Equal("", Functions.Execute("_Update"))
        Finally
            NetworkInfo.HostMap.Clear()
        End Try
    End Sub

End Class
