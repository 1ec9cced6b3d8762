' Opens a copy of the project's folder (its project file and data), as the start does.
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

    ''' <summary>Copies the project into a new temporary folder and opens it there.</summary>
    Public Function OpenCopy() As String
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "rental-" & Guid.NewGuid().ToString("N"))
        FileIO.FileSystem.CopyDirectory(IO.Path.Combine(RepositoryFolder, "Source"), IO.Path.Combine(folder, "Source"))
        IO.File.Copy(IO.Path.Combine(RepositoryFolder, "Project.xml"), IO.Path.Combine(folder, "Project.xml"))
        Foxtable.Project.Open(folder)
        Return folder
    End Function
End Module
