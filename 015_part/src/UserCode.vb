' Ribbon button Click handlers for a Foxtable project: most open a form by name, one reloads the
' project, and one runs the "_Update" function. Option Compare Text makes this module's string
' comparisons ignore case.
Option Compare Text
Imports Foxtable
Imports System.Windows.Forms

Public Module UserCode

    ''' <summary>
    ''' “用户登录”按钮的Click事件
    ''' </summary>
    Public Sub AE6IJk2TuZlTKstz6(ByVal e As Foxtable.RibbonButtonEventArgs)
        Forms("用户登录").Open()
    End Sub

    ''' <summary>
    ''' “初始化系统”按钮的Click事件
    ''' </summary>
    Public Sub AZBQoSjFKE8dWRmPt(ByVal e As Foxtable.RibbonButtonEventArgs)
        Forms("初始化系统").Open()
    End Sub

    ''' <summary>
    ''' “重新加载”按钮的Click事件
    ''' </summary>
    Public Sub AvTLYLC5NcKHLr0Xi(ByVal e As Foxtable.RibbonButtonEventArgs)
        ' Reloads the project through Syscmd instead of opening a form.
        Syscmd.Project.Load()
    End Sub

    ''' <summary>
    ''' “在线帮助”按钮的Click事件
    ''' </summary>
    Public Sub A0gEHwx12hUfLYNoU(ByVal e As Foxtable.RibbonButtonEventArgs)
        Forms("在线帮助").Open()
    End Sub

    ''' <summary>
    ''' “系统锁定”按钮的Click事件
    ''' </summary>
    Public Sub AEVvyECVWJjvl5fnU(ByVal e As Foxtable.RibbonButtonEventArgs)
        Forms("锁屏管理").Open()
    End Sub

    ''' <summary>
    ''' “升级”按钮的Click事件
    ''' </summary>
    Public Sub ArVG0bbhzfr1rqutj(ByVal e As Foxtable.RibbonButtonEventArgs)
        ' The message appears only when "_Update" returns "无升级"; any other return value shows
        ' nothing here.
        If Functions.Execute("_Update") = "无升级" Then
            MessageBox.Show("您正在使用的《优房管家》已经是最新版本!")
        End If
    End Sub
End Module
