' The start: opens the project in the folder it is given (default: the current folder) and performs
' a user's actions read from standard input, one a line, printing what the user would see.
'   open F | close F                 open or close a form
'   set F.C value | set T.Sort col   set a control's value (its change events run); sort or filter (T.Filter) a grid
'   click F.C                        press a button (a drop-down box opens its drop-down)
'   event F.C Name [text] | event F Name   raise another bound event of a control or form (a tree's: of its selected node, text = the edited node text)
'   node F.Tree name                 select a tree node by name
'   tick F.Tree name                 tick or untick a tree node's box (its check events run)
'   cell T row col | dclick T row col   click or double-click a table cell
'   edit T row col value             type a cell's value (ChangeEdit, then the change)
'   answer text                      the answer to the next dialog (a button, a text, a path)
'   key Control | key None           hold a modifier key for the next actions, or let it go
'   show T | get F.C | snap F file   print a table's rows or a control's value; save a picture of a form (or grid)
'   add T col=value|col=value        add a row made for the run, to a data table or a table no handler fills (today, today-3: dates from today)
'   host name address                point a host name at this machine (e.g. 127.0.0.1:9)
'   menu B | opener cmd              press a ribbon menu button; open files and links with cmd
'   get F.C Property                 print another property of a control (e.g. Error)
'   hover T row col                  point at a table cell (MouseEnterCell) and print its tooltip
'   rclick T                         right-click a grid and print whether its context menu shows
'   call Name arg arg ...            run a global function or a public procedure of the global code by name and print
'                                    what it returns (an argument F.C is a control, T.P a table's property, e.g. T.Grid),
'                                    a row as show prints it, then the arguments handed back ByRef
Public Module Start
    <STAThread>
    Sub Main(args As String())
        Console.OutputEncoding = New Text.UTF8Encoding(False)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("zh-CN") ' the users' culture
        Project.Open(If(args.Length > 0, args(0), "."))
        Dialogs.Watch()
        Dim line = Console.ReadLine()
        Do Until line Is Nothing
            If line.Trim() <> "" AndAlso Not line.StartsWith("#") Then
                Console.WriteLine("> " & line)
                Try
                    Perform(line)
                Catch ex As Exception
                    Console.WriteLine("error: " & ex.Message)
                End Try
                Windows.Forms.Application.DoEvents()
                For Each message In Dialogs.Shown
                    Console.WriteLine("[dialog] " & message)
                Next
                Dialogs.Shown.Clear()
            End If
            line = Console.ReadLine()
        Loop
    End Sub

    ''' <summary>Performs one action line.</summary>
    Public Sub Perform(line As String)
        Dim words = line.Trim().Split({" "c}, 4)
        Select Case words(0)
            Case "open" : Forms(words(1)).Open()
            Case "close" : Forms(words(1)).Close()
            Case "set" ' a control's value, or a grid's Sort or Filter (as its header and filter do)
                Dim names = words(1).Split({"."c}, 2)
                If Forms.Contains(names(0)) OrElse Not Tables.Contains(names(0)) Then Control(words(1)).Value = Join(words.Skip(2).ToArray()) Else CallByName(Tables(names(0)), names(1), CallType.Let, Join(words.Skip(2).ToArray()))
            Case "click" : Control(words(1)).PerformClick()
            Case "event"
                If Not words(1).Contains(".") Then
                    Forms(words(1)).Raise(words(2))
                ElseIf TypeOf Control(words(1)) Is WinForm.TreeView Then
                    ' A tree's event is about its selected node; the text after the event name is an edited node's new
                    ' text, which the node takes after the event (an edit without one keeps the text).
                    Dim tree As WinForm.TreeView = Control(words(1))
                    tree.Raise(words(2), New TreeNodeEditEventArgs(tree.Form, tree, tree.SelectedNode, If(words.Length > 3, words(3), tree.SelectedNode?.Text)))
                    If words.Length > 3 Then tree.SelectedNode.Text = words(3)
                Else
                    Control(words(1)).Raise(words(2))
                End If
            Case "node" : Control(words(1)).SelectedNode = FindNode(Control(words(1)).Nodes, Join(words.Skip(2).ToArray()))
            Case "tick" ' tick or untick a tree node's box (NodeCheckChanged)
                Dim node = FindNode(Control(words(1)).Nodes, Join(words.Skip(2).ToArray()))
                node.Checked = Not node.Checked
            Case "cell", "dclick"
                Dim table = Tables(words(1))
                table.Position = CInt(words(2))
                table.Raise(If(words(0) = "cell", "Click", "DoubleClick"), New CellClickEventArgs(table, table.Rows(CInt(words(2))), table.Cols(words(3))))
            Case "edit"
                Dim rest = words(3).Split({" "c}, 2)
                Dim table = Tables(words(1))
                table.Raise("ChangeEdit", New ChangeEditEventArgs(table, table.Rows(CInt(words(2))), table.Cols(rest(0))) With {.Text = rest(1)})
                table.Rows(CInt(words(2)))(rest(0)) = rest(1)
            Case "key" : Keyboard.Held = [Enum].Parse(GetType(Windows.Forms.Keys), words(1))
            Case "answer" : Dialogs.Answers.Enqueue(If(words.Length > 1, Join(words.Skip(1).ToArray()), ""))
            Case "show" : Show(If(Tables.Contains(words(1)), Tables(words(1)), New Table(words(1), DataTables(words(1)))))
            Case "get" : Console.WriteLine(If(words.Length > 2, CallByName(Control(words(1)), words(2), CallType.Get), Control(words(1)).Value))
            Case "hover"
                Dim table = Tables(words(1))
                table.Raise("MouseEnterCell", New RowColEventArgs(table, table.Rows(CInt(words(2))), table.Cols(words(3))))
                Console.WriteLine(table.ToolTip)
            Case "snap"
                Dim form As Windows.Forms.Control = If(Forms.Contains(words(1)), Forms(words(1)).BaseForm, Tables(words(1)).Grid)
                Using picture As New Drawing.Bitmap(form.ClientSize.Width, form.ClientSize.Height), graphics = Drawing.Graphics.FromImage(picture)
                    Paint(form, graphics)
                    picture.Save(words(2))
                End Using
            Case "menu" : RibbonMenu.Click(words(1))
            Case "opener" : Foxtable.Process.Opener = Join(words.Skip(1).ToArray())
            Case "add"
                Dim row = Tables(words(1)).AddNew()
                For Each pair In Join(words.Skip(2).ToArray()).Split("|"c).Select(Function(p) p.Split({"="c}, 2))
                    Dim days = Text.RegularExpressions.Regex.Match(pair(1), "^today([+-]\d+)?$")
                    row(pair(0)) = If(days.Success, CObj(Date.Today.AddDays(Val(days.Groups(1).Value))), pair(1))
                Next
            Case "host" : NetworkInfo.HostMap(words(1)) = words(2)
            Case "rclick"
                Dim grid = Tables(words(1)).Grid
                grid.GetType().GetMethod("OnMouseUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Right, 1, 10, 10, 0)})
                Console.WriteLine(If(grid.ContextMenuShown, "[context menu shown]", "[no context menu]"))
            Case "call"
                Dim args = words.Skip(2).SelectMany(Function(w) w.Split(" "c)).Select(AddressOf Argument).ToArray()
                If Functions.Contains(words(1)) Then ' a whole number is handed on as one
                    Dim number As Integer
                    Print(Functions.Execute(words(1), args.Select(Function(a) If(TypeOf a Is String AndAlso Integer.TryParse(a, number), number, a)).ToArray()))
                Else
                    Dim method = Project.PartModule("003_part").GetMethods().FirstOrDefault(Function(m) m.Name = words(1) AndAlso m.GetParameters().Count(Function(p) Not p.IsOptional) <= args.Length AndAlso m.GetParameters().Length >= args.Length)
                    If method Is Nothing Then Throw New ArgumentException("No global function or public procedure " & words(1) & " that takes " & args.Length & " arguments")
                    Dim values = method.GetParameters().Select(Function(p, i) If(i < args.Length, CTypeDynamic(args(i), If(p.ParameterType.IsByRef, p.ParameterType.GetElementType(), p.ParameterType)), p.DefaultValue)).ToArray()
                    Print(method.Invoke(Nothing, values))
                    For Each p In method.GetParameters().Where(Function(q) q.ParameterType.IsByRef) ' the arguments handed back
                        Console.WriteLine(p.Name & " = " & values(p.Position).ToString())
                    Next
                End If
            Case Else : Console.WriteLine("unknown action " & words(0))
        End Select
    End Sub

    ''' <summary>Paints a control and, over it, its visible children, each at its place and on a picture of
    ''' its own (Mono's ToolStrip drops the graphics' transform as it paints its items).</summary>
    Private Sub Paint(control As Windows.Forms.Control, graphics As Drawing.Graphics)
        Dim area As New Drawing.Rectangle(0, 0, control.Width, control.Height)
        For Each name In {"OnPaintBackground", "OnPaintInternal", "OnPaint"}
            Dim method = GetType(Windows.Forms.Control).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            method?.Invoke(control, {New Windows.Forms.PaintEventArgs(graphics, area)})
        Next
        For Each child As Windows.Forms.Control In control.Controls.Cast(Of Windows.Forms.Control).Reverse()
            If Not child.Visible OrElse child.Width < 1 OrElse child.Height < 1 Then Continue For
            Using picture As New Drawing.Bitmap(child.Width, child.Height), inner = Drawing.Graphics.FromImage(picture)
                Paint(child, inner)
                graphics.DrawImage(picture, child.Left, child.Top)
            End Using
        Next
    End Sub

    ''' <summary>A control by "form.control".</summary>
    Private Function Control(path As String) As Object
        Dim names = path.Split({"."c}, 2)
        Return Forms(names(0)).Controls(names(1))
    End Function

    ''' <summary>An argument of call: "F.C" is a form's control, "T.P" a property of a table (e.g. T.Grid), else the text.</summary>
    Private Function Argument(text As String) As Object
        Dim names = text.Split({"."c}, 2)
        If names.Length = 2 AndAlso Forms.Contains(names(0)) Then Return Control(text)
        If names.Length = 2 AndAlso Tables.Contains(names(0)) Then Return CallByName(Tables(names(0)), names(1), CallType.Get)
        Return text
    End Function

    Private Function FindNode(nodes As WinForm.TreeNodeCollection, name As String) As WinForm.TreeNode
        For Each node In nodes
            If node.Name = name OrElse node.Text = name Then Return node
            Dim found = FindNode(node.Nodes, name)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>Prints what a call returns: a row as show prints it, else the value.</summary>
    Private Sub Print(value As Object)
        Dim row = TryCast(value, Foxtable.DataRow)
        If row Is Nothing Then Console.WriteLine(If(value, "(nothing)")) Else Show(New Table(row.DataTable.Name, row.DataTable), {row})
    End Sub

    ''' <summary>Prints the shown columns and rows of a table (or the rows given), tab-separated.</summary>
    Private Sub Show(table As Table, Optional rows As IEnumerable(Of Object) = Nothing)
        Dim shown = table.Cols.Where(Function(c) c.Visible AndAlso Not c.Name.StartsWith("_")).ToList()
        Console.WriteLine(String.Join(vbTab, shown.Select(Function(c) c.Name)))
        For Each row In If(rows, If(table.GrandTotal, table.Rows.Concat({table.GrandTotalRow}), table.Rows))
            Console.WriteLine(String.Join(vbTab, shown.Select(Function(c) If(row(c.Name), "").ToString())))
        Next
    End Sub
End Module
