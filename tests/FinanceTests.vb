Imports System.Linq
Imports Foxtable
Imports Xunit

' J23-J27: purchase payments, sales receipts, bank accounts, deposits/withdrawals and transfers.
Public Class FinanceTests

    ''' <summary>
    ''' Raises the named handler through Host and returns the messages it showed. A click that
    ''' should pass silently is asserted as an empty list, and a rejected click as exactly one
    ''' message.
    ''' </summary>
    Private Shared Function Click(handler As String) As List(Of String)
        Return Messages(Sub() Host.Raise(handler))
    End Function

    ''' <summary>
    ''' Returns the 金额 of the 银行账户信息 row whose 名称 matches. The name is placed between single quotes
    ''' inside the filter text, so only names without a quote can be looked up.
    ''' </summary>
    Private Shared Function Bank(name As String) As Double
        Return CDbl(DataTables("银行账户信息").Find("[名称] = '" & name & "'")("金额"))
    End Function

    ' Sets "col=value;col=value" on the current row of a grid, as the user types into its fields.
    Private Shared Sub Fill(table As String, fields As String)
        ' RemoveEmptyEntries makes an empty fields string write nothing. Each entry is cut at "=":
        ' piece 0 is the column and piece 1 is the value, which is always written as text. For
        ' example, "付款金额=100" stores "100", and a value containing "=" would be cut short.
        For Each f In fields.Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
            Tables(table).Current(f.Split("="c)(0)) = f.Split("="c)(1)
        Next
    End Sub

    ' A bank account 工行 holding 1000, an inbound and an outbound order owing 500 (warehouse WH01).
    Private Shared Function OpenWithDocuments(Optional user As String = "管理员") As String
        ' The documents are added between the two opens, so the project is reopened as the
        ' requested user with the account and both orders already present. Permission tests rely
        ' on this by passing 仓管员.
        Dim folder = OpenProject()
        AddRow("银行账户信息", "名称", "工行", "账号", "001", "金额", 1000.0)
        AddRow("入库单信息", "入库单号", 7, "欠款金额", 500.0, "仓库ID", "WH01")
        AddRow("出库单信息", "出库单号", 9, "欠款金额", 500.0, "仓库ID", "WH01")
        OpenProject(user, folder)
        Return folder
    End Function

    <Theory>
    <InlineData("Click_0e030030", "你无入库审核权限!", "采购付款")>
    <InlineData("Click_657fff2d", "你无付款权限!", "采购付款")>
    <InlineData("Click_25bd0ef5", "你无付款权限!", "")>
    <InlineData("Click_49e20616", "你出库无审核权限!", "销售收款")>
    <InlineData("Click_f9e95673", "你无收款权限!", "销售收款")>
    <InlineData("Click_bfdcaab0", "你无收款权限!", "")>
    Public Sub PaymentAndReceiptNeedTheirRoles(handler As String, message As String, form As String)
        ' Under 仓管员, every payment and receipt opener and saver is expected to be refused with its
        ' own permission message, and nothing else is shown.
        OpenWithDocuments("仓管员")
        Assert.Equal({message}, Click(handler))
        ' Savers are listed with an empty form because they open nothing. For openers, the form
        ' must stay closed after the refusal.
        If form <> "" Then Assert.False(Forms(form).Opened)
        ' The debt is still 500, so a refused click changed no document.
        Assert.Equal(500.0, CDbl(DataTables("入库单信息").DataRows(0)("欠款金额")))
    End Sub

    ' Paying a receipt / receiving for an order: debt down, settled when nothing is owed, bank balance
    ' down (payment) or up (receipt), all saved.
    <Theory>
    <InlineData("Click_657fff2d", "Click_25bd0ef5", "采购付款", "入库单信息", "入库单号", "采购单ID", "付款金额", 200, 300, False, 800)>
    <InlineData("Click_0e030030", "Click_25bd0ef5", "采购付款", "入库单信息", "入库单号", "采购单ID", "付款金额", 500, 0, True, 500)>
    <InlineData("Click_f9e95673", "Click_bfdcaab0", "销售收款", "出库单信息", "出库单号", "出库单号", "收款金额", 200, 300, False, 1200)>
    <InlineData("Click_49e20616", "Click_bfdcaab0", "销售收款", "出库单信息", "出库单号", "出库单号", "收款金额", 600, -100, True, 1600)>
    Public Sub PayOrReceiveSettlesDocumentAndMovesBank(opener As String, saver As String, form As String, doc As String, docNo As String, link As String, amountCol As String, amount As Double, debt As Double, settled As Boolean, balance As Double)
        ' Worked cases against a 500 debt and a balance of 1000. Paying 200 leaves 300 owed,
        ' unsettled, with the bank at 800. Paying 500 leaves 0, settled, with the bank at 500.
        ' Receiving 200 leaves 300, with the bank at 1200. Receiving 600 leaves -100, which still
        ' counts as settled, with the bank at 1600.
        Dim folder = OpenWithDocuments()
        ' Making the single order current gives the opener the document the new payment or receipt
        ' is attached to.
        Tables(doc).Position = 0
        Assert.Empty(Click(opener))
        Assert.True(Forms(form).Opened)
        ' The payment table carries the form's name, so the amount goes onto the row the opener
        ' started.
        Tables(form).Current(amountCol) = amount
        ' ComboBox3 picks the account to move. Without it, the save stops with 银行账户不能为空! (see
        ' SaveReportsTheFirstMissingField).
        Forms(form).Controls("ComboBox3").Value = "工行"
        Assert.Empty(Click(saver))
        Assert.False(Forms(form).Opened)
        ' Reopening from the same folder shows that the debt, flags, payment row and balance were
        ' stored, not only held in memory.
        OpenProject("管理员", folder)
        Dim d = DataTables(doc).DataRows.Single()
        Assert.Equal(debt, CDbl(d("欠款金额")))
        ' Whichever of the two openers was used, the document ends up reviewed. 是否结账 follows
        ' whether the debt fell to zero or below.
        Assert.Equal({True, settled}, {CBool(d("是否审核")), CBool(d("是否结账"))})
        Dim p = DataTables(form).DataRows.Single()
        ' The new row links back to its document: 采购单ID holds the receipt's 入库单号 (7), and 出库单号
        ' holds the order's number (9).
        Assert.Equal({CDbl(d(docNo)), amount}, {CDbl(p(link)), CDbl(p(amountCol))})
        ' 支付方式 is expected to be 现金 even though a bank account was chosen.
        Assert.Equal("现金", p("支付方式"))
        Assert.Equal(balance, Bank("工行"))
    End Sub

    <Theory>
    <InlineData("Click_08c61a2e", "Click_92640bd4", "其他支出", "采购付款", "付款项目", "付款金额", 850)>
    <InlineData("Click_04210bc7", "Click_b00b2007", "其他收入", "销售收款", "收款项目", "收款金额", 1150)>
    Public Sub OtherExpenseAndIncomeMoveTheChosenAccount(opener As String, saver As String, form As String, table As String, item As String, amountCol As String, balance As Double)
        ' Starting from 1000, an expense of 150 leaves 850 and an income of 150 gives 1150. These
        ' forms write into the 采购付款 and 销售收款 tables, and no order is involved.
        Dim folder = OpenWithDocuments()
        Assert.Empty(Click(opener))
        Fill(table, item & "=房租;" & amountCol & "=150")
        Forms(form).Controls("ComboBox3").Value = "工行"
        Assert.Empty(Click(saver))
        Assert.False(Forms(form).Opened)
        OpenProject("管理员", folder)
        Dim p = DataTables(table).DataRows.Single()
        ' Fill writes the amount as the text "150", and it is read back through CStr, so the
        ' comparison holds whatever type the column has.
        Assert.Equal({"房租", "150"}, {CStr(p(item)), CStr(p(amountCol))})
        Assert.Equal(balance, Bank("工行"))
    End Sub

    ' Each save checks its required fields, then the chosen bank account, in turn: the first missing
    ' one is reported, nothing saved or changed.
    <Theory>
    <InlineData("Click_0e030030", "Click_25bd0ef5", "采购付款", "采购付款", "", "付款金额不能为空!")>
    <InlineData("Click_49e20616", "Click_bfdcaab0", "销售收款", "销售收款", "", "收款金额不能为空!")>
    <InlineData("Click_08c61a2e", "Click_92640bd4", "其他支出", "采购付款", "", "付款项目不能为空!")>
    <InlineData("Click_08c61a2e", "Click_92640bd4", "其他支出", "采购付款", "付款项目=房租", "付款金额不能为空!")>
    <InlineData("Click_04210bc7", "Click_b00b2007", "其他收入", "销售收款", "", "收款项目不能为空!")>
    <InlineData("Click_04210bc7", "Click_b00b2007", "其他收入", "销售收款", "收款项目=利息", "收款金额不能为空!")>
    <InlineData("Click_0313db2b", "Click_e5a1519b", "添加账户", "银行账户信息", "", "名称不能为空!")>
    <InlineData("Click_0313db2b", "Click_e5a1519b", "添加账户", "银行账户信息", "名称=建行", "账号不能为空!")>
    <InlineData("Click_0313db2b", "Click_e5a1519b", "添加账户", "银行账户信息", "名称=建行;账号=002", "金额不能为空!")>
    <InlineData("Click_09d1d484", "Click_cc3fc0a7", "添加存取款", "存取款信息", "", "操作类型不能为空!")>
    <InlineData("Click_09d1d484", "Click_cc3fc0a7", "添加存取款", "存取款信息", "操作类型=存款", "金额不能为空!")>
    <InlineData("Click_49e4e1dd", "Click_00c871d3", "添加转账", "转账信息", "", "转出账户不能为空!")>
    <InlineData("Click_49e4e1dd", "Click_00c871d3", "添加转账", "转账信息", "转出账户=工行", "转入账户不能为空!")>
    <InlineData("Click_49e4e1dd", "Click_00c871d3", "添加转账", "转账信息", "转出账户=工行;转入账户=工行", "金额不能为空!")>
    <InlineData("Click_0e030030", "Click_25bd0ef5", "采购付款", "采购付款", "付款金额=100", "银行账户不能为空!")>
    <InlineData("Click_49e20616", "Click_bfdcaab0", "销售收款", "销售收款", "收款金额=100", "银行账户不能为空!")>
    <InlineData("Click_08c61a2e", "Click_92640bd4", "其他支出", "采购付款", "付款项目=房租;付款金额=100", "银行账户不能为空!")>
    <InlineData("Click_04210bc7", "Click_b00b2007", "其他收入", "销售收款", "收款项目=利息;收款金额=100", "银行账户不能为空!")>
    <InlineData("Click_09d1d484", "Click_cc3fc0a7", "添加存取款", "存取款信息", "操作类型=存款;金额=100", "银行账户不能为空!")>
    Public Sub SaveReportsTheFirstMissingField(opener As String, saver As String, form As String, table As String, fields As String, message As String)
        ' Both orders are made current so the payment and receipt openers have a document. The
        ' other openers work without one.
        OpenWithDocuments()
        Tables("入库单信息").Position = 0
        Tables("出库单信息").Position = 0
        Click(opener)
        ' An empty fields string fills nothing, so the first check in the save's order must fire.
        Fill(table, fields)
        ' Exactly one message is expected, because the save stops at the first empty field. In the
        ' transfer case, naming 工行 on both sides passes both account checks and stops at 金额.
        Assert.Equal({message}, Click(saver))
        Assert.True(Forms(form).Opened)
        ' The row is still Added, and the form stays open, so the user can complete it and save
        ' again.
        Assert.Equal(DataRowState.Added, Tables(table).Current.DataRow.RowState)
        Assert.Equal(1000.0, Bank("工行"))
        Assert.Equal({500.0, 500.0}, {Tables("入库单信息").Current("欠款金额"), Tables("出库单信息").Current("欠款金额")})
    End Sub

    <Fact>
    Public Sub BankAccountSaveLocksAndStoresIt()
        ' A bare project is used, so 建行 is the only account and Bank finds it by name after the
        ' reload.
        Dim folder = OpenProject()
        Assert.Empty(Click("Click_0313db2b"))
        Assert.True(Forms("添加账户").Opened)
        Fill("银行账户信息", "名称=建行;账号=002;金额=300")
        Assert.Empty(Click("Click_e5a1519b"))
        ' A saved account row ends locked. The edit buttons (EditUnlocksTheCurrentRow) unlock it
        ' again.
        Assert.True(Tables("银行账户信息").Current.Locked)
        Assert.False(Forms("添加账户").Opened)
        OpenProject("管理员", folder)
        Assert.Equal(300.0, Bank("建行"))
    End Sub

    ' A deposit raises the chosen account, a withdrawal lowers it, another type leaves it; the amount
    ' keeps its cents (1234567.89 in a Single would move the balance by 1234567.875).
    <Theory>
    <InlineData("存款", 3234567.89)>
    <InlineData("取款", 765432.11)>
    <InlineData("转存", 2000000)>
    Public Sub DepositOrWithdrawalMovesTheAccount(type As String, balance As Double)
        ' Starting from 2000000 and moving 1234567.89: a deposit gives 3234567.89, a withdrawal
        ' gives 765432.11, and 转存 leaves 2000000. Precision 2 compares after rounding to two
        ' decimals.
        Dim folder = OpenProject()
        AddRow("银行账户信息", "名称", "工行", "金额", 2000000.0)
        Assert.Empty(Click("Click_09d1d484"))
        Dim f = Forms("添加存取款")
        ' ComboBox1 sets the operation type, TextBox1 takes the amount as text, and ComboBox2
        ' names the account.
        f.Controls("ComboBox1").Value = type
        f.Controls("TextBox1").Value = "1234567.89"
        f.Controls("ComboBox2").Value = "工行"
        Assert.Empty(Click("Click_cc3fc0a7"))
        Assert.Equal(balance, Bank("工行"), 2)
        Assert.True(Tables("存取款信息").Current.Locked)
        Assert.False(f.Opened)
        OpenProject("管理员", folder)
        Dim r = DataTables("存取款信息").DataRows.Single()
        ' After the reload, 金额 reads back as "1234567.89", so the cents survive storage. 日期 is
        ' compared by day only, so the time the row was stamped does not matter.
        Assert.Equal({type, "1234567.89", Today.ToString()}, {CStr(r("操作类型")), CStr(r("金额")), CDate(r("日期")).Date.ToString()})
    End Sub

    <Fact>
    Public Sub TransferMovesBothAccounts()
        ' A transfer of 1234567.89 takes 工行 from 2000000 down to 765432.11 and takes 建行 from 500
        ' up to 1235067.89. Both changes are checked at two decimals.
        Dim folder = OpenProject()
        AddRow("银行账户信息", "名称", "工行", "金额", 2000000.0)
        AddRow("银行账户信息", "名称", "建行", "金额", 500.0)
        Assert.Empty(Click("Click_49e4e1dd"))
        Dim f = Forms("添加转账")
        ' ComboBox1 is the source account and ComboBox2 the destination. The amount is entered as
        ' text in TextBox1.
        f.Controls("ComboBox1").Value = "工行"
        f.Controls("ComboBox2").Value = "建行"
        f.Controls("TextBox1").Value = "1234567.89"
        Assert.Empty(Click("Click_00c871d3"))
        Assert.Equal(765432.11, Bank("工行"), 2)
        Assert.Equal(1235067.89, Bank("建行"), 2)
        Assert.True(Tables("转账信息").Current.Locked)
        Assert.False(f.Opened)
        OpenProject("管理员", folder)
        Dim r = DataTables("转账信息").DataRows.Single()
        Assert.Equal({"工行", "建行", "1234567.89", Today.ToString()}, {CStr(r("转出账户")), CStr(r("转入账户")), CStr(r("金额")), CDate(r("操作日期")).Date.ToString()})
    End Sub

    ' Add buttons start a new current row and open the form that edits it (some stamp its date).
    <Theory>
    <InlineData("Click_0313db2b", "添加账户", "银行账户信息", "")>
    <InlineData("Click_63da68b9", "银行现金管理", "银行账户信息", "")>
    <InlineData("Click_09d1d484", "添加存取款", "存取款信息", "日期")>
    <InlineData("Click_be2cdfc4", "添加存取款", "存取款信息", "日期")>
    <InlineData("Click_49e4e1dd", "添加转账", "转账信息", "操作日期")>
    <InlineData("Click_08c61a2e", "其他支出", "采购付款", "付款日期")>
    <InlineData("Click_66ed2666", "其他支出", "采购付款", "付款日期")>
    <InlineData("Click_04210bc7", "其他收入", "销售收款", "")>
    <InlineData("Click_1e4dbfac", "其他收入", "销售收款", "")>
    Public Sub AddButtonStartsARowOnItsForm(handler As String, form As String, table As String, stamped As String)
        ' Some forms have two add buttons, and each must behave the same. An empty stamped
        ' argument skips the date check.
        OpenProject()
        Assert.Empty(Click(handler))
        Assert.True(Forms(form).Opened)
        Dim r = Tables(table).Current
        Assert.Equal(DataRowState.Added, r.DataRow.RowState)
        ' Only the day is compared, so a stamp taken earlier today still matches.
        If stamped <> "" Then Assert.Equal(Today, CDate(r(stamped)).Date)
    End Sub

    ' Cancel drops the new row and closes the form.
    <Theory>
    <InlineData("Click_0e030030", "Click_26e6cf8e", "采购付款", "采购付款")>
    <InlineData("Click_49e20616", "Click_8bec87fd", "销售收款", "销售收款")>
    <InlineData("Click_08c61a2e", "Click_86fd0854", "其他支出", "采购付款")>
    <InlineData("Click_04210bc7", "Click_3809d464", "其他收入", "销售收款")>
    <InlineData("Click_0313db2b", "Click_10743117", "添加账户", "银行账户信息")>
    <InlineData("Click_09d1d484", "Click_a2a376ed", "添加存取款", "存取款信息")>
    <InlineData("Click_49e4e1dd", "Click_17c44ce9", "添加转账", "转账信息")>
    Public Sub CancelDropsTheNewRowAndCloses(opener As String, cancel As String, form As String, table As String)
        ' Both orders are made current so the payment and receipt openers can start their rows
        ' here as well.
        OpenWithDocuments()
        Tables("入库单信息").Position = 0
        Tables("出库单信息").Position = 0
        Dim before = DataTables(table).DataRows.Count
        Click(opener)
        ' The opener added exactly one row, and cancel must remove exactly that row, leaving the
        ' earlier count.
        Assert.Equal(before + 1, DataTables(table).DataRows.Count)
        Assert.Empty(Click(cancel))
        Assert.Equal(before, DataTables(table).DataRows.Count)
        Assert.False(Forms(form).Opened)
    End Sub

    ' Edit unlocks the current row and opens its form; with no rows nothing opens.
    <Theory>
    <InlineData("Click_efe21a02", "添加账户", "银行账户信息")>
    <InlineData("Click_7556136a", "添加存取款", "存取款信息")>
    <InlineData("Click_fd681290", "添加转账", "转账信息")>
    Public Sub EditUnlocksTheCurrentRow(handler As String, form As String, table As String)
        ' The first click meets an empty table and must neither fail nor open the form.
        OpenProject()
        Click(handler)
        Assert.False(Forms(form).Opened)
        AddRow(table, "金额", 10.0)
        Dim t = Tables(table)
        t.Position = 0
        ' The row is locked as if it had been saved, so the edit click has something to unlock.
        t.Current.Locked = True
        Assert.Empty(Click(handler))
        Assert.False(t.Current.Locked)
        Assert.True(Forms(form).Opened)
    End Sub

    ' Delete removes the current (locked) row; on an empty grid it does nothing.
    <Theory>
    <InlineData("Click_1a3471dc", "银行账户信息")>
    <InlineData("Click_6bf4d85b", "存取款信息")>
    <InlineData("Click_e581c4e8", "转账信息")>
    Public Sub DeleteRemovesTheCurrentRow(handler As String, table As String)
        ' Two rows with the second one current and locked. Only the 20 row may go, which leaves
        ' 10.
        OpenProject()
        AddRow(table, "金额", 10.0)
        AddRow(table, "金额", 20.0)
        Dim t = Tables(table)
        t.Position = 1
        t.Current.Locked = True
        Assert.Empty(Click(handler))
        Assert.Equal({10.0}, t.Rows.Select(Function(r) CDbl(r("金额"))))
        ' This click removes the last row, and the next one meets an empty grid, which must raise
        ' no message.
        Click(handler)
        Assert.Empty(Click(handler))
        Assert.Equal(0, t.Rows.Count)
    End Sub

    ' Search by the chosen field; an empty text shows every row again.
    <Theory>
    <InlineData("Click_0997cafd", "采购付款查询", "采购付款", "付款项目")>
    <InlineData("Click_0997cafd", "采购付款查询", "采购付款", "收款人")>
    <InlineData("Click_0997cafd", "采购付款查询", "采购付款", "付款人")>
    <InlineData("Click_401b0cd3", "收入统计", "销售收款", "收款项目")>
    <InlineData("Click_401b0cd3", "收入统计", "销售收款", "收款人")>
    <InlineData("Click_401b0cd3", "收入统计", "销售收款", "付款人")>
    Public Sub SearchFiltersByTheChosenField(handler As String, form As String, table As String, field As String)
        ' Two rows, 甲 and 乙, in the chosen field. Searching for 乙 must leave only that row
        ' visible.
        OpenProject()
        AddRow(table, field, "甲")
        AddRow(table, field, "乙")
        Dim f = Forms(form)
        f.Controls("ComboBox1").Value = field
        f.Controls("TextBox1").Value = "乙"
        Click(handler)
        Assert.Equal({"乙"}, Tables(table).Rows.Select(Function(r) CStr(r(field))))
        ' Clearing the text to Nothing and searching again removes the filter, and both rows
        ' return.
        f.Controls("TextBox1").Value = Nothing
        Click(handler)
        Assert.Equal(2, Tables(table).Rows.Count)
    End Sub

    ' Subtotal buttons: the subtotal rows' totals, level by level (Upto rows run on).
    <Theory>
    <InlineData("Click_7dee85b2", "采购付款", "付款金额", "150|200|350")>
    <InlineData("Click_bfbd2590", "采购付款", "付款金额", "300|50|350")>
    <InlineData("Click_6df27c0d", "采购付款", "付款金额", "150|200|350")>
    <InlineData("Click_8657b03b", "销售收款", "收款金额", "300|50|350")>
    <InlineData("Click_bae103bf", "销售收款", "收款金额", "150|200|350")>
    <InlineData("Click_d457c6eb", "销售收款", "收款金额", "150|200|350")>
    <InlineData("Click_862fc62a", "转账信息", "金额", "100|200|50|70")>
    <InlineData("Click_94d65e33", "转账信息", "金额", "300|120")>
    <InlineData("Click_955d23c1", "转账信息", "金额", "300|350|420")>
    <InlineData("Click_7126c41f", "转账信息", "金额", "350|70")>
    <InlineData("Click_0c89caf3", "存取款信息", "金额", "1300|500|200|300|1000|500|200|2000")>
    <InlineData("Click_12da031d", "存取款信息", "金额", "1800|200|300|1500|200|2000")>
    <InlineData("Click_bce4566b", "存取款信息", "金额", "1800|2000|300|1500|200|2000")>
    <InlineData("Click_f3800738", "存取款信息", "金额", "1300|1800|2000|300|1000|500|200|2000")>
    Public Sub SubtotalButtonsTotalTheirGroups(handler As String, table As String, col As String, totals As String)
        ' The same data is used for every case. In the payments and receipts, grouping by person
        ' gives 张 300, 李 50 and 350 overall. Grouping by item or by method gives 150, 200 and 350.
        ' The transfers give 350 for 2024 and 70 for 2025. Running totals by month give 300, 350
        ' and 420.
        OpenProject()
        For Each p In {"A,张,现金,100", "B,张,转账,200", "A,李,现金,50"}
            Dim v = p.Split(","c)
            AddRow("采购付款", "付款项目", v(0), "付款人", v(1), "支付方式", v(2), "付款金额", CDbl(v(3)))
            AddRow("销售收款", "收款项目", v(0), "收款人", v(1), "支付方式", v(2), "收款金额", CDbl(v(3)))
        Next
        For Each p In {"2024-01-05,100", "2024-01-20,200", "2024-05-10,50", "2025-06-01,70"}
            AddRow("转账信息", "操作日期", CDate(p.Split(","c)(0)), "金额", CDbl(p.Split(","c)(1)))
        Next
        For Each p In {"2024-01-05,存款,1000", "2024-01-05,取款,300", "2024-02-10,存款,500", "2025-04-01,取款,200"}
            Dim v = p.Split(","c)
            AddRow("存取款信息", "日期", CDate(v(0)), "操作类型", v(1), "金额", CDbl(v(2)))
        Next
        Assert.Empty(Click(handler))
        Dim t = Tables(table)
        ' Each subtotal row's value in the column is joined with its default text. A Double of 150
        ' prints as "150", which the expected strings rely on.
        Assert.Equal(totals, String.Join("|", t.Subtotals.Select(Function(s) s.Values(col))))
        ' Rows.Count(True) must exceed the data rows by the number of listed totals, so the list
        ' accounts for every subtotal row and no other subtotal row exists.
        Assert.Equal(t.Rows.Count + totals.Split("|"c).Length, t.Rows.Count(True))
    End Sub

    ' The list forms close other forms on their table and clear its filter (and the payment
    ' subtotals); the summary buttons open their form on their main table.
    <Theory>
    <InlineData("采购付款信息", "其他支出", "采购付款", "付款金额", True)>
    <InlineData("支出统计", "其他支出", "采购付款", "付款金额", True)>
    <InlineData("存取汇总表", "添加存取款", "存取款信息", "金额", False)>
    <InlineData("存取款汇总", "添加存取款", "存取款信息", "金额", False)>
    Public Sub ListFormClearsFilterAndOtherForms(form As String, other As String, table As String, col As String, clearsSubtotals As Boolean)
        ' The other form is opened, a whole-table subtotal is added, and the filter "False" hides
        ' every row. Opening the list form must undo each of these in turn.
        OpenProject()
        AddRow(table, col, 10.0)
        Forms(other).Open()
        Dim t = Tables(table)
        t.SubtotalGroups.Add(New SubtotalGroup With {.GroupOn = "*", .TotalOn = col})
        t.Subtotal()
        t.Filter = "False"
        ' Messages wraps Open itself, because this work runs when the form opens rather than on a
        ' button click.
        Assert.Empty(Messages(Sub() Forms(form).Open()))
        Assert.False(Forms(other).Opened)
        Assert.Equal(1, t.Rows.Count)
        ' Only the two payment list forms clear the subtotals. The deposit summaries keep theirs.
        Assert.Equal(clearsSubtotals, t.Subtotals.Count = 0)
    End Sub

    <Theory>
    <InlineData("Click_528dd484", "支出统计", "采购付款")>
    <InlineData("Click_12c2a8e2", "存取款汇总", "存取款信息")>
    <InlineData("Click_43d3148a", "转账汇总", "转账信息")>
    Public Sub SummaryButtonOpensItsForm(handler As String, form As String, table As String)
        OpenProject()
        Assert.Empty(Click(handler))
        Assert.True(Forms(form).Opened)
        ' The button must make the form's table the main table, and it must be the same Table
        ' instance, not a copy.
        Assert.Same(Tables(table), MainTable)
    End Sub

End Class
