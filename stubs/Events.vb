' Stand-in for the host program's event arguments (namespace Foxtable): what each handler of
' the project is handed when a form, control, table or project event is raised.
Imports System.Drawing

Namespace Foxtable

    ''' <summary>
    ''' Holders of what an event handler receives, each constructor copying its arguments into
    ''' properties (mouse position and button taken from the MouseEventArgs, cell bounds split into
    ''' X, Y, Width and Height). A FormEventArgs built without a sender uses the form as sender, and
    ''' StripItemEventArgs passes the item, not the strip, as sender. RowColEventArgs.Form reads the
    ''' table's form, while DataColEventArgs.Form looks the data table's name up in Host.Tables and
    ''' gives Nothing when no table has that name. DrawCellEventArgs.StartDraw only fills the cell's
    ''' bounds white and sets Drawn, and EndDraw does nothing; a new connection event defaults to
    ''' ACCESS.
    ''' </summary>
    Public Class FormEventArgs
        Inherits EventArgs
        Public Property Form As WinForm.Form
        Public Property Sender As Object
        Public Property Cancel As Boolean
        Public Sub New(form As WinForm.Form, Optional sender As Object = Nothing)
            Me.Form = form
            Me.Sender = If(sender, form)
        End Sub
    End Class

    Public Class ControlEventArgs
        Inherits FormEventArgs
        Public Sub New(form As WinForm.Form, sender As Object)
            MyBase.New(form, sender)
        End Sub
    End Class

    Public Class ControlMouseEventArgs
        Inherits ControlEventArgs
        Public Property X As Integer
        Public Property Y As Integer
        Public Property Button As Windows.Forms.MouseButtons
        Public Sub New(form As WinForm.Form, sender As Object, e As Windows.Forms.MouseEventArgs)
            MyBase.New(form, sender)
            X = e.X : Y = e.Y : Button = e.Button
        End Sub
        Public ReadOnly Property Location As Point
            Get
                Return New Point(X, Y)
            End Get
        End Property
    End Class

    Public Class TreeViewEventArgs
        Inherits ControlEventArgs
        Public Property Node As WinForm.TreeNode
        Public Sub New(form As WinForm.Form, sender As Object, node As WinForm.TreeNode)
            MyBase.New(form, sender)
            Me.Node = node
        End Sub
    End Class

    Public Class TreeNodeEditEventArgs
        Inherits TreeViewEventArgs
        Public Property NewText As String
        Public Sub New(form As WinForm.Form, sender As Object, node As WinForm.TreeNode, newText As String)
            MyBase.New(form, sender, node)
            Me.NewText = newText
        End Sub
    End Class

    Public Class TopicLinkEventArgs
        Inherits ControlEventArgs
        Public Property Link As WinForm.TopicLink
        Public Property Page As WinForm.TopicPage
        Public Sub New(form As WinForm.Form, sender As Object, page As WinForm.TopicPage, link As WinForm.TopicLink)
            MyBase.New(form, sender)
            Me.Page = page
            Me.Link = link
        End Sub
    End Class

    Public Class StripItemEventArgs
        Inherits ControlEventArgs
        Public Property Strip As Object
        Public Property StripItem As Object
        Public Sub New(form As WinForm.Form, strip As Object, item As Object)
            MyBase.New(form, item)
            Me.Strip = strip
            StripItem = item
        End Sub
    End Class

    Public Class BeforeGetImageEventArgs
        Inherits ControlEventArgs
        Public Property File As String
        Public Sub New(form As WinForm.Form, sender As Object, file As String)
            MyBase.New(form, sender)
            Me.File = file
        End Sub
    End Class

    ''' <summary>A ribbon menu button was clicked.</summary>
    Public Class RibbonButtonEventArgs
        Inherits EventArgs
        Public Property Sender As Object
        Public Sub New(sender As Object)
            Me.Sender = sender
        End Sub
    End Class

    Public Class RowColEventArgs
        Inherits EventArgs
        Public Property Table As Table
        Public Property Row As Row
        Public Property Col As Col
        Public Property Cancel As Boolean
        Public Sub New(table As Table, row As Row, col As Col)
            Me.Table = table
            Me.Row = row
            Me.Col = col
        End Sub
        ''' <summary>The form that holds the table.</summary>
        Public ReadOnly Property Form As WinForm.Form
            Get
                Return Table.Form
            End Get
        End Property
    End Class

    Public Class CellClickEventArgs
        Inherits RowColEventArgs
        Public Sub New(table As Table, row As Row, col As Col)
            MyBase.New(table, row, col)
        End Sub
    End Class

    Public Class ChangeEditEventArgs
        Inherits RowColEventArgs
        Public Property Text As String
        Public Sub New(table As Table, row As Row, col As Col)
            MyBase.New(table, row, col)
        End Sub
    End Class

    Public Class DrawCellEventArgs
        Inherits RowColEventArgs
        Public Property Text As String
        Public Property Graphics As Graphics
        Public Property X As Integer
        Public Property Y As Integer
        Public Property Width As Integer
        Public Property Height As Integer
        Public Property MouseHover As Boolean
        Public Property Style As C1.Win.C1FlexGrid.CellStyle
        Public Property Image As Image
        ''' <summary>True once the handler has drawn the cell's background itself.</summary>
        Public Property Drawn As Boolean
        Public Sub New(table As Table, row As Row, col As Col, graphics As Graphics, bounds As Rectangle, text As String)
            MyBase.New(table, row, col)
            Me.Graphics = graphics
            X = bounds.X : Y = bounds.Y : Width = bounds.Width : Height = bounds.Height
            Me.Text = text
        End Sub
        Public Sub StartDraw()
            Graphics.FillRectangle(Brushes.White, X, Y, Width, Height)
            Drawn = True
        End Sub
        Public Sub EndDraw()
        End Sub
    End Class

    Public Class DrawRowEventArgs
        Inherits RowColEventArgs
        Public Property Height As Integer
        Public Property Style As C1.Win.C1FlexGrid.CellStyle
        Public Sub New(table As Table, row As Row)
            MyBase.New(table, row, Nothing)
        End Sub
    End Class

    Public Class FilterEventArgs
        Inherits RowColEventArgs
        Public Sub New(table As Table)
            MyBase.New(table, Nothing, Nothing)
        End Sub
    End Class

    Public Class SortEventArgs
        Inherits RowColEventArgs
        Public Sub New(table As Table)
            MyBase.New(table, Nothing, Nothing)
        End Sub
    End Class

    Public Class DataColEventArgs
        Inherits EventArgs
        Public Property DataTable As DataTable
        Public Property DataRow As DataRow
        Public Property DataCol As DataCol
        Public Property NewValue As Object
        Public Sub New(table As DataTable, row As DataRow, col As DataCol, newValue As Object)
            DataTable = table
            DataRow = row
            DataCol = col
            Me.NewValue = newValue
        End Sub
        ''' <summary>The form whose table shows this data table, if any.</summary>
        Public ReadOnly Property Form As WinForm.Form
            Get
                Return If(Host.Tables.Contains(DataTable.Name), Host.Tables(DataTable.Name).Form, Nothing)
            End Get
        End Property
    End Class

    Public Class DataRowEventArgs
        Inherits EventArgs
        Public Property DataTable As DataTable
        Public Property DataRow As DataRow
        Public Sub New(table As DataTable, row As DataRow)
            DataTable = table
            DataRow = row
        End Sub
    End Class

    Public Class BeforeShowContextMenuEventArgs
        Inherits EventArgs
        Public Property Table As Table
        Public Property Cancel As Boolean
        Public Sub New(table As Table)
            Me.Table = table
        End Sub
    End Class

    Public Enum ConnectionTypeEnum
        COMMONTYPE
        ORACLE
        ACCESS
    End Enum

    Public Class BeforeConnectOuterDataSourceEventArgs
        Inherits EventArgs
        Public Property Name As String
        Public Property ConnectionString As String
        Public Property ConnectionType As ConnectionTypeEnum = ConnectionTypeEnum.ACCESS
        Public Property ProjectPath As String
        Public Sub New(name As String, connectionString As String, projectPath As String)
            Me.Name = name
            Me.ConnectionString = connectionString
            Me.ProjectPath = projectPath
        End Sub
    End Class

End Namespace
