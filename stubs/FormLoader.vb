' Stand-in for the host program's form designer files (namespace Foxtable): it builds a form from
' its definition in Forms/<name>.xml: the form's events, each control with its properties and
' events, and each table with its data table and the part whose table events it raises.
' Controls without a place are stacked in columns as wide as their widest control; tables stack
' below the lowest control, and the form grows to hold them all.
' A button, label, check box or radio button with no Text shows its Name, as a designer gives it.
Imports System.Reflection
Imports SWF = System.Windows.Forms

Namespace Foxtable

    Public NotInheritable Class FormLoader
        Private Const DefaultPart As String = "001_part"

        ''' <summary>Builds the form of the definition file, into the given form where one is given.</summary>
        Public Shared Function Load(file As String, Optional into As WinForm.Form = Nothing) As WinForm.Form
            Dim definition As New Xml.XmlDocument()
            definition.Load(file)
            Dim root = definition.DocumentElement
            Dim form = If(into, New WinForm.Form())
            form.Name = root.GetAttribute("Name")
            form.BaseForm.SetBounds(0, 0, 680, 560)
            SetProperties(form, root)
            BindEvents(form.Handlers, root)
            Dim top = 8
            Dim left = 8
            Dim right = 8
            Dim bottom = 8
            For Each element As Xml.XmlElement In root.SelectNodes("Control")
                Dim control = DirectCast(Activator.CreateInstance(GetType(WinForm.Control).Assembly.GetType("Foxtable.WinForm." & element.GetAttribute("Type"), True)), WinForm.Control)
                control.Name = element.GetAttribute("Name")
                If TypeOf control Is WinForm.Button OrElse TypeOf control Is WinForm.Label OrElse TypeOf control Is WinForm.CheckBox OrElse TypeOf control Is WinForm.RadioButton Then control.Text = control.Name
                control.Left = left
                control.Top = top
                SetProperties(control, element)
                form.Controls.Add(control)
                BindEvents(control.Handlers, element)
                top = Math.Max(top, control.Top + control.Height + 4)
                right = Math.Max(right, control.Left + control.Width)
                bottom = Math.Max(bottom, control.Top + control.Height)
                If top > 300 Then
                    top = 8
                    left = right + 8
                End If
            Next
            form.BaseForm.ClientSize = New Drawing.Size(Math.Max(form.BaseForm.ClientSize.Width, right + 8), form.BaseForm.ClientSize.Height)
            Dim tableTop = bottom + 8
            For Each element As Xml.XmlElement In root.SelectNodes("Table")
                Dim source = element.GetAttribute("DataTable")
                Dim table As New Table(element.GetAttribute("Name"), If(source = "", Nothing, Host.DataTables(source))) With {.Form = form}
                ' A form's copy of a data table: DataTables(name) reaches it too.
                If source <> "" AndAlso Not Host.DataTables.Contains(table.Name) Then Host.DataTables.Add(table.Name, table.DataTable)
                SetProperties(table, element)
                Dim part = element.GetAttribute("Part")
                If part <> "" Then
                    For Each method In Project.PartModule(part).GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.DeclaredOnly)
                        If method.GetParameters().Length = 1 AndAlso GetType(EventArgs).IsAssignableFrom(method.GetParameters()(0).ParameterType) Then table.Handlers.Bind(method.Name, Project.Handler(part, method.Name))
                    Next
                End If
                BindEvents(table.Handlers, element)
                table.Grid.SetBounds(8, tableTop, form.BaseForm.ClientSize.Width - 16, 200)
                tableTop += 204
                form.BaseForm.Controls.Add(table.Grid)
                Host.Tables.Add(table)
            Next
            form.BaseForm.ClientSize = New Drawing.Size(form.BaseForm.ClientSize.Width, Math.Max(form.BaseForm.ClientSize.Height, tableTop + 4))
            Return form
        End Function

        ''' <summary>Binds each Event element's handler (a method of UserCode in 001_part or the named Part).</summary>
        Private Shared Sub BindEvents(handlers As WinForm.HandlerList, element As Xml.XmlElement)
            For Each bound As Xml.XmlElement In element.SelectNodes("Event")
                Dim part = bound.GetAttribute("Part")
                handlers.Bind(bound.GetAttribute("Name"), Project.Handler(If(part = "", DefaultPart, part), bound.GetAttribute("Handler")))
            Next
        End Sub

        ''' <summary>Sets the properties that the element's other attributes name.</summary>
        Private Shared Sub SetProperties(target As Object, element As Xml.XmlElement)
            For Each attribute As Xml.XmlAttribute In element.Attributes
                If {"Name", "Type", "DataTable", "Part"}.Contains(attribute.Name) Then Continue For
                Dim [property] = target.GetType().GetProperty(attribute.Name)
                Dim type = If([property].PropertyType Is GetType(Object), GetType(String), [property].PropertyType)
                [property].SetValue(target, Convert.ChangeType(attribute.Value, type, Globalization.CultureInfo.InvariantCulture))
            Next
        End Sub
    End Class

End Namespace
