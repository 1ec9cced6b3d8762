' Stand-in for the host program's tree, list, chart and topic-bar controls
' (namespace Foxtable.WinForm), wrapping the real System.Windows.Forms controls where there
' is one; a chart keeps its series, as a renderer is not rebuilt.
Imports System.Drawing
Imports SWF = System.Windows.Forms

Namespace Foxtable.WinForm

    Public Class TreeView
        Inherits Control
        Public ReadOnly Property Nodes As TreeNodeCollection
        Public Sub New()
            MyBase.New(New SWF.TreeView() With {.HideSelection = False})
            Nodes = New TreeNodeCollection(Tree.Nodes)
            AddHandler Tree.AfterSelect, Sub(s, e) Raise("AfterSelect", New TreeViewEventArgs(Form, Me, TreeNode.Of(e.Node)))
            AddHandler Tree.AfterCheck, Sub(s, e) Raise("NodeCheckChanged", New TreeViewEventArgs(Form, Me, TreeNode.Of(e.Node)))
            AddHandler Tree.NodeMouseDoubleClick, Sub(s, e) Raise("NodeMouseDoubleClick", New TreeViewEventArgs(Form, Me, TreeNode.Of(e.Node)))
            AddHandler Tree.AfterLabelEdit, Sub(s, e) Raise("AfterLabelEdit", New TreeNodeEditEventArgs(Form, Me, TreeNode.Of(e.Node), If(e.Label, e.Node.Text))) ' an unchanged edit keeps the text
        End Sub
        Public Property LabelEdit As Boolean
            Get
                Return Tree.LabelEdit
            End Get
            Set(value As Boolean)
                Tree.LabelEdit = value
            End Set
        End Property
        ''' <summary>Starts editing the selected node's text.</summary>
        Public Sub BeginEdit()
            Tree.SelectedNode?.BeginEdit()
        End Sub
        Public ReadOnly Property Tree As SWF.TreeView
            Get
                Return DirectCast(BaseControl, SWF.TreeView)
            End Get
        End Property
        Public Property CheckBoxes As Boolean
            Get
                Return Tree.CheckBoxes
            End Get
            Set(value As Boolean)
                Tree.CheckBoxes = value
            End Set
        End Property
        Public Property SelectedNode As TreeNode
            Get
                Return TreeNode.Of(Tree.SelectedNode)
            End Get
            Set(value As TreeNode)
                Tree.SelectedNode = If(value Is Nothing, Nothing, value.BaseNode)
            End Set
        End Property
    End Class

    Public Class TreeNodeCollection
        Implements IEnumerable(Of TreeNode)
        Private ReadOnly _nodes As SWF.TreeNodeCollection

        Friend Sub New(nodes As SWF.TreeNodeCollection)
            _nodes = nodes
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As TreeNode
            Get
                Return TreeNode.Of(_nodes(index))
            End Get
        End Property

        Default Public ReadOnly Property Item(name As String) As TreeNode
            Get
                Return TreeNode.Of(_nodes(name))
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _nodes.Count
            End Get
        End Property

        Public Function Add(name As String, Optional text As String = Nothing, Optional imageKey As String = "") As TreeNode
            Return TreeNode.Of(_nodes.Add(name, If(text, name), imageKey))
        End Function

        Public Sub Clear()
            _nodes.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of TreeNode) Implements IEnumerable(Of TreeNode).GetEnumerator
            Return _nodes.Cast(Of SWF.TreeNode).Select(Function(n) TreeNode.Of(n)).ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>A tree node: Name is the key the project's code finds it by.</summary>
    Public Class TreeNode
        Public ReadOnly BaseNode As SWF.TreeNode
        Public ReadOnly Property Nodes As TreeNodeCollection
        Public Property Tag As Object

        Private Sub New(node As SWF.TreeNode)
            BaseNode = node
            node.Tag = Me
            Nodes = New TreeNodeCollection(node.Nodes)
        End Sub

        Friend Shared Function [Of](node As SWF.TreeNode) As TreeNode
            If node Is Nothing Then Return Nothing
            Return If(TryCast(node.Tag, TreeNode), New TreeNode(node))
        End Function

        Public Property Name As String
            Get
                Return BaseNode.Name
            End Get
            Set(value As String)
                BaseNode.Name = value
            End Set
        End Property

        Public Property Text As String
            Get
                Return BaseNode.Text
            End Get
            Set(value As String)
                BaseNode.Text = value
            End Set
        End Property

        Public Property Checked As Boolean
            Get
                Return BaseNode.Checked
            End Get
            Set(value As Boolean)
                BaseNode.Checked = value
            End Set
        End Property

        Public ReadOnly Property Level As Integer
            Get
                Return BaseNode.Level
            End Get
        End Property

        Public ReadOnly Property Index As Integer
            Get
                Return BaseNode.Index
            End Get
        End Property

        Public ReadOnly Property ParentNode As TreeNode
            Get
                Return TreeNode.Of(BaseNode.Parent)
            End Get
        End Property

        Public Sub Delete()
            BaseNode.Remove()
        End Sub

        Public Sub Expand()
            BaseNode.Expand()
        End Sub

        Public Sub ExpandAll()
            BaseNode.ExpandAll()
        End Sub

        Private ReadOnly Property Siblings As SWF.TreeNodeCollection
            Get
                Return If(BaseNode.Parent Is Nothing, BaseNode.TreeView.Nodes, BaseNode.Parent.Nodes)
            End Get
        End Property

        ''' <summary>Puts the node at that place among those nodes; a selected node stays selected.</summary>
        Private Sub MoveTo(nodes As SWF.TreeNodeCollection, index As Integer)
            Dim tree = BaseNode.TreeView
            Dim selected = tree?.SelectedNode Is BaseNode
            BaseNode.Remove()
            nodes.Insert(index, BaseNode)
            If selected Then tree.SelectedNode = BaseNode
        End Sub

        Public Sub MoveUp()
            Dim index = BaseNode.Index
            If index = 0 Then Return
            MoveTo(Siblings, index - 1)
        End Sub

        Public Sub MoveDown()
            Dim index = BaseNode.Index
            If index >= Siblings.Count - 1 Then Return
            MoveTo(Siblings, index + 1)
        End Sub

        ''' <summary>Moves the node down one level, under the sibling before it.</summary>
        Public Sub MoveRight()
            Dim index = BaseNode.Index
            If index = 0 Then Return
            MoveTo(Siblings(index - 1).Nodes, Siblings(index - 1).Nodes.Count)
        End Sub

        ''' <summary>Moves the node up one level, behind its parent.</summary>
        Public Sub MoveLeft()
            Dim parent = BaseNode.Parent
            If parent Is Nothing Then Return
            MoveTo(If(parent.Parent Is Nothing, parent.TreeView.Nodes, parent.Parent.Nodes), parent.Index + 1)
        End Sub
    End Class

    Public Class ListView
        Inherits Control
        Public ReadOnly Property Groups As New ListViewGroupCollection()
        Public ReadOnly Property Rows As ListViewRowCollection
        Public ReadOnly Property Images As New ListViewImages()
        ''' <summary>
        ''' View, Groups and Images are stored here but never passed to the wrapped list, so rows
        ''' show as plain text whatever view, group or image key is set, unlike the real control,
        ''' which applies them.
        ''' </summary>
        Public Property View As SWF.View = SWF.View.LargeIcon
        Public Property Position As Integer = -1
        Public Sub New()
            MyBase.New(New SWF.ListView())
            Rows = New ListViewRowCollection(BaseControl)
        End Sub
        Public ReadOnly Property Current As ListViewRow
            Get
                Return If(Position >= 0 AndAlso Position < Rows.Count, Rows(Position), Nothing)
            End Get
        End Property
    End Class

    Public Class ListViewGroup
        Public Property Name As String
        Public Property Text As String
    End Class

    Public Class ListViewGroupCollection
        Inherits List(Of ListViewGroup)
        Public Overloads Function Add() As ListViewGroup
            Dim group As New ListViewGroup()
            MyBase.Add(group)
            Return group
        End Function
    End Class

    ''' <summary>A row, shown as an item of the list.</summary>
    Public Class ListViewRow
        Friend ReadOnly Item As New SWF.ListViewItem()
        Public Property Name As String
        Public Property Text As String
            Get
                Return Item.Text
            End Get
            Set(value As String)
                Item.Text = value
            End Set
        End Property
        Public Property ImageKey As String
        Public Property Group As String
        Public Property Tag As Object
    End Class

    Public Class ListViewRowCollection
        Inherits List(Of ListViewRow)
        Private ReadOnly _list As SWF.ListView
        Friend Sub New(list As SWF.ListView)
            _list = list
        End Sub
        Public Overloads Function Add() As ListViewRow
            Dim row As New ListViewRow()
            MyBase.Add(row)
            _list.Items.Add(row.Item)
            Return row
        End Function
        Public Overloads Sub Clear()
            MyBase.Clear()
            _list.Items.Clear()
        End Sub
    End Class

    Public Class ListViewImages
        Public ReadOnly Property Keys As New List(Of String)
        Public Property SmallSize As Size
        ''' <summary>
        ''' Only the key is recorded: file and largeFile are ignored and no image is loaded, whereas
        ''' the real control loads the named image files for its rows to show.
        ''' </summary>
        Public Sub AddImage(key As String, Optional file As String = "", Optional largeFile As String = "")
            If Not Keys.Contains(key) Then Keys.Add(key)
        End Sub
        Public Sub Clear()
            Keys.Clear()
        End Sub
    End Class

    Public Class Chart
        Inherits Control
        Public ReadOnly Property SeriesList As New ChartSeriesCollection()
        Public ReadOnly Property AxisX As New ChartAxis()
        Public ReadOnly Property AxisY As New ChartAxis()
        Public Property ChartType As ChartTypeEnum
        Public Property VisualEffect As Boolean
        Public Property InVerted As Boolean
        Public Property DataSource As String
        Public Sub New()
            MyBase.New(New SWF.Panel())
        End Sub
    End Class

    Public Class ChartSeriesCollection
        Inherits List(Of ChartSeries)
        Public Overloads Function Add() As ChartSeries
            Dim series As New ChartSeries()
            MyBase.Add(series)
            Return series
        End Function
    End Class

    Public Class ChartSeries
        Public Property Text As String
        Public Property Offset As Integer
        Public Property DataLabelText As String
        Public ReadOnly Property X As New ChartValues()
        Public ReadOnly Property Y As New ChartValues()
        Public Property Length As Integer
            Get
                Return Y.Count
            End Get
            Set(value As Integer)
                X.Resize(value)
                Y.Resize(value)
            End Set
        End Property
    End Class

    Public Class ChartValues
        Private ReadOnly _values As New List(Of Object)
        Public Property DataField As String
        Default Public Property Item(index As Integer) As Object
            Get
                Return _values(index)
            End Get
            Set(value As Object)
                _values(index) = value
            End Set
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return _values.Count
            End Get
        End Property
        Friend Sub Resize(length As Integer)
            While _values.Count < length
                _values.Add(Nothing)
            End While
            If _values.Count > length Then _values.RemoveRange(length, _values.Count - length)
        End Sub
    End Class

    Public Class ChartAxis
        Public ReadOnly Property ValueLabels As New Dictionary(Of Double, String)
        Public Property AnnoWithLabels As Boolean
        Public Sub SetValueLabel(value As Double, label As String)
            ValueLabels(value) = label
        End Sub
        Public Sub ClearValueLabel()
            ValueLabels.Clear()
        End Sub
    End Class

    Public Class TopicBar
        Inherits Control
        Public ReadOnly Property Pages As New NamedList(Of TopicPage)
        Public Sub New()
            MyBase.New(New SWF.Panel())
        End Sub
    End Class

    Public Class TopicPage
        Public Property Name As String
        Public Property Text As String
        Public Property Visible As Boolean = True
        Public ReadOnly Property Links As New NamedList(Of TopicLink)
    End Class

    Public Class TopicLink
        Public Property Name As String
        Public Property Text As String
        Public Property ImageFile As String = ""
    End Class

    ''' <summary>A list whose items are also found by their Name.</summary>
    Public Class NamedList(Of T)
        Inherits List(Of T)
        Default Public Overloads ReadOnly Property Item(name As String) As T
            Get
                Return Me.First(Function(x) CallByName(x, "Name", CallType.Get) = name)
            End Get
        End Property
    End Class

End Namespace

Namespace Foxtable
    Public Enum ChartTypeEnum
        Bar
        Line
        Pie
        Area
    End Enum
End Namespace
