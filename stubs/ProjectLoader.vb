' Stand-in for the host program's opening of a project (namespace Foxtable): it reads the
' project file, lets the project events set each data source's connection, loads the tables,
' and finds the global functions and project events by name in the part assemblies.
Imports System.Reflection

Namespace Foxtable

    Public NotInheritable Class Project
        Private Shared _events As Type

        ''' <summary>Opens the project in the folder, in place of any open one.</summary>
        Public Shared Sub Open(folder As String)
            Host.ProjectPath = IO.Path.GetFullPath(folder)
            Host.DataTables.Clear()
            Host.Tables.Clear()
            For Each shown In Host.Forms
                shown.BaseForm.Dispose()
            Next
            Host.Forms.Clear()
            Dim definition As New Xml.XmlDocument()
            definition.Load(IO.Path.Combine(Host.ProjectPath, "Project.xml"))
            Dim root = definition.DocumentElement
            RibbonMenu.Definition = DirectCast(root.SelectSingleNode("Menu"), Xml.XmlElement)
            _events = PartModule(root.SelectSingleNode("Events").Attributes("Part").Value)
            Host.Functions.Register(PartModule(root.SelectSingleNode("Functions").Attributes("Part").Value))
            For Each source As Xml.XmlElement In root.SelectNodes("DataSource")
                Dim e As New BeforeConnectOuterDataSourceEventArgs(source.GetAttribute("Name"), source.GetAttribute("ConnectionString"), Host.ProjectPath)
                RaiseEvent_("BeforeConnectOuterDataSource", e)
                For Each stored As Data.DataTable In DataStore.Open(e.Name, e.ConnectionString).Tables
                    Dim loaded = stored.Clone()
                    loaded.Columns("_Identify").AutoIncrementSeed = -1
                    loaded.Columns("_Identify").AutoIncrementStep = -1
                    Dim table As New DataTable(loaded) With {.Store = stored}
                    table.Load()
                    Host.DataTables.Add(table)
                Next
            Next
            For Each file In IO.Directory.GetFiles(IO.Path.Combine(Host.ProjectPath, "Forms"), "*.xml")
                Host.Forms.Add(FormLoader.Load(file))
            Next
        End Sub

        ''' <summary>The UserCode module of a part assembly.</summary>
        Public Shared Function PartModule(part As String) As Type
            Return Assembly.Load(part).GetType("UserCode", True)
        End Function

        ''' <summary>The method of that name in a part's UserCode, as an event handler.</summary>
        Public Shared Function Handler(part As String, name As String) As Action(Of EventArgs)
            Dim method = PartModule(part).GetMethod(name, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
            If method Is Nothing Then Throw New MissingMethodException(part, name)
            Return Sub(e)
                       Try
                           method.Invoke(Nothing, {e})
                       Catch ex As TargetInvocationException
                           Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                       End Try
                   End Sub
        End Function

        ''' <summary>Runs the project event of that name, where the events part has one.</summary>
        Public Shared Sub RaiseEvent_(name As String, e As EventArgs)
            Dim handler = _events?.GetMethod(name, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
            If handler IsNot Nothing Then handler.Invoke(Nothing, {e})
        End Sub
    End Class

End Namespace
