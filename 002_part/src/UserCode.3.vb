' Event handlers for the goods, stock-in, payment, staff, customer and warehouse forms: they check
' required fields on the current row before saving or opening another form, build row filters from
' a field picker and a text box, post purchase payments against an inbound order and a bank
' account, and delete, lock or roll back the current row. No handler keeps state of its own; each
' one reads and writes the Current row of a named table, so the row the user last selected decides
' what it changes. Option Compare Text makes every string comparison here, including the
' `FilterText > ""` checks, ignore case.
Option Compare Text
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Drawing
Imports Foxtable.Utils
Imports Foxtable.ScriptCode
Imports Foxtable
Imports Foxtable.WinForm
Imports Excel = Microsoft.Office.Interop.Excel

Partial Public Module UserCode


#Region ""

#Region ""

#Region ""

#Region ""

#Region ""

''' <summary>
''' 按钮单击,用Sub关键字声明过程
''' </summary>
Sub Click_24aa2f4c(ByVal e As Foxtable.ControlEventArgs)
    ' The checks run in order and stop at the first empty field, so only one message is shown; the
    ' split form opens only when both the warehouse and the item code are set.
    If Tables("商品拆分").Current.IsNull("仓库ID") Then
        MessageBox.Show("拆分仓库不能为空!")
    ElseIf Tables("商品拆分").Current.IsNull("商品编号") Then
        MessageBox.Show("商品编号不能为空!")
    Else
        Forms("拆分商品").Open(Integer.MaxValue, Integer.MaxValue)
    End If
End Sub

''' <summary>
''' 按钮单击,用Sub关键字声明过程
''' </summary>
Sub Click_250c0f86(ByVal e As Foxtable.ControlEventArgs)
    ' Both values are read before validation; an unselected warehouse combo gives Nothing, which
    ' the last ElseIf catches.
    Dim strWareHouseID As String = e.Form.Controls("ComboBox6").value '仓库ID
    Dim strTotalStock As String = e.Form.Controls("NumericComboBox3").value '库存数量
    Dim r As Row = Tables("商品资料").Current
    If Tables("商品资料").Current.IsNull("商品编号") Then
        MessageBox.Show("商品编号不能为空!")
    ElseIf Tables("商品资料").Current.IsNull("商品类型") Then
        MessageBox.Show("商品类型不能为空!")
    ElseIf Tables("商品资料").Current.IsNull("商品名称") Then
        MessageBox.Show("商品名称不能为空!")
    ElseIf strWareHouseID Is Nothing Then
        MessageBox.Show("存放仓库不能为空!")
    Else
        '动态保存单元格的值
        r("仓库ID") = strWareHouseID
        ' The combo values are copied into the row before Save so they are stored with it; the row
        ' is then locked so it can't be edited further, and the edit form closes.
        r("库存数量") = strTotalStock
        Tables("商品资料").Current.Save()
        Tables("商品资料").Current.Locked = True
        Forms("修改商品").close()
    End If
End Sub

''' <summary>
''' 节点双击
''' </summary>
Sub NodeMouseDoubleClick_25926840(ByVal e As Foxtable.TreeViewEventArgs)
    Dim strWarehouse As String
    Dim strGoods As String
    strWarehouse = Forms("整合管理").Controls("ComboBox1").value
    strGoods = e.Node.Text
    ' A root node (level 0) shows every item in the selected warehouse; a deeper node adds its own
    ' text as the goods type, e.g. node "饮料" with warehouse "W1" gives "[商品类型] = '饮料' And [仓库ID] =
    ' 'W1'".
    If e.Node.Level = 0 Then
        Tables("被整合商品_Table1").Filter = "[仓库ID] = '" & strWarehouse & "'"
    Else
        Tables("被整合商品_Table1").Filter = "[商品类型] = '" & strGoods & "' And [仓库ID] = '" & strWarehouse & "'"
    End If
End Sub

''' <summary>
''' 按钮单击,用Sub关键字声明过程
''' </summary>
Sub Click_25b0424a(ByVal e As Foxtable.ControlEventArgs)
    Dim FilterText As String
    Dim strKey As String = e.Form.Controls("ComboBox1").value
    Dim txtKey As Object = e.Form.Controls("TextBox1")
    ' ComboBox1 picks the column and TextBox1 supplies the value; a pick that matches no Case
    ' leaves FilterText as Nothing, so nothing changes.
    Select Case strKey
        Case "姓名"
            If txtKey.Value IsNot Nothing Then
                ' Single quotes are doubled so the value stays one literal, e.g. O'Neil becomes
                ' '姓名 = 'O''Neil''.
                FilterText = "姓名 = '" & Replace(txtKey.Value, "'", "''") & "'"
            Else
                ' An empty text box removes the current filter instead of setting one; FilterText
                ' stays Nothing, so the later Filter assignment is skipped.
                Tables("员工信息").ApplyFilter = False
            End If
        Case "学历"
            If txtKey.Value IsNot Nothing Then
                FilterText = "学历 = '" & Replace(txtKey.Value, "'", "''") & "'"
            Else
                Tables("员工信息").ApplyFilter = False
            End If
        Case "所属区域"
            If txtKey.Value IsNot Nothing Then
                FilterText = "所属区域 = '" & Replace(txtKey.Value, "'", "''") & "'"
            Else
                Tables("员工信息").ApplyFilter = False
            End If
        Case "身份证号"
            If txtKey.Value IsNot Nothing Then
                FilterText = "身份证号 = '" & Replace(txtKey.Value, "'", "''") & "'"
            Else
                Tables("员工信息").ApplyFilter = False
            End If
    End Select

    '如果有查找条件,设置筛选条件
    If FilterText > "" Then
        Tables("员工信息").Filter = FilterText
    End If
End Sub

''' <summary>
''' 按钮单击,用Sub关键字声明过程
''' </summary>
Sub Click_25bd0ef5(ByVal e As Foxtable.ControlEventArgs)
    ' Only users with the 付款 role can post a payment; everyone else sees a refusal and no row is
    ' touched.
    If User.IsRole("付款") Then
        Dim row1 As Row = Tables("入库单信息").Current
        Dim row2 As Foxtable.Row = Tables("采购付款").Current
        If Tables("采购付款").Current.IsNull("付款金额") Then
            MessageBox.Show("付款金额不能为空!")
        ElseIf DataTables("银行账户信息").Find("[名称] = '" & e.Form.Controls("ComboBox3").value & "'", "", 0) Is Nothing Then
            MessageBox.Show("银行账户不能为空!")
        Else
            ' Owed amount minus payment decides settlement: owed 1000, paid 300 leaves 700, which
            ' is still positive, so unsettled; paying 1000 leaves 0, which marks it settled.
            row1("欠款金额") = row1("欠款金额") - row2("付款金额")
            If row1("欠款金额") > 0 Then
                row1("是否结账") = False
            Else
                row1("是否结账") = True
            End If
            Dim strBankName As String = e.Form.Controls("ComboBox3").value
            Dim bankRow As Foxtable.DataRow = DataTables("银行账户信息").Find("[名称] = '" & strBankName & "'", "", 0)
            ' The same payment amount is taken from the account balance, so the order and the
            ' account move together.
            bankRow("金额") = bankRow("金额") - row2("付款金额")
            ' The order row, the payment row and the whole bank table are saved before the form
            ' closes, so all three changes are written in one click.
            Tables("入库单信息").Current.Save()
            Tables("采购付款").Current.Save()
            DataTables("银行账户信息").Save()
            Forms("采购付款").close()
        End If
    Else
        MessageBox.Show("你无付款权限!")
    End If
End Sub

''' <summary>
''' 按钮单击,用Sub关键字声明过程
''' </summary>
Sub Click_25c8b84d(ByVal e As Foxtable.ControlEventArgs)
    Dim FilterText As String
    Dim strKey As String = e.Form.Controls("ComboBox1").value
    Dim txtKey As Object = e.Form.Controls("TextBox1")
    Select Case strKey
        Case "商品编号"
            ' Unlike the staff search, these values are inserted without doubling quotes.
            If txtKey.Value IsNot Nothing Then
                FilterText = "商品编号 = '" & txtKey.Value & "'"
            Else
                Tables("商品资料").ApplyFilter = False
            End If
        Case "商品名称"
            If txtKey.Value IsNot Nothing Then
                FilterText = "商品名称 = '" & txtKey.Value & "'"
            Else
                Tables("商品资料").ApplyFilter = False
            End If
        Case "所属仓库"
            If txtKey.Value IsNot Nothing Then
                FilterText = "仓库ID = '" & txtKey.Value & "'"
            Else
                Tables("商品资料").ApplyFilter = False
            End If
        Case "条形码"
            If txtKey.Value IsNot Nothing Then
                FilterText = "条形码 = '" & txtKey.Value & "'"
            Else
                Tables("商品资料").ApplyFilter = False
            End If
        Case "拼音码"
            If txtKey.Value IsNot Nothing Then
                FilterText = "拼音码 = '" & txtKey.Value & "'"
            Else
                Tables("商品资料").ApplyFilter = False
            End If
    End Select

    '如果有查找条件,设置筛选条件
    If FilterText > "" Then
        Tables("商品资料").Filter = FilterText
    End If
End Sub

''' <summary>
''' 按钮单击,用Sub关键字声明过程
''' </summary>
Sub Click_26604627(ByVal e As Foxtable.ControlEventArgs)
    Dim r As Row
    r = Tables("商品报溢").Current
    ' Rows.Count > 0 keeps Current from being used on an empty table, and only unaudited overflow
    ' records can be removed.
    If Tables("商品报溢").Rows.Count > 0 AndAlso r("是否审核") = False Then
        ' The lock is cleared first because saved rows are locked elsewhere in this module.
        Tables("商品报溢").Current.Locked = False
        Tables("商品报溢").Current.Delete()
    End If
End Sub

''' <summary>
''' 按钮单击,用Sub关键字声明过程
''' </summary>
Sub Click_267aca41(ByVal e As Foxtable.ControlEventArgs)
    Dim strWareHouseID As String = e.Form.Controls("ComboBox6").value '仓库ID
    Dim strTotalStock As String = e.Form.Controls("NumericComboBox3").value '库存数量
    Dim r As Row = Tables("商品资料").Current
    ' Same validation and save as the edit-goods handler above, but this one leaves the form open
    ' after saving.
    If Tables("商品资料").Current.IsNull("商品编号") Then
        MessageBox.Show("商品编号不能为空!")
    ElseIf Tables("商品资料").Current.IsNull("商品类型") Then
        MessageBox.Show("商品类型不能为空!")
    ElseIf Tables("商品资料").Current.IsNull("商品名称") Then
        MessageBox.Show("商品名称不能为空!")
    ElseIf strWareHouseID Is Nothing Then
        MessageBox.Show("存放仓库不能为空!")
    Else
        '动态保存单元格的值
        r("仓库ID") = strWareHouseID
        r("库存数量") = strTotalStock
        Tables("商品资料").Current.Save()
        Tables("商品资料").Current.Locked = True
    End If
End Sub

''' <summary>
''' 按钮单击,用Sub关键字声明过程
''' </summary>
Sub Click_26e6cf8e(ByVal e As Foxtable.ControlEventArgs)
    ' Reject rolls back the unsaved edits to the current payment row, so closing works as a
    ' cancel.
    Tables("采购付款").Current.Reject
    Forms("采购付款").Close
End Sub

''' <summary>
''' 按钮单击,用Sub关键字声明过程
''' </summary>
Sub Click_27cc1073(ByVal e As Foxtable.ControlEventArgs)
    Forms("出库商品").Open(Integer.MaxValue, Integer.MaxValue)
End Sub

''' <summary>
''' 按钮单击,用Sub关键字声明过程
''' </summary>
Sub Click_282f3dbf(ByVal e As Foxtable.ControlEventArgs)
    Dim FilterText As String
    Dim strKey As String = e.Form.Controls("ComboBox1").value
    Dim txtKey As Object = e.Form.Controls("TextBox1")
    Select Case strKey
        Case "整合单号"
            If txtKey.Value IsNot Nothing Then
                ' The order number is inserted without quotes, so it is compared as a number, e.g.
                ' 123 gives "整合单号 = 123".
                FilterText = "整合单号 = " & txtKey.Value
            Else
                Tables("商品整合").ApplyFilter = False
            End If
        Case "商品编号"
            If txtKey.Value IsNot Nothing Then
                FilterText = "商品编号 = '" & txtKey.Value & "'"
            Else
                Tables("商品整合").ApplyFilter = False
            End If
        Case "商品名称"
            If txtKey.Value IsNot Nothing Then
                FilterText = "商品名称 = '" & txtKey.Value & "'"
            Else
                Tables("商品整合").ApplyFilter = False
            End If
        Case "经手人"
            If txtKey.Value IsNot Nothing Then
                FilterText = "经手人 = '" & txtKey.Value & "'"
            Else
                Tables("商品整合").ApplyFilter = False
            End If
    End Select

    '如果有查找条件,设置筛选条件
    If FilterText > "" Then
        Tables("商品整合").Filter = FilterText
    End If
End Sub

''' <summary>
''' CheckedChanged事件过程
''' </summary>
Sub CheckedChanged_292c0a9a(ByVal e As Foxtable.ControlEventArgs)
    Dim filterText As String
    Dim isAudited As Boolean = e.Form.Controls("CheckBox1").Checked
    Dim isSettled As Boolean = e.Form.Controls("CheckBox2").Checked
    Dim isShipped As Boolean = e.Form.Controls("CheckBox3").Checked
    ' All three boxes always take part: each Boolean is written as True or False, and filterText
    ' is never empty after the first assignment, so " And " is always added, e.g. "是否审核 = True And
    ' 是否结账 = False And 是否出库 = False".
    filterText = "是否审核 = " & isAudited
    If filterText > "" Then filterText &= " And "
    filterText &= "是否结账 = " & isSettled
    If filterText > "" Then filterText &= " And "
    filterText &= "是否出库 = " & isShipped
    If filterText > "" Then
        Tables("出库单信息").Filter = filterText
    End If
End Sub

''' <summary>
''' 按钮单击,用Sub关键字声明过程
''' </summary>
Sub Click_2964a1a9(ByVal e As Foxtable.ControlEventArgs)
    ' The count check guards Current on an empty table; customer rows are deleted with no audit
    ' condition.
    If Tables("客户基本资料").Rows.Count > 0 Then
        Tables("客户基本资料").Current.Locked = False
        Tables("客户基本资料").Current.Delete()
    End If
End Sub

''' <summary>
''' 按钮单击,用Sub关键字声明过程
''' </summary>
Sub Click_29cda550(ByVal e As Foxtable.ControlEventArgs)
    Dim tree As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")
    ' The tree gets focus first so BeginEdit starts label editing on its selected node.
    tree.Select
    tree.BeginEdit
End Sub

''' <summary>
''' 按钮单击,用Sub关键字声明过程
''' </summary>
Sub Click_2a225205(ByVal e As Foxtable.ControlEventArgs)
    ' Discards unsaved changes to the new or edited warehouse row before closing the form.
    Tables("仓库信息").Current.Reject
    Forms("新增仓库").Close
End Sub

''' <summary>
''' 按钮单击,用Sub关键字声明过程
''' </summary>
Sub Click_2ba7bbbd(ByVal e As Foxtable.ControlEventArgs)
    Forms("商品拆分").Open(Integer.MaxValue, Integer.MaxValue)
    ' MainTable is set after Open so the split form's table becomes the main table.
    MainTable = Tables("商品拆分")
End Sub

''' <summary>
''' 按钮单击,用Sub关键字声明过程
''' </summary>
Sub Click_2be0951b(ByVal e As Foxtable.ControlEventArgs)
    Dim FilterText As String
    Dim strKey As String = e.Form.Controls("ComboBox1").value
    Dim txtKey As Object = e.Form.Controls("TextBox1")
    Select Case strKey
        Case "入库单号"
            ' Every field here, including the order number, is matched as a quoted string.
            If txtKey.Value IsNot Nothing Then
                FilterText = "入库单号 = '" & txtKey.Value & "'"
            Else
                Tables("入库单信息").ApplyFilter = False
            End If
        Case "供应商"
            If txtKey.Value IsNot Nothing Then
                FilterText = "供应商 = '" & txtKey.Value & "'"
            Else
                Tables("入库单信息").ApplyFilter = False
            End If
        Case "入库单类型"
            If txtKey.Value IsNot Nothing Then
                FilterText = "入库单类型 = '" & txtKey.Value & "'"
            Else
                Tables("入库单信息").ApplyFilter = False
            End If
        Case "仓库ID"
            If txtKey.Value IsNot Nothing Then
                FilterText = "仓库ID = '" & txtKey.Value & "'"
            Else
                Tables("入库单信息").ApplyFilter = False
            End If
        Case "库管员"
            If txtKey.Value IsNot Nothing Then
                FilterText = "库管员 = '" & txtKey.Value & "'"
            Else
                Tables("入库单信息").ApplyFilter = False
            End If
        Case "采购员"
            If txtKey.Value IsNot Nothing Then
                FilterText = "采购员 = '" & txtKey.Value & "'"
            Else
                Tables("入库单信息").ApplyFilter = False
            End If
    End Select

    '如果有查找条件,设置筛选条件
    If FilterText > "" Then
        Tables("入库单信息").Filter = FilterText
    End If
End Sub


#End Region

#End Region

#End Region

#End Region

#End Region

End Module
