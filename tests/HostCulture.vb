' The host program runs in its users' culture, zh-CN, which the project's date parsing expects.
Public MustInherit Class HostCulture
    Protected Sub New()
        Globalization.CultureInfo.DefaultThreadCurrentCulture = New Globalization.CultureInfo("zh-CN")
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.DefaultThreadCurrentCulture
    End Sub
End Class
