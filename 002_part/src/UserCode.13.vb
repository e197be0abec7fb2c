' Event handlers for the forms of a stock, purchase and sales ledger built on Foxtable. They
' refresh dashboard counters of unfinished documents, build payment statistics and open editor
' forms. They also filter lists from checkboxes and delete, unlock or pre-fill documents, and post
' receipts to bank balances. The handlers share no fields; they coordinate through each table's
' Current row, the global MainTable and named form controls. Click handlers usually add or unlock
' the current row before opening a form, so that the form's AfterLoad handler finds the row it
' edits through Tables(...).Current.
Option Compare Text

Imports Foxtable
Imports Foxtable.GlobalProperties

Partial Public Module UserCode

    ''' <summary>
    ''' Recomputes every pending-work counter on the 基础数据 form by scanning whole DataTables, not the
    ''' filtered Table views. For example, if three 出库单信息 rows have 是否审核 False, 订单未审核 ends at 3.
    ''' </summary>
    Public Sub Click_a450acce(ByVal e As Foxtable.ControlEventArgs)
        Dim dr As Foxtable.DataRow
        Dim dr1 As Foxtable.DataRow
        Dim dr2 As Foxtable.DataRow
        Dim dr3 As Foxtable.DataRow
        Dim dr4 As Foxtable.DataRow
        Dim dr5 As Foxtable.DataRow
        Dim dr6 As Foxtable.DataRow
        '出库单
        Dim Audit As Integer
        Dim Checkout As Integer
        Dim Warehouse As Integer

        ' Each counter is first set to 0; each loop then counts rows whose flag is False and writes
        ' the running count to its dashboard control.
        For Each n As String In {"订单未审核", "订单未结账", "订单未出库", "采购未审核", "采购未结账", "采购未入库", "报损未审核", "报溢未审核", "拆分未审核", "调拨未审核", "整合未审核", "未盘点", "未调库"}
            ' A control is written only when a matching row is found. Without this reset, a table
            ' with no pending rows would leave the previous count on screen instead of showing 0.
            Forms("基础数据").Controls(n).value = 0
        Next
        For Each dr In DataTables("出库单信息").DataRows
            '未审核
            If dr("是否审核") = False Then
                Audit += 1
                Forms("基础数据").Controls("订单未审核").value = Audit
            End If
            '未结账
            If dr("是否结账") = False Then
                Checkout += 1
                Forms("基础数据").Controls("订单未结账").value = Checkout
            End If

            '未出库
            If dr("是否出库") = False Then
                Warehouse += 1
                Forms("基础数据").Controls("订单未出库").value = Warehouse
            End If

        Next

        '采购
        Dim Audit1 As Integer
        Dim Checkout1 As Integer
        Dim Warehouse1 As Integer

        For Each dr1 In DataTables("入库单信息").DataRows

            If dr1("是否审核") = False Then
                Audit1 += 1
                Forms("基础数据").Controls("采购未审核").value = Audit1
            End If
            '未结账
            If dr1("是否结账") = False Then
                Checkout1 += 1
                Forms("基础数据").Controls("采购未结账").value = Checkout1
            End If

            '未入库
            If dr1("是否入库") = False Then
                Warehouse1 += 1
                Forms("基础数据").Controls("采购未入库").value = Warehouse1
            End If
        Next

        '报损未审核
        Dim AuditBS As Integer

        For Each dr2 In DataTables("商品报损").DataRows

            If dr2("是否审核") = False Then
                AuditBS += 1
                Forms("基础数据").Controls("报损未审核").value = AuditBS
            End If
        Next

        '报溢未审核
        Dim AuditBY As Integer

        For Each dr3 In DataTables("商品报溢").DataRows

            If dr3("是否审核") = False Then
                AuditBY += 1
                Forms("基础数据").Controls("报溢未审核").value = AuditBY
            End If
        Next

        '拆分
        Dim Detach As Integer
        For Each dr4 In DataTables("商品拆分").DataRows

            If dr4("是否审核") = False Then
                Detach += 1
                Forms("基础数据").Controls("拆分未审核").value = Detach
            End If
        Next

        '调拨
        Dim Allocation As Integer
        For Each dr5 In DataTables("商品调拨").DataRows
            ''调拨
            If dr5("是否审核") = False Then
                Allocation += 1
                Forms("基础数据").Controls("调拨未审核").value = Allocation
            End If
        Next

        '整合
        Dim Incorporation As Integer
        For Each dr6 In DataTables("商品整合").DataRows
            '整合
            If dr6("是否审核") = False Then
                Incorporation += 1
                Forms("基础数据").Controls("整合未审核").value = Incorporation
            End If
        Next
        '未盘点
        Dim Inventory As Integer
        Dim Inventory1 As Integer

        ' 库存盘点 is scanned twice, once per flag, reusing the dr1 and dr2 variables from the earlier
        ' loops. A row with both flags False therefore counts toward both 未盘点 and 未调库.
        For Each dr1 In DataTables("库存盘点").DataRows
            If dr1("是否盘点") = False Then
                Inventory += 1
                Forms("基础数据").Controls("未盘点").value = Inventory
            End If
        Next

        '未调库
        For Each dr2 In DataTables("库存盘点").DataRows
            If dr2("是否调库") = False Then
                Inventory1 += 1
                Forms("基础数据").Controls("未调库").value = Inventory1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds the 支出统计 group table from 采购付款, summing 付款金额 per year and week of 付款日期. It also
    ''' enables the proportion and growth options that the hint text describes. It then shows the
    ''' result on the 返回 form with a label and an explanatory hint.
    ''' </summary>
    Public Sub Click_a518b4c0(ByVal e As Foxtable.ControlEventArgs)
        Dim Builder As New Foxtable.GroupTableBuilder("支出统计", Foxtable.GlobalProperties.DataTables("采购付款"))
        Builder.Groups.AddDef("付款日期", DateGroupEnum.Year, "年")
        Builder.Groups.AddDef("付款日期", DateGroupEnum.Week, "周")
        Builder.Totals.AddDef("付款金额", False)
        Builder.GrandProportion = True
        Builder.SamePeriodGrowth = True
        Builder.CircleGrowth = True
        Builder.Build()
        ' MainTable is switched to the freshly built table before the 返回 form opens it, so the
        ' final Focus call acts on the statistics grid.
        GlobalProperties.MainTable = GlobalProperties.Tables("支出统计")

        GlobalProperties.Forms("返回").OpenTo("支出统计")

        Dim lbl As Foxtable.WinForm.Label = GlobalProperties.Forms("返回").Controls("Label1")
        lbl.Text = "采购付款"
        GlobalProperties.Forms("返回").Controls("TextBox1").Value = "提示: 统计各周支出,并计算各周的环比和同比增长率,以及该周支出占全年支出的比例."

        GlobalProperties.MainTable.Focus()

    End Sub

    ''' <summary>
    ''' Opens the transfer editor only for an unaudited current row. Because of AndAlso, the flag is
    ''' read only when the table has rows, so an empty table opens nothing.
    ''' </summary>
    Public Sub Click_a6162e1f(ByVal e As Foxtable.ControlEventArgs)
        '商品调拨
        Dim CurrentRow As Foxtable.Row = Tables("商品调拨").Current
        If Foxtable.GlobalProperties.Tables("商品调拨").Rows.Count > 0 AndAlso CurrentRow("是否审核") = False Then
            Foxtable.GlobalProperties.Tables("商品调拨").Current.Locked = False
            Foxtable.GlobalProperties.Forms("调拨明细").Open()
        End If
    End Sub

    ''' <summary>
    ''' Opens the loss statistics form and makes the loss detail table the main table.
    ''' </summary>
    Public Sub Click_a6b615b5(ByVal e As Foxtable.ControlEventArgs)
        Foxtable.GlobalProperties.Forms("报损统计").Open()
        Foxtable.GlobalProperties.MainTable = Foxtable.GlobalProperties.Tables("报损明细")
    End Sub

    ''' <summary>
    ''' Prepares the 商品整合 editor by stamping the current row with the present time. It narrows 整合明细
    ''' to the current document's lines, or hides all lines when there is none. It also starts with
    ''' Button8 and Button7 disabled.
    ''' </summary>
    Public Sub AfterLoad_a7498efb(ByVal e As Foxtable.FormEventArgs)
        Dim row1 As Foxtable.Row = Tables("商品整合").Current
        If row1 IsNot Nothing Then row1("整合日期") = Now()

        '更新明细表的筛选
        Dim Detail As Foxtable.Table = Tables("整合明细")
        ' Setting the filter to "False" matches no rows, so the detail grid is empty when the
        ' header table has no current row.
        With Tables("商品整合")
            If .Current Is Nothing Then
                '当主表没有数据时，关闭子表的显示
                Detail.Filter = "False"
            Else
                '定位到当前行时，设置子表的过滤
                Detail.Filter = "整合单号 = " & .Current("整合单号")
            End If
        End With

        e.Form.Controls("Button8").Enabled = False
        e.Form.Controls("Button7").Enabled = False

    End Sub

    ''' <summary>
    ''' A new 仓库信息 row is added first so the 新增仓库 form opens on that blank record.
    ''' </summary>
    Public Sub Click_a80afe9e(ByVal e As Foxtable.ControlEventArgs)
        Foxtable.GlobalProperties.Tables("仓库信息").AddNew()
        Foxtable.GlobalProperties.Forms("新增仓库").Open()

    End Sub

    ''' <summary>
    ''' MainTable becomes the outbound detail table, and a new outbound header row is added before
    ''' 出库单管理 opens, so the form starts on a new document.
    ''' </summary>
    Public Sub Click_a8b7c0e2(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.MainTable = Tables("出库单明细")
        GlobalProperties.Tables("出库单信息").AddNew()
        Foxtable.GlobalProperties.Forms("出库单管理").Open()
    End Sub

    ''' <summary>
    ''' Same guard as the transfer editor: only an unaudited current 商品报溢 row is unlocked and opened
    ''' in 报溢管理.
    ''' </summary>
    Public Sub Click_a9d123da(ByVal e As Foxtable.ControlEventArgs)
        Dim CurrentRow As Foxtable.Row = Tables("商品报溢").Current
        If Foxtable.GlobalProperties.Tables("商品报溢").Rows.Count > 0 AndAlso CurrentRow("是否审核") = False Then
            Foxtable.GlobalProperties.Tables("商品报溢").Current.Locked = False
            Foxtable.GlobalProperties.Forms("报溢管理").Open()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the current loss record only when it is unaudited. It then disables Button5 and
    ''' enables Button8 on the calling form. When the guard fails nothing happens and no message is
    ''' shown.
    ''' </summary>
    Public Sub Click_aa35e754(ByVal e As Foxtable.ControlEventArgs)
        '报损
        If Foxtable.GlobalProperties.Tables("商品报损").Rows.Count > 0 AndAlso Foxtable.GlobalProperties.Tables("商品报损").Current("是否审核") = False Then
            Foxtable.GlobalProperties.Tables("商品报损").Current.Locked = False
            Foxtable.GlobalProperties.Tables("商品报损").Current.Delete()
            e.Form.Controls("Button5").Enabled = False
            e.Form.Controls("Button8").Enabled = True

        End If

    End Sub

    ''' <summary>
    ''' Any product can be edited as long as the table is not empty; there is no audit check here.
    ''' </summary>
    Public Sub Click_aa929170(ByVal e As Foxtable.ControlEventArgs)
        If Foxtable.GlobalProperties.Tables("商品资料").Rows.Count > 0 Then
            Foxtable.GlobalProperties.Tables("商品资料").Current.Locked = False
            Foxtable.GlobalProperties.Forms("修改商品").Open()
        End If
    End Sub

    ''' <summary>
    ''' Filters 库存盘点 to the exact combination of both checkboxes. The Booleans concatenate as True
    ''' or False, so with only CheckBox1 ticked the filter reads "是否盘点 = True And 是否调库 = False". An
    ''' unticked box therefore means rows where that flag is False, not that the flag is ignored.
    ''' </summary>
    Public Sub CheckedChanged_ab5b8faa(ByVal e As Foxtable.ControlEventArgs)
        Dim Filter As String
        Dim IsInventory As Boolean = e.Form.Controls("CheckBox1").Checked
        Dim IsAdjusted As Boolean = e.Form.Controls("CheckBox2").Checked

        Filter = "是否盘点 = " & IsInventory
        ' Filter already holds a non-empty string at this point, so the comparison is true and "
        ' And " is always appended.
        If Filter > "" Then
            Filter &= " And "
        End If
        Filter &= "是否调库 = " & IsAdjusted

        If Filter > "" Then
            Foxtable.GlobalProperties.Tables("库存盘点").Filter = Filter
        End If
    End Sub

    ''' <summary>
    ''' Deletes the current outbound document only if it is unaudited. The warning appears whenever
    ''' the condition fails, which includes an empty table as well as an audited row.
    ''' </summary>
    Public Sub Click_ab784783(ByVal e As Foxtable.ControlEventArgs)
        Dim CurrentRow As Foxtable.Row = Tables("出库单信息").Current
        If Foxtable.GlobalProperties.Tables("出库单信息").Rows.Count > 0 AndAlso CurrentRow("是否审核") = False Then
            Foxtable.GlobalProperties.Tables("出库单信息").Current.Locked = False
            Foxtable.GlobalProperties.Tables("出库单信息").Current.Delete()

        Else : System.Windows.Forms.MessageBox.Show("已审核单据不能删除!!", "提示", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Restores the saved category tree from Product1.foxtr in the project folder; when the file
    ''' does not exist, the load is skipped. The main table then becomes the customer table.
    ''' </summary>
    Public Sub AfterLoad_adadc4ef(ByVal e As Foxtable.FormEventArgs)
        Dim Tree As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")

        '读取保存的树形结构
        Dim ProjectFile As String = Foxtable.GlobalProperties.ProjectPath & "Product1.foxtr"
        If Foxtable.GlobalProperties.FileSys.FileExists(ProjectFile) Then
            Tree.Load(ProjectFile)
        End If
        Foxtable.GlobalProperties.MainTable = Tables("客户基本资料")
    End Sub

    ''' <summary>
    ''' Runs when the purchase payment form opens. It marks the current inbound order as audited and
    ''' adds a 采购付款 row linked to it by 入库单号, defaulting to cash and the current time. Nothing is
    ''' saved here. Button3 is enabled only while the order is not yet received.
    ''' </summary>
    Public Sub AfterLoad_add6a2ba(ByVal e As Foxtable.FormEventArgs)
        Dim row1 As Foxtable.Row = Tables("入库单信息").Current
        Dim row2 As Foxtable.Row = Tables("采购付款").AddNew()
        row1("是否审核") = True
        row2("采购单ID") = row1("入库单号")
        row2("支付方式") = "现金"
        row2("付款日期") = Now()
        If row1("是否入库") = True Then
            e.Form.Controls("Button3").Enabled = False
        Else : e.Form.Controls("Button3").Enabled = True

        End If


    End Sub

    ''' <summary>
    ''' A new loss row is added before 报损管理 opens, so the form edits that new record.
    ''' </summary>
    Public Sub Click_ae27b397(ByVal e As Foxtable.ControlEventArgs)
        '报损

        Foxtable.GlobalProperties.Tables("商品报损").AddNew()
        Foxtable.GlobalProperties.Forms("报损管理").Open()

    End Sub

    ''' <summary>
    ''' Double-clicking a category node writes the node text into the current product's 商品类型 and
    ''' closes the dropdown. Both branches assign the same value, so a node's level makes no
    ''' difference to the result.
    ''' </summary>
    Public Sub NodeMouseDoubleClick_aefef250(ByVal e As Foxtable.TreeViewEventArgs)
        Dim CurrentRow As Foxtable.Row = Foxtable.GlobalProperties.Tables("商品资料").Current
        Dim NodeName As String

        NodeName = e.Node.Text
        If e.Node.Level = 0 Then
            CurrentRow("商品类型") = NodeName
        Else
            CurrentRow("商品类型") = NodeName
        End If
        e.Form.DropDownBox.CloseDropdown()
    End Sub

    ''' <summary>
    ''' Same as the weekly expense report but grouped by year and month; rebuilding replaces the
    ''' 支出统计 table under the same name.
    ''' </summary>
    Public Sub Click_af584cf5(ByVal e As Foxtable.ControlEventArgs)
        Dim Builder As New Foxtable.GroupTableBuilder("支出统计", Foxtable.GlobalProperties.DataTables("采购付款"))
        Builder.Groups.AddDef("付款日期", DateGroupEnum.Year, "年")
        Builder.Groups.AddDef("付款日期", DateGroupEnum.Month, "月")
        Builder.Totals.AddDef("付款金额", False)
        Builder.GrandProportion = True
        Builder.SamePeriodGrowth = True
        Builder.CircleGrowth = True
        Builder.Build()
        GlobalProperties.MainTable = GlobalProperties.Tables("支出统计")


        GlobalProperties.Forms("返回").OpenTo("支出统计")

        Dim lbl As Foxtable.WinForm.Label = GlobalProperties.Forms("返回").Controls("Label1")
        lbl.Text = "采购付款"
        GlobalProperties.Forms("返回").Controls("TextBox1").Value = "提示: 统计各月支出,并计算各月的环比和同比增长率,以及该月支出占全年支出的比例."

        GlobalProperties.MainTable.Focus()

    End Sub

    ''' <summary>
    ''' Discards every unsaved change to 授权 before closing the form, so cancelling leaves the table
    ''' as it was last loaded or saved.
    ''' </summary>
    Public Sub Click_b001fe14(ByVal e As Foxtable.ControlEventArgs)
        Foxtable.GlobalProperties.DataTables("授权").RejectChanges()

        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Records an "other income" receipt. After validation it adds the receipt amount to the chosen
    ''' bank account's 金额; for example, a balance of 1000 plus a receipt of 200 becomes 1200. It
    ''' then saves the receipt row, saves the account table and closes 其他收入.
    ''' </summary>
    Public Sub Click_b00b2007(ByVal e As Foxtable.ControlEventArgs)
        Dim CurrentRow As Foxtable.Row = Tables("销售收款").Current
        Dim AccountName As String = e.Form.Controls("ComboBox3").value

        ' The checks run before any balance changes; on a missing project, amount or account the
        ' form stays open and nothing is saved.
        If Foxtable.GlobalProperties.Tables("销售收款").Current.IsNull("收款项目") Then
            System.Windows.Forms.MessageBox.Show("收款项目不能为空!")

        ElseIf Foxtable.GlobalProperties.Tables("销售收款").Current.IsNull("收款金额") Then
            System.Windows.Forms.MessageBox.Show("收款金额不能为空!")
        ElseIf Foxtable.GlobalProperties.DataTables("银行账户信息").Find("[名称] = '" & Replace(AccountName, "'", "''") & "'") Is Nothing Then
            System.Windows.Forms.MessageBox.Show("银行账户不能为空!")

        Else
            Dim AccountRow As Foxtable.DataRow
            AccountRow = Foxtable.GlobalProperties.DataTables("银行账户信息").Find("[名称] = '" & Replace(AccountName, "'", "''") & "'")
            AccountRow("金额") = AccountRow("金额") + CurrentRow("收款金额")
            ' The receipt row is saved before the account table; both saves must happen for the
            ' balance change to persist.
            Foxtable.GlobalProperties.Tables("销售收款").Current.Save()
            Foxtable.GlobalProperties.DataTables("银行账户信息").Save()
            Foxtable.GlobalProperties.Forms("其他收入").Close()
        End If


    End Sub

    ''' <summary>
    ''' Builds an exact-match filter on all three flags of 入库单信息. For example, ticking only
    ''' CheckBox1 and CheckBox3 gives "是否审核 = True And 是否结账 = False And 是否入库 = True". Each If test
    ''' sees a non-empty string, so both " And " joins are always added.
    ''' </summary>
    Public Sub CheckedChanged_b1703d39(ByVal e As Foxtable.ControlEventArgs)
        Dim Filter As String
        Dim IsApproved As Boolean = e.Form.Controls("CheckBox1").Checked
        Dim IsSettled As Boolean = e.Form.Controls("CheckBox2").Checked
        Dim IsReceived As Boolean = e.Form.Controls("CheckBox3").Checked


        '过滤采购订单
        Filter = "是否审核 = " & IsApproved

        If Filter > "" Then
            Filter &= " And "
        End If
        Filter &= "是否结账 = " & IsSettled

        If Filter > "" Then
            Filter &= " And "
        End If
        Filter &= "是否入库 = " & IsReceived

        If Filter > "" Then
            Foxtable.GlobalProperties.Tables("入库单信息").Filter = Filter
        End If

    End Sub

    ''' <summary>
    ''' Opens income statistics with the sales receipt table as the main table.
    ''' </summary>
    Public Sub Click_b1fd15b5(ByVal e As Foxtable.ControlEventArgs)
        Foxtable.GlobalProperties.Forms("收入统计").Open()
        Foxtable.GlobalProperties.MainTable = Foxtable.GlobalProperties.Tables("销售收款")

    End Sub

    ''' <summary>
    ''' Mirror of the purchase payment loader for sales. It marks the current outbound order as
    ''' audited and adds an unsaved 销售收款 row carrying its 出库单号, cash and the current time. Button3
    ''' stays enabled only while the goods have not been shipped.
    ''' </summary>
    Public Sub AfterLoad_b2568b09(ByVal e As Foxtable.FormEventArgs)
        Dim row1 As Foxtable.Row = Tables("出库单信息").Current
        Dim row2 As Foxtable.Row = Tables("销售收款").AddNew()
        row1("是否审核") = True
        row2("出库单号") = row1("出库单号")
        row2("支付方式") = "现金"
        row2("收款日期") = Now()
        If row1("是否出库") = True Then
            e.Form.Controls("Button3").Enabled = False
        Else : e.Form.Controls("Button3").Enabled = True

        End If

    End Sub

    ''' <summary>
    ''' A new inbound header row is added before 入库单管理 opens, so the form starts on a fresh purchase
    ''' order.
    ''' </summary>
    Public Sub Click_b3f7ae46(ByVal e As Foxtable.ControlEventArgs)
        Foxtable.GlobalProperties.Tables("入库单信息").AddNew()
        Foxtable.GlobalProperties.Forms("入库单管理").Open()


    End Sub

    ''' <summary>
    ''' Only an unaudited current 商品拆分 row is unlocked and opened in 拆分管理; with an empty table the
    ''' AndAlso check stops before reading the row.
    ''' </summary>
    Public Sub Click_b4052c35(ByVal e As Foxtable.ControlEventArgs)
        Dim CurrentRow As Foxtable.Row = Tables("商品拆分").Current
        If Foxtable.GlobalProperties.Tables("商品拆分").Rows.Count > 0 AndAlso CurrentRow("是否审核") = False Then
            Foxtable.GlobalProperties.Tables("商品拆分").Current.Locked = False
            Foxtable.GlobalProperties.Forms("拆分管理").Open()
        End If
    End Sub

    ''' <summary>
    ''' Same preparation as the 商品整合 editor, applied to 商品拆分 and its 拆分明细 lines keyed by 拆分单号.
    ''' </summary>
    Public Sub AfterLoad_b63e9890(ByVal e As Foxtable.FormEventArgs)
        Dim row1 As Foxtable.Row = Tables("商品拆分").Current
        If row1 IsNot Nothing Then row1("拆分日期") = Now()

        '更新明细表的筛选
        Dim Detail As Foxtable.Table = Tables("拆分明细")
        With Tables("商品拆分")
            If .Current Is Nothing Then
                '当主表没有数据时，关闭子表的显示
                Detail.Filter = "False"
            Else
                '定位到当前行时，设置子表的过滤
                Detail.Filter = "拆分单号 = " & .Current("拆分单号")
            End If
        End With

        e.Form.Controls("Button8").Enabled = False
        e.Form.Controls("Button7").Enabled = False

    End Sub

End Module
