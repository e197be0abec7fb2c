' Stand-in for the host program's data API (namespace Foxtable): DataTable, DataRow, DataCol (the
' data), Table and Row (a grid's view over it with its own filter and current row). The host program
' cannot run here; this plain stand-in does the data work through System.Data.
Imports System.Collections.Generic
Imports System.Linq

Namespace Foxtable

    Public Enum DataRowState
        Detached = 1
        Unchanged = 2
        Added = 4
        Deleted = 8
        Modified = 16
    End Enum

    Public Class DataCol
        Friend Column As System.Data.DataColumn
        Friend Sub New(c As System.Data.DataColumn)
            Column = c
        End Sub
        Public ReadOnly Property Name As String
            Get
                Return Column.ColumnName
            End Get
        End Property
    End Class

    Public Class DataTable
        Public ReadOnly Property Name As String
        Public ReadOnly BaseTable As System.Data.DataTable
        Friend Adapter As System.Data.Common.DbDataAdapter
        Friend ReadOnly Locks As New HashSet(Of System.Data.DataRow)
        Private ReadOnly Wrappers As New Dictionary(Of System.Data.DataRow, DataRow)
        Public DataColChangedHandler As String
        Friend ReadOnly AutoNumbers As New List(Of String)

        Public Sub New(name As String, table As System.Data.DataTable)
            Me.Name = name
            BaseTable = table
            AddHandler table.ColumnChanged, AddressOf OnColumnChanged
            AddHandler table.TableNewRow, AddressOf OnNewRow
        End Sub

        Private Sub OnNewRow(sender As Object, e As System.Data.DataTableNewRowEventArgs)
            ' Logical columns of a new row start as False.
            For Each c As System.Data.DataColumn In BaseTable.Columns
                If c.DataType Is GetType(Boolean) Then e.Row(c) = False
            Next
            For Each c In AutoNumbers
                e.Row(c) = Host.NextNumber(Me, c)
            Next
        End Sub

        Private Sub OnColumnChanged(sender As Object, e As System.Data.DataColumnChangeEventArgs)
            If DataColChangedHandler Is Nothing OrElse e.Row.RowState = System.Data.DataRowState.Detached Then Return
            Host.Invoke(DataColChangedHandler, New DataColEventArgs(Wrap(e.Row), New DataCol(e.Column)))
        End Sub

        Friend Function Wrap(r As System.Data.DataRow) As DataRow
            If r Is Nothing Then Return Nothing
            Dim w As DataRow = Nothing
            If Not Wrappers.TryGetValue(r, w) Then
                w = New DataRow(Me, r)
                Wrappers(r) = w
            End If
            Return w
        End Function

        Public ReadOnly Property DataCols As List(Of DataCol)
            Get
                Return BaseTable.Columns.Cast(Of System.Data.DataColumn).Where(Function(c) c.ColumnName <> "_Identify").Select(Function(c) New DataCol(c)).ToList()
            End Get
        End Property

        Public ReadOnly Property DataRows As List(Of DataRow)
            Get
                Return BaseTable.Rows.Cast(Of System.Data.DataRow).Where(Function(r) r.RowState <> System.Data.DataRowState.Deleted).Select(AddressOf Wrap).ToList()
            End Get
        End Property

        Public Function [Select](filter As String, Optional sort As String = "") As List(Of DataRow)
            Return BaseTable.Select(filter, sort).Select(AddressOf Wrap).ToList()
        End Function

        Public Function Find(filter As String, Optional sort As String = "", Optional index As Integer = 0) As DataRow
            Dim found = BaseTable.Select(filter, sort)
            If index < 0 OrElse index >= found.Length Then Return Nothing
            Return Wrap(found(index))
        End Function

        Public Function AddNew() As DataRow
            Return AddNew(1)
        End Function

        ' Adds count rows and returns the last one.
        Public Function AddNew(count As Integer) As DataRow
            Dim r As System.Data.DataRow = Nothing
            For i As Integer = 1 To count
                r = BaseTable.NewRow()
                BaseTable.Rows.Add(r)
                ' Every grid over this table shows the new row, whatever its filter.
                For Each t In Grids()
                    t.Pinned.Add(r)
                Next
            Next
            Return Wrap(r)
        End Function

        ' The grids over this table (a copy: a handler they raise may build others).
        Friend Function Grids() As List(Of Table)
            Return Host.TableList.Values.Where(Function(x) x.DataTable Is Me).ToList()
        End Function

        Public Sub Save()
            Host.Save(Me, BaseTable.Select("", "", System.Data.DataViewRowState.Added Or System.Data.DataViewRowState.Deleted Or System.Data.DataViewRowState.ModifiedCurrent))
        End Sub

        Public Sub RejectChanges()
            BaseTable.RejectChanges()
        End Sub

        ' The distinct values of a column, "|"-joined, as a combo box's list.
        Public Function GetComboListString(col As String, Optional filter As String = "", Optional sort As String = "") As String
            If sort = "" Then sort = col
            Dim values As New List(Of String)
            For Each r As System.Data.DataRow In BaseTable.Select(filter, sort)
                If Not IsDBNull(r(col)) AndAlso Not values.Contains(CStr(r(col))) Then values.Add(CStr(r(col)))
            Next
            Return String.Join("|", values)
        End Function
    End Class

    Public Class DataRow
        Public ReadOnly DataTable As DataTable
        Public ReadOnly BaseRow As System.Data.DataRow

        Friend Sub New(table As DataTable, row As System.Data.DataRow)
            DataTable = table
            BaseRow = row
        End Sub

        ' A null cell reads as its column type's empty value (a date as Nothing).
        Default Public Property Item(col As String) As Object
            Get
                Dim v = BaseRow(col)
                If Not IsDBNull(v) Then Return v
                Dim t = BaseRow.Table.Columns(col).DataType
                If t Is GetType(String) Then Return ""
                If t Is GetType(Boolean) Then Return False
                If t Is GetType(DateTime) OrElse Not t.IsPrimitive AndAlso t IsNot GetType(Decimal) Then Return Nothing
                Return Convert.ChangeType(0, t)
            End Get
            Set(value As Object)
                ' An expression column is computed by the host: writing it changes nothing.
                If BaseRow.Table.Columns(col).Expression <> "" Then Return
                Dim t = BaseRow.Table.Columns(col).DataType
                If value Is Nothing OrElse IsDBNull(value) OrElse (TypeOf value Is String AndAlso CStr(value) = "" AndAlso t IsNot GetType(String)) Then
                    BaseRow(col) = DBNull.Value
                ElseIf value.GetType() Is t Then
                    BaseRow(col) = value
                Else
                    BaseRow(col) = Convert.ChangeType(value, t)
                End If
            End Set
        End Property

        Public Function IsNull(col As String) As Boolean
            Return IsDBNull(BaseRow(col))
        End Function

        Public ReadOnly Property RowState As DataRowState
            Get
                Return CType(BaseRow.RowState, DataRowState)
            End Get
        End Property

        Public Property Locked As Boolean
            Get
                Return DataTable.Locks.Contains(BaseRow)
            End Get
            Set(value As Boolean)
                If value Then DataTable.Locks.Add(BaseRow) Else DataTable.Locks.Remove(BaseRow)
            End Set
        End Property

        Public Sub Save()
            Host.Save(DataTable, {BaseRow})
        End Sub

        ' A locked row is not deleted.
        Public Sub Delete()
            If Locked Then Return
            BaseRow.Delete()
            ' Each grid whose current row this was moves to another at once.
            For Each t In DataTable.Grids()
                t.Follow()
            Next
        End Sub

        Public Sub Reject()
            BaseRow.RejectChanges()
        End Sub
    End Class

    ' A grid: a view over a data table with its own filter and current row.
    Public Class Table
        Public ReadOnly Property Name As String
        Public ReadOnly DataTable As DataTable
        Friend ReadOnly View As System.Data.DataView
        Private CurrentRow As System.Data.DataRow
        Friend ReadOnly Pinned As New List(Of System.Data.DataRow)
        Private FilterText As String = ""
        Private Applied As Boolean = True
        Public CurrentChangedHandler As String
        Public DoubleClickHandler As String
        Public Property AllowEdit As Boolean = True
        Public Property GroupAboveData As Boolean
        Public Property TreeVisible As Boolean
        Public Property SpillNode As Boolean
        Public ReadOnly SubtotalGroups As New List(Of SubtotalGroup)
        Public ReadOnly Subtotals As New List(Of SubtotalRow)
        Public ReadOnly Property Rows As RowCollection

        Public Sub New(name As String, table As DataTable)
            Me.Name = name
            DataTable = table
            View = New System.Data.DataView(table.BaseTable)
            Rows = New RowCollection(Me)
            CurrentRow = VisibleRows().FirstOrDefault()
            Host.CurrentChangedHandlers.TryGetValue(name, CurrentChangedHandler)
        End Sub

        ' The rows the grid shows: the view's rows, then rows added here since the filter was set.
        Friend Function VisibleRows() As List(Of System.Data.DataRow)
            Dim list = View.Cast(Of System.Data.DataRowView).Select(Function(v) v.Row).ToList()
            For Each r In Pinned
                If r.RowState <> System.Data.DataRowState.Deleted AndAlso r.RowState <> System.Data.DataRowState.Detached AndAlso Not list.Contains(r) Then list.Add(r)
            Next
            Return list
        End Function

        Public Property Filter As String
            Get
                Return FilterText
            End Get
            Set(value As String)
                FilterText = If(value, "")
                Applied = True
                Refresh()
            End Set
        End Property

        Public Property ApplyFilter As Boolean
            Get
                Return Applied
            End Get
            Set(value As Boolean)
                Applied = value
                Refresh()
            End Set
        End Property

        Private Sub Refresh()
            Pinned.Clear()
            View.RowFilter = If(Applied, FilterText, "")
            Dim rows = VisibleRows()
            If CurrentRow Is Nothing OrElse Not rows.Contains(CurrentRow) Then MoveTo(rows.FirstOrDefault())
        End Sub

        Private Sub MoveTo(r As System.Data.DataRow)
            If r Is CurrentRow Then Return
            CurrentRow = r
            If CurrentChangedHandler IsNot Nothing Then Host.Invoke(CurrentChangedHandler, New TableEventArgs(Me))
        End Sub

        ' A grid with rows always has a current one: the first, until the user moves it or it is removed.
        Friend Sub Follow()
            If CurrentRow Is Nothing OrElse CurrentRow.RowState = System.Data.DataRowState.Detached OrElse CurrentRow.RowState = System.Data.DataRowState.Deleted Then MoveTo(VisibleRows().FirstOrDefault())
        End Sub

        Public ReadOnly Property Current As Row
            Get
                Follow()
                If CurrentRow Is Nothing Then Return Nothing
                Return New Row(Me, CurrentRow)
            End Get
        End Property

        ' The current row's index among the visible rows (-1 for none); setting it moves the current row.
        Public Property Position As Integer
            Get
                Return VisibleRows().IndexOf(CurrentRow)
            End Get
            Set(value As Integer)
                Dim rows = VisibleRows()
                MoveTo(If(value >= 0 AndAlso value < rows.Count, rows(value), Nothing))
            End Set
        End Property

        Public Function AddNew() As Row
            Dim r = DataTable.AddNew().BaseRow
            MoveTo(r)
            Return New Row(Me, r)
        End Function

        Public ReadOnly Property CanUndo As Boolean
            Get
                Return DataTable.BaseTable.GetChanges() IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property CanRedo As Boolean
            Get
                Return Host.RedoStack.Any(Function(u) u.Table Is DataTable)
            End Get
        End Property

        Public Sub Focus()
            Host.CurrentTable = Me
        End Sub

        ''' <summary>
        ''' StopRedraw and ResumeRedraw do nothing in this stub, unlike the host program, where they
        ''' pause and then resume repainting the grid.
        ''' </summary>
        Public Sub StopRedraw()
        End Sub

        Public Sub ResumeRedraw()
        End Sub

        ''' <summary>
        ''' ShowCell ignores its arguments and does nothing in this stub, unlike the host program,
        ''' which scrolls the grid to bring the cell into view.
        ''' </summary>
        Public Sub ShowCell(row As Integer, Optional col As Integer = 0)
        End Sub

        ' Adds subtotal rows for SubtotalGroups over the visible rows.
        Public Sub Subtotal(Optional keepCurrent As Boolean = True)
            Subtotals.Clear()
            Subtotals.AddRange(SubtotalRow.Compute(VisibleRows(), SubtotalGroups))
        End Sub

        Public Sub ClearSubtotal()
            Subtotals.Clear()
        End Sub
    End Class

    Public Class RowCollection
        Implements IEnumerable(Of Row)
        Private ReadOnly Owner As Table
        Friend Sub New(t As Table)
            Owner = t
        End Sub
        ' With True, the subtotal rows are counted too.
        Public ReadOnly Property Count(Optional withSubtotals As Boolean = False) As Integer
            Get
                Return Owner.VisibleRows().Count + If(withSubtotals, Owner.Subtotals.Count, 0)
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As Row
            Get
                Return New Row(Owner, Owner.VisibleRows()(index))
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of Row) Implements IEnumerable(Of Row).GetEnumerator
            Return Owner.VisibleRows().Select(Function(r) New Row(Owner, r)).GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ' A row as a grid shows it.
    Public Class Row
        Public ReadOnly Table As Table
        Public ReadOnly Property DataRow As DataRow

        Friend Sub New(t As Table, r As System.Data.DataRow)
            Table = t
            DataRow = t.DataTable.Wrap(r)
        End Sub

        Default Public Property Item(col As String) As Object
            Get
                Return DataRow(col)
            End Get
            Set(value As Object)
                DataRow(col) = value
            End Set
        End Property

        Public Function IsNull(col As String) As Boolean
            Return DataRow.IsNull(col)
        End Function

        Public Property Locked As Boolean
            Get
                Return DataRow.Locked
            End Get
            Set(value As Boolean)
                DataRow.Locked = value
            End Set
        End Property

        Public Sub Save()
            DataRow.Save()
        End Sub

        Public Sub Delete()
            DataRow.Delete()
        End Sub

        Public Sub Reject()
            DataRow.Reject()
        End Sub

        ' A new row of the same grid holding this row's values (not its identity).
        Public Function Clone() As Row
            Dim copy = Table.AddNew()
            For Each c As System.Data.DataColumn In DataRow.BaseRow.Table.Columns
                If c.ColumnName <> "_Identify" AndAlso c.Expression = "" Then copy.DataRow.BaseRow(c) = DataRow.BaseRow(c)
            Next
            Return copy
        End Function
    End Class

End Namespace
