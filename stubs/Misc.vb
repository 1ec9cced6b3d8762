' Stand-ins for the host program's helpers (namespace Foxtable): Process hands on to
' System.Diagnostics, ZipFile to System.IO.Compression, SQLCommand to the project's data
' sources; PrintDoc, a renderer, writes what it was given to the file it is asked for.
Imports System.IO.Compression

Namespace Foxtable

    Public Enum TextAlignEnum
        GeneralCenter
        LeftCenter
        Center
        CenterCenter
        RightCenter
    End Enum

    Public Enum MergeModeEnum
        None
        CurrentSort
        SingleGroupMerge
    End Enum

    ''' <summary>The host's random helper.</summary>
    Public Class RandomText
        Private ReadOnly _random As New Random()
        ''' <summary>A random text of letters and digits of the given length.</summary>
        Public Function NextString(length As Integer) As String
            Const chars As String = "abcdefghijklmnopqrstuvwxyz0123456789"
            Return New String(Enumerable.Range(0, length).Select(Function(i) chars(_random.Next(chars.Length))).ToArray())
        End Function
    End Class

    ''' <summary>Network calls, handed on to Visual Basic's network; the host name may be pointed at this machine.</summary>
    Public Class NetworkInfo
        Private ReadOnly _network As New Microsoft.VisualBasic.Devices.Network()
        ''' <summary>Host names that a run points elsewhere, e.g. the maker's site at 127.0.0.1:port; "*" is every host.
        ''' The site on this machine has no certificate, so an https address pointed there is asked for over http.</summary>
        Public Shared ReadOnly HostMap As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Shared Function MapAddress(address As String) As String
            For Each pair In HostMap
                Dim mapped = Text.RegularExpressions.Regex.Replace(address, "(?<=^[a-z]+://|^)" & If(pair.Key = "*", "[^/:]+(?!://)", Text.RegularExpressions.Regex.Escape(pair.Key)) & "(?=[/:]|$)", pair.Value, Text.RegularExpressions.RegexOptions.IgnoreCase)
                If mapped <> address Then address = Text.RegularExpressions.Regex.Replace(mapped, "^https://", "http://", Text.RegularExpressions.RegexOptions.IgnoreCase)
            Next
            Return address
        End Function

        Public Sub DownloadFile(address As String, file As String, Optional user As String = "", Optional password As String = "", Optional showUI As Boolean = False, Optional timeout As Integer = 100000)
            _network.DownloadFile(MapAddress(address), file, user, password, showUI, timeout, True)
        End Sub

        Public Function Ping(host As String) As Boolean
            Try
                Return _network.Ping(MapAddress(host).Split(":"c)(0))
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class

    Public Class Process
        Public Property File As String = ""
        Public Property Verb As String = ""
        ''' <summary>The command that Start runs the file with; the platform's opener by default.</summary>
        Public Shared Property Opener As String = ""

        ''' <summary>Runs the file, its backslashes turned into slashes, as an opener here takes paths.</summary>
        Public Sub Start()
            Dim path = File.Replace("\"c, "/"c)
            Dim info As New Diagnostics.ProcessStartInfo(path) With {.UseShellExecute = True, .Verb = Verb}
            If Opener <> "" Then info = New Diagnostics.ProcessStartInfo(Opener, """" & path & """") With {.UseShellExecute = False}
            Diagnostics.Process.Start(info)
        End Sub
    End Class

    Public Class ZipFile
        Private _archive As ZipArchive

        Public Sub Create(file As String)
            _archive = New ZipArchive(IO.File.Create(file), ZipArchiveMode.Create)
        End Sub

        ''' <summary>Adds every file under the folder, by its path below that folder.</summary>
        Public Sub AddFolder(folder As String)
            Dim root As String = IO.Path.GetFullPath(folder)
            For Each file In IO.Directory.GetFiles(root, "*", IO.SearchOption.AllDirectories)
                _archive.CreateEntryFromFile(file, file.Substring(root.Length).TrimStart(IO.Path.DirectorySeparatorChar))
            Next
        End Sub

        Public Sub Close()
            _archive.Dispose()
        End Sub
    End Class

    ''' <summary>A print job: the renderer is not rebuilt, so it writes its text to the output asked for.</summary>
    Public Class PrintDoc
        Public ReadOnly Property Lines As New List(Of String)
        Public Shared Property Output As IO.TextWriter = Console.Out

        Public Sub Preview()
            Output.WriteLine(String.Join(Environment.NewLine, Lines))
        End Sub

        Public Sub Print()
            Preview()
        End Sub

        Public Sub SavePDF(file As String)
            IO.File.WriteAllLines(file, Lines)
        End Sub
    End Class

    ''' <summary>Runs SQL on a named connection; braces quote a table name.</summary>
    Public Class SQLCommand
        Public Property ConnectionName As String = ""
        Public Property CommandText As String = ""

        Public Function ExecuteReader(Optional toTable As Boolean = False) As DataTable
            Return DataStore.Query(ConnectionName, CommandText)
        End Function

        Public Function ExecuteScalar() As Object
            Dim table = ExecuteReader(True)
            Return If(table.BaseTable.Rows.Count > 0, table.BaseTable.Rows(0)(0), Nothing)
        End Function

        Public Function ExecuteValues() As List(Of Object)
            Dim table = ExecuteReader(True)
            Return If(table.BaseTable.Rows.Count > 0, table.BaseTable.Rows(0).ItemArray.ToList(), New List(Of Object))
        End Function

        Public Function ExecuteNonQuery() As Integer
            Throw New NotSupportedException("Only select statements are run: " & CommandText)
        End Function
    End Class

End Namespace
