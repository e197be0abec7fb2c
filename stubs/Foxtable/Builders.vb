' Stand-in for the host program's statistics (namespace Foxtable): grid subtotals (SubtotalGroup) and
' the grouped and cross tables that GroupTableBuilder and CrossTableBuilder build from a data table and
' add to Tables. Computed from the data; nothing is drawn.
Imports System.Collections.Generic
Imports System.Linq

Namespace Foxtable

    Public Enum AggregateEnum
        Sum
        Total = Sum
    End Enum

    Public Enum DateGroupEnum
        None
        Year
        Quarter
        Month
        Week
        Day
    End Enum

    Friend Module Grouping
        ' The key of a value for a date group: 2026, 3 (quarter), 11 (month), 48 (week), 2026-11-15 (day).
        Function Key(v As Object, dateGroup As DateGroupEnum) As String
            If v Is Nothing OrElse IsDBNull(v) Then Return ""
            If dateGroup = DateGroupEnum.None OrElse TypeOf v IsNot DateTime Then Return CStr(v)
            Dim d = CDate(v)
            Select Case dateGroup
                Case DateGroupEnum.Year : Return CStr(d.Year)
                Case DateGroupEnum.Quarter : Return CStr((d.Month + 2) \ 3)
                Case DateGroupEnum.Month : Return CStr(d.Month)
                Case DateGroupEnum.Week : Return CStr(Globalization.CultureInfo.InvariantCulture.Calendar.GetWeekOfYear(d, Globalization.CalendarWeekRule.FirstDay, DayOfWeek.Sunday))
                Case Else : Return d.ToString("yyyy-MM-dd")
            End Select
        End Function

        ' Orders keys as the grid shows them: numbers by value, other text as it is.
        Function SortKey(keys As IEnumerable(Of String)) As String
            Return String.Join(ControlChars.Tab, keys.Select(Function(k) If(Integer.TryParse(k, Nothing), k.PadLeft(12), k)))
        End Function

        Function Number(v As Object) As Double
            If v Is Nothing OrElse IsDBNull(v) Then Return 0
            Return CDbl(v)
        End Function

        ' Adds a built table to DataTables and Tables under its name.
        Sub Register(table As System.Data.DataTable)
            Dim data As New DataTable(table.TableName, table)
            Host.DataTableList(table.TableName) = data
            Host.TableList(table.TableName) = New Table(table.TableName, data)
        End Sub
    End Module

    Public Class SubtotalGroup
        ''' <summary>
        ''' Compute never reads Aggregate, so every subtotal in this stub is a sum, unlike the host
        ''' program, whose aggregates also include counts and averages.
        ''' </summary>
        Public Property Aggregate As AggregateEnum
        Public Property GroupOn As String
        Public Property TotalOn As String
        Public Property Caption As String
        Public Property DateGroup As DateGroupEnum
        Public Property Upto As Boolean
    End Class

    ' A subtotal row of a grid: its caption and the sum of each TotalOn column.
    Public Class SubtotalRow
        Public Property Caption As String
        Public Property Level As Integer
        Public ReadOnly Values As New Dictionary(Of String, Double)

        ' For each group, one row per distinct key of that group and the groups before it, in key
        ' order. With Upto, a row sums its own key and the keys before it under the same parent.
        Friend Shared Function Compute(rows As List(Of System.Data.DataRow), groups As List(Of SubtotalGroup)) As List(Of SubtotalRow)
            Dim result As New List(Of SubtotalRow)
            For depth As Integer = 0 To groups.Count - 1
                Dim g = groups(depth)
                ' "*" puts every row into one group: the grand total.
                Dim keysOf = Function(r As System.Data.DataRow) If(g.GroupOn = "*", {"*"}, groups.Take(depth + 1).Select(Function(x) If(x.GroupOn = "*", "*", Grouping.Key(r(x.GroupOn), x.DateGroup))).ToArray())
                Dim running As New Dictionary(Of String, Double)
                For Each grp In rows.GroupBy(Function(r) String.Join(ControlChars.Tab, keysOf(r))).OrderBy(Function(x) SortKey(keysOf(x.First())))
                    Dim own = If(g.GroupOn = "*", "", Grouping.Key(grp.First()(g.GroupOn), g.DateGroup))
                    Dim parent = String.Join(ControlChars.Tab, keysOf(grp.First()).Take(depth))
                    Dim s As New SubtotalRow With {.Caption = String.Format(If(g.Caption, "{0}"), own), .Level = depth}
                    For Each c In g.TotalOn.Split(","c).Select(Function(x) x.Trim())
                        s.Values(c) = grp.Sum(Function(r) Number(r(c)))
                        If g.Upto Then
                            Dim sum As Double = 0
                            running.TryGetValue(parent & ControlChars.Tab & c, sum)
                            s.Values(c) += sum
                            running(parent & ControlChars.Tab & c) = s.Values(c)
                        End If
                    Next
                    result.Add(s)
                Next
            Next
            Return result
        End Function
    End Class

    Public Class GroupDef
        Public Property Name As String
        Public Property DateGroup As DateGroupEnum
        Public Property Caption As String
    End Class

    Public Class GroupDefs
        Inherits List(Of GroupDef)
        Public Sub AddDef(name As String)
            Add(New GroupDef With {.Name = name, .Caption = name})
        End Sub
        Public Sub AddDef(name As String, caption As String)
            Add(New GroupDef With {.Name = name, .Caption = caption})
        End Sub
        Public Sub AddDef(name As String, dateGroup As DateGroupEnum, caption As String)
            Add(New GroupDef With {.Name = name, .DateGroup = dateGroup, .Caption = caption})
        End Sub
    End Class

    Public Class TotalDef
        Public Property Name As String
        Public Property Caption As String
        Public Property Flag As Boolean
    End Class

    Public Class TotalDefs
        Inherits List(Of TotalDef)
        Public Sub AddDef(name As String)
            AddDef(name, name, False)
        End Sub
        Public Sub AddDef(name As String, flag As Boolean)
            AddDef(name, name, flag)
        End Sub
        Public Sub AddDef(name As String, caption As String)
            AddDef(name, caption, False)
        End Sub
        Public Sub AddDef(name As String, caption As String, flag As Boolean)
            Add(New TotalDef With {.Name = name, .Caption = caption, .Flag = flag})
        End Sub
    End Class

    ' Builds a table of the sums of Totals for each distinct key of Groups, with subtotal rows,
    ' proportion columns (组占比 within the first group, 总占比 of the grand total) and growth
    ' columns (同比 against the same keys in the year before, given a Year group; 环比 against the
    ' period before with the same keys in the groups that are not date groups).
    Public Class GroupTableBuilder
        Private ReadOnly Name As String
        Private ReadOnly Source As DataTable
        Public ReadOnly Groups As New GroupDefs
        Public ReadOnly Totals As New TotalDefs
        Public Property Subtotal As Boolean
        Public Property GroupProportion As Boolean
        Public Property GrandProportion As Boolean
        Public Property SamePeriodGrowth As Boolean
        Public Property CircleGrowth As Boolean

        Public Sub New(name As String, source As DataTable)
            Me.Name = name
            Me.Source = source
        End Sub

        Public Function Build() As Table
            Dim t As New System.Data.DataTable(Name)
            For Each g In Groups
                t.Columns.Add(g.Caption, GetType(String))
            Next
            For Each s In Totals
                t.Columns.Add(s.Caption, GetType(Double))
            Next
            Dim rows = Source.BaseTable.Select()
            Dim keys = Function(r As System.Data.DataRow) Groups.Select(Function(g) Grouping.Key(r(g.Name), g.DateGroup)).ToArray()
            Dim grouped = rows.GroupBy(Function(r) String.Join(ControlChars.Tab, keys(r))).
                Select(Function(x) New With {.Keys = keys(x.First()), .Sums = Totals.Select(Function(s) x.Sum(Function(r) Number(r(s.Name)))).ToArray()}).
                OrderBy(Function(x) SortKey(x.Keys)).ToList()
            Dim grand = Totals.Select(Function(s, i) grouped.Sum(Function(x) x.Sums(i))).ToArray()
            Dim yearAt = Groups.FindIndex(Function(g) g.DateGroup = DateGroupEnum.Year)
            Dim series = Function(k As String()) String.Join(ControlChars.Tab, k.Where(Function(v, i) Groups(i).DateGroup = DateGroupEnum.None))
            For Each s In Totals
                If GroupProportion Then t.Columns.Add(s.Caption & "_组占比", GetType(Double))
                If GrandProportion Then t.Columns.Add(s.Caption & "_总占比", GetType(Double))
                If SamePeriodGrowth Then t.Columns.Add(s.Caption & "_同比", GetType(Double))
                If CircleGrowth Then t.Columns.Add(s.Caption & "_环比", GetType(Double))
            Next
            For n = 0 To grouped.Count - 1
                Dim x = grouped(n)
                Dim r = t.NewRow()
                For i = 0 To Groups.Count - 1
                    r(i) = x.Keys(i)
                Next
                For i = 0 To Totals.Count - 1
                    Dim c = Totals(i).Caption
                    r(c) = x.Sums(i)
                    Dim parent = grouped.Where(Function(y) y.Keys(0) = x.Keys(0)).Sum(Function(y) y.Sums(i))
                    If GroupProportion AndAlso parent <> 0 Then r(c & "_组占比") = x.Sums(i) / parent
                    If GrandProportion AndAlso grand(i) <> 0 Then r(c & "_总占比") = x.Sums(i) / grand(i)
                    Dim year As Integer
                    If SamePeriodGrowth AndAlso yearAt >= 0 AndAlso Integer.TryParse(x.Keys(yearAt), year) Then
                        Dim same = grouped.FirstOrDefault(Function(y) Enumerable.Range(0, Groups.Count).All(Function(k) y.Keys(k) = If(k = yearAt, CStr(year - 1), x.Keys(k))))
                        If same IsNot Nothing AndAlso same.Sums(i) <> 0 Then r(c & "_同比") = (x.Sums(i) - same.Sums(i)) / same.Sums(i)
                    End If
                    Dim before = grouped.Take(n).LastOrDefault(Function(y) series(y.Keys) = series(x.Keys))
                    If CircleGrowth AndAlso before IsNot Nothing AndAlso before.Sums(i) <> 0 Then r(c & "_环比") = (x.Sums(i) - before.Sums(i)) / before.Sums(i)
                Next
                t.Rows.Add(r)
                ' A subtotal row closes each first-level group, and a total row the table.
                Dim last = n = grouped.Count - 1 OrElse grouped(n + 1).Keys(0) <> x.Keys(0)
                If Subtotal AndAlso Groups.Count > 1 AndAlso last Then
                    Dim st = t.NewRow()
                    st(0) = x.Keys(0) & " 小计"
                    For i = 0 To Totals.Count - 1
                        st(Totals(i).Caption) = grouped.Where(Function(y) y.Keys(0) = x.Keys(0)).Sum(Function(y) y.Sums(i))
                    Next
                    t.Rows.Add(st)
                End If
            Next
            If Subtotal Then
                Dim total = t.NewRow()
                total(0) = "总计"
                For i = 0 To Totals.Count - 1
                    total(Totals(i).Caption) = grand(i)
                Next
                t.Rows.Add(total)
            End If
            Register(t)
            Return Host.TableList(Name)
        End Function
    End Class

    ' Builds a table with a row for each key of HGroups and a column for each key of VGroups and
    ' each total (named "v1_v2_total"), with row totals (合计), a total row, and proportion columns
    ' (横占比 of the row total, 纵占比 of the column total).
    Public Class CrossTableBuilder
        Private ReadOnly Name As String
        Private ReadOnly Source As DataTable
        Public ReadOnly HGroups As New GroupDefs
        Public ReadOnly VGroups As New GroupDefs
        Public ReadOnly Totals As New TotalDefs
        Public Property HorizontalTotal As Boolean
        Public Property VerticalTotal As Boolean
        Public Property HorizontalProportion As Boolean
        Public Property VerticalProportion As Boolean

        Public Sub New(name As String, source As DataTable)
            Me.Name = name
            Me.Source = source
        End Sub

        Public Function Build() As Table
            Dim t As New System.Data.DataTable(Name)
            For Each g In HGroups
                t.Columns.Add(g.Caption, GetType(String))
            Next
            Dim rows = Source.BaseTable.Select()
            Dim hKey = Function(r As System.Data.DataRow) String.Join(ControlChars.Tab, HGroups.Select(Function(g) Grouping.Key(r(g.Name), g.DateGroup)))
            Dim vKey = Function(r As System.Data.DataRow) String.Join("_", VGroups.Select(Function(g) Grouping.Key(r(g.Name), g.DateGroup)))
            Dim vKeys = rows.Select(vKey).Distinct().OrderBy(Function(k) SortKey(k.Split("_"c))).ToList()
            Dim valueCols As New List(Of String)
            For Each v In vKeys
                For Each s In Totals
                    valueCols.Add(v & "_" & s.Caption)
                Next
            Next
            If HorizontalTotal Then valueCols.AddRange(Totals.Select(Function(s) "合计_" & s.Caption))
            For Each c In valueCols
                t.Columns.Add(c, GetType(Double))
            Next
            For Each grp In rows.GroupBy(hKey).OrderBy(Function(x) SortKey(x.Key.Split(ControlChars.Tab)))
                Dim r = t.NewRow()
                Dim parts = grp.Key.Split(ControlChars.Tab)
                For i = 0 To HGroups.Count - 1
                    r(i) = parts(i)
                Next
                For Each v In vKeys
                    For Each s In Totals
                        r(v & "_" & s.Caption) = grp.Where(Function(x) vKey(x) = v).Sum(Function(x) Number(x(s.Name)))
                    Next
                Next
                If HorizontalTotal Then
                    For Each s In Totals
                        r("合计_" & s.Caption) = grp.Sum(Function(x) Number(x(s.Name)))
                    Next
                End If
                t.Rows.Add(r)
            Next
            Dim dataRows = t.Rows.Cast(Of System.Data.DataRow).ToList()
            If HorizontalProportion Then
                For Each v In vKeys
                    For Each s In Totals
                        Dim c = v & "_" & s.Caption
                        t.Columns.Add(c & "_横占比", GetType(Double))
                        For Each r In dataRows
                            Dim rowTotal = vKeys.Sum(Function(k) CDbl(r(k & "_" & s.Caption)))
                            If rowTotal <> 0 Then r(c & "_横占比") = CDbl(r(c)) / rowTotal
                        Next
                    Next
                Next
            End If
            If VerticalProportion Then
                For Each c In valueCols.ToList()
                    t.Columns.Add(c & "_纵占比", GetType(Double))
                    Dim colTotal = dataRows.Sum(Function(r) CDbl(r(c)))
                    For Each r In dataRows
                        If colTotal <> 0 Then r(c & "_纵占比") = CDbl(r(c)) / colTotal
                    Next
                Next
            End If
            If VerticalTotal Then
                Dim total = t.NewRow()
                If HGroups.Count > 0 Then total(0) = "合计"
                For Each c In valueCols
                    total(c) = dataRows.Sum(Function(r) CDbl(r(c)))
                Next
                t.Rows.Add(total)
            End If
            Register(t)
            Return Host.TableList(Name)
        End Function
    End Class

End Namespace
