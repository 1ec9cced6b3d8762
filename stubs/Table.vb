' Stand-in for the host program's grid tables (namespace Foxtable): a Table shows a DataTable
' through a DataView, so its Filter and Sort are ADO.NET's, and its Grid is the grid control.
Namespace Foxtable

    Public Class TableCollection
        Inherits NamedCollection(Of Table)
        Public Sub New()
            MyBase.New("table", Function(t) t.Name)
        End Sub

        ''' <summary>A form's table by name, or the main table of a data table of that name.</summary>
        Default Public Overrides ReadOnly Property Item(name As String) As Table
            Get
                If Not Items.ContainsKey(name) AndAlso Host.DataTables.Contains(name) Then Add(New Table(name, Host.DataTables(name)))
                Return MyBase.Item(name)
            End Get
        End Property

        Public Overrides Function Contains(name As String) As Boolean
            Return MyBase.Contains(name) OrElse Host.DataTables.Contains(name)
        End Function
    End Class

    Public Class Table
        Public ReadOnly Property Name As String
        Public ReadOnly Property Grid As New C1.Win.C1FlexGrid.C1FlexGrid()
        Public ReadOnly Property SubtotalGroups As New List(Of SubtotalGroup)
        Public Property AllowEdit As Boolean = True
        Public Property DefaultRowHeight As Integer = 24
        Public Property ExtendLastCol As Boolean
        Public Property Position As Integer = -1
        ''' <summary>The form that holds this table; Nothing for a main table.</summary>
        Public Property Form As WinForm.Form
        Private _dataTable As DataTable
        Private _view As Data.DataView
        Private _rows As List(Of Row) = New List(Of Row)

        ''' <summary>The table events bound to this table's part, by event name.</summary>
        Public ReadOnly Handlers As New WinForm.HandlerList()

        Public Sub New(name As String, Optional table As DataTable = Nothing)
            Me.Name = name
            Grid.Name = name
            Grid.Owner = Me
            If table IsNot Nothing Then Bind(table)
        End Sub

        Public Sub Raise(eventName As String, e As EventArgs)
            Handlers.Raise(eventName, e)
        End Sub

        Public ReadOnly Property DataTable As DataTable
            Get
                Return _dataTable
            End Get
        End Property

        ''' <summary>A built table: it takes this table's name and DataTables(name) reaches it.</summary>
        Public Property DataSource As DataTable
            Get
                Return _dataTable
            End Get
            Set(value As DataTable)
                value.BaseTable.TableName = Name
                Host.DataTables.Add(value)
                Bind(value)
            End Set
        End Property

        ''' <summary>The grid's own columns beside the data's (e.g. a button column), "|" between names; any data source gets them.</summary>
        Public Property ButtonCols As String = ""

        Private Sub Bind(table As DataTable)
            _dataTable = table
            For Each col In ButtonCols.Split({"|"c}, StringSplitOptions.RemoveEmptyEntries)
                If Not table.BaseTable.Columns.Contains(col) Then table.BaseTable.Columns.Add(col)
            Next
            _view = New Data.DataView(table.BaseTable)
            AddHandler table.BaseTable.RowChanged, Sub() RefreshRows()
            AddHandler table.BaseTable.RowDeleted, Sub() RefreshRows()
            AddHandler table.BaseTable.TableCleared, Sub() RefreshRows()
            AddHandler table.DataColChanged, Sub(e) Raise("DataColChanged", e)
            RefreshRows()
            Position = If(_rows.Count > 0, 0, -1)
        End Sub

        ''' <summary>The rows taken off this grid (Row.Remove); they stay in the data table.</summary>
        Private ReadOnly _removed As New HashSet(Of Data.DataRow)

        Friend Sub Hide(row As Data.DataRow)
            _removed.Add(row)
            RefreshRows()
        End Sub

        Private Sub RefreshRows()
            _rows = _view.Cast(Of Data.DataRowView).Where(Function(v) Not _removed.Contains(v.Row)).Select(Function(v, i) New Row(Me, _dataTable.Wrap(v.Row), i)).ToList()
            If Position >= _rows.Count Then Position = _rows.Count - 1
            Grid.Invalidate()
        End Sub

        ''' <summary>Paints the header, the shown rows (BeforeDrawRow may set a row's height; DrawCell may draw a cell
        ''' or change its text) and the total row.</summary>
        Friend Sub Paint(graphics As Drawing.Graphics)
            If _dataTable Is Nothing Then Return
            Dim shown = Cols.Where(Function(c) c.Visible AndAlso Not c.Name.StartsWith("_")).ToList()
            Dim x = 0
            For Each col In shown
                graphics.FillRectangle(Drawing.SystemBrushes.Control, x, 0, col.Width, DefaultRowHeight)
                graphics.DrawString(col.Caption, Grid.Font, Drawing.Brushes.Black, x + 2, 4)
                x += col.Width
            Next
            Dim y = DefaultRowHeight
            Dim total = GrandTotalRow
            For Each row In If(total Is Nothing, _rows, _rows.Concat({total})).ToList()
                Dim drawn As New DrawRowEventArgs(Me, row) With {.Height = DefaultRowHeight}
                If row IsNot total Then Raise("BeforeDrawRow", drawn)
                x = 0
                For Each col In shown
                    Dim e As New DrawCellEventArgs(Me, row, col, graphics, New Drawing.Rectangle(x, y, col.Width, drawn.Height), If(row(col.Name), "").ToString())
                    If row IsNot total Then Raise("DrawCell", e)
                    If Not e.Drawn Then graphics.DrawString(e.Text, Grid.Font, Drawing.Brushes.Black, New Drawing.RectangleF(x + 2, y + 4, col.Width - 4, drawn.Height - 4))
                    graphics.DrawRectangle(Drawing.Pens.LightGray, x, y, col.Width, drawn.Height)
                    x += col.Width
                Next
                y += drawn.Height
            Next
        End Sub

        ''' <summary>The total row shown below the rows of a table with GrandTotal: 合计, and the sum of each
        ''' column whose GrandTotal is set; Nothing without GrandTotal.</summary>
        Public ReadOnly Property GrandTotalRow As Row
            Get
                If Not GrandTotal Then Return Nothing
                Dim total As New Row(Me, Nothing, _rows.Count)
                total.Values(Cols(0).Name) = "合计"
                For Each col In Cols.Where(Function(c) c.GrandTotal AndAlso c.DataCol.BaseColumn.DataType IsNot GetType(String))
                    total.Values(col.Name) = _rows.Where(Function(r) Not r.IsGroup).Sum(Function(r) CDbl(If(r(col.Name), 0)))
                Next
                Return total
            End Get
        End Property

        Public Property Filter As String
            Get
                Return _view.RowFilter
            End Get
            Set(value As String)
                _view.RowFilter = value
                RefreshRows()
                Raise("AfterFilter", New FilterEventArgs(Me))
            End Set
        End Property

        Public Property Sort As String
            Get
                Return _view.Sort
            End Get
            Set(value As String)
                _view.Sort = value
                RefreshRows()
                Raise("AfterSort", New SortEventArgs(Me))
            End Set
        End Property

        Public ReadOnly Property Rows As List(Of Row)
            Get
                Return _rows
            End Get
        End Property

        Public ReadOnly Property Cols As New ColCollection(Me)

        Public ReadOnly Property Current As Row
            Get
                Return If(Position >= 0 AndAlso Position < _rows.Count, _rows(Position), Nothing)
            End Get
        End Property

        Public Function AddNew(Optional count As Integer = 1) As Row
            Dim row = _dataTable.AddNew(count)
            Position = FindRow(row)
            Return Current
        End Function

        ''' <summary>The index of the first shown row that the filter selects, or -1.</summary>
        Public Function FindRow(filter As String) As Integer
            Dim matches = _dataTable.BaseTable.Select(filter)
            Return _rows.FindIndex(Function(r) matches.Contains(r.DataRow.BaseRow))
        End Function

        ''' <summary>The index of the shown row that holds the data row, or -1.</summary>
        Public Function FindRow(row As DataRow) As Integer
            Return _rows.FindIndex(Function(r) r.DataRow Is row)
        End Function

        ''' <summary>
        ''' Only Position moves and col is ignored. The host's Select also puts the cursor on that
        ''' column.
        ''' </summary>
        Public Sub [Select](row As Integer, col As Integer)
            Position = row
        End Sub

        Public Sub StartEditing()
            Editing = True
        End Sub

        ''' <summary>True once a cell click has started editing.</summary>
        Public Property Editing As Boolean

        ''' <summary>Shows the named columns, in that order, with their widths ("name|width|name|width...").</summary>
        Public Sub SetColVisibleWidth(spec As String)
            Dim parts = spec.Split("|"c)
            For Each col In Cols
                col.Visible = ButtonCols.Split("|"c).Contains(col.Name)
            Next
            For i As Integer = 0 To parts.Length - 2 Step 2
                If Cols.Contains(parts(i)) Then
                    Cols(parts(i)).Visible = True
                    Cols(parts(i)).Width = CInt(parts(i + 1))
                End If
            Next
        End Sub

        ''' <summary>
        ''' The heights are only stored. Paint always draws a single header row DefaultRowHeight
        ''' high, while the host gives each header row the height passed for it.
        ''' </summary>
        Public Sub SetHeaderRowHeight(ParamArray heights() As Integer)
            HeaderRowHeights = heights
        End Sub

        Public Property HeaderRowHeights As Integer()

        ''' <summary>
        ''' The row argument is ignored and the colour is kept once per column. The host colours
        ''' only the header cell in that header row.
        ''' </summary>
        Public Sub SetHeaderCellBackColor(column As String, color As Drawing.Color, row As Integer)
            Cols(column).HeaderBackColor = color
        End Sub

        Public Function Compute(expression As String, Optional filter As String = "") As Object
            Return _dataTable.Compute(expression, filter)
        End Function

        ''' <summary>Adds subtotal rows for each SubtotalGroup: GroupOn "*" gives one total row over all rows.</summary>
        Public Sub Subtotal(Optional keep As Boolean = False)
            RefreshRows()
            For Each group In SubtotalGroups
                Dim columns = group.TotalOn.Split({"|"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                Dim keys = If(group.GroupOn = "*", New List(Of String) From {"*"}, _rows.Where(Function(r) Not r.IsGroup).Select(Function(r) CStr(r(group.GroupOn))).Distinct().ToList())
                For Each key In keys
                    Dim members = _rows.Where(Function(r) Not r.IsGroup AndAlso (key = "*" OrElse CStr(r(group.GroupOn)) = key)).ToList()
                    Dim total As New Row(Me, Nothing, 0)
                    total.Values(If(group.GroupOn = "*", "Caption", group.GroupOn)) = If(group.GroupOn = "*", group.Caption, If(group.Caption.Contains("{0}"), String.Format(group.Caption, key), key & " " & group.Caption))
                    For Each column In columns
                        ' Every TotalOn column is summed here, whatever the group's Aggregate, and
                        ' Level is never read. In the host program, Aggregate chooses the function
                        ' (an average or a count, for example) from the grid's AggregateEnum.
                        total.Values(column.Trim()) = members.Sum(Function(r) CDbl(If(r(column.Trim()), 0)))
                    Next
                    Dim at = If(group.GroupOn = "*", If(GroupAboveData, 0, _rows.Count), If(GroupAboveData, _rows.IndexOf(members.FirstOrDefault()), _rows.IndexOf(members.LastOrDefault()) + 1))
                    _rows.Insert(Math.Max(at, 0), total)
                Next
            Next
            For i As Integer = 0 To _rows.Count - 1
                _rows(i).Index = i
            Next
        End Sub

        ''' <summary>Right-click: True when the context menu shows, after the project event had its say.</summary>
        Public Function ShowContextMenu() As Boolean
            Dim e As New BeforeShowContextMenuEventArgs(Me)
            Project.RaiseEvent_("BeforeShowContextMenu", e)
            Return Not e.Cancel
        End Function

        ''' <summary>
        ''' StopRedraw and ResumeRedraw are empty in this stub, so drawing is never held back. The
        ''' host's StopRedraw stops the grid repainting until ResumeRedraw is called.
        ''' </summary>
        Public Sub StopRedraw()
        End Sub

        Public Sub ResumeRedraw()
        End Sub

        Public Property ToolTip As String = ""

        ''' <summary>
        ''' ShowToolTip only stores the text. Row, col and duration are ignored and no tip is shown,
        ''' whereas the host shows the tip at that cell for that time.
        ''' </summary>
        Public Sub ShowToolTip(text As String, Optional row As Row = Nothing, Optional col As Col = Nothing, Optional duration As Integer = 0)
            ToolTip = text
        End Sub

        Public Sub HideToolTip()
            ToolTip = ""
        End Sub

        ''' <summary>
        ''' MergeCols, MergeMode, MergeSort, AllowMerge, TreeVisible and SpillNode are only stored
        ''' and nothing in this stub reads them. Cells are therefore never merged and no tree is
        ''' drawn, as the host's grid would do when they are set.
        ''' </summary>
        Public ReadOnly Property MergeCols As New List(Of String)
        Public Property MergeMode As Integer
        Public Property MergeSort As String
        Public Property AllowMerge As Boolean
        Public Property GrandTotal As Boolean
        Public Property GroupAboveData As Boolean
        Public Property TreeVisible As Boolean
        Public Property SpillNode As Boolean
        ''' <summary>The grid's font, which it draws with.</summary>
        Public Property Font As Drawing.Font
            Get
                Return Grid.Font
            End Get
            Set(value As Drawing.Font)
                Grid.Font = value
            End Set
        End Property
        Public Property AllowClickSort As Boolean = True
        Public Property AllowResizeColumn As Boolean = True
        Public Property ListMode As Boolean
        Public Property EnterKeyActionDown As Boolean
        Public Property TabKeyActionDown As Boolean
        Public Property UseVisualStyle As Boolean
        Public Property Theme As Object
        Public Property FocusRect As Boolean = True

        Public Sub Refresh()
            RefreshRows()
        End Sub

        Friend Sub MoveRow(row As Row, index As Integer)
            If index < 0 OrElse index >= _rows.Count Then Return
            _rows.Remove(row)
            _rows.Insert(index, row)
            For i As Integer = 0 To _rows.Count - 1
                _rows(i).Index = i
            Next
            Position = index
        End Sub
    End Class

    Public Class Row
        Public ReadOnly Property Table As Table
        Public ReadOnly Property DataRow As DataRow
        Public Property Index As Integer
        ''' <summary>A subtotal row's own values; a data row keeps its values in its DataRow.</summary>
        Public ReadOnly Property Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(table As Table, row As DataRow, index As Integer)
            Me.Table = table
            DataRow = row
            Me.Index = index
        End Sub

        Default Public Property Item(column As String) As Object
            Get
                If DataRow IsNot Nothing Then Return DataRow(column)
                Return If(Values.ContainsKey(column), Values(column), Nothing)
            End Get
            Set(value As Object)
                If DataRow Is Nothing Then Values(column) = value Else DataRow(column) = value
            End Set
        End Property

        Public ReadOnly Property IsGroup As Boolean
            Get
                Return DataRow Is Nothing
            End Get
        End Property

        ''' <summary>Moves the row to another place in the shown rows.</summary>
        Public Sub Move(index As Integer)
            Table.MoveRow(Me, index)
        End Sub

        Public Function IsNull(column As String) As Boolean
            Return DataRow.IsNull(column)
        End Function

        ''' <summary>Takes the row off this grid, without deleting it from the store (a row never saved is dropped).</summary>
        Public Sub Remove()
            Dim base = DataRow.BaseRow
            If base.RowState = Data.DataRowState.Added Then base.Delete() Else Table.Hide(base)
        End Sub

        Public Sub Delete()
            DataRow.Delete()
        End Sub

        Public Sub Save()
            DataRow.Save()
        End Sub
    End Class

    Public Class ColCollection
        Implements IEnumerable(Of Col)
        Private ReadOnly _table As Table
        Private ReadOnly _cols As New Dictionary(Of String, Col)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(table As Table)
            _table = table
        End Sub

        Default Public ReadOnly Property Item(name As String) As Col
            Get
                Dim col As Col = Nothing
                If Not Contains(name) Then Throw New ArgumentException("No column named " & name & " in " & _table.Name)
                If Not _cols.TryGetValue(name, col) Then
                    col = New Col(_table, name)
                    _cols(name) = col
                End If
                Return col
            End Get
        End Property

        Public Function Contains(name As String) As Boolean
            Return _table.DataTable IsNot Nothing AndAlso _table.DataTable.DataCols.Contains(name)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Col) Implements IEnumerable(Of Col).GetEnumerator
            If _table.DataTable Is Nothing Then Return Enumerable.Empty(Of Col)().GetEnumerator()
            Return _table.DataTable.BaseTable.Columns.Cast(Of Data.DataColumn).Select(Function(c) Item(c.ColumnName)).GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Col
        Public ReadOnly Property Table As Table
        Public ReadOnly Property Name As String
        Public Property ComboList As String = ""
        Public Property DataMap As IDictionary
        Public Property AllowDirectType As Boolean = True
        Public Property AllowEdit As Boolean = True
        Public Property Visible As Boolean = True
        Public Property Width As Integer = 80
        Public Property TextAlign As TextAlignEnum
        Public Property TextAlignFixed As TextAlignEnum
        Public Property GrandTotal As Boolean
        Public Property HeaderBackColor As Drawing.Color

        Public ReadOnly Property DataCol As DataCol
            Get
                Return Table.DataTable.DataCols(Name)
            End Get
        End Property

        Friend Sub New(table As Table, name As String)
            Me.Table = table
            Me.Name = name
        End Sub

        Public Property Caption As String
            Get
                Return Table.DataTable.BaseTable.Columns(Name).Caption
            End Get
            Set(value As String)
                Table.DataTable.BaseTable.Columns(Name).Caption = value
            End Set
        End Property
    End Class

    ''' <summary>A subtotal level of a Table: group on a column, total the named columns.</summary>
    Public Class SubtotalGroup
        Public Property GroupOn As String
        Public Property TotalOn As String
        Public Property Caption As String
        Public Property Level As Integer
        Public Property Aggregate As C1.Win.C1FlexGrid.AggregateEnum = C1.Win.C1FlexGrid.AggregateEnum.Sum
    End Class

End Namespace
