Imports System.Linq
Imports Foxtable
Imports Foxtable.GlobalProperties
Imports Xunit

' J18-J22: splits, merges, damage and overflow reports, stocktakes. The document number is typed into
' the manage form's TextBox1, bound to the header's number column (its warehouse: ComboBox1).
Public Class StockDocumentTests

    Private Shared Sub Product(code As String, wh As String, stock As Integer, Optional type As String = "五金")
        ' Every product is named 名 plus its code and has the price 2.5. Later checks of 货品名称, 进价
        ' and 单价 come from here.
        AddRow("商品资料", "商品编号", code, "商品名称", "名" & code, "商品类型", type, "仓库ID", wh, "库存数量", stock, "最新进价", 2.5)
    End Sub

    ' Types the document number and warehouse on the manage form.
    Private Shared Sub Header(form As String, number As Integer)
        ' Header always types WH01, so every picker below lists only the WH01 products.
        Forms(form).Controls("TextBox1").Value = number
        Forms(form).Controls("ComboBox1").Value = "WH01"
    End Sub

    ' The user double-clicks the product in the picker grid.
    Private Shared Sub Pick(grid As String, code As String)
        Dim t = Tables(grid)
        ' The grid's position moves to the row with the code among the rows it shows. A code not
        ' shown gives −1.
        t.Position = t.Rows.ToList().FindIndex(Function(r) CStr(r("商品编号")) = code)
        Host.DoubleClick(grid)
    End Sub

    ' Reopens the manage form through the list's edit button: it shows the current document's lines,
    ' and approval waits for the next save.
    Private Shared Sub AssertEditShowsLines(form As String, editHandler As String, detail As String, count As Integer, save As String)
        ' The form is closed first, so the edit button has to open it again on the current
        ' document.
        Forms(form).Close()
        Host.Raise(editHandler)
        Assert.True(Forms(form).Opened)
        Assert.Equal(count, Tables(detail).Rows.Count)
        ' Button7 stays disabled after the reopen until the save that follows.
        Assert.False(Forms(form).Controls("Button7").Enabled)
        Assert.Equal({"已保存!!"}, Messages(Sub() Host.Raise(save)))
    End Sub

    <Fact>
    Public Sub OverflowPicksSavesApprovesAndAddsStock()
        Dim folder = OpenProject()
        ' WH01 holds only P1, so the picker shows one row. P1's WH02 stock of 10 must stay
        ' untouched.
        Product("P1", "WH01", 10) : Product("P1", "WH02", 10) : Product("P2", "WH02", 1)
        Host.Raise("Click_c6d3e8f8")
        Assert.NotNull(Tables("商品报溢").Current("报溢日期"))
        Header("报溢管理", 5)
        Host.Raise("Click_1c70311b")
        Assert.Equal(1, Tables("报溢商品_Table1").Rows.Count)
        Pick("报溢商品_Table1", "P1")
        Assert.False(Forms("报溢商品").Opened)
        Dim line = DataTables("报溢明细").Find("报溢单号 = 5")
        ' The picked line copies the name and the price, and starts at 数量 0.
        Assert.Equal({"名P1", "2.5", "0"}, {line("货品名称"), line("进价"), line("数量")}.Select(Function(v) CStr(v)))
        line("数量") = 3
        ' X9 has no 商品资料 row, so the line adds to the line count but to no stock shown.
        AddRow("报溢明细", "报溢单号", 5, "货品编号", "X9", "数量", 1)
        Assert.Equal({"已保存!!"}, Messages(Sub() Host.Raise("Click_d30adb7f")))
        AssertEditShowsLines("报溢管理", "Click_a9d123da", "报溢明细", 2, "Click_d30adb7f")
        ' Approved, its button is disabled: a second click moves no more stock.
        Host.Raise("Click_570a5993")
        ' The second approval click must not add 3 again, so WH01 ends at 10 + 3 = 13.
        Host.Raise("Click_570a5993")
        OpenProject("管理员", folder)
        Assert.Equal({13, 10}, {Stock("P1", "WH01"), Stock("P1", "WH02")})
        Assert.True(CBool(DataTables("商品报溢").Find("报溢单号 = 5")("是否审核")))
    End Sub

    <Fact>
    Public Sub DamagePicksSavesApprovesAndTakesStock()
        Dim folder = OpenProject()
        ' WH01 holds P1 and P2, so the picker shows two rows on each pick.
        Product("P1", "WH01", 10) : Product("P1", "WH02", 10) : Product("P2", "WH01", 5)
        Forms("商品报损").Open()
        Host.Raise("Click_ae27b397")
        Assert.NotNull(Tables("商品报损").Current("报损日期"))
        Header("报损管理", 6)
        For Each code In {"P1", "P2"}
            Host.Raise("Click_2ce4640a")
            Assert.Equal(2, Tables("报损商品_Table1").Rows.Count)
            Pick("报损商品_Table1", code)
            Assert.False(Forms("报损商品").Opened)
        Next
        Dim lines = DataTables("报损明细").Select("报损单号 = 6")
        Assert.Equal({"名P1:1", "名P2:1"}, lines.Select(Function(r) r("货品名称") & ":" & r("数量")))
        ' P1's line is set to 4 and P2's stays at 1. Approval takes WH01 to 10 − 4 = 6 and 5 − 1 =
        ' 4, and WH02 keeps 10.
        lines(0)("数量") = 4
        AddRow("报损明细", "报损单号", 6, "货品编号", "X9", "数量", 1)
        Assert.Equal({"已保存!!"}, Messages(Sub() Host.Raise("Click_df037dd6")))
        AssertEditShowsLines("报损管理", "Click_e378b902", "报损明细", 3, "Click_df037dd6")
        Host.Raise("Click_a333a96a")
        OpenProject("管理员", folder)
        Assert.Equal({6, 4, 10}, {Stock("P1", "WH01"), Stock("P2", "WH01"), Stock("P1", "WH02")})
        Assert.True(CBool(DataTables("商品报损").Find("报损单号 = 6")("是否审核")))
    End Sub

    <Fact>
    Public Sub SplitPicksProductAndLinesSavesApprovesAndMovesStock()
        Dim folder = OpenProject()
        ' A, B and C are all in WH01, so each picker shows three rows. A in WH02 checks that only
        ' the document's warehouse moves.
        Product("A", "WH01", 5) : Product("A", "WH02", 5) : Product("B", "WH01", 0) : Product("C", "WH01", 0)
        Forms("商品拆分").Open()
        Host.Raise("Click_0ff79fa7")
        Assert.NotNull(Tables("商品拆分").Current("拆分日期"))
        Header("拆分管理", 3)
        Host.Raise("Click_6b904605")
        Assert.Equal(3, Tables("被拆分商品_Table1").Rows.Count)
        Pick("被拆分商品_Table1", "A")
        Dim doc = Tables("商品拆分").Current
        Assert.Equal({"A", "名A", "2.5"}, {doc("商品编号"), doc("商品名称"), doc("单价")}.Select(Function(v) CStr(v)))
        Assert.False(Forms("被拆分商品").Opened)
        ' Splitting 2 of A leaves 5 − 2 = 3 in WH01. The lines add 12 of B and 1 of C to their
        ' zero stock.
        doc("数量") = 2
        For Each code In {"B", "C"}
            Host.Raise("Click_24aa2f4c")
            Assert.Equal(3, Tables("拆分商品_Table1").Rows.Count)
            Pick("拆分商品_Table1", code)
            Assert.False(Forms("拆分商品").Opened)
        Next
        Dim lines = DataTables("拆分明细").Select("拆分单号 = 3")
        Assert.Equal({"B:1", "C:1"}, lines.Select(Function(r) r("货品编号") & ":" & r("数量")))
        lines(0)("数量") = 12
        Assert.Equal({"已保存!!"}, Messages(Sub() Host.Raise("Click_80465707")))
        AssertEditShowsLines("拆分管理", "Click_b4052c35", "拆分明细", 2, "Click_80465707")
        Host.Raise("Click_723e4920")
        OpenProject("管理员", folder)
        Assert.Equal({3, 12, 1, 5}, {Stock("A", "WH01"), Stock("B", "WH01"), Stock("C", "WH01"), Stock("A", "WH02")})
        Assert.True(CBool(DataTables("商品拆分").Find("拆分单号 = 3")("是否审核")))
    End Sub

    <Fact>
    Public Sub MergePicksProductAndPartsSavesApprovesAndMovesStock()
        Dim folder = OpenProject()
        ' K is built from P1 and P2, all in WH01. With 数量 1, approval gives K 1, each part 5 − 1 =
        ' 4, and P1 in WH02 keeps 5.
        Product("K", "WH01", 0) : Product("P1", "WH01", 5) : Product("P2", "WH01", 5) : Product("P1", "WH02", 5)
        Host.Raise("Click_905fe24a")
        Assert.NotNull(Tables("商品整合").Current("整合日期"))
        Header("整合管理", 4)
        Host.Raise("Click_10ce46cc")
        Assert.Equal(3, Tables("被整合商品_Table1").Rows.Count)
        Pick("被整合商品_Table1", "K")
        Assert.Equal({"K", "名K"}, {Tables("商品整合").Current("商品编号"), Tables("商品整合").Current("商品名称")})
        Assert.False(Forms("被整合商品").Opened)
        Tables("商品整合").Current("数量") = 1
        For Each code In {"P1", "P2"}
            Host.Raise("Click_954d1174")
            Assert.Equal(3, Tables("整合商品_Table1").Rows.Count)
            Pick("整合商品_Table1", code)
        Next
        Assert.Equal({"1", "1"}, DataTables("整合明细").Select("整合单号 = 4").Select(Function(r) CStr(r("数量"))))
        Assert.Equal({"已保存!!"}, Messages(Sub() Host.Raise("Click_c093cbab")))
        AssertEditShowsLines("整合管理", "Click_a35f94e8", "整合明细", 2, "Click_c093cbab")
        Host.Raise("Click_5b3222a6")
        OpenProject("管理员", folder)
        Assert.Equal({1, 4, 4, 5}, {Stock("K", "WH01"), Stock("P1", "WH01"), Stock("P2", "WH01"), Stock("P1", "WH02")})
        Assert.True(CBool(DataTables("商品整合").Find("整合单号 = 4")("是否审核")))
    End Sub

    <Fact>
    Public Sub StocktakeFillsConfirmsAndPostsAdjustment()
        Dim folder = OpenProject()
        ' The WH01 products P1 and P2 become the stocktake's lines. P1 in WH02 must not be counted
        ' or adjusted.
        Product("P1", "WH01", 50) : Product("P2", "WH01", 20) : Product("P1", "WH02", 9)
        Host.Raise("Click_66c8f334")
        Assert.NotNull(Tables("库存盘点").Current("盘点日期"))
        Header("盘点管理", 8)
        ' Applied before it has lines, the stocktake changes nothing and can be applied later.
        Host.Raise("Click_db46f067")
        ' Filling lines copies each WH01 product's stock into both 数量 and 盘点数, which gives the
        ' 50:50 and 20:20 pairs sorted by 货品编号.
        Host.Raise("Click_df93a88e")
        Dim lines = DataTables("盘点明细").Select("盘点单号 = 8", "货品编号")
        Assert.Equal({"P1:50:50", "P2:20:20"}, lines.Select(Function(r) r("货品编号") & ":" & r("数量") & ":" & r("盘点数")))
        lines(0)("盘点数") = 47
        Assert.Equal({"已保存!!"}, Messages(Sub() Host.Raise("Click_1c1aa10f")))
        AssertEditShowsLines("盘点管理", "Click_6464697c", "盘点明细", 2, "Click_1c1aa10f")
        ' Confirming the stocktake comes before the adjustment, which then sets P1 to its counted
        ' 47.
        Host.Raise("Click_5dc5b45e")
        Host.Raise("Click_db46f067")
        OpenProject("管理员", folder)
        Assert.Equal({47, 20, 9}, {Stock("P1", "WH01"), Stock("P2", "WH01"), Stock("P1", "WH02")})
        ' 盈亏 is the count minus the stock: 47 − 50 = −3 for P1 and 20 − 20 = 0 for P2.
        Assert.Equal({-3, 0}, DataTables("盘点明细").Select("盘点单号 = 8", "货品编号").Select(Function(r) CInt(r("盈亏"))))
        Dim doc = DataTables("库存盘点").Find("盘点单号 = 8")
        Assert.True(CBool(doc("是否盘点")) AndAlso CBool(doc("是否调库")))
    End Sub

    ' A list opened from its navigation button shows the current document's lines, read-only; its
    ' line grid follows the current document (parts 010, 019-025) when it is selected, deleted or
    ' filtered away.
    <Theory>
    <InlineData("d147f3a3", "入库单信息", "入库单信息", "入库单号", "入库单明细", "采购单ID")>
    <InlineData("3e572024", "出库单信息", "出库单信息", "出库单号", "出库单明细", "出库单号")>
    <InlineData("3eb34a05", "调拨信息", "商品调拨", "调拨单号", "调拨明细", "调拨单号")>
    <InlineData("2ba7bbbd", "商品拆分", "商品拆分", "拆分单号", "拆分明细", "拆分单号")>
    <InlineData("c4d5d486", "商品整合", "商品整合", "整合单号", "整合明细", "整合单号")>
    <InlineData("9b1831a1", "商品报溢", "商品报溢", "报溢单号", "报溢明细", "报溢单号")>
    <InlineData("c6527a7c", "商品报损", "商品报损", "报损单号", "报损明细", "报损单号")>
    <InlineData("9bc789da", "库存盘点", "库存盘点", "盘点单号", "盘点明细", "盘点单号")>
    Public Sub ListLinesFollowTheCurrentDocument(nav As String, form As String, table As String, num As String, lines As String, lineNum As String)
        OpenProject()
        AddRow(table, num, 1) : AddRow(table, num, 2)
        ' Document 1 has one line and document 2 has two, so the grid's line count shows which
        ' document it follows.
        AddRow(lines, lineNum, 1) : AddRow(lines, lineNum, 2) : AddRow(lines, lineNum, 2)
        Host.Raise("Click_" & nav)
        Dim grid = Tables(form & "_Table2")
        Assert.False(grid.AllowEdit)
        Assert.Equal({1}, grid.Rows.Select(Function(r) CInt(r(lineNum))))
        Tables(table).Position = 1
        Assert.Equal({2, 2}, grid.Rows.Select(Function(r) CInt(r(lineNum))))
        ' Deleting document 2 makes document 1 current again, and its single line comes back.
        Tables(table).Current.Delete()
        Assert.Equal({1}, grid.Rows.Select(Function(r) CInt(r(lineNum))))
        ' A filter of False hides every document, so no document is current and the grid empties.
        Tables(table).Filter = "False"
        Assert.Equal(0, grid.Rows.Count)
    End Sub

    <Theory>
    <InlineData("Click_e62fd16c", "报溢管理", "商品报溢", "报溢", "报溢明细")>
    <InlineData("Click_ec272807", "报损管理", "商品报损", "报损", "报损明细")>
    <InlineData("Click_9f54e239", "整合管理", "商品整合", "整合", "整合明细")>
    <InlineData("Click_0370f1c6", "拆分管理", "商品拆分", "拆分", "拆分明细")>
    <InlineData("Click_84d8c2e6", "盘点管理", "库存盘点", "盘点", "盘点明细")>
    Public Sub NewDocumentIsDatedShowsNoOtherLinesAndSetsButtons(handler As String, form As String, table As String, kind As String, detail As String)
        OpenProject()
        AddRow(table, kind & "单号", 1)
        ' Document 1's line must not show on the new document.
        AddRow(detail, kind & "单号", 1)
        ' Button4 is disabled beforehand, so its expected True state can only come from the
        ' handler.
        Forms(form).Controls("Button4").Enabled = False
        Host.Raise(handler, form)
        Assert.Equal(2, Tables(table).Rows.Count)
        Assert.Equal(DataRowState.Added, Tables(table).Current.DataRow.RowState)
        ' The new row is the unsaved, Added row, dated within a minute of now.
        Assert.True(Now.Subtract(CDate(Tables(table).Current(kind & "日期"))).TotalMinutes < 1)
        Assert.Equal(0, Tables(detail).Rows.Count)
        Assert.Equal({True, True, False, False}, {"Button4", "Button5", "Button8", "Button7"}.Select(Function(b) Forms(form).Controls(b).Enabled))
    End Sub

    ' Opened from the host's form menu on an empty table (as the start opens a named form), a
    ' document form shows no lines.
    <Theory>
    <InlineData("入库单管理", "入库单明细")>
    <InlineData("出库单管理", "出库单明细")>
    <InlineData("调拨明细", "调拨明细")>
    <InlineData("拆分管理", "拆分明细")>
    <InlineData("整合管理", "整合明细")>
    <InlineData("报损管理", "报损明细")>
    <InlineData("报溢管理", "报溢明细")>
    <InlineData("盘点管理", "盘点明细")>
    Public Sub DocumentFormOpenedWithNoDocumentShowsNoLines(form As String, lines As String)
        OpenProject()
        ' AddRow with no values gives a line tied to no document. It must still not show when no
        ' document is current.
        AddRow(lines)
        Forms(form).Open()
        Assert.True(Forms(form).Opened)
        Assert.Equal(0, Tables(lines).Rows.Count)
    End Sub

    <Theory>
    <InlineData("Click_d30adb7f", "报溢管理", "商品报溢", "报溢商品不能为空!!")>
    <InlineData("Click_df037dd6", "报损管理", "商品报损", "报损商品不能为空!!")>
    <InlineData("Click_80465707", "拆分管理", "商品拆分", "拆分商品不能为空!!")>
    <InlineData("Click_c093cbab", "整合管理", "商品整合", "整合商品不能为空!!")>
    <InlineData("Click_1c1aa10f", "盘点管理", "库存盘点", "盘点商品不能为空!!")>
    Public Sub SaveRefusesDocumentWithoutLines(handler As String, form As String, table As String, message As String)
        OpenProject()
        Tables(table).AddNew()
        ' The number is typed but the document has no lines, so the save is refused and the row
        ' stays Added, which means unsaved.
        Forms(form).Controls("TextBox1").Value = 9
        Assert.Equal({message}, Messages(Sub() Host.Raise(handler)))
        Assert.Equal(DataRowState.Added, Tables(table).Current.DataRow.RowState)
    End Sub

    <Theory>
    <InlineData("Click_570a5993", "你无审核权限!")>
    <InlineData("Click_a333a96a", "你无审核权限!")>
    <InlineData("Click_723e4920", "你无审核权限!")>
    <InlineData("Click_5b3222a6", "你无审核权限!")>
    <InlineData("Click_db46f067", "你无调库权限!")>
    Public Sub ApprovalNeedsRole(handler As String, message As String)
        ' 仓管员 is refused both approval and stock adjustment, each with its own message.
        OpenProject("仓管员")
        Assert.Equal({message}, Messages(Sub() Host.Raise(handler)))
    End Sub

    <Theory>
    <InlineData("Click_5dc5b45e", "是否盘点", "应经盘点过,请勿重复操作!!")>
    <InlineData("Click_db46f067", "是否调库", "应经调整入库,请勿重复操作!!!")>
    Public Sub StocktakeRefusesRepeatedConfirmation(handler As String, flag As String, message As String)
        OpenProject()
        Product("P1", "WH01", 50)
        ' The flag is already set, so the second confirmation is refused. The counted 40 must
        ' leave the stock at 50 and 盈亏 null.
        AddRow("库存盘点", "盘点单号", 1, "仓库ID", "WH01", flag, True)
        AddRow("盘点明细", "盘点单号", 1, "货品编号", "P1", "数量", 50, "盘点数", 40)
        Tables("库存盘点").Position = 0
        Assert.Equal({message}, Messages(Sub() Host.Raise(handler)))
        Assert.Equal(50, Stock("P1", "WH01"))
        Assert.True(DataTables("盘点明细").DataRows(0).IsNull("盈亏"))
    End Sub

    <Theory>
    <InlineData("Click_26604627", "商品报溢", "是否审核")>
    <InlineData("Click_ea0cc227", "商品报损", "是否审核")>
    <InlineData("Click_7605a82f", "商品拆分", "是否审核")>
    <InlineData("Click_40632c77", "商品整合", "是否审核")>
    <InlineData("Click_f46c2a1c", "库存盘点", "是否调库")>
    <InlineData("Click_51f10aa8", "入库单信息", "是否审核")>
    <InlineData("Click_6e6165ff", "出库单信息", "是否审核")>
    <InlineData("Click_8c00ab4b", "商品调拨", "是否审核")>
    <InlineData("Click_77e35224", "商品拆分", "是否审核")>
    <InlineData("Click_2d3b72fb", "商品整合", "是否审核")>
    <InlineData("Click_aa35e754", "商品报损", "是否审核")>
    <InlineData("Click_bb0d6cc0", "商品报溢", "是否审核")>
    <InlineData("Click_fbbaddc4", "库存盘点", "是否调库")>
    Public Sub DeleteOnlyUnapprovedDocument(handler As String, table As String, flag As String)
        OpenProject()
        ' The first row is flagged and cannot be deleted, so both rows stay. Deleting the second
        ' leaves only the flagged row.
        AddRow(table, flag, True) : AddRow(table, flag, False)
        Tables(table).Position = 0
        Host.Raise(handler)
        Assert.Equal(2, Tables(table).Rows.Count)
        Tables(table).Position = 1
        Host.Raise(handler)
        Assert.True(CBool(Tables(table).Rows.Single()(flag)))
    End Sub

    <Theory>
    <InlineData("Click_2c118dd7", "商品报溢", "报溢仓库", "仓库ID", "WH02")>
    <InlineData("Click_5303ae47", "商品报损", "报损单号", "报损单号", "7")>
    <InlineData("Click_5d861951", "商品拆分", "商品名称", "商品名称", "螺丝")>
    <InlineData("Click_282f3dbf", "商品整合", "商品编号", "商品编号", "K1")>
    <InlineData("Click_8bfa1829", "库存盘点", "经手人", "经手人", "张三")>
    Public Sub SearchByChosenField(handler As String, table As String, field As String, column As String, value As String)
        OpenProject()
        ' The second value starts with the first, so a prefix match would keep both rows. Only an
        ' exact match on the chosen field leaves one.
        AddRow(table, column, value) : AddRow(table, column, value & "0")
        Forms(table).Controls("ComboBox1").Value = field
        Forms(table).Controls("TextBox1").Value = value
        Host.Raise(handler)
        Assert.Equal({value}, Tables(table).Rows.Select(Function(r) CStr(r(column))))
        ' Clearing the search text lifts the filter and shows both rows again.
        Forms(table).Controls("TextBox1").Value = Nothing
        Host.Raise(handler)
        Assert.Equal(2, Tables(table).Rows.Count)
    End Sub

    <Theory>
    <InlineData("CheckedChanged_eb0a32cd", "商品报溢", "是否审核")>
    <InlineData("CheckedChanged_383c6d38", "商品报损", "是否审核")>
    <InlineData("CheckedChanged_bb13eeca", "商品拆分", "是否审核")>
    <InlineData("CheckedChanged_5dd52fc2", "商品整合", "是否审核")>
    <InlineData("CheckedChanged_96ec00fb", "库存盘点", "是否盘点")>
    <InlineData("CheckedChanged_ab5b8faa", "库存盘点", "是否盘点")>
    Public Sub StatusCheckBoxFilters(handler As String, table As String, flag As String)
        OpenProject()
        AddRow(table, flag, True) : AddRow(table, flag, False)
        For Each state In {True, False}
            ' Each state of CheckBox1 keeps only the rows whose flag equals it.
            Forms(table).Controls("CheckBox1").Checked = state
            Host.Raise(handler)
            Assert.Equal({state}, Tables(table).Rows.Select(Function(r) CBool(r(flag))))
        Next
    End Sub

    <Theory>
    <InlineData("NodeMouseDoubleClick_3780be2d", "报溢商品", "报溢管理")>
    <InlineData("NodeMouseDoubleClick_65fbde8d", "报损商品", "报损管理")>
    <InlineData("NodeMouseDoubleClick_dfea800e", "拆分商品", "拆分管理")>
    <InlineData("NodeMouseDoubleClick_e456155e", "被拆分商品", "拆分管理")>
    <InlineData("NodeMouseDoubleClick_24395e27", "整合商品", "整合管理")>
    <InlineData("NodeMouseDoubleClick_25926840", "被整合商品", "整合管理")>
    Public Sub PickerFiltersByWarehouseAndCategoryNode(handler As String, picker As String, form As String)
        OpenProject()
        ' P1 and P2 are in WH01 and P3 is in WH02, so the picker starts with the two WH01 rows.
        ' Only P2 has the type 电子.
        Product("P1", "WH01", 1) : Product("P2", "WH01", 1, "电子") : Product("P3", "WH02", 1)
        ' A new document is added first, so Header writes its number and warehouse into that row.
        Tables(Forms(form).TableName).AddNew()
        Header(form, 1)
        Forms(picker).Open()
        Dim grid = Tables(picker & "_Table1")
        Assert.Equal(2, grid.Rows.Count)
        Dim root = CType(Forms(picker).Controls("TreeView1"), WinForm.TreeView).Nodes.Add("全部")
        ' The child node 电子 narrows the grid to P2. Double-clicking the root 全部 lifts the type
        ' filter, but the warehouse filter still keeps two rows.
        Host.Raise(handler, node:=root.Nodes.Add("电子"))
        Assert.Equal({"P2"}, grid.Rows.Select(Function(r) CStr(r("商品编号"))))
        Host.Raise(handler, node:=root)
        Assert.Equal(2, grid.Rows.Count)
    End Sub

    <Theory>
    <InlineData("Click_1c70311b", "商品报溢", "", "报溢仓库不能为空!")>
    <InlineData("Click_2ce4640a", "商品报损", "", "报损仓库不能为空!")>
    <InlineData("Click_24aa2f4c", "商品拆分", "", "拆分仓库不能为空!")>
    <InlineData("Click_24aa2f4c", "商品拆分", "WH01", "商品编号不能为空!")>
    <InlineData("Click_954d1174", "商品整合", "", "整合仓库不能为空!")>
    <InlineData("Click_954d1174", "商品整合", "WH01", "商品编号不能为空!")>
    <InlineData("Click_df93a88e", "库存盘点", "", "盘点仓库不能为空!!")>
    Public Sub PickingNeedsWarehouseAndProduct(handler As String, table As String, wh As String, message As String)
        OpenProject()
        Dim doc = Tables(table).AddNew()
        ' With no warehouse the handler refuses on the warehouse. The split and merge cases pass
        ' WH01 and are then refused on the empty 商品编号.
        If wh <> "" Then doc("仓库ID") = wh
        Assert.Equal({message}, Messages(Sub() Host.Raise(handler)))
        ' After a refusal, no picker form, named with the ending 商品, may stay open.
        Assert.False(Forms.Any(Function(f) f.Opened AndAlso f.Name.EndsWith("商品")))
    End Sub

End Class
