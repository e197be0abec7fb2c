Imports System.Linq
Imports Foxtable
Imports Xunit

' J15-J17: inbound orders (入库单), outbound orders (出库单) and transfers (商品调拨), from a new
' document through its lines, save, approval and confirmation to the stock it moves in 商品资料.
Public Class DocumentTests

    ''' <summary>
    ''' Every product gets the name code &amp; "名", colour 红, size L, unit 个 and last purchase price
    ''' 2.5, so a picked line in the tests below reads "P1|P1名|红|L|个|2.5|…".
    ''' </summary>
    Private Shared Sub Product(code As String, type As String, warehouse As String, stock As Integer)
        AddRow("商品资料", "商品编号", code, "商品名称", code & "名", "商品类型", type, "颜色", "红", "规格", "L", "单位", "个", "最新进价", 2.5, "仓库ID", warehouse, "库存数量", stock)
    End Sub

    ' Makes the grid's current row the one whose column holds the value.
    Private Shared Sub Pick(table As String, col As String, value As Object)
        ' Values are compared as strings, so Pick(table, num, 1) finds the row whose number reads
        ' "1". When nothing matches, FindIndex gives -1 and that becomes the position.
        Tables(table).Position = Tables(table).Rows.ToList().FindIndex(Function(r) CStr(r(col)) = CStr(value))
    End Sub

    ''' <summary>
    ''' Joins the column over the rows Tables(table) holds, in order, with commas. A check like
    ''' "1,4" therefore tests both which rows are there and their order, and the search and filter
    ''' tests read it after each handler.
    ''' </summary>
    Private Shared Function Shown(table As String, col As String) As String
        Return String.Join(",", Tables(table).Rows.Select(Function(r) CStr(r(col))))
    End Function

    ''' <summary>
    ''' Splits cols on commas and joins the row's values with "|" in the same order, so an
    ''' expectation lists its values column by column. CStr writes 2.5 as "2.5" and a Boolean as
    ''' "True".
    ''' </summary>
    Private Shared Function Values(r As Foxtable.DataRow, cols As String) As String
        Return String.Join("|", cols.Split(","c).Select(Function(c) CStr(r(c))))
    End Function

    ' The ribbon's save button (part 011).
    Private Shared Sub SaveAll()
        ' Calls the handler directly by name with fresh, empty event arguments.
        Host.Invoke("011_My.Click_b4d24434", New RibbonButtonEventArgs())
    End Sub

    <Fact>
    Public Sub InboundOrder_NewPickSaveApproveConfirm_AddsStock()
        ' Rows are added between the first opening and the reopening as 管理员 under the same folder.
        ' The handlers then work on data that was already there when the project opened.
        Dim folder = OpenProject()
        Product("P1", "饮料", "WH01", 10)
        ' P2's large price drives the totals. Picking P2 and then P1 gives 1234557.89 + 2.5 =
        ' 1234560.39. Raising P1's quantity to 4 gives 1234557.89 + 10 = 1234567.89, which must
        ' show in full in TextBox7.
        AddRow("商品资料", "商品编号", "P2", "仓库ID", "WH01", "最新进价", 1234557.89)
        AddRow("供应商信息", "供应商ID", 3, "供应商名称", "甲供")
        OpenProject("管理员", folder)
        ' A new inbound order is dated today, numbered 1 as the first order, and cannot yet use
        ' Button7.
        Host.Raise("Click_b3f7ae46")
        Dim f = Forms("入库单管理"), head = Tables("入库单信息").Current
        Assert.Equal(Today, CDate(head("日期")).Date)
        Assert.False(f.Controls("Button7").Enabled)
        Assert.Equal(1, f.Controls("TextBox1").Value)
        head("仓库ID") = "WH01"
        ' The supplier picker opens, and a double-click on its grid copies the name and ID into
        ' the order and closes it.
        Host.Raise("Click_830d00df")
        Host.DoubleClick("供应商选择_Table1")
        Assert.Equal("甲供|3", Values(head.DataRow, "供应商,供应商ID"))
        Assert.False(Forms("供应商选择").Opened)
        ' P2 is picked before P1, so P1's line is the last one.
        For Each code In {"P2", "P1"}
            Host.Raise("Click_5b1fefc7")
            Pick("出入库商品_Table1", "商品编号", code)
            Host.DoubleClick("出入库商品_Table1")
        Next
        Assert.False(Forms("出入库商品").Opened)
        Dim line = DataTables("入库单明细").DataRows.Last()
        ' 采购单ID 1 ties the line to order number 1, and 总金额 starts at 2.5 × 1.
        Assert.Equal("P1|P1名|红|L|个|2.5|1|1|2.5", Values(line, "货品编号,货品名称,颜色,规格,单位,单价,数量,采购单ID,总金额"))
        Assert.Equal(1234560.39, head("实付总金额"))
        ' Changing the quantity recomputes the line total as 4 × 2.5 = 10 and the order total
        ' shown in TextBox7.
        line("数量") = 4
        Assert.Equal(10.0, line("总金额"))
        Assert.Equal("1234567.89", f.Controls("TextBox7").Text)
        Assert.Equal({"已保存!!"}, Messages(Sub() Host.Raise("Click_5508aed7")))
        ' Approve first, then confirm twice. Stock moves from 10 to 14, not 18, so the second
        ' confirmation adds nothing.
        Host.Raise("Click_657fff2d")
        Host.Raise("Click_14e9fcc3")
        Host.Raise("Click_14e9fcc3")
        Assert.Equal(14, Stock("P1", "WH01"))
        SaveAll()
        ' After saving and reopening, the order keeps its number, total, flags and supplier. 欠款金额
        ' equals the full paid total, and both lines keep their quantities.
        OpenProject("管理员", folder)
        Assert.Equal("1|1234567.89|1234567.89|True|True|甲供", Values(DataTables("入库单信息").DataRows.Single(), "入库单号,实付总金额,欠款金额,是否审核,是否入库,供应商"))
        Assert.Equal("1,4", Shown("入库单明细", "数量"))
        Assert.Equal(14, Stock("P1", "WH01"))
    End Sub

    <Fact>
    Public Sub OutboundOrder_NewPickSaveApproveConfirm_TakesStock()
        Dim folder = OpenProject()
        Product("P1", "饮料", "WH01", 10)
        AddRow("客户基本资料", "客户ID", 8, "客户名称", "乙客")
        OpenProject("管理员", folder)
        ' The outbound flow mirrors the inbound one, with a customer in place of the supplier and
        ' 调出仓库 as its warehouse.
        Host.Raise("Click_0d49bc26")
        Dim f = Forms("出库单管理"), head = Tables("出库单信息").Current
        Assert.Equal(Today, CDate(head("日期")).Date)
        Assert.False(f.Controls("Button7").Enabled)
        Assert.Equal(1, f.Controls("TextBox1").Value)
        head("调出仓库") = "WH01"
        Host.Raise("Click_e55c0c69")
        Host.DoubleClick("客户选择_Table1")
        Assert.Equal("乙客|8", Values(head.DataRow, "客户名称,客户ID"))
        Assert.False(Forms("客户选择").Opened)
        Host.Raise("Click_27cc1073")
        Host.DoubleClick("出库商品_Table1")
        Assert.False(Forms("出库商品").Opened)
        ' Only one product is offered, so the double-click adds exactly one line, tied to 出库单号 1.
        Dim line = DataTables("出库单明细").DataRows.Single()
        Assert.Equal("P1|P1名|红|L|个|2.5|1|1|2.5", Values(line, "货品编号,货品名称,颜色,规格,单位,单价,数量,出库单号,总金额"))
        ' 3 × 2.5 = 7.5 becomes both the line total and the order total in TextBox7.
        line("数量") = 3
        Assert.Equal(7.5, line("总金额"))
        Assert.Equal("7.5", f.Controls("TextBox7").Text)
        Assert.Equal({"已保存!!"}, Messages(Sub() Host.Raise("Click_c57621f6")))
        ' Approving and confirming twice takes 3 once: 10 − 3 = 7.
        Host.Raise("Click_49e20616")
        Host.Raise("Click_456806bc")
        Host.Raise("Click_456806bc")
        Assert.Equal(7, Stock("P1", "WH01"))
        SaveAll()
        OpenProject("管理员", folder)
        ' The saved order keeps its total, its approved and shipped flags and its customer. 欠款金额
        ' equals 实收总金额.
        Assert.Equal("1|7.5|7.5|True|True|乙客", Values(DataTables("出库单信息").DataRows.Single(), "出库单号,实收总金额,欠款金额,是否审核,是否出库,客户名称"))
        Assert.Equal("3|7.5", Values(DataTables("出库单明细").DataRows.Single(), "数量,总金额"))
        Assert.Equal(7, Stock("P1", "WH01"))
    End Sub

    <Fact>
    Public Sub Transfer_ApprovalMovesStockAndCreatesTheMissingRow()
        Dim folder = OpenProject()
        Product("P1", "饮料", "WH01", 10)
        Product("P2", "饮料", "WH01", 10)
        Product("P2", "饮料", "WH02", 1)
        OpenProject("管理员", folder)
        Host.Raise("Click_e32ce11b")
        Dim f = Forms("调拨明细"), head = Tables("商品调拨").Current
        Assert.Equal(Today, CDate(head("调拨日期")).Date)
        Assert.False(f.Controls("Button7").Enabled)
        ' ComboBox1 picks the source warehouse and the head's 调入仓库 the target.
        f.Controls("ComboBox1").Value = "WH01"
        head("调入仓库") = "WH02"
        For Each code In {"P1", "P2"}
            ' The picker opens without a message and lists only WH01's two rows; P2's WH02 row is
            ' left out.
            Assert.Empty(Messages(Sub() Host.Raise("Click_711e0253")))
            Assert.Equal("WH01,WH01", Shown("调拨商品_Table1", "仓库ID"))
            Pick("调拨商品_Table1", "商品编号", code)
            Host.DoubleClick("调拨商品_Table1")
            Assert.False(Forms("调拨商品").Opened)
        Next
        Dim lines = DataTables("调拨明细").DataRows
        ' A transfer line takes its price into 进价 and its document number into 调拨单号.
        Assert.Equal("P1|P1名|红|L|个|2.5|1|1|2.5", Values(lines(0), "货品编号,货品名称,颜色,规格,单位,进价,数量,调拨单号,总金额"))
        lines(0)("数量") = 4
        lines(1)("数量") = 2
        ' A line whose product neither warehouse holds is skipped.
        AddRow("调拨明细", "调拨单号", 1, "货品编号", "X9", "数量", 1)
        ' 4 × 2.5 + 2 × 2.5 = 10 + 5 = 15 is the transfer total in TextBox4.
        Assert.Equal(10.0, lines(0)("总金额"))
        Assert.Equal(15.0, f.Controls("TextBox4").Value)
        Assert.Equal({"已保存!!"}, Messages(Sub() Host.Raise("Click_d0d3b15e")))
        ' After the first approval Button7 is off. The second raise must not move stock again, as
        ' the stock checks after reopening show.
        Host.Raise("Click_57a77b2b")
        Assert.False(f.Controls("Button7").Enabled)
        Host.Raise("Click_57a77b2b")
        OpenProject("管理员", folder)
        Assert.Equal("1|15|True", Values(DataTables("商品调拨").DataRows.Single(), "调拨单号,总金额,是否审核"))
        ' P1 goes 10 − 4 = 6 in WH01 and 0 + 4 = 4 in a new WH02 row. P2 goes 10 − 2 = 8 and 1 + 2
        ' = 3.
        Assert.Equal({6, 4, 8, 3, -1}, {Stock("P1", "WH01"), Stock("P1", "WH02"), Stock("P2", "WH01"), Stock("P2", "WH02"), Stock("X9", "WH02")})
        ' The WH02 row created for P1 copies name, type and price from the source row.
        Dim created = DataTables("商品资料").Find("商品编号 = 'P1' And 仓库ID = 'WH02'")
        Assert.Equal("P1名|饮料|2.5", Values(created, "商品名称,商品类型,最新进价"))
    End Sub

    ' 仓管员 has no roles: confirming or approving is refused with its message and changes nothing.
    <Theory>
    <InlineData("Click_14e9fcc3", "你无确认入库权限!", "入库单信息", "是否入库", "仓库ID")>
    <InlineData("Click_456806bc", "你无确认出库权限!", "出库单信息", "是否出库", "仓库ID")>
    <InlineData("Click_57a77b2b", "你无审核权限!", "商品调拨", "是否审核", "调出仓库")>
    Public Sub ConfirmWithoutTheRoleIsRefused(handler As String, message As String, table As String, flag As String, warehouse As String)
        ' The document row needs its warehouse set so the handler reaches the role check for the
        ' current row.
        Dim folder = OpenProject("仓管员")
        AddRow(table, warehouse, "WH01")
        OpenProject("仓管员", folder)
        ' Exactly one message is expected, and the current document's flag stays False.
        Assert.Equal({message}, Messages(Sub() Host.Raise(handler)))
        Assert.False(CBool(Tables(table).Current(flag)))
    End Sub

    ' Confirmation changes only the order's warehouse, skips a line whose product is missing there,
    ' and is not offered again once done (the form's Button3 stays off, also when opened anew).
    <Theory>
    <InlineData("采购付款", "Click_14e9fcc3", "入库单信息", "入库单号", "仓库ID", "入库单明细", "采购单ID", 13)>
    <InlineData("销售收款", "Click_456806bc", "出库单信息", "出库单号", "调出仓库", "出库单明细", "出库单号", 7)>
    Public Sub ConfirmSkipsMissingProductsAndIsOfferedOnce(form As String, handler As String, head As String, num As String, warehouse As String, lines As String, lineNum As String, expected As Integer)
        Dim folder = OpenProject()
        Product("P1", "饮料", "WH01", 10)
        Product("P1", "饮料", "WH02", 10)
        ' Document 5 sits in WH01 and has a P1 line of 3 and a P9 line. P9 exists in no warehouse.
        ' The P1 line of 1 belongs to document 6 and must not count.
        AddRow(head, num, 5, warehouse, "WH01")
        AddRow(lines, lineNum, 5, "货品编号", "P1", "数量", 3)
        AddRow(lines, lineNum, 5, "货品编号", "P9", "数量", 2)
        AddRow(lines, lineNum, 6, "货品编号", "P1", "数量", 1)
        OpenProject("管理员", folder)
        Forms(form).Open()
        Assert.True(CBool(Tables(head).Current("是否审核")))
        Assert.True(Forms(form).Controls("Button3").Enabled)
        ' Inbound gives 10 + 3 = 13 and outbound 10 − 3 = 7. WH02 stays at 10, and no row is
        ' created for P9, so 商品资料 keeps two rows.
        Host.Raise(handler)
        Assert.Equal({expected, 10}, {Stock("P1", "WH01"), Stock("P1", "WH02")})
        Assert.Equal(2, DataTables("商品资料").DataRows.Count)
        Forms(form).Close()
        ' Button3 is forced on while the form is closed. Reopening must turn it off again for the
        ' confirmed document.
        Forms(form).Controls("Button3").Enabled = True
        Forms(form).Open()
        Assert.False(Forms(form).Controls("Button3").Enabled)
    End Sub

    <Theory>
    <InlineData("Click_1b768567", "入库单信息", "入库单号", "已审核单据不能删除!!")>
    <InlineData("Click_ab784783", "出库单信息", "出库单号", "已审核单据不能删除!!")>
    <InlineData("Click_10e6a69d", "商品调拨", "调拨单号", "")>
    Public Sub OnlyAnUnapprovedDocumentIsDeleted(handler As String, table As String, num As String, message As String)
        Dim folder = OpenProject()
        ' Document 1 is approved and document 2 is not.
        AddRow(table, num, 1, "是否审核", True)
        AddRow(table, num, 2)
        OpenProject("管理员", folder)
        Pick(table, num, 1)
        ' Deleting document 1 shows the refusal message, or no message for transfers, and both
        ' rows remain. Deleting document 2 is silent and leaves only "1".
        Assert.Equal(If(message = "", New String() {}, {message}), Messages(Sub() Host.Raise(handler)))
        Assert.Equal("1,2", Shown(table, num))
        Pick(table, num, 2)
        Assert.Empty(Messages(Sub() Host.Raise(handler)))
        Assert.Equal("1", Shown(table, num))
    End Sub

    ' Editing opens the document form for an unapproved document only; it shows that document's lines.
    <Theory>
    <InlineData("Click_ef01cc11", "入库单管理", "入库单信息", "入库单号", "日期", "入库单明细", "采购单ID", "已审核单据不能修改!!")>
    <InlineData("Click_5477edb3", "出库单管理", "出库单信息", "出库单号", "日期", "出库单明细", "出库单号", "已审核单据不能修改!!")>
    <InlineData("Click_a6162e1f", "调拨明细", "商品调拨", "调拨单号", "调拨日期", "调拨明细", "调拨单号", "")>
    Public Sub OnlyAnUnapprovedDocumentIsEdited(handler As String, form As String, table As String, num As String, dateCol As String, lines As String, lineNum As String, message As String)
        Dim folder = OpenProject()
        AddRow(table, num, 1, "是否审核", True)
        AddRow(table, num, 2)
        ' Each document gets one line, so the form can be checked to show only the edited
        ' document's line.
        AddRow(lines, lineNum, 1)
        AddRow(lines, lineNum, 2)
        OpenProject("管理员", folder)
        Pick(table, num, 1)
        ' The approved document is refused and no form opens. The unapproved one opens with its
        ' own line only, its date column reads today, and Button8 is off.
        Assert.Equal(If(message = "", New String() {}, {message}), Messages(Sub() Host.Raise(handler)))
        Assert.False(Forms(form).Opened)
        Pick(table, num, 2)
        Host.Raise(handler)
        Assert.True(Forms(form).Opened)
        Assert.Equal("2", Shown(lines, lineNum))
        Assert.Equal(Today, CDate(Tables(table).Current(dateCol)).Date)
        Assert.False(Forms(form).Controls("Button8").Enabled)
    End Sub

    ' A line edited in the detail statistics, the order form closed, leaves the current order's total.
    <Theory>
    <InlineData("Click_3147c5f1", "入库单信息", "入库单号", "实付总金额", "入库单明细", "采购单ID")>
    <InlineData("Click_ff921837", "出库单信息", "出库单号", "实收总金额", "出库单明细", "出库单号")>
    Public Sub LineEditedInDetailStatisticsKeepsOrderTotal(nav As String, table As String, num As String, total As String, lines As String, link As String)
        OpenProject()
        AddRow(lines, link, 1, "单价", 2.5, "数量", 1)
        AddRow(table, num, 1, total, 2.5)
        Host.Raise(nav)
        ' The detail statistics grid is the main table here. Its quantity change recomputes 4 ×
        ' 2.5 = 10 for the line, while the order's total stays 2.5 with the order form closed.
        MainTable.Current("数量") = 4
        Assert.Equal(10.0, MainTable.Current("总金额"))
        Assert.Equal(2.5, Tables(table).Current(total))
    End Sub

    ' 新增 inside the document form: a new dated document numbered after the last one, no lines
    ' shown yet, buttons for editing.
    <Theory>
    <InlineData("Click_eee8d054", "入库单管理", "入库单信息", "日期", "入库单明细", "采购单ID")>
    <InlineData("Click_53498bce", "出库单管理", "出库单信息", "日期", "出库单明细", "出库单号")>
    <InlineData("Click_5b06ab64", "调拨明细", "商品调拨", "调拨日期", "调拨明细", "调拨单号")>
    Public Sub NewDocumentInTheForm(handler As String, form As String, table As String, dateCol As String, lines As String, lineNum As String)
        OpenProject()
        ' One existing document, so the new one must be numbered 2. The existing line must no
        ' longer be shown.
        AddRow(table, dateCol, Today)
        AddRow(lines, lineNum, 1)
        Dim c = Forms(form).Controls
        ' Button4 and Button5 are switched off first, so the check proves the handler turns them
        ' on.
        c("Button4").Enabled = False
        c("Button5").Enabled = False
        Host.Raise(handler)
        Assert.Equal(2, c("TextBox1").Value)
        Assert.Equal(Today, CDate(Tables(table).Current(dateCol)).Date)
        Assert.Equal(0, Tables(lines).Rows.Count)
        Assert.Equal({True, True, False, False}, {c("Button4").Enabled, c("Button5").Enabled, c("Button7").Enabled, c("Button8").Enabled})
    End Sub

    ' 取消 drops the new document and closes its form.
    <Theory>
    <InlineData("Click_b3f7ae46", "Click_9afcea8e", "入库单管理", "入库单信息")>
    <InlineData("Click_4ae84910", "Click_2e135817", "出库单管理", "出库单信息")>
    <InlineData("Click_e32ce11b", "Click_6c39c203", "调拨明细", "商品调拨")>
    Public Sub CancelDropsTheNewDocument(newHandler As String, cancel As String, form As String, table As String)
        OpenProject()
        ' The new document is created and then cancelled, leaving the table empty and the form
        ' closed.
        Host.Raise(newHandler)
        Host.Raise(cancel)
        Assert.Equal(0, DataTables(table).DataRows.Count)
        Assert.False(Forms(form).Opened)
    End Sub

    ' In the document form: delete the document (Button5 off, Button8 on) or its current line.
    <Theory>
    <InlineData("Click_51f10aa8", "入库单管理", "入库单信息", True)>
    <InlineData("Click_6e6165ff", "出库单管理", "出库单信息", True)>
    <InlineData("Click_8c00ab4b", "调拨明细", "商品调拨", True)>
    <InlineData("Click_338fdab8", "入库单管理", "入库单明细", False)>
    <InlineData("Click_8954adac", "出库单管理", "出库单明细", False)>
    <InlineData("Click_325ed115", "调拨明细", "调拨明细", False)>
    Public Sub DeleteInTheDocumentForm(handler As String, form As String, table As String, buttons As Boolean)
        OpenProject()
        ' A single saved row is the one the handler deletes.
        Tables(table).AddNew().Save()
        ' Button8 starts off. Deleting a document turns it on and Button5 off; deleting a line
        ' leaves Button8 off and Button5 on.
        Forms(form).Controls("Button8").Enabled = False
        Host.Raise(handler)
        Assert.Equal(0, Tables(table).Rows.Count)
        Assert.Equal(buttons, Forms(form).Controls("Button8").Enabled)
        Assert.Equal(Not buttons, Forms(form).Controls("Button5").Enabled)
    End Sub

    ' Search by the field chosen in ComboBox1; an empty TextBox1 shows all rows again.
    <Theory>
    <InlineData("Click_2be0951b", "入库单信息", "入库单信息", "入库单信息", "入库单号", "5")>
    <InlineData("Click_09999aec", "出库单查询", "出库单信息", "出库单信息", "出库单号", "5")>
    <InlineData("Click_0631af43", "调拨查询", "商品调拨", "商品调拨", "调拨单号", "5")>
    <InlineData("Click_b7e150c9", "供应商选择", "供应商选择_Table1", "供应商信息", "供应商名称", "甲")>
    <InlineData("Click_64289d06", "客户选择", "客户选择_Table1", "客户基本资料", "客户名称", "甲")>
    Public Sub SearchByTheChosenField(handler As String, form As String, grid As String, table As String, field As String, value As String)
        OpenProject()
        ' The second row's value is the first's with "0" appended. Only the exact value may be
        ' shown, so a match on the start of the text would fail.
        AddRow(table, field, value)
        AddRow(table, field, value & "0")
        Forms(form).Controls("ComboBox1").Value = field
        Forms(form).Controls("TextBox1").Value = value
        Host.Raise(handler)
        Assert.Equal(value, Shown(grid, field))
        ' Clearing TextBox1 and searching again shows both rows.
        Forms(form).Controls("TextBox1").Value = Nothing
        Host.Raise(handler)
        Assert.Equal(2, Tables(grid).Rows.Count)
    End Sub

    ' Each status check box adds its condition: checked matches True, unchecked False.
    <Theory>
    <InlineData("CheckedChanged_969de8ce", "入库单信息", "入库单信息", "入库单号", "是否入库")>
    <InlineData("CheckedChanged_b1703d39", "入库单信息", "入库单信息", "入库单号", "是否入库")>
    <InlineData("CheckedChanged_e0727d83", "入库单信息", "入库单信息", "入库单号", "是否入库")>
    <InlineData("CheckedChanged_1c7e75e6", "出库单信息", "出库单信息", "出库单号", "是否出库")>
    <InlineData("CheckedChanged_292c0a9a", "出库单信息", "出库单信息", "出库单号", "是否出库")>
    <InlineData("CheckedChanged_2c7ad3d6", "出库单信息", "出库单信息", "出库单号", "是否出库")>
    <InlineData("CheckedChanged_6da8a29d", "调拨信息", "商品调拨", "调拨单号", "")>
    Public Sub StatusCheckBoxesFilter(handler As String, form As String, table As String, num As String, third As String)
        OpenProject()
        AddRow(table, num, 1, "是否审核", True)
        AddRow(table, num, 2)
        ' Row 3 has every flag True, and the asserts show it in neither the checked nor the
        ' unchecked result. The transfer case has no third flag and no row 3.
        If third <> "" Then AddRow(table, num, 3, "是否审核", True, "是否结账", True, third, True)
        Forms(form).Controls("CheckBox1").Checked = True
        Host.Raise(handler)
        ' Checked shows only the approved document 1, and unchecked only document 2.
        Assert.Equal("1", Shown(table, num))
        Forms(form).Controls("CheckBox1").Checked = False
        Host.Raise(handler)
        Assert.Equal("2", Shown(table, num))
    End Sub

    ' The product pickers: a category node filters by 商品类型 (the transfer picker also by the
    ' chosen source warehouse); the root node shows them all.
    <Theory>
    <InlineData("NodeMouseDoubleClick_7d2110de", "出入库商品_Table1", "P1,P3", "P1,P2,P3")>
    <InlineData("NodeMouseDoubleClick_bb1f5998", "出入库商品_Table1", "P1,P3", "P1,P2,P3")>
    <InlineData("NodeMouseDoubleClick_6fae94af", "调拨商品_Table1", "P1", "P1,P2")>
    Public Sub ProductPickerFiltersByCategoryNode(handler As String, grid As String, byType As String, byRoot As String)
        OpenProject()
        Product("P1", "饮料", "WH01", 1)
        Product("P2", "零食", "WH01", 1)
        Product("P3", "饮料", "WH02", 1)
        ' A transfer head with source WH01 gives the transfer picker its warehouse.
        Tables("商品调拨").AddNew()("调出仓库") = "WH01"
        ' A standalone tree with a root 全部 and a child 饮料 supplies the nodes passed to the
        ' handler.
        Dim root = New WinForm.TreeView().Nodes.Add("全部")
        Host.Raise(handler, node:=root.Nodes.Add("饮料"))
        ' The 饮料 node keeps the 饮料 products, P1 and P3, in the in/out picker. The transfer picker
        ' also drops P3, which is in WH02. The root shows every product, or every WH01 product for
        ' transfers.
        Assert.Equal(byType, Shown(grid, "商品编号"))
        Host.Raise(handler, node:=root)
        Assert.Equal(byRoot, Shown(grid, "商品编号"))
    End Sub

End Class
