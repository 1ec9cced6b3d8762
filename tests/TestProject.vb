' Opens a copy of the project's folder (its project file, forms and data), as the start does,
' and performs a user's actions through the start.
Public Module TestProject
    Public ReadOnly Property RepositoryFolder As String
        Get
            Dim folder = AppDomain.CurrentDomain.BaseDirectory
            Do Until IO.File.Exists(IO.Path.Combine(folder, "Project.xml"))
                folder = IO.Path.GetDirectoryName(folder.TrimEnd(IO.Path.DirectorySeparatorChar))
            Loop
            Return folder
        End Get
    End Property

    ''' <summary>Copies the project into a new temporary folder and opens it there; message boxes are answered.</summary>
    Public Function OpenCopy() As String
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "rental-" & Guid.NewGuid().ToString("N"))
        For Each part In {"Source", "Forms"}
            FileIO.FileSystem.CopyDirectory(IO.Path.Combine(RepositoryFolder, part), IO.Path.Combine(folder, part))
        Next
        IO.File.Copy(IO.Path.Combine(RepositoryFolder, "Project.xml"), IO.Path.Combine(folder, "Project.xml"))
        Foxtable.Project.Open(folder)
        Foxtable.Dialogs.Answers.Clear()
        Foxtable.Dialogs.Shown.Clear()
        Foxtable.Dialogs.Watch()
        Return folder
    End Function

    ''' <summary>Performs the start's actions, one a line, and returns the dialogs' texts they showed.</summary>
    Public Function Act(ParamArray lines() As String) As List(Of String)
        Foxtable.Dialogs.Shown.Clear()
        For Each line In lines
            Start.Perform(line)
            Windows.Forms.Application.DoEvents()
        Next
        Return Foxtable.Dialogs.Shown.ToList()
    End Function

    ''' <summary>Adds a row made for the test: column, value, column, value, ...</summary>
    Public Function AddRow(table As String, ParamArray pairs() As Object) As Foxtable.DataRow
        Dim row = Foxtable.DataTables(table).AddNew()
        For i As Integer = 0 To pairs.Length - 1 Step 2
            row(CStr(pairs(i))) = pairs(i + 1)
        Next
        Return row
    End Function

    ''' <summary>Performs the start's actions and returns what they printed.</summary>
    Public Function Printed(ParamArray lines() As String) As String
        Dim output As New IO.StringWriter()
        Foxtable.PrintDoc.Output = output
        Try
            Act(lines)
        Finally
            Foxtable.PrintDoc.Output = Console.Out
        End Try
        Return output.ToString()
    End Function
End Module
