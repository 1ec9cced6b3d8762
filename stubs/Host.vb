' Stand-in for the host program's global module (namespace Foxtable): the project's data
' tables, grid tables, forms, global functions, variables and the host's helper calls.
' The host itself is not rebuilt; this keeps only what the project's code calls.
Imports System.Windows.Forms

Namespace Foxtable

    Public Module Host
        Public ReadOnly DataTables As New DataTableCollection()
        Public ReadOnly Tables As New TableCollection()
        Public ReadOnly Forms As New FormCollection()
        Public ReadOnly Functions As New FunctionCollection()
        Public ReadOnly Vars As New VarCollection()
        Public ReadOnly User As New UserInfo()
        Public ReadOnly FileSys As New FileSysInfo()
        Public ReadOnly Network As New NetworkInfo()
        Public ReadOnly Rand As New RandomText()
        Public ReadOnly Syscmd As New SyscmdInfo()
        Public ReadOnly SysInfo As New SysInfoInfo()
        Public SystemMenu As Boolean
        Public MainTable As Table
        Public TableCaptionVisible As Boolean = True
        Private _projectPath As String = AppDomain.CurrentDomain.BaseDirectory

        ''' <summary>The opened project's folder, ending in a path separator.</summary>
        Public Property ProjectPath As String
            Get
                Return _projectPath
            End Get
            Set(value As String)
                _projectPath = value
                If Not _projectPath.EndsWith("\") AndAlso Not _projectPath.EndsWith("/") Then _projectPath &= IO.Path.DirectorySeparatorChar
            End Set
        End Property

        Public Property BaseMainForm As System.Windows.Forms.Form = New System.Windows.Forms.Form()

        Public ReadOnly Property ModifierKey As Keys
            Get
                Return Control.ModifierKeys Or Keyboard.Held
            End Get
        End Property

        ''' <summary>An image of the project's Images folder.</summary>
        Public Function GetImage(name As String) As Drawing.Image
            Dim file As String = IO.Path.Combine(ProjectPath, "Images", name)
            ' An image the project does not ship is a blank placeholder.
            If Not IO.File.Exists(file) Then Return New Drawing.Bitmap(16, 16)
            Return Drawing.Image.FromStream(New IO.MemoryStream(IO.File.ReadAllBytes(file)))
        End Function

        ''' <summary>Rounds half away from zero, as the host's Round2 does.</summary>
        Public Function Round2(value As Double, Optional digits As Integer = 0) As Double
            Return Math.Round(value, digits, MidpointRounding.AwayFromZero)
        End Function

        ''' <summary>Asks the user for a value; True when confirmed.</summary>
        Public Function InputValue(ByRef value As Object, title As String, Optional prompt As String = "") As Boolean
            Dim answer As String = Dialogs.Ask(title, prompt, If(value Is Nothing, "", value.ToString()), False)
            If answer Is Nothing Then Return False
            value = answer
            Return True
        End Function

        Public Function InputPassword(ByRef value As String, title As String, Optional prompt As String = "") As Boolean
            Dim answer As String = Dialogs.Ask(title, prompt, "", True)
            If answer Is Nothing Then Return False
            value = answer
            Return True
        End Function

        ''' <summary>True when a TCP connection to the host and port opens within the timeout.</summary>
        Public Function TryConnectHost(host As String, Optional port As Integer = 80, Optional timeout As Integer = 1000) As Boolean
            Try
                Dim mapped = NetworkInfo.MapAddress(host).Split(":"c)
                If mapped.Length > 1 Then port = CInt(mapped(1))
                Using client As New Net.Sockets.TcpClient()
                    Return client.ConnectAsync(mapped(0), port).Wait(timeout) AndAlso client.Connected
                End Using
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Module

End Namespace

Namespace Foxtable

    ''' <summary>The signed-in user: a normal user unless a run or test sets another.</summary>
    Public Class UserInfo
        Public Property Name As String = "User"
        Public Property Type As UserTypeEnum = UserTypeEnum.User
    End Class

    Public Enum UserTypeEnum
        User
        Administrator
        Developer
    End Enum

    ''' <summary>File calls, handed on to Visual Basic's file system.</summary>
    Public Class FileSysInfo
        Public Function FileExists(file As String) As Boolean
            Return IO.File.Exists(file)
        End Function
        Public Function DirectoryExists(dir As String) As Boolean
            Return IO.Directory.Exists(dir)
        End Function
        Public Sub CreateDirectory(dir As String)
            FileIO.FileSystem.CreateDirectory(dir)
        End Sub
        Public Sub DeleteFile(file As String)
            FileIO.FileSystem.DeleteFile(file)
        End Sub
        Public Sub DeleteDirectory(dir As String, showUI As FileIO.UIOption, recycle As FileIO.RecycleOption)
            FileIO.FileSystem.DeleteDirectory(dir, showUI, recycle)
        End Sub
        Public Sub CopyDirectory(source As String, destination As String, Optional overwrite As Boolean = False)
            FileIO.FileSystem.CopyDirectory(source, destination, overwrite)
        End Sub
        Public Function GetDirectories(dir As String) As ObjectModel.ReadOnlyCollection(Of String)
            Return FileIO.FileSystem.GetDirectories(dir)
        End Function
        Public Function GetFiles(dir As String) As ObjectModel.ReadOnlyCollection(Of String)
            Return FileIO.FileSystem.GetFiles(dir)
        End Function
        Public Function ReadAllText(file As String, Optional encoding As Text.Encoding = Nothing) As String
            Return IO.File.ReadAllText(file, If(encoding, Text.Encoding.UTF8))
        End Function
        Public Sub WriteAllText(file As String, text As String, Optional append As Boolean = False)
            FileIO.FileSystem.WriteAllText(file, text, append)
        End Sub
    End Class

    Public Class SysInfoInfo
        Public ReadOnly Property ScreenWidth As Integer
            Get
                Return Screen.PrimaryScreen.Bounds.Width
            End Get
        End Property
    End Class

    Public Class SyscmdInfo
        Public ReadOnly Property Project As New ProjectCommands()
    End Class

    ''' <summary>Project commands of the host: reload from the project's folder, and the two menus.</summary>
    Public Class ProjectCommands
        Public Sub Load()
            Global.Foxtable.Project.Open(Host.ProjectPath)
        End Sub
        Public Sub OpenUserMenu()
            Host.SystemMenu = False
        End Sub
        Public Sub OpenSystemMenu()
            Host.SystemMenu = True
        End Sub
    End Class

End Namespace
