' Stand-in for the host program (namespaces Foxtable, Foxtable.WinForm), for the bookkeeping
' forms: a table whose columns the form designer defines (the host's temporary table, for grids
' that no handler builds, such as 记账管理_ChTable), and a menu strip whose chosen item raises the
' strip's Click event with StripItemEventArgs (打印方式, 插入代码).
Imports SWF = System.Windows.Forms

Namespace Foxtable

    Partial Public Class Table
        ''' <summary>Makes the table a temporary one with these columns: "name|name:Type|..." (String where no type is given).</summary>
        Public WriteOnly Property TempColumns As String
            Set(value As String)
                Dim table As New System.Data.DataTable(Name)
                For Each spec In value.Split("|"c)
                    Dim parts = spec.Split(":"c)
                    table.Columns.Add(parts(0), If(parts.Length > 1, System.Type.GetType("System." & parts(1), True), GetType(String)))
                Next
                DataSource = New DataTable(table)
            End Set
        End Property

        ''' <summary>Gives a temporary table this many empty rows, as a one-row header grid has.</summary>
        Public WriteOnly Property TempRows As Integer
            Set(value As Integer)
                DataTable.AddNew(value)
                Position = 0
            End Set
        End Property
    End Class

End Namespace

Namespace Foxtable.WinForm

    ''' <summary>A menu strip; setting Value to an item's name or text chooses that item.</summary>
    Public Class ItemStrip
        Inherits Control
        Public Sub New()
            Me.New(New SWF.MenuStrip() With {.Dock = SWF.DockStyle.None})
        End Sub

        Protected Sub New(base As SWF.Control)
            MyBase.New(base)
        End Sub

        ''' <summary>The strip that holds the items: the control itself here.</summary>
        Protected Overridable ReadOnly Property Strip As SWF.ToolStrip
            Get
                Return DirectCast(BaseControl, SWF.MenuStrip)
            End Get
        End Property

        Private ReadOnly _items As New List(Of SWF.ToolStripItem)

        ''' <summary>The items, "name|name:text|..."; an item without a text shows its name.</summary>
        Public WriteOnly Property Items As String
            Set(value As String)
                For Each spec In value.Split("|"c)
                    Dim parts = spec.Split({":"c}, 2)
                    _items.Add(New SWF.ToolStripMenuItem(parts.Last()) With {.Name = parts(0)})
                    Strip.Items.Add(_items.Last())
                Next
            End Set
        End Property

        ''' <summary>Choosing an item raises Click with that item.</summary>
        Public Overrides Property Value As Object
            Get
                Return Nothing
            End Get
            Set(value As Object)
                Dim item = _items.First(Function(i) i.Name = CStr(value) OrElse i.Text = CStr(value))
                Raise("Click", New StripItemEventArgs(Form, Me, item))
            End Set
        End Property

        ''' <summary>Closes the item list; a chosen item has already closed it.</summary>
        Public Sub Close()
        End Sub
    End Class

End Namespace
