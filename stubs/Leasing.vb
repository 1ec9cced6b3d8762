' Stand-in for what the host gives the bill and lease forms (账单管理, 账单详情, 出租管理, 入住登记):
' query tables, the topic bar's pages and links, and a text box's error mark.
Imports SWF = System.Windows.Forms

Namespace Foxtable

    Partial Public Class Table
        Private _query As String

        ''' <summary>A query table: "select items from {table} [where filter] [group by column]", run
        ''' each time its form opens. An item is a column, sum(column) or a 'text', each with "as alias";
        ''' @Name in the filter takes the value of Vars("Name") as a parameter.</summary>
        Public Property Query As String
            Get
                Return _query
            End Get
            Set(value As String)
                _query = value
                Form.Handlers.Bind("BeforeOpen", Sub(e) Requery())
                Requery()
            End Set
        End Property

        Private Sub Requery()
            Dim parts = Text.RegularExpressions.Regex.Match(_query, "^select (.+?) from \{(.+?)\}(?: where (.+?))?(?: group by (.+))?$")
            Dim source = Host.DataTables(parts.Groups(2).Value).BaseTable
            Dim filter = Text.RegularExpressions.Regex.Replace(parts.Groups(3).Value, "@(\w+)", Function(m) "'" & CStr(If(Host.Vars(m.Groups(1).Value), "")).Replace("'", "''") & "'")
            Dim matches As New HashSet(Of System.Data.DataRow)(source.Select(filter))
            Dim rows = source.Rows.Cast(Of System.Data.DataRow).Where(Function(r) matches.Contains(r))
            Dim groups = If(parts.Groups(4).Success, rows.GroupBy(Function(r) r(parts.Groups(4).Value)).Select(Function(g) g.ToArray()), rows.Select(Function(r) {r})).ToList()
            Dim result As New System.Data.DataTable(Name)
            Dim items = parts.Groups(1).Value.Split(","c).Select(Function(i) Text.RegularExpressions.Regex.Match(i.Trim(), "^(?:sum\((\w+)\)|'(.*)'|(\w+))(?: as \[?(.+?)\]?)?$")).ToList()
            For Each item In items
                Dim type = If(item.Groups(1).Success, GetType(Double), If(item.Groups(2).Success, GetType(String), source.Columns(item.Groups(3).Value).DataType))
                result.Columns.Add(If(item.Groups(4).Success, item.Groups(4).Value, item.Groups(3).Value), type)
            Next
            For Each group In groups
                result.Rows.Add(items.Select(Function(item) If(item.Groups(1).Success, group.Sum(Function(r) If(IsDBNull(r(item.Groups(1).Value)), 0, CDbl(r(item.Groups(1).Value)))),
                                                            If(item.Groups(2).Success, item.Groups(2).Value, group(0)(item.Groups(3).Value)))).ToArray())
            Next
            result.AcceptChanges()
            DataSource = New DataTable(result) With {.Requery = AddressOf Requery}
        End Sub
    End Class

End Namespace

Namespace Foxtable.WinForm

    Partial Public Class TopicBar
        ''' <summary>The pages and their links: "page:link,link|page:link,..."; a link's name is its text.</summary>
        Public WriteOnly Property Topics As String
            Set(value As String)
                For Each spec In value.Split("|"c)
                    Dim page As New TopicPage() With {.Name = spec.Split(":"c)(0), .Text = spec.Split(":"c)(0)}
                    For Each link In spec.Split(":"c)(1).Split(","c)
                        page.Links.Add(New TopicLink() With {.Name = link, .Text = link})
                    Next
                    Pages.Add(page)
                Next
            End Set
        End Property

        ''' <summary>The link last clicked; setting "link" or "page:link" clicks that link (LinkClick).</summary>
        Public Overrides Property Value As Object
            Get
                Return MyBase.Value
            End Get
            Set(value As Object)
                Dim names = CStr(value).Split(":"c)
                Dim page = Pages.First(Function(p) (names.Length = 1 OrElse p.Name = names(0)) AndAlso p.Links.Any(Function(l) l.Name = names.Last()))
                MyBase.Value = value
                Raise("LinkClick", New TopicLinkEventArgs(Form, Me, page, page.Links(names.Last())))
            End Set
        End Property
    End Class

    Partial Public Class CheckBox
        ''' <summary>A click ticks or unticks the box (CheckedChanged), then raises Click.</summary>
        Public Shadows Sub PerformClick()
            Checked = Not Checked
            Raise("Click")
        End Sub
    End Class

    Partial Public Class TextBox
        Private ReadOnly _errors As New SWF.ErrorProvider() With {.BlinkStyle = SWF.ErrorBlinkStyle.NeverBlink}

        ''' <summary>The error mark beside the box; "" for none.</summary>
        Public Property [Error] As String
            Get
                Return _errors.GetError(BaseControl)
            End Get
            Set(value As String)
                _errors.SetError(BaseControl, value)
            End Set
        End Property
    End Class

End Namespace
