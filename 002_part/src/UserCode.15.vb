' Event handlers for the forms and controls of a Foxtable project. They reach shared state through
' the global Tables, DataTables and Forms collections and the MainTable property. Entry forms are
' opened after a new row is added and closed after the current row's edits are rejected. Other
' handlers filter child tables, validate and post bank transactions, save transfer and overflow
' documents with their details, apply stocktake counts to stock, and build a cross-tab or subtotal
' view. Two of them fill Excel templates into the Reports folder and preview them. Option Compare
' Text makes this module's string comparisons ignore case.
Option Compare Text

Imports Foxtable
Imports Foxtable.GlobalProperties

Partial Public Module UserCode

    ''' <summary>
    ''' Adding the row first makes it the current 商品报溢 row by the time 报溢管理 opens.
    ''' </summary>
    Public Sub Click_c6d3e8f8(ByVal e As ControlEventArgs)
        Tables("商品报溢").AddNew()
        Forms("报溢管理").Open()
    End Sub

    ''' <summary>
    ''' Links the detail grid to the selected document: without a current 入库单信息 row the filter is
    ''' cleared and every row shows; otherwise only the matching rows show.
    ''' </summary>
    Public Sub AfterLoad_c93a41d0(ByVal e As FormEventArgs)
        Dim table2 As Table = Tables("入库单信息_Table2")
        Dim table1 As Table = Tables("入库单信息")

        If table1.Current Is Nothing Then
            table2.Filter = False
        Else
            ' The key is concatenated without quotes, so 入库单号 1005 gives the expression "采购单ID =
            ' 1005".
            table2.Filter = "采购单ID = " & table1.Current("入库单号")
        End If

        ' The grid is made read-only after the filter is set, on every load.
        Tables("入库单信息_Table2").AllowEdit = False
    End Sub

    ''' <summary>
    ''' A False result from the net20sp1 function stops the handler before any file is written.
    ''' </summary>
    Public Sub Click_caa78008(ByVal e As ControlEventArgs)
        If Functions.Execute("net20sp1") = False Then
            Exit Sub
        End If
        ' The template in Attachments is built and then saved under Reports with the same file
        ' name, overwriting the earlier output each time.
        Dim book As Foxtable.XLS.Book = New Foxtable.XLS.Book(ProjectPath & "Attachments\出库单.xls")
        Dim xlsPath As String = ProjectPath & "Reports\出库单.xls"

        book.Build()

        book.Save(xlsPath)

        Dim app As Microsoft.Office.Interop.Excel.Application = New Microsoft.Office.Interop.Excel.ApplicationClass
        Dim wb As Microsoft.Office.Interop.Excel.Workbook = app.Workbooks.Open(xlsPath)
        Dim ws As Microsoft.Office.Interop.Excel.Worksheet = wb.Worksheets(1)
        ' Excel is made visible so the print preview window can be seen; Quit is called only after
        ' PrintPreview returns.
        app.Visible = True

        ws.PrintPreview()
        app.Quit()
    End Sub

    ''' <summary>
    ''' Reject discards the unsaved edits of the current 商品资料 row before 修改商品 closes.
    ''' </summary>
    Public Sub Click_cab5321b(ByVal e As ControlEventArgs)
        Tables("商品资料").Current.Reject()
        Forms("修改商品").Close()
    End Sub

    Public Sub Click_cb0f4b85(ByVal e As ControlEventArgs)
        ' The check counts rows rather than testing Current; the row is unlocked first because a
        ' locked row cannot be deleted.
        If Tables("相关联系人").Rows.Count > 0 Then
            Tables("相关联系人").Current.Locked = False
            Tables("相关联系人").Current.Delete()
        End If
    End Sub

    Public Sub Click_cc3fc0a7(ByVal e As ControlEventArgs)
        ' The checks run in order and stop at the first failure: operation type, amount, then an
        ' account in 银行账户信息 whose 名称 equals ComboBox2's text.
        If Tables("存取款信息").Current.IsNull("操作类型") Then
            MessageBox.Show("操作类型不能为空!")
            Exit Sub
        ElseIf Tables("存取款信息").Current.IsNull("金额") Then
            MessageBox.Show("金额不能为空!")
            Exit Sub
        ElseIf DataTables("银行账户信息").Find("[名称] = '" & e.Form.Controls("ComboBox2").value & "'") Is Nothing Then
            MessageBox.Show("银行账户不能为空!")
            Exit Sub
        End If

        ' Amount, account and operation are read from the form controls, not from the row fields
        ' checked above.
        Dim amount As Double = e.Form.Controls("TextBox1").value

        Dim accountName As String = e.Form.Controls("ComboBox2").value

        Dim operation As String = e.Form.Controls("ComboBox1").value

        Dim row As DataRow = DataTables("银行账户信息").Find("[名称] = '" & accountName & "'")
        ' A balance of 500 with 取款 of 120 becomes 380, and 存款 of 120 gives 620. Any other
        ' operation text leaves the balance unchanged, but the record is still saved and locked.
        ' Only the 存取款信息 row is saved in this handler.
        Select Case operation
            Case "取款"
                row("金额") = row("金额") - amount
            Case "存款"
                row("金额") = row("金额") + amount
        End Select

        Tables("存取款信息").Current.Save()
        ' Locking after the save keeps a posted transaction from being edited once its amount has
        ' been applied to the account.
        Tables("存取款信息").Current.Locked = True
        Forms("添加存取款").Close()
    End Sub

    ''' <summary>
    ''' When a form loads, every other opened form bound to the same table is closed. 导航 and the
    ''' loading form itself are excluded.
    ''' </summary>
    Public Sub AfterLoad_ccbdc781(ByVal e As FormEventArgs)
        For Each f As WinForm.Form In Forms
            If f.TableName = e.Form.TableName Then
                If (f.Opened AndAlso f.Name <> "导航" AndAlso f.Name <> e.Form.Name) Then
                    f.Close()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same flow as the 出库单 handler, using the 入库单 template and output path.
    ''' </summary>
    Public Sub Click_cea6b807(ByVal e As ControlEventArgs)
        If Functions.Execute("net20sp1") = False Then
            Exit Sub
        End If
        Dim book As Foxtable.XLS.Book = New Foxtable.XLS.Book(ProjectPath & "Attachments\入库单.xls")
        Dim xlsPath As String = ProjectPath & "Reports\入库单.xls"

        book.Build()

        book.Save(xlsPath)

        Dim app As Microsoft.Office.Interop.Excel.Application = New Microsoft.Office.Interop.Excel.ApplicationClass
        Dim wb As Microsoft.Office.Interop.Excel.Workbook = app.Workbooks.Open(xlsPath)
        Dim ws As Microsoft.Office.Interop.Excel.Worksheet = wb.Worksheets(1)
        app.Visible = True

        ws.PrintPreview()
        app.Quit()
    End Sub

    Public Sub AfterLoad_cf33b20c(ByVal e As FormEventArgs)
        Dim tv As WinForm.TreeView = e.Form.Controls("TreeView1")
        Dim path As String = ProjectPath & "Product.foxtr"
        ' The tree keeps its designed nodes when Product.foxtr does not exist.
        If FileSys.FileExists(path) Then
            tv.Load(path)
        End If
        ' This reads a control on 拆分管理, so that form must be open. Warehouse W01 gives the filter
        ' "仓库ID = 'W01'".
        Dim warehouseId As String = Forms("拆分管理").Controls("ComboBox1").value
        Tables("拆分商品_Table1").Filter = "仓库ID = '" & warehouseId & "'"

    End Sub

    Public Sub Click_cf3f4628(ByVal e As ControlEventArgs)
        ' Quarters of 日期 become the columns and each 仓库ID and 入库单类型 pair becomes a row. Each cell
        ' sums 实付总金额 and 欠款金额, with subtotals and proportions added in both directions.
        Dim b As New CrossTableBuilder("入库单统计", DataTables("入库单信息"))

        '定义水平分组
        b.HGroups.AddDef("日期", DateGroupEnum.Quarter, "季")
        '定义垂直分组
        b.VGroups.AddDef("仓库ID")
        '定义垂直分组
        b.VGroups.AddDef("入库单类型")
        '定义统计数据
        b.Totals.AddDef("实付总金额", "实付总金额", False)
        '定义统计数据
        b.Totals.AddDef("欠款金额", "欠款金额", False)

        '在每一列统计数据后面插入横向小计
        b.HorizontalTotal = True
        '在每一行统计数据后面插入纵向小计
        b.VerticalTotal = True

        '在每一列统计数据后面插入横向占比
        b.HorizontalProportion = True
        '在每一行统计数据后面插入纵向占比
        b.VerticalProportion = True

        '生成交叉统计表
        b.Build()
        ' The generated table becomes the main table before 返回 opens docked to it and is filled
        ' with a label and hint text.
        MainTable = Tables("入库单统计")

        Forms("返回").OpenTo("入库单统计")
        Dim lab As WinForm.Label = Forms("返回").Controls("Label1")
        lab.Text = "入库单信息"
        Forms("返回").Controls("TextBox1").Value = "提示: 统计各季度入库单支出总金额和欠款金额,并计算各季度的环比和同比增长率,以及该季度占全年入库单的比例."

        MainTable.Focus()
    End Sub

    Public Sub Click_cfc7aa8d(ByVal e As ControlEventArgs)
        ' Same pattern as the overflow button: add the 商品资料 row, then open its entry form.
        Tables("商品资料").AddNew()
        Forms("添加商品").Open()
    End Sub

    Public Sub Click_d09eaacd(ByVal e As ControlEventArgs)
        ' Discards unsaved changes to the current 商品整合 row before closing its form.
        Tables("商品整合").Current.Reject()
        Forms("整合管理").Close()
    End Sub

    Public Sub Click_d0d3b15e(ByVal e As ControlEventArgs)
        ' Saving requires at least one 调拨明细 row carrying this 调拨单号. The key is inserted unquoted,
        ' so 12 gives "调拨单号 = 12".
        Dim key As String = e.Form.Controls("TextBox1").value
        Dim row1 As DataRow = DataTables("调拨明细").Find("调拨单号 = " & key)
        Dim row2 As Row = Tables("商品调拨").Current
        If Not row1 Is Nothing Then

            Dim total As String = e.Form.Controls("TextBox4").value
            ' The total shown in TextBox4 is copied into the header. The header and all detail
            ' rows are then saved, and the header is locked.
            row2("总金额") = total
            Tables("商品调拨").Current.Save()
            DataTables("调拨明细").Save()
            Tables("商品调拨").Current.Locked = True
            e.Form.Controls("Button4").Enabled = True
            e.Form.Controls("Button5").Enabled = False
            e.Form.Controls("Button8").Enabled = True
            e.Form.Controls("Button7").Enabled = True
            MessageBox.Show("已保存!!")
        Else
            MessageBox.Show("调拨商品不能为空!!")
        End If

    End Sub

    Public Sub Click_d147f3a3(ByVal e As ControlEventArgs)
        ' Opens the form and makes 入库单信息 the main table.
        Forms("入库单信息").Open()
        MainTable = Tables("入库单信息")
    End Sub

    Public Sub Click_d216cb91(ByVal e As ControlEventArgs)
        Dim warehouseId As String = e.Form.Controls("ComboBox6").value
        If warehouseId Is Nothing Then
            MessageBox.Show("存放仓库不能为空!")
            Exit Sub
        End If
        Dim row1 As Row = Tables("商品资料").Current.Clone

        Dim productCode As String = e.Form.Controls("TextBox1").value

        Dim quantity As String = e.Form.Controls("NumericComboBox3").value

        ' Warehouse W01 and code P100 give "[仓库ID]  = 'W01'And [商品编号] = 'P100'". A match means the
        ' product is already stocked there, so the current row is rejected and nothing is saved.
        Dim row2 As DataRow = DataTables("商品资料").Find("[仓库ID]  = '" & warehouseId & "'And [商品编号] = '" & productCode & "'")

        If Not row2 Is Nothing Then
            MessageBox.Show("此仓库已经有此种商品!")
            Tables("商品资料").Current.Reject()
            Exit Sub

        End If
        row1("库存数量") = quantity
        row1("仓库ID") = warehouseId

        Tables("商品资料").Current.Save()
    End Sub

    Public Sub Click_d30adb7f(ByVal e As ControlEventArgs)
        ' Same save rule as the transfer handler, keyed on 报溢单号, with no total copied.
        Dim key As String = e.Form.Controls("TextBox1").value
        Dim row1 As DataRow = DataTables("报溢明细").Find("报溢单号 = " & key)
        Dim row2 As Row = Tables("商品报溢").Current
        If Not row1 Is Nothing Then

            Tables("商品报溢").Current.Save()
            DataTables("报溢明细").Save()
            Tables("商品报溢").Current.Locked = True
            e.Form.Controls("Button4").Enabled = True
            e.Form.Controls("Button5").Enabled = False
            e.Form.Controls("Button8").Enabled = True
            e.Form.Controls("Button7").Enabled = True
            MessageBox.Show("已保存!!")
        Else
            MessageBox.Show("报溢商品不能为空!!")
        End If
    End Sub

    Public Sub Enter_d3e7c61f(ByVal e As ControlEventArgs)
        Dim combo As WinForm.ComboBox = e.Form.Controls("ComboBox2")
        ' The list is rebuilt from the 职位 values already in 相关联系人 each time the box gets focus, so
        ' newly entered positions appear.
        combo.ComboList = DataTables("相关联系人").GetComboListString("职位")
    End Sub

    Public Sub Click_d457c6eb(ByVal e As ControlEventArgs)
        Dim table As Table = Tables("销售收款")
        ' Old groups are cleared so repeated clicks don't stack subtotals.
        table.SubtotalGroups.Clear()
        table.GroupAboveData = True
        table.TreeVisible = True

        table.SpillNode = True

        Dim sg As SubtotalGroup = New SubtotalGroup()
        sg.Aggregate = AggregateEnum.Sum
        sg.GroupOn = "支付方式"
        sg.TotalOn = "收款金额"
        ' In "{0} 小计", {0} is replaced by each 支付方式 value.
        sg.Caption = "{0} 小计"
        table.SubtotalGroups.Add(sg)

        sg = New SubtotalGroup()
        sg.Aggregate = AggregateEnum.Sum
        ' The "*" group treats all rows as one group, which yields the grand total of 收款金额.
        sg.GroupOn = "*"
        sg.TotalOn = "收款金额"
        sg.Caption = "总计"
        table.SubtotalGroups.Add(sg)

        table.Subtotal(False)

        table.ResumeRedraw()

        ' Scrolls to the last row, counted with subtotal rows included.
        table.ShowCell(table.Rows.Count(True) - 1, 0)
    End Sub

    Public Sub Click_d57c6ab7(ByVal e As ControlEventArgs)
        Dim tv As WinForm.TreeView = e.Form.Controls("TreeView1")
        Dim node As WinForm.TreeNode = tv.SelectedNode
        If Not node Is Nothing Then
            ' Without a selected node nothing moves; focus returns to the tree either way.
            node.MoveUp()
        End If

        tv.Select()
    End Sub

    Public Sub Click_d5a65878(ByVal e As ControlEventArgs)

        ' ComboBox1 names the customer field and TextBox1 gives the value to match.
        Dim fieldName As String = e.Form.Controls("ComboBox1").value
        Dim ftr As String

        Dim ta As Object = e.Form.Controls("TextBox1")
        Select Case fieldName
            Case "客户名称"
                If ta.Value IsNot Nothing Then
                    ' Single quotes are doubled so the expression stays valid: O'Neil gives 客户名称 =
                    ' 'O''Neil'.
                    ftr = "客户名称 = " & "'" & Replace(ta.Value, "'", "''") & "'"
                Else
                    Tables("客户基本资料").ApplyFilter = False
                End If
            Case "联系电话"
                If ta.Value IsNot Nothing Then
                    ftr = "联系电话 = " & "'" & Replace(ta.Value, "'", "''") & "'"
                Else
                    Tables("客户基本资料").ApplyFilter = False
                End If
            Case "所属区域"
                If ta.Value IsNot Nothing Then
                    ftr = "所属区域 = " & "'" & Replace(ta.Value, "'", "''") & "'"
                Else
                    Tables("客户基本资料").ApplyFilter = False
                End If
            Case "客户类型"
                If ta.Value IsNot Nothing Then
                    ftr = "客户类型 = " & "'" & Replace(ta.Value, "'", "''") & "'"
                Else
                    Tables("客户基本资料").ApplyFilter = False
                End If
            Case "客户阶段"
                If ta.Value IsNot Nothing Then
                    ftr = "客户阶段 = " & "'" & Replace(ta.Value, "'", "''") & "'"
                Else
                    Tables("客户基本资料").ApplyFilter = False
                End If
            Case "客户来源"
                If ta.Value IsNot Nothing Then
                    ftr = "客户来源 = " & "'" & Replace(ta.Value, "'", "''") & "'"
                Else
                    Tables("客户基本资料").ApplyFilter = False
                End If
            Case "折扣等级"
                If ta.Value IsNot Nothing Then
                    ftr = "折扣等级 = " & "'" & Replace(ta.Value, "'", "''") & "'"
                Else
                    Tables("客户基本资料").ApplyFilter = False
                End If
        End Select

        ' An empty box or an unlisted field leaves ftr as Nothing, which compares equal to "", so
        ' the current filter is left alone.
        If ftr > "" Then
            Tables("客户基本资料").Filter = ftr
        End If
    End Sub

    Public Sub TextChanged_d5f0b47b(ByVal e As ControlEventArgs)
        Dim combo As WinForm.ComboBox = e.Form.Controls("ComboBox2")
        ' The 单位 list is refreshed both on text change and on focus, so it reflects the latest
        ' 商品资料 values.
        combo.ComboList = DataTables("商品资料").GetComboListString("单位")
    End Sub

    Public Sub Enter_d5f0b47b(ByVal e As ControlEventArgs)
        Dim combo As WinForm.ComboBox = e.Form.Controls("ComboBox2")
        combo.ComboList = DataTables("商品资料").GetComboListString("单位")
    End Sub

    Public Sub Click_d78d7b0b(ByVal e As ControlEventArgs)
        Dim tv As WinForm.TreeView = e.Form.Controls("TreeView1")
        Dim path As String = ProjectPath & "Product1.foxtr"
        ' Writes the tree structure to Product1.foxtr in the project folder.
        tv.Save(path, False)
    End Sub

    Public Sub Click_d9f36438(ByVal e As ControlEventArgs)
        ' Starting a process with a web address opens it with the system's default handler.
        Dim p As New Foxtable.Process
        p.File = "http://www.vendor.example/"
        p.Start()
    End Sub

    Public Sub Click_db46f067(ByVal e As ControlEventArgs)
        ' Only users in the 调库 role may apply a stocktake, and the 是否调库 flag allows it once per
        ' stocktake.
        If GlobalProperties.User.IsRole("调库") Then
            Dim row1 As Row = Tables("库存盘点").Current
            If row1.Item("是否调库") = False Then
                ' The flag is set, the button disabled and the save below run only when the
                ' stocktake has detail rows.
                Dim key As Integer = e.Form.Controls("TextBox1").value
                ' TextBox1 is converted to Integer; non-numeric text makes the conversion throw.
                Dim list As List(Of DataRow) = DataTables("盘点明细").Select("盘点单号 =" & key)
                If list.Count > 0 Then
                    row1.Item("是否调库") = True
                    e.Form.Controls("Button10").Enabled = False
                    For Each row As DataRow In list
                        ' For each counted item, the matching product in the stocktake's warehouse
                        ' has its stock overwritten by 盘点数. A count of 37 sets the stock to 37
                        ' whatever it was before. Items with no matching product are skipped.
                        Dim row2 As DataRow = DataTables("商品资料").Find("[仓库ID]  = '" & row1.Item("仓库ID") & "'And [商品编号] = '" & row.Item("货品编号") & "'")
                        If Not row2 Is Nothing Then
                            row2.Item("库存数量") = row.Item("盘点数")
                        End If
                    Next
                    ' Both the stock changes and the header carrying the flag are saved here.
                    DataTables("商品资料").Save()
                    Tables("库存盘点").Current.Save()
                End If
            Else
                MessageBox.Show("应经调整入库,请勿重复操作!!!")
            End If
        Else
            MessageBox.Show("你无调库权限!")
        End If
    End Sub
End Module
