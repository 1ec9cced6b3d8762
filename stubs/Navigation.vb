' Stand-in for the host program's menu, hints and picture boxes (namespaces Foxtable,
' Foxtable.WinForm, C1.Win.C1FlexGrid): the ribbon menu buttons named in Project.xml, a
' control's container, tooltips and context strips, image check boxes, the picture box that
' asks for its image, a list view's chosen row, and the grid's scroll bars and sums.
Imports System.Drawing
Imports SWF = System.Windows.Forms

Namespace Foxtable

    ''' <summary>The ribbon menu: buttons of Project.xml's Menu, each bound to a handler of its part.</summary>
    Public NotInheritable Class RibbonMenu
        ''' <summary>The Menu element of the open project's Project.xml.</summary>
        Friend Shared Definition As Xml.XmlElement

        ''' <summary>Presses the menu button of that name.</summary>
        Public Shared Sub Click(name As String)
            For Each button As Xml.XmlElement In Definition.SelectNodes("Button")
                If button.GetAttribute("Name") = name Then
                    Project.Handler(Definition.GetAttribute("Part"), button.GetAttribute("Handler"))(New RibbonButtonEventArgs(name))
                    Return
                End If
            Next
            Throw New ArgumentException("No menu button named " & name)
        End Sub
    End Class

    Partial Public Class ColCollection
        ''' <summary>A column by its place among the data columns (the system columns, "_...", left out).</summary>
        Default Public ReadOnly Property Item(index As Integer) As Col
            Get
                Return Item(_table.DataTable.BaseTable.Columns.Cast(Of Data.DataColumn).Where(Function(c) Not c.ColumnName.StartsWith("_")).ElementAt(index).ColumnName)
            End Get
        End Property
    End Class

End Namespace

Namespace C1.Win.C1FlexGrid

    Partial Public Class C1FlexGrid
        ''' <summary>The scroll bars shown: the stand-in grid does not scroll, so none.</summary>
        Public ReadOnly Property ScrollBarsVisible As SWF.ScrollBars
            Get
                Return SWF.ScrollBars.None
            End Get
        End Property

        ''' <summary>The sum of the numbers in a range; grid row r, column c show the table's row r-1, column c-1.</summary>
        Public Function Aggregate(kind As AggregateEnum, row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer, flags As Integer) As Double
            Dim total As Double
            For r = Math.Max(row1, 1) To Math.Min(row2, Owner.Rows.Count)
                For c = Math.Max(col1, 1) To col2
                    Dim value = Owner.Rows(r - 1)(Owner.Cols(c - 1).Name)
                    If IsNumeric(value) Then total += CDbl(value)
                Next
            Next
            Return total
        End Function
    End Class

End Namespace

Namespace Foxtable.WinForm

    Partial Public Class Control
        Private _parentName As String = ""
        ''' <summary>The hints shown on controls (one tooltip for all, as the host has).</summary>
        Public Shared ReadOnly Tip As New SWF.ToolTip()

        ''' <summary>The container the control sits in (a control of the form named in the definition), else the form.</summary>
        Public Property Parent As Object
            Get
                If _parentName <> "" AndAlso Form.Controls.Contains(_parentName) Then Return Form.Controls(_parentName)
                Return Form
            End Get
            Set(value As Object)
                _parentName = CStr(value)
            End Set
        End Property

        Public Sub ShowToolTip(text As String)
            Tip.SetToolTip(BaseControl, text)
        End Sub

        Public Sub HideToolTip()
            Tip.SetToolTip(BaseControl, Nothing)
        End Sub

        ''' <summary>Opens the menu strip at a place relative to the control.</summary>
        Public Sub ShowContextStrip(x As Integer, y As Integer, strip As SWF.ContextMenuStrip)
            strip.Show(BaseControl, x, y)
        End Sub
    End Class

    Partial Public Class CheckBox
        Public Property ImageFile As String = ""
    End Class

    Partial Public Class ListView
        ''' <summary>The chosen row's index.</summary>
        Public Overrides Property Value As Object
            Get
                Return Position
            End Get
            Set(value As Object)
                Position = CInt(value)
            End Set
        End Property
    End Class

    ''' <summary>A picture box: as it comes into view it asks BeforeGetImage for its file.</summary>
    Public Class PictureBox
        Inherits Control
        Public Property ImageFile As String = ""
        Public Sub New()
            MyBase.New(New SWF.PictureBox())
            AddHandler BaseControl.VisibleChanged,
                Sub()
                    If Not BaseControl.Visible Then Return
                    Dim e As New BeforeGetImageEventArgs(Form, Me, ImageFile)
                    Raise("BeforeGetImage", e)
                    ImageFile = e.File
                    DirectCast(BaseControl, SWF.PictureBox).Image = Host.GetImage(ImageFile)
                End Sub
        End Sub
    End Class

End Namespace
