' Stand-in for the grid control behind Table.Grid (namespace C1.Win.C1FlexGrid): styles,
' rows and columns the project's code sets, and its enums. The vendor's grid is not rebuilt.
Imports System.Drawing
Imports SWF = System.Windows.Forms

Namespace C1.Win.C1FlexGrid

    Public Enum BorderStyleEnum
        None
        Flat
        [Double]
        Raised
        Inset
        Groove
        Fillet
        Dotted
    End Enum

    Public Enum BorderDirEnum
        Both
        Horizontal
        Vertical
    End Enum

    Public Enum AggregateEnum
        None
        Clear
        Sum
        Percent
        Count
        Average
        Max
        Min
    End Enum

    Public Class CellBorder
        Public Property Style As BorderStyleEnum = BorderStyleEnum.Flat
        Public Property Color As Color = Color.Gray
        Public Property Width As Integer = 1
        Public Property Direction As BorderDirEnum = BorderDirEnum.Both
    End Class

    Public Class CellStyle
        Public Property Name As String
        Public Property BackColor As Color = Color.White
        Public Property ForeColor As Color = Color.Black
        Public Property Font As Font
        Public ReadOnly Property Border As New CellBorder()
    End Class

    Public Class CellStyleCollection
        Private ReadOnly _styles As New Dictionary(Of String, CellStyle)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(name As String) As CellStyle
            Get
                If Not _styles.ContainsKey(name) Then Return Add(name)
                Return _styles(name)
            End Get
        End Property

        Public Function Add(name As String) As CellStyle
            _styles(name) = New CellStyle() With {.Name = name}
            Return _styles(name)
        End Function

        Public ReadOnly Property Normal As CellStyle
            Get
                Return Item("Normal")
            End Get
        End Property

        Public ReadOnly Property EmptyArea As CellStyle
            Get
                Return Item("EmptyArea")
            End Get
        End Property
    End Class

    Public Class GridRow
        Public Property Height As Integer = -1
        Public Property HeightDisplay As Integer = 24
        Public Property Top As Integer
    End Class

    Public Class GridCol
        Public Property Width As Integer = -1
        Public Property Visible As Boolean = True
        Public Property Style As CellStyle
    End Class

    ''' <summary>A list whose Count can be set: items are added or removed at the end.</summary>
    Public Class SizedList(Of T As New)
        Inherits List(Of T)
        Public Shadows Property Count As Integer
            Get
                Return MyBase.Count
            End Get
            Set(value As Integer)
                While MyBase.Count < value
                    Add(New T())
                End While
                If MyBase.Count > value Then RemoveRange(value, MyBase.Count - value)
            End Set
        End Property
    End Class

    Public Class GridRowCollection
        Inherits SizedList(Of GridRow)
    End Class

    Public Class GridColCollection
        Inherits SizedList(Of GridCol)
        Public Property Frozen As Integer
        Public Property DefaultSize As Integer = 80
    End Class

    Namespace Util.BaseControls
        Public Enum BorderStyleEnum
            None
            FixedSingle
            Fixed3D
            Light3D
        End Enum
    End Namespace

    Public Class C1FlexGrid
        Inherits SWF.Control
        Public ReadOnly Property Styles As New CellStyleCollection()
        Private ReadOnly _rows As New GridRowCollection()
        Private ReadOnly _cols As New GridColCollection()

        ''' <summary>The rows: a table's grid has its header row, a row for each shown row and its total row.</summary>
        Public ReadOnly Property Rows As GridRowCollection
            Get
                If Owner Is Nothing Then Return _rows
                _rows.Count = Owner.Rows.Count + If(Owner.GrandTotal, 2, 1)
                For i = 0 To _rows.Count - 1
                    _rows(i).Top = i * Owner.DefaultRowHeight
                    _rows(i).HeightDisplay = Owner.DefaultRowHeight
                Next
                Return _rows
            End Get
        End Property

        ''' <summary>The columns: a table's grid has the row header's and one for each of the table's columns.</summary>
        Public ReadOnly Property Cols As GridColCollection
            Get
                If Owner Is Nothing Then Return _cols
                Dim shown = Owner.Cols.Where(Function(c) Not c.Name.StartsWith("_")).ToList()
                _cols.Count = shown.Count + 1
                _cols(0).Width = 0 ' the stand-in draws no row header
                For i = 1 To shown.Count
                    _cols(i).Width = shown(i - 1).Width
                    _cols(i).Visible = shown(i - 1).Visible
                Next
                Return _cols
            End Get
        End Property

        Public Property BorderStyle As Util.BaseControls.BorderStyleEnum
        Public Property ScrollBars As SWF.ScrollBars = SWF.ScrollBars.Both
        Public Property ScrollPosition As Point
        Private ReadOnly _cells As New Dictionary(Of Point, Object)
        Private ReadOnly _cellStyles As New Dictionary(Of Point, CellStyle)

        Default Public Property Item(row As Integer, col As Integer) As Object
            Get
                Dim value As Object = Nothing
                _cells.TryGetValue(New Point(col, row), value)
                Return value
            End Get
            Set(value As Object)
                _cells(New Point(col, row)) = value
            End Set
        End Property

        Public Sub SetCellStyle(row As Integer, col As Integer, style As CellStyle)
            _cellStyles(New Point(col, row)) = style
        End Sub

        ''' <summary>The table this grid shows, which paints its cells.</summary>
        Friend Property Owner As Foxtable.Table

        Protected Overrides Sub OnPaint(e As SWF.PaintEventArgs)
            MyBase.OnPaint(e)
            ' A grid of its own (such as the floating total row) draws the cells set on it.
            For Each cell In _cells.Where(Function(c) Owner Is Nothing)
                Dim x = Cols.Take(cell.Key.X).Where(Function(c) c.Visible).Sum(Function(c) If(c.Width < 0, Cols.DefaultSize, c.Width))
                e.Graphics.DrawString(CStr(cell.Value), Font, Brushes.Black, x, Rows.Take(cell.Key.Y).Sum(Function(r) Math.Max(r.Height, 0)))
            Next
            ' An error in a DrawCell handler (such as a button image that is missing) leaves the rest
            ' blank, as in the host; thrown out of a paint message it would break the open forms.
            Try
                Owner?.Paint(e.Graphics)
            Catch ex As Exception
                Console.Error.WriteLine("DrawCell: " & ex.Message)
            End Try
        End Sub

        ''' <summary>True when the last right click showed the context menu, which the table asks for first (BeforeShowContextMenu may cancel it).</summary>
        Public Property ContextMenuShown As Boolean

        Protected Overrides Sub OnMouseUp(e As SWF.MouseEventArgs)
            MyBase.OnMouseUp(e)
            If e.Button = SWF.MouseButtons.Right AndAlso Owner IsNot Nothing Then ContextMenuShown = Owner.ShowContextMenu()
        End Sub
    End Class

End Namespace
