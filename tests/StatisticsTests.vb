Imports System.Linq
Imports Foxtable
Imports Xunit

' J28 grouped statistics and J29 cross statistics shown on 返回, J30 grid subtotals, and every
' document's print button writing its report under Reports.
Public Class StatisticsTests

    ' The built table is the main table, shown on 返回 with the source table's name and a hint.
    Private Shared Function Shown(result As String, source As String) As List(Of System.Data.DataRow)
        ' Shown checks that the statistics form opened on the result table, names the source table
        ' in Label1, shows a hint in TextBox1, and made the result the main table. It then returns
        ' the rows of the base table, so subtotal and total rows are included.
        Dim f = GlobalProperties.Forms("返回")
        Assert.True(f.Opened)
        Assert.Equal(result, f.OpenedTo)
        Assert.Equal(source, f.Controls("Label1").Text)
        Assert.StartsWith("提示", CStr(f.Controls("TextBox1").Value))
        Assert.Same(GlobalProperties.Tables(result), GlobalProperties.MainTable)
        Return GlobalProperties.DataTables(result).BaseTable.Rows.Cast(Of System.Data.DataRow).ToList()
    End Function

    ' J28 by product: sums per 货品名称, each product's share of the grand total, a 总计 row with Subtotal.
    <Theory>
    <InlineData("Click_5b4fe03d", "入库单明细", "入库单统计", "数量,总金额", True)>
    <InlineData("Click_6daff7e3", "出库单明细", "出库单统计", "数量,总金额", True)>
    <InlineData("Click_635a3cb0", "调拨明细", "调拨统计", "数量,总金额", False)>
    <InlineData("Click_68b23cf4", "报损明细", "报损统计", "数量,总金额", False)>
    <InlineData("Click_e8c830ef", "报溢明细", "报溢统计", "数量,总金额", False)>
    <InlineData("Click_e8b85976", "盘点明细", "盘点统计", "盈亏", True)>
    Public Sub ProductStatisticsSumEachProduct(handler As String, source As String, result As String, totals As String, subtotal As Boolean)
        OpenProject()
        Dim cols = totals.Split(","c)
        ' Each value in column j is the amount times 10^j, so 数量 gets 2, 6, 2 and 总金额 gets 20, 60,
        ' 20. 苹果 sums to 4 and 40, the grand total of 数量 is 10, and 苹果's share is 4/10 = 0.4.
        For Each x In {("苹果", 2), ("香蕉", 6), ("苹果", 2)}
            Dim pairs As New List(Of Object) From {"货品名称", x.Item1}
            For j = 0 To cols.Length - 1
                pairs.AddRange({cols(j), x.Item2 * 10 ^ j})
            Next
            AddRow(source, pairs.ToArray())
        Next
        Host.Raise(handler)
        Dim rows = Shown(result, source)
        Dim apple = rows.Single(Function(r) r("货品名称").Equals("苹果"))
        Assert.Equal(4.0, apple(cols(0)))
        ' For 盘点明细 there is only the 盈亏 column, so 10^0 = 1 and the expected sum is just 4.
        Assert.Equal(4 * 10 ^ (cols.Length - 1), apple(cols.Last()))
        Assert.Equal(0.4, CDbl(apple(cols(0) & "_总占比")), 6)
        ' Two product rows, plus a 总计 row when subtotals are on. That row comes third, with 数量
        ' 2+6+2 = 10.
        Assert.Equal(If(subtotal, 3, 2), rows.Count)
        If subtotal Then Assert.Equal({"总计", "10"}, {CStr(rows(2)(0)), CStr(rows(2)(cols(0)))})
    End Sub

    ' J28 by year and period: same-period growth against the year before, circle growth against the
    ' period before, share of the grand total.
    <Theory>
    <InlineData("Click_84105743", "销售收款", "收款日期", "收款金额", "收入统计", "月", "2", "5")>
    <InlineData("Click_f548ff9a", "销售收款", "收款日期", "收款金额", "收入统计", "周", "7", "21")>
    <InlineData("Click_66288b2f", "销售收款", "收款日期", "收款金额", "收入统计", "季", "1", "2")>
    <InlineData("Click_af584cf5", "采购付款", "付款日期", "付款金额", "支出统计", "月", "2", "5")>
    <InlineData("Click_a518b4c0", "采购付款", "付款日期", "付款金额", "支出统计", "周", "7", "21")>
    <InlineData("Click_4e81e2b9", "采购付款", "付款日期", "付款金额", "支出统计", "季", "1", "2")>
    Public Sub YearlyStatisticsGiveSharesAndGrowth(handler As String, source As String, dateCol As String, amount As String, result As String, period As String, p1 As String, p2 As String)
        OpenProject()
        ' The dates fall in periods 2 and 2 (month), 1 and 1 (quarter), or 7 and 7 (week) for the
        ' first two rows, and 5, 2 or 21 for the last. The week numbers are the expected values
        ' given with each case.
        AddRow(source, dateCol, New Date(2025, 2, 10), amount, 100)
        AddRow(source, dateCol, New Date(2026, 2, 11), amount, 150)
        AddRow(source, dateCol, New Date(2026, 5, 20), amount, 300)
        Host.Raise(handler)
        Dim rows = Shown(result, source)
        Assert.Equal({"2025|" & p1 & "|100", "2026|" & p1 & "|150", "2026|" & p2 & "|300"}, rows.Select(Function(r) r("年") & "|" & r(period) & "|" & r(amount)))
        ' Same-period growth compares 2026's period with 2025's: (150 − 100) / 100 = 0.5.
        Assert.Equal(0.5, rows(1)(amount & "_同比"))
        ' Circle growth compares the row with the period before it: (300 − 150) / 150 = 1.0. The
        ' share is 300 / (100 + 150 + 300).
        Assert.Equal(1.0, rows(2)(amount & "_环比"))
        Assert.Equal(300 / 550, CDbl(rows(2)(amount & "_总占比")), 6)
    End Sub

    ' J28 outbound sales by period and a second field: a subtotal per period, each row's share of
    ' its period, growth against the same field's period before.
    <Theory>
    <InlineData("Click_7da6d90a", "季", "客户名称", "2")>
    <InlineData("Click_68b26218", "季", "仓库ID", "2")>
    <InlineData("Click_99039d51", "月", "业务员", "4")>
    <InlineData("Click_1e50bd2c", "月", "出库单类型", "4")>
    <InlineData("Click_53cf465d", "月", "仓库ID", "4")>
    Public Sub OutboundStatisticsSubtotalEachPeriod(handler As String, period As String, col As String, p2 As String)
        OpenProject()
        ' The first two rows fall in period 1 (January) and the third falls in period 4 by month
        ' or 2 by quarter. The col value splits them into the groups A and B.
        AddRow("出库单信息", "日期", New Date(2026, 1, 5), col, "A", "实收总金额", 100)
        AddRow("出库单信息", "日期", New Date(2026, 1, 20), col, "B", "实收总金额", 300)
        AddRow("出库单信息", "日期", New Date(2026, 4, 10), col, "A", "实收总金额", 200)
        Host.Raise(handler)
        Dim rows = Shown("出库单统计", "出库单信息")
        ' Period 1 sums to 100 + 300 = 400 in its 小计 row, period p2 sums to 200, and the 总计 row
        ' holds 600. Subtotal rows leave the col value empty.
        Assert.Equal({"1|A|100", "1|B|300", "1 小计||400", p2 & "|A|200", p2 & " 小计||200", "总计||600"}, rows.Select(Function(r) r(period) & "|" & r(col) & "|" & r("实收总金额")))
        ' The group share divides by the row's own period subtotal: 100 / 400 = 0.25.
        Assert.Equal(0.25, rows(0)("实收总金额_组占比"))
        ' B has no earlier period to compare with, so its growth stays DBNull. A in period p2
        ' compares with A in period 1: (200 − 100) / 100 = 1.0.
        Assert.True(IsDBNull(rows(1)("实收总金额_环比")))
        Assert.Equal(1.0, rows(3)("实收总金额_环比"))
    End Sub

    ' J29: a row per period, a column per warehouse and type for each amount, row and column totals
    ' and shares.
    <Theory>
    <InlineData("Click_3b453cab", "月", "1")>
    <InlineData("Click_cf3f4628", "季", "1")>
    <InlineData("Click_401ce30b", "周", "2")>
    <InlineData("Click_e431e9b6", "周", "2")>
    Public Sub InboundCrossTableSplitsByWarehouseAndType(handler As String, period As String, p1 As String)
        OpenProject()
        ' The January 5 and 6 rows share one period (month 1, quarter 1, or week 2 as given), and
        ' the April row forms a second. With the 合计 row that gives three rows.
        AddRow("入库单信息", "日期", New Date(2026, 1, 5), "仓库ID", "WH01", "入库单类型", "采购", "实付总金额", 100, "欠款金额", 10)
        AddRow("入库单信息", "日期", New Date(2026, 1, 6), "仓库ID", "WH02", "入库单类型", "退货", "实付总金额", 50, "欠款金额", 0)
        AddRow("入库单信息", "日期", New Date(2026, 4, 15), "仓库ID", "WH01", "入库单类型", "采购", "实付总金额", 200, "欠款金额", 20)
        Host.Raise(handler)
        Dim rows = Shown("入库单统计", "入库单信息")
        Assert.Equal(3, rows.Count)
        Dim first = rows(0)
        ' Columns are named warehouse_type_amount. The first period has WH01 采购 100 and WH02 退货
        ' 50, and its row total is 150.
        Assert.Equal({p1, "100", "50", "150"}, {first(period), first("WH01_采购_实付总金额"), first("WH02_退货_实付总金额"), first("合计_实付总金额")}.Select(Function(v) CStr(v)))
        ' The horizontal share divides by the row total, 100/150. The vertical share divides by
        ' the column total over all periods, 100 + 200 = 300.
        Assert.Equal(100 / 150, CDbl(first("WH01_采购_实付总金额_横占比")), 6)
        Assert.Equal(100 / 300, CDbl(first("WH01_采购_实付总金额_纵占比")), 6)
        ' The 合计 row sums each column over the periods: WH01 采购 has 100 + 200 = 300 paid and 10 +
        ' 20 = 30 owed.
        Assert.Equal({"合计", "300", "30"}, {rows(2)(period), rows(2)("WH01_采购_实付总金额"), rows(2)("WH01_采购_欠款金额")}.Select(Function(v) CStr(v)))
    End Sub

    ' J30: subtotal rows per group (and per nested group) and a grand total, counted by Rows.Count(True).
    <Theory>
    <InlineData("Click_7a00e5af", "商品资料", "仓库ID,商品编号", "WH01,A1", "WH02,A2", "库存数量", "WH01 小计=11|WH02 小计=5|总计=16")>
    <InlineData("Click_8a4144c9", "商品资料", "仓库ID,商品编号", "WH01,A1", "WH02,A2", "库存数量", "A1 小计=11|A2 小计=5|总计=16")>
    <InlineData("Click_9b3e598b", "商品资料", "仓库ID,商品编号", "WH01,A1", "WH02,A2", "库存数量", "WH01 小计=11|WH02 小计=5|A1 小计=11|A2 小计=5|总计=16")>
    <InlineData("Click_8606563a", "入库单信息", "入库单类型,供应商ID", "采购,1", "退货,2", "欠款金额", "采购 小计=11|退货 小计=5|总计=16")>
    <InlineData("Click_666b5af4", "入库单信息", "入库单类型,供应商ID", "采购,1", "退货,2", "实付总金额", "1 小计=11|2 小计=5|总计=16")>
    Public Sub SubtotalsAddGroupAndGrandTotalRows(handler As String, table As String, keyCols As String, first As String, second As String, total As String, expected As String)
        OpenProject()
        ' The first key gets 10 and 1 and the second gets 5, so each first-key subtotal is 11,
        ' each second-key subtotal is 5, and the grand total is 16. The nested case lists both
        ' levels.
        For Each x In {(first, 10), (second, 5), (first, 1)}
            Dim pairs As New List(Of Object) From {total, x.Item2}
            For Each kv In keyCols.Split(","c).Zip(x.Item1.Split(","c), Function(c, v) {c, v})
                pairs.AddRange(kv)
            Next
            AddRow(table, pairs.ToArray())
        Next
        Host.Raise(handler)
        Dim t = GlobalProperties.Tables(table)
        ' Both sides are sorted, so only the set of captions and values counts, not the order the
        ' subtotals were made in.
        Assert.Equal(expected.Split("|"c).OrderBy(Function(x) x), t.Subtotals.Select(Function(s) s.Caption & "=" & s.Values(total)).OrderBy(Function(x) x))
        ' Rows.Count(True) includes subtotal rows: the three data rows plus one per expected
        ' subtotal, grand total included.
        Assert.Equal(3 + expected.Split("|"c).Length, t.Rows.Count(True))
    End Sub

    ' Opening 入库单统计 clears the subtotals left on 入库单信息.
    <Fact>
    Public Sub InboundStatisticsFormClearsSubtotals()
        OpenProject()
        AddRow("入库单信息", "入库单类型", "采购", "实付总金额", 10)
        Host.Raise("Click_8606563a")
        ' One data row, its 采购 subtotal and the grand total make 3 rows. After the form opens,
        ' only the data row remains.
        Assert.Equal(3, GlobalProperties.Tables("入库单信息").Rows.Count(True))
        GlobalProperties.Forms("入库单统计").Open()
        Assert.Equal(1, GlobalProperties.Tables("入库单信息").Rows.Count(True))
    End Sub

    ' Each print button builds its template and writes the report under Reports, which Excel opens.
    <Theory>
    <InlineData("Click_0d255b9d", "盘点单")>
    <InlineData("Click_1eb1c65e", "盘点单")>
    <InlineData("Click_1b8c5ee9", "拆分单")>
    <InlineData("Click_b92af5be", "拆分单")>
    <InlineData("Click_82ff1f34", "整合单")>
    <InlineData("Click_fabb7972", "整合单")>
    <InlineData("Click_8c5c342c", "报损单")>
    <InlineData("Click_57c32af9", "报损单")>
    <InlineData("Click_e5fdcfc0", "报溢单")>
    <InlineData("Click_7616814d", "报溢单")>
    <InlineData("Click_db507b53", "调拨单")>
    <InlineData("Click_51da2204", "调拨单")>
    <InlineData("Click_bff46e19", "入库单")>
    <InlineData("Click_cea6b807", "入库单")>
    <InlineData("Click_caa78008", "出库单")>
    <InlineData("Click_5b59dcef", "出库单")>
    Public Sub PrintWritesReportUnderReports(handler As String, report As String)
        Dim folder = OpenProject()
        Host.Raise(handler)
        ' The written report must match the template under Attachments byte for byte, since the
        ' empty table adds nothing to it.
        Dim written = IO.Path.Combine(folder, "Reports", report & ".xls")
        Assert.Equal(IO.File.ReadAllBytes(IO.Path.Combine(folder, "Attachments", report & ".xls")), IO.File.ReadAllBytes(written))
    End Sub

End Class
