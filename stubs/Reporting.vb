' Stand-in for the host program's parts that the statistics and report forms use
' (namespace Foxtable.WinForm): the drop-down box that opens its drop-down form when pressed,
' a combo box whose items are the rows of a data table, as the form designer binds one, a
' grid row's cell by column number, and a menu strip that a button opens (主界面's 查询账单).
Namespace Foxtable

    Partial Public Class Row
        ''' <summary>The cell of the table's column at that index.</summary>
        Default Public Property Item(index As Integer) As Object
            Get
                Return Item(Table.DataTable.BaseTable.Columns(index).ColumnName)
            End Get
            Set(value As Object)
                Item(Table.DataTable.BaseTable.Columns(index).ColumnName) = value
            End Set
        End Property
    End Class

End Namespace

Namespace Foxtable.WinForm

    Partial Public Class DropDownBox
        ''' <summary>Pressing the box's button opens its drop-down form.</summary>
        Public Shadows Sub PerformClick()
            OpenDropDown()
        End Sub
    End Class

    Partial Public Class ComboBox
        Private _rowSource As String()

        ''' <summary>"table|filter|shown column": the items are that table's rows, read again each time the
        ''' form shows; the first is selected and SelectedItem is a DataRow.</summary>
        Public WriteOnly Property RowSource As String
            Set(value As String)
                _rowSource = value.Split("|"c)
                Box.FormattingEnabled = True
                AddHandler Box.Format, Sub(sender, e) e.Value = DirectCast(e.ListItem, DataRow)(_rowSource(2))
                AddHandler Box.VisibleChanged, Sub() If Box.Visible Then LoadRows()
            End Set
        End Property

        Private Sub LoadRows()
            Box.Items.Clear()
            For Each row In Host.DataTables(_rowSource(0)).Select(_rowSource(1))
                Box.Items.Add(row)
            Next
            If Box.Items.Count > 0 Then Box.SelectedIndex = 0
        End Sub
    End Class

End Namespace

Namespace Foxtable.WinForm

    ''' <summary>A form's menu strip that a button opens (Form.Strips, ShowContextStrip); its items and
    ''' Value are an ItemStrip's, and choosing an item also raises Click with StripItemEventArgs.</summary>
    Public Class ContextStrip
        Inherits ItemStrip
        Private ReadOnly _strip As New System.Windows.Forms.ContextMenuStrip()
        Public Sub New()
            MyBase.New(New System.Windows.Forms.Panel() With {.Visible = False})
            AddHandler BaseControl.ParentChanged, Sub() Form.Strips(Name) = _strip
            AddHandler _strip.ItemClicked, Sub(s, e) Raise("Click", New StripItemEventArgs(Form, Me, e.ClickedItem))
        End Sub

        Protected Overrides ReadOnly Property Strip As System.Windows.Forms.ToolStrip
            Get
                Return _strip
            End Get
        End Property
    End Class

End Namespace
