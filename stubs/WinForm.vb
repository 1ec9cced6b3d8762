' Stand-in for the host program's forms and controls (namespace Foxtable.WinForm): each
' control wraps a real System.Windows.Forms control (BaseControl) and adds the host's
' properties (Value, ComboList, ...); events raise the handlers bound to them by name.
Imports System.Drawing
Imports SWF = System.Windows.Forms

Namespace Foxtable.WinForm

    Public Class Control
        Public ReadOnly BaseControl As SWF.Control
        ''' <summary>The handlers bound to this control, by event name.</summary>
        Public ReadOnly Handlers As New HandlerList()
        Public Property Form As Form
        Public Property Tag As Object

        Public Sub New(base As SWF.Control)
            BaseControl = base
            AddHandler base.Enter, Sub() Raise("Enter")
            AddHandler base.Leave, Sub() Raise("Leave")
            AddHandler base.DoubleClick, Sub() Raise("DoubleClick")
        End Sub

        Public Property Name As String
            Get
                Return BaseControl.Name
            End Get
            Set(value As String)
                BaseControl.Name = value
            End Set
        End Property

        Public Overridable Property Text As String
            Get
                Return BaseControl.Text
            End Get
            Set(value As String)
                BaseControl.Text = value
            End Set
        End Property

        ''' <summary>The text; Nothing while it is empty.</summary>
        Public Overridable Property Value As Object
            Get
                Return If(Text = "", Nothing, Text)
            End Get
            Set(value As Object)
                Text = If(value Is Nothing, "", value.ToString())
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return BaseControl.Visible
            End Get
            Set(value As Boolean)
                BaseControl.Visible = value
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return BaseControl.Enabled
            End Get
            Set(value As Boolean)
                BaseControl.Enabled = value
            End Set
        End Property

        Public Property Left As Integer
            Get
                Return BaseControl.Left
            End Get
            Set(value As Integer)
                BaseControl.Left = value
            End Set
        End Property

        Public Property Top As Integer
            Get
                Return BaseControl.Top
            End Get
            Set(value As Integer)
                BaseControl.Top = value
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return BaseControl.Width
            End Get
            Set(value As Integer)
                BaseControl.Width = value
            End Set
        End Property

        Public Property Height As Integer
            Get
                Return BaseControl.Height
            End Get
            Set(value As Integer)
                BaseControl.Height = value
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return BaseControl.ForeColor
            End Get
            Set(value As Color)
                BaseControl.ForeColor = value
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return BaseControl.BackColor
            End Get
            Set(value As Color)
                BaseControl.BackColor = value
            End Set
        End Property

        ''' <summary>Runs the handlers bound to the event.</summary>
        Public Sub Raise(eventName As String, Optional e As EventArgs = Nothing)
            Handlers.Raise(eventName, If(e, New ControlEventArgs(Form, Me)))
        End Sub

        Public Sub PerformClick()
            Raise("Click")
        End Sub

        Public Sub [Select]()
            BaseControl.Select()
        End Sub

        Public Sub Focus()
            BaseControl.Focus()
        End Sub
    End Class

    Public Class Button
        Inherits Control
        Public Property ImageFile As String = ""
        Public Sub New()
            MyBase.New(New SWF.Button())
        End Sub
        Public Property Image As Image
            Get
                Return DirectCast(BaseControl, SWF.Button).Image
            End Get
            Set(value As Image)
                DirectCast(BaseControl, SWF.Button).Image = value
            End Set
        End Property
    End Class

    Public Class Label
        Inherits Control
        Public Sub New()
            MyBase.New(New SWF.Label())
        End Sub
    End Class

    Public Class TextBox
        Inherits Control
        Public Sub New()
            MyBase.New(New SWF.TextBox())
            AddHandler BaseControl.TextChanged, Sub() Raise("TextChanged")
        End Sub
        Public ReadOnly Property Box As SWF.TextBox
            Get
                Return DirectCast(BaseControl, SWF.TextBox)
            End Get
        End Property
        Public Property SelectionStart As Integer
            Get
                Return Box.SelectionStart
            End Get
            Set(value As Integer)
                Box.SelectionStart = value
            End Set
        End Property
        Public Property PasswordChar As Char
            Get
                Return Box.PasswordChar
            End Get
            Set(value As Char)
                Box.PasswordChar = value
            End Set
        End Property
        Public Sub SelectAll()
            Box.SelectAll()
        End Sub
    End Class

    Public Class CheckBox
        Inherits Control
        Public Sub New()
            MyBase.New(New SWF.CheckBox())
            AddHandler DirectCast(BaseControl, SWF.CheckBox).CheckedChanged, Sub() Raise("CheckedChanged")
        End Sub
        Public Property Checked As Boolean
            Get
                Return DirectCast(BaseControl, SWF.CheckBox).Checked
            End Get
            Set(value As Boolean)
                DirectCast(BaseControl, SWF.CheckBox).Checked = value
            End Set
        End Property
        Public Overrides Property Value As Object
            Get
                Return Checked
            End Get
            Set(value As Object)
                Checked = CBool(value)
            End Set
        End Property
    End Class

    Public Class RadioButton
        Inherits Control
        Public Sub New()
            MyBase.New(New SWF.RadioButton())
            AddHandler DirectCast(BaseControl, SWF.RadioButton).CheckedChanged, Sub() Raise("CheckedChanged")
        End Sub
        Public Property Checked As Boolean
            Get
                Return DirectCast(BaseControl, SWF.RadioButton).Checked
            End Get
            Set(value As Boolean)
                DirectCast(BaseControl, SWF.RadioButton).Checked = value
            End Set
        End Property
        Public Overrides Property Value As Object
            Get
                Return Checked
            End Get
            Set(value As Object)
                Checked = CBool(value)
            End Set
        End Property
    End Class

    ''' <summary>A drop-down whose items are the host's pipe-separated ComboList.</summary>
    Public Class ComboBox
        Inherits Control
        Public Sub New()
            MyBase.New(New SWF.ComboBox())
            AddHandler Box.SelectedIndexChanged, Sub() Raise("SelectedIndexChanged")
            AddHandler Box.TextChanged, Sub() Raise("TextChanged")
        End Sub
        Public ReadOnly Property Box As SWF.ComboBox
            Get
                Return DirectCast(BaseControl, SWF.ComboBox)
            End Get
        End Property
        Public Property ComboList As String
            Get
                Return String.Join("|", Box.Items.Cast(Of Object).Select(AddressOf Box.GetItemText))
            End Get
            Set(value As String)
                Box.Items.Clear()
                If value <> "" Then Box.Items.AddRange(value.Split("|"c))
            End Set
        End Property
        Public Property SelectedIndex As Integer
            Get
                Return Box.SelectedIndex
            End Get
            Set(value As Integer)
                Box.SelectedIndex = value
            End Set
        End Property
        Public Property SelectedItem As Object
            Get
                Return Box.SelectedItem
            End Get
            Set(value As Object)
                Box.SelectedItem = value
            End Set
        End Property
        Public ReadOnly Property SelectedValue As Object
            Get
                Return Box.SelectedItem
            End Get
        End Property
        ''' <summary>The text, or Nothing while empty; a value from the list selects the item shown with that text.</summary>
        Public Overrides Property Value As Object
            Get
                Return If(Text = "", Nothing, Text)
            End Get
            Set(value As Object)
                Dim text = If(value Is Nothing, "", value.ToString())
                Dim index = Box.Items.Cast(Of Object).Select(AddressOf Box.GetItemText).ToList().IndexOf(text)
                If index >= 0 Then Box.SelectedIndex = index Else Me.Text = text
            End Set
        End Property
    End Class

    Public Class NumericComboBox
        Inherits Control
        Public Sub New()
            MyBase.New(New SWF.TextBox())
            AddHandler BaseControl.TextChanged, Sub() Raise("ValueChanged")
        End Sub
        Public Overrides Property Value As Object
            Get
                Dim number As Double
                Return If(Double.TryParse(Text, number), CObj(number), Nothing)
            End Get
            Set(value As Object)
                Text = If(value Is Nothing, "", CDbl(value).ToString())
            End Set
        End Property
    End Class

    Public Class DateTimePicker
        Inherits Control
        Public Sub New()
            MyBase.New(New SWF.DateTimePicker())
            AddHandler Picker.ValueChanged, Sub() Raise("ValueChanged")
        End Sub
        Private ReadOnly Property Picker As SWF.DateTimePicker
            Get
                Return DirectCast(BaseControl, SWF.DateTimePicker)
            End Get
        End Property
        Public Overrides Property Value As Object
            Get
                Return Picker.Value
            End Get
            Set(value As Object)
                Picker.Value = If(value Is Nothing OrElse IsDBNull(value), Date.Today, CDate(value))
            End Set
        End Property
    End Class

    Public Class Calendar
        Inherits Control
        Public Sub New()
            MyBase.New(New SWF.MonthCalendar())
            AddHandler DirectCast(BaseControl, SWF.MonthCalendar).DateChanged, Sub() Raise("DateChanged")
        End Sub
        Public Overloads Property Value As Date
            Get
                Return DirectCast(BaseControl, SWF.MonthCalendar).SelectionStart
            End Get
            Set(value As Date)
                DirectCast(BaseControl, SWF.MonthCalendar).SetDate(value)
            End Set
        End Property
    End Class

    Public Class ProgressBar
        Inherits Control
        Public Sub New()
            MyBase.New(New SWF.ProgressBar())
        End Sub
        Private ReadOnly Property Bar As SWF.ProgressBar
            Get
                Return DirectCast(BaseControl, SWF.ProgressBar)
            End Get
        End Property
        Public Property Minimum As Integer
            Get
                Return Bar.Minimum
            End Get
            Set(value As Integer)
                Bar.Minimum = value
            End Set
        End Property
        Public Property Maximum As Integer
            Get
                Return Bar.Maximum
            End Get
            Set(value As Integer)
                Bar.Maximum = value
            End Set
        End Property
        Public Overrides Property Value As Object
            Get
                Return Bar.Value
            End Get
            Set(value As Object)
                Bar.Value = CInt(value)
            End Set
        End Property
    End Class

    Public Class Panel
        Inherits Control
        Public Sub New()
            MyBase.New(New SWF.Panel())
        End Sub
    End Class

    Public Class SplitContainer
        Inherits Control
        Public ReadOnly Property Panel1 As SplitterPanel
        Public ReadOnly Property Panel2 As SplitterPanel
        Public Sub New()
            MyBase.New(New SWF.SplitContainer())
            Dim split = DirectCast(BaseControl, SWF.SplitContainer)
            Panel1 = New SplitterPanel(split, 1)
            Panel2 = New SplitterPanel(split, 2)
        End Sub
    End Class

    Public Class SplitterPanel
        Private ReadOnly _split As SWF.SplitContainer
        Private ReadOnly _number As Integer
        Friend Sub New(split As SWF.SplitContainer, number As Integer)
            _split = split
            _number = number
        End Sub
        Public Property Collapsed As Boolean
            Get
                Return If(_number = 1, _split.Panel1Collapsed, _split.Panel2Collapsed)
            End Get
            Set(value As Boolean)
                If _number = 1 Then _split.Panel1Collapsed = value Else _split.Panel2Collapsed = value
            End Set
        End Property
    End Class

    Public Class TabControl
        Inherits Control
        Public Sub New()
            MyBase.New(New SWF.TabControl())
            AddHandler Tabs.SelectedIndexChanged, Sub() Raise("SelectedIndexChanged")
        End Sub
        Private ReadOnly Property Tabs As SWF.TabControl
            Get
                Return DirectCast(BaseControl, SWF.TabControl)
            End Get
        End Property
        ''' <summary>Every page, shown or hidden, by index or name.</summary>
        Public ReadOnly Property TabPages As New NamedList(Of TabPage)
        Public Property SelectedIndex As Integer
            Get
                Return Tabs.SelectedIndex
            End Get
            Set(value As Integer)
                Tabs.SelectedIndex = value
            End Set
        End Property
        Public ReadOnly Property SelectedPage As SWF.TabPage
            Get
                Return Tabs.SelectedTab
            End Get
        End Property
        ''' <summary>
        ''' ShowTabs is only stored, so the tab headers stay visible when it is False. The host's
        ''' tab control hides them.
        ''' </summary>
        Public Property ShowTabs As Boolean = True
        ''' <summary>The selected page's index.</summary>
        Public Overrides Property Value As Object
            Get
                Return SelectedIndex
            End Get
            Set(value As Object)
                SelectedIndex = CInt(value)
            End Set
        End Property
        ''' <summary>The shown pages' titles, "first|second|..."; setting them makes the pages.</summary>
        Public Property Pages As String
            Get
                Return String.Join("|", Tabs.TabPages.Cast(Of SWF.TabPage).Select(Function(p) p.Text))
            End Get
            Set(value As String)
                Tabs.TabPages.Clear()
                TabPages.Clear()
                For Each title In value.Split("|"c)
                    TabPages.Add(New TabPage(title, Tabs, TabPages))
                    Tabs.TabPages.Add(TabPages.Last())
                Next
            End Set
        End Property
    End Class

    ''' <summary>A tab page: hiding it takes it out of its tab control, showing it puts it back in its place.</summary>
    Public Class TabPage
        Inherits SWF.TabPage
        Private ReadOnly _tabs As SWF.TabControl
        Private ReadOnly _pages As List(Of TabPage)

        Friend Sub New(title As String, tabs As SWF.TabControl, pages As List(Of TabPage))
            MyBase.New(title)
            Name = title
            _tabs = tabs
            _pages = pages
        End Sub

        Public Shadows Property Visible As Boolean
            Get
                Return _tabs.TabPages.Contains(Me)
            End Get
            Set(value As Boolean)
                If value = Visible Then Return
                If value Then _tabs.TabPages.Insert(_pages.TakeWhile(Function(p) p IsNot Me).Count(Function(p) p.Visible), Me) Else _tabs.TabPages.Remove(Me)
            End Set
        End Property
    End Class

    Public Class WebBrowser
        Inherits Control
        ''' <summary>
        ''' Address is only stored and the wrapped browser never loads it. The host's browser opens
        ''' the address it is given.
        ''' </summary>
        Public Property Address As String = ""
        ''' <summary>Printing a page needs a browser engine, which is not rebuilt.</summary>
        Public Sub Print()
        End Sub
        Public Sub New()
            MyBase.New(New SWF.WebBrowser())
        End Sub
    End Class

    ''' <summary>A text box whose drop-down opens a form of the project.</summary>
    Public Class DropDownBox
        Inherits Control
        Public Property DropDownForm As String = ""
        Public Sub New()
            MyBase.New(New SWF.TextBox())
        End Sub
        Public Sub OpenDropDown()
            If DropDownForm = "" Then Return
            Host.Forms(DropDownForm).DropDownBox = Me
            Host.Forms(DropDownForm).Open()
        End Sub

        Public Sub CloseDropdown()
            If DropDownForm <> "" Then Host.Forms(DropDownForm).Close()
        End Sub
    End Class

    Public Class Form
        Public ReadOnly BaseForm As New SWF.Form()
        Public ReadOnly Handlers As New HandlerList()
        Public ReadOnly Property Controls As New ControlCollection(Me)

        Public Sub New()
            AddHandler BaseForm.Resize, Sub() Raise("Resize")
            ' A shown form stays shown when it is docked in a panel (Mono hides it as its TopLevel goes False).
            AddHandler BaseForm.ParentChanged, Sub() If _shown AndAlso BaseForm.Parent IsNot Nothing Then BaseForm.Show()
        End Sub
        ''' <summary>
        ''' TimerInterval and TimerEnabled are only stored, so no timer runs and no TimerTick is
        ''' raised. The host's form raises TimerTick every TimerInterval milliseconds while
        ''' TimerEnabled is True.
        ''' </summary>
        Public Property TimerInterval As Integer
        Public Property TimerEnabled As Boolean
        ''' <summary>The drop-down box that opened this form, while it is open as a drop-down.</summary>
        Public Property DropDownBox As DropDownBox

        Public Property Name As String
            Get
                Return BaseForm.Name
            End Get
            Set(value As String)
                BaseForm.Name = value
            End Set
        End Property

        Public Property Text As String
            Get
                Return BaseForm.Text
            End Get
            Set(value As String)
                BaseForm.Text = value
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return BaseForm.Width
            End Get
            Set(value As Integer)
                BaseForm.Width = value
            End Set
        End Property

        Public ReadOnly Property Opened As Boolean
            Get
                Return BaseForm.Visible
            End Get
        End Property

        ''' <summary>Runs the form's handlers of the event; they take form or control arguments.</summary>
        Public Sub Raise(eventName As String)
            Handlers.Raise(eventName, New ControlEventArgs(Me, Me))
        End Sub

        ''' <summary>Opens the form, at the given place where one is given (Integer.MaxValue: none).</summary>
        Public Sub Open(Optional left As Integer = -1, Optional top As Integer = -1)
            If _closed Then
                ' A closed form is built anew from its definition, as the host does; its old tables raise nothing more.
                _closed = False
                For Each table In Host.Tables.Where(Function(t) t.Form Is Me)
                    table.Handlers.Clear()
                Next
                Handlers.Clear()
                Controls.Clear()
                Strips.Clear()
                FormLoader.Load(IO.Path.Combine(Host.ProjectPath, "Forms", Name & ".xml"), Me)
            End If
            Raise("BeforeOpen")
            If left <> -1 AndAlso left <> Integer.MaxValue Then BaseForm.Left = left
            If top <> -1 AndAlso top <> Integer.MaxValue Then BaseForm.Top = top
            BaseForm.Show()
            _shown = True
            Raise("AfterLoad")
        End Sub

        Public Sub Show(Optional left As Integer = -1, Optional top As Integer = -1)
            Open(left, top)
        End Sub

        ''' <summary>The form's menu strips, by name.</summary>
        Public ReadOnly Property Strips As New Dictionary(Of String, SWF.ContextMenuStrip)(StringComparer.OrdinalIgnoreCase)

        Private _closed As Boolean
        Private _shown As Boolean ' opened and not closed since

        Public Sub Close()
            _closed = True
            _shown = False
            Raise("BeforeClose")
            BaseForm.Hide()
            Raise("AfterClose")
        End Sub
    End Class

    ''' <summary>The handlers bound to a control, form or table, by event name.</summary>
    Public Class HandlerList
        Inherits Dictionary(Of String, List(Of Action(Of EventArgs)))
        Public Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub

        Public Sub Bind(eventName As String, handler As Action(Of EventArgs))
            If Not ContainsKey(eventName) Then Me(eventName) = New List(Of Action(Of EventArgs))
            Me(eventName).Add(handler)
        End Sub

        Public Sub Raise(eventName As String, e As EventArgs)
            Dim list As List(Of Action(Of EventArgs)) = Nothing
            If Not TryGetValue(eventName, list) Then Return
            For Each handler In list.ToList()
                handler(e)
            Next
        End Sub
    End Class

    Public Class ControlCollection
        Implements IEnumerable(Of Control)
        Private ReadOnly _form As Form
        Private ReadOnly _items As New Dictionary(Of String, Control)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(form As Form)
            _form = form
        End Sub

        ''' <summary>A control of the form by name; typed as Object, as handlers use it late-bound.</summary>
        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Dim control As Control = Nothing
                If _items.TryGetValue(name, control) Then Return control
                Throw New ArgumentException("No control named " & name & " on " & _form.Name)
            End Get
        End Property

        Public Function Contains(name As String) As Boolean
            Return _items.ContainsKey(name)
        End Function

        ''' <summary>Takes every control off the form.</summary>
        Public Sub Clear()
            _items.Clear()
            _form.BaseForm.Controls.Clear()
        End Sub

        Public Sub Add(control As Control)
            control.Form = _form
            _items(control.Name) = control
            _form.BaseForm.Controls.Add(control.BaseControl)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of Control) Implements IEnumerable(Of Control).GetEnumerator
            Return _items.Values.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

End Namespace

Namespace Foxtable

    ''' <summary>The control types that CreateControl makes.</summary>
    Public Enum ControlTypeEnum
        ''' <summary>
        ''' Button is the only member here, so CreateControl can make only buttons. The host's enum
        ''' also names its other control types, such as text boxes and labels.
        ''' </summary>
        Button
    End Enum

End Namespace

Namespace Foxtable.WinForm

    Partial Public Class Form
        ''' <summary>A new control of the type, named, for a panel's AddControl to place on this form.</summary>
        Public Function CreateControl(name As String, type As ControlTypeEnum) As Object
            Dim control = DirectCast(Activator.CreateInstance(GetType(Control).Assembly.GetType("Foxtable.WinForm." & type.ToString(), True)), Control)
            control.Name = name
            control.Form = Me
            Return control
        End Function
    End Class

    Partial Public Class SplitterPanel
        ''' <summary>Places a created control in this panel; Controls(name) reaches it.</summary>
        Public Sub AddControl(control As Control)
            control.Form.Controls.Add(control)
            Dim panel As SWF.Control = If(_number = 1, _split.Panel1, _split.Panel2)
            panel.Controls.Add(control.BaseControl)
        End Sub
    End Class

End Namespace
