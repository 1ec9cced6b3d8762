' Stand-in for the host program's data layer (namespace Foxtable): DataTable, DataRow and
' DataCol wrap System.Data, so filters, Compute, ReplaceFor and the rest do the real work in
' ADO.NET's expression syntax, which the project's code is written in.
Namespace Foxtable

    Public Class DataTableCollection
        Inherits NamedCollection(Of DataTable)
        Public Sub New()
            MyBase.New("table", Function(t) t.Name)
        End Sub
    End Class

    ''' <summary>Which project events a table raises.</summary>
    Public Class GlobalHandlerSwitches
        Public DataRowAdding, DataRowAdded, BeforeAddDataRow, BeforeSaveDataRow, BeforeShowContextMenu As Boolean
        Public MouseEnterCell, BeforeLoad, DataColChanging, DataRowDeleted As Boolean
    End Class

    Public Class DataTable
        Public ReadOnly BaseTable As System.Data.DataTable
        Public ReadOnly GlobalHandler As New GlobalHandlerSwitches()
        ''' <summary>The stored rows that Load reads from; Nothing for a table that is not stored.</summary>
        Public Property Store As System.Data.DataTable
        Public Property LoadFilter As String = ""
        ''' <summary>A query table's query, which Load runs again.</summary>
        Friend Property Requery As Action
        Public Event DataColChanged As Action(Of DataColEventArgs)
        Private ReadOnly _rows As New Dictionary(Of System.Data.DataRow, DataRow)()

        Public Sub New(table As System.Data.DataTable)
            BaseTable = table
            AddHandler table.ColumnChanged, AddressOf OnColumnChanged
            AddHandler table.ColumnChanging, Sub(s, e) _unchanged = e.Row.RowState <> Data.DataRowState.Detached AndAlso Convert.ToString(e.Row(e.Column), Globalization.CultureInfo.InvariantCulture) = Convert.ToString(e.ProposedValue, Globalization.CultureInfo.InvariantCulture)
        End Sub

        ''' <summary>True while the value being set equals the old one: the host raises DataColChanged only on a change.</summary>
        Private _unchanged As Boolean

        Public ReadOnly Property Name As String
            Get
                Return BaseTable.TableName
            End Get
        End Property

        Public ReadOnly Property DataCols As New DataColCollection(Me)

        Public ReadOnly Property DataRows As DataRowCollection
            Get
                Return New DataRowCollection(Me, BaseTable.Select("", "", Data.DataViewRowState.CurrentRows))
            End Get
        End Property

        ''' <summary>Grid styles of the tables that show this one.</summary>
        Public ReadOnly Property SysStyles As New C1.Win.C1FlexGrid.CellStyleCollection()

        Public Sub StopRedraw()
        End Sub

        Public Sub ResumeRedraw()
        End Sub

        Friend Function Wrap(row As System.Data.DataRow) As DataRow
            If row Is Nothing Then Return Nothing
            Dim wrapped As DataRow = Nothing
            If Not _rows.TryGetValue(row, wrapped) Then
                wrapped = New DataRow(Me, row)
                _rows(row) = wrapped
            End If
            Return wrapped
        End Function

        Friend Function Wrap(rows As IEnumerable(Of System.Data.DataRow)) As List(Of DataRow)
            Return rows.Select(Function(r) Wrap(r)).ToList()
        End Function

        Public Function [Select](filter As String, Optional sort As String = "") As List(Of DataRow)
            Return Wrap(BaseTable.Select(filter, sort))
        End Function

        Public Function Find(filter As String, Optional sort As String = "", Optional skip As Integer = 0) As DataRow
            Dim found = BaseTable.Select(filter, sort)
            Return If(found.Length > skip, Wrap(found(skip)), Nothing)
        End Function

        ''' <summary>The aggregate over the rows the filter selects; Nothing when none has a value.</summary>
        Public Function Compute(expression As String, Optional filter As String = "") As Object
            Dim result = BaseTable.Compute(expression, filter)
            Return If(IsDBNull(result), Nothing, result)
        End Function

        ''' <summary>Sets a column to a value in every row that the filter selects.</summary>
        Public Sub ReplaceFor(column As String, value As Object, Optional filter As String = "")
            For Each row In BaseTable.Select(filter)
                row(column) = If(value, DBNull.Value)
            Next
        End Sub

        ''' <summary>Deletes the rows that the filter selects; the deletion is stored on Save.</summary>
        Public Sub DeleteFor(filter As String)
            For Each row In BaseTable.Select(filter)
                row.Delete()
            Next
        End Sub

        ''' <summary>Takes the rows that the filter selects out of the loaded rows, without deleting them from the store.</summary>
        Public Sub RemoveFor(filter As String)
            For Each row In BaseTable.Select(filter)
                _rows.Remove(row)
                BaseTable.Rows.Remove(row)
            Next
        End Sub

        ''' <summary>The distinct values of a column, in the given order: a List(Of String), or for
        ''' several columns ("A|B") a List(Of String()) of their distinct combinations.</summary>
        Public Function GetValues(column As String, Optional filter As String = "", Optional sort As String = "") As Object
            Dim columns = column.Split("|"c)
            Dim combinations As New List(Of String())
            For Each row In BaseTable.Select(filter, If(sort = "", String.Join(",", columns), sort))
                Dim texts = columns.Select(Function(c) If(IsDBNull(row(c)), "", row(c).ToString())).ToArray()
                If texts.All(Function(t) t = "") Then Continue For
                If Not combinations.Any(Function(k) k.SequenceEqual(texts)) Then combinations.Add(texts)
            Next
            If columns.Length > 1 Then Return combinations
            Return combinations.Select(Function(k) k(0)).ToList()
        End Function

        Public Function GetComboListString(column As String, Optional filter As String = "", Optional sort As String = "") As String
            Return String.Join("|", DirectCast(GetValues(column, filter, sort), List(Of String)))
        End Function

        Public Function AddNew(Optional count As Integer = 1) As DataRow
            Dim row As System.Data.DataRow = Nothing
            For i As Integer = 1 To Math.Max(count, 1)
                row = BaseTable.NewRow()
                BaseTable.Rows.Add(row)
            Next
            Return Wrap(row)
        End Function

        ''' <summary>Loads the stored rows that LoadFilter selects, in place of the loaded ones; a query table runs its query again.</summary>
        Public Sub Load()
            If Requery IsNot Nothing Then Requery.Invoke() : Return
            _rows.Clear()
            BaseTable.Clear()
            AppendLoad(LoadFilter)
        End Sub

        ''' <summary>Adds the stored rows that the filter selects to the loaded ones.</summary>
        Public Sub AppendLoad(filter As String, Optional async As Boolean = False)
            If Store Is Nothing Then Return
            For Each row In Store.Select(filter)
                BaseTable.ImportRow(row)
            Next
        End Sub

        ''' <summary>Writes the changed rows back to the store.</summary>
        Public Sub Save()
            For Each row As System.Data.DataRow In BaseTable.Rows.Cast(Of System.Data.DataRow).ToList()
                SaveRow(row)
            Next
        End Sub

        Friend Sub SaveRow(row As System.Data.DataRow)
            If row.RowState = Data.DataRowState.Unchanged OrElse row.RowState = Data.DataRowState.Detached Then Return
            If row.RowState <> Data.DataRowState.Deleted Then Project.RaiseEvent_("BeforeSaveDataRow", New DataRowEventArgs(Me, Wrap(row)))
            If Store IsNot Nothing Then DataStore.Write(Me, row)
            row.AcceptChanges()
        End Sub

        Public Sub RejectChanges()
            BaseTable.RejectChanges()
        End Sub

        Public Sub Refresh()
        End Sub

        Private Sub OnColumnChanged(sender As Object, e As Data.DataColumnChangeEventArgs)
            If _unchanged Then Return
            RaiseEvent DataColChanged(New DataColEventArgs(Me, Wrap(e.Row), DataCols(e.Column.ColumnName), e.ProposedValue))
        End Sub
    End Class

    ''' <summary>The loaded rows of a table; Clear empties the table.</summary>
    Public Class DataRowCollection
        Inherits List(Of DataRow)
        Private ReadOnly _table As DataTable

        Friend Sub New(table As DataTable, rows As IEnumerable(Of System.Data.DataRow))
            MyBase.New(table.Wrap(rows))
            _table = table
        End Sub

        ''' <summary>Empties the table; the rows stay in the store.</summary>
        Public Overloads Sub Clear(Optional keepInStore As Boolean = True)
            _table.RemoveFor("")
            MyBase.Clear()
        End Sub
    End Class

    Public Class DataColCollection
        Implements IEnumerable(Of DataCol)
        Private ReadOnly _table As DataTable

        Friend Sub New(table As DataTable)
            _table = table
        End Sub

        Default Public ReadOnly Property Item(name As String) As DataCol
            Get
                Return New DataCol(_table, _table.BaseTable.Columns(name))
            End Get
        End Property

        Public Function Contains(name As String) As Boolean
            Return _table.BaseTable.Columns.Contains(name)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _table.BaseTable.Columns.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of DataCol) Implements IEnumerable(Of DataCol).GetEnumerator
            Return _table.BaseTable.Columns.Cast(Of Data.DataColumn).Select(Function(c) New DataCol(_table, c)).GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class DataCol
        Public ReadOnly DataTable As DataTable
        Public ReadOnly BaseColumn As Data.DataColumn

        Friend Sub New(table As DataTable, column As Data.DataColumn)
            DataTable = table
            BaseColumn = column
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return BaseColumn.ColumnName
            End Get
        End Property

        Public Property DefaultValue As Object
            Get
                Return BaseColumn.DefaultValue
            End Get
            Set(value As Object)
                BaseColumn.DefaultValue = value
            End Set
        End Property
    End Class

    Public Class DataRow
        Public ReadOnly DataTable As DataTable
        Public ReadOnly BaseRow As System.Data.DataRow

        Friend Sub New(table As DataTable, row As System.Data.DataRow)
            DataTable = table
            BaseRow = row
        End Sub

        ''' <summary>A column's value; an empty cell reads as its type's empty value, as in the host.</summary>
        Default Public Property Item(column As String) As Object
            Get
                Dim value As Object = If(BaseRow.RowState = Data.DataRowState.Deleted, BaseRow(column, Data.DataRowVersion.Original), BaseRow(column))
                Return If(IsDBNull(value), EmptyValue(BaseRow.Table.Columns(column).DataType), value)
            End Get
            Set(value As Object)
                BaseRow(column) = If(value Is Nothing OrElse (TypeOf value Is String AndAlso value = "" AndAlso BaseRow.Table.Columns(column).DataType IsNot GetType(String)), DBNull.Value, value)
            End Set
        End Property

        Friend Shared Function EmptyValue(type As Type) As Object
            If type Is GetType(String) Then Return ""
            If type Is GetType(Boolean) Then Return False
            If type Is GetType(Date) Then Return Nothing
            If type.IsValueType Then Return Activator.CreateInstance(type)
            Return Nothing
        End Function

        Public Function IsNull(column As String) As Boolean
            Return IsDBNull(BaseRow(column))
        End Function

        Public Sub Save()
            DataTable.SaveRow(BaseRow)
        End Sub

        Public Sub Delete()
            BaseRow.Delete()
        End Sub
    End Class

    ''' <summary>Builds a temporary table that Tables(name) and DataTables(name) both reach.</summary>
    Public Class DataTableBuilder
        Private ReadOnly _table As System.Data.DataTable

        Public Sub New(name As String)
            _table = New System.Data.DataTable(name)
        End Sub

        Public Sub AddDef(name As String, type As Type, Optional size As Object = Nothing, Optional caption As String = "")
            Dim column = _table.Columns.Add(name, type)
            If caption <> "" Then column.Caption = caption
        End Sub

        ''' <summary>Registers the table under the builder's name, so DataTables(name) reaches it.</summary>
        Public Sub Build(Optional replace As Boolean = False)
            Host.DataTables.Add(New DataTable(_table.Copy()))
        End Sub

        ''' <summary>The built table, for a Table's DataSource, which names and registers it.</summary>
        Public Function BuildDataSource() As DataTable
            Return New DataTable(_table.Copy())
        End Function
    End Class

End Namespace
