' Event handlers for the inventory, sales and finance forms of a Foxtable project. They filter
' tables from form input, build Excel reports from templates, set up subtotal trees, open forms
' with a main table and filter, save order headers once they have detail lines, and post payments
' to bank accounts. Handlers share state through the global Tables, DataTables, Forms and
' MainTable objects, and above all through each table's Current row. Several depend on call order:
' a row is added before its edit form opens, and the outbound-order form disables buttons on load
' that only a successful save turns back on. Option Compare Text makes string comparisons such as
' form names case-insensitive.
Option Compare Text
Imports Foxtable
Imports Foxtable.Command
Imports System.Data
Imports System.Web
Imports System.Web.Mail
Imports Foxtable.WinForm
Imports Foxtable.Upload


Partial Public Module UserCode

    ''' <summary>
    ''' Filters the supplier picker by exact match on the column named in ComboBox1, using
    ''' TextBox1's value. Single quotes are doubled, so O'Neil becomes 'O''Neil' inside the
    ''' expression.
    ''' </summary>
    Public Sub Click_b7e150c9(ByVal e As Foxtable.ControlEventArgs)
        Dim sFilter As String
        Dim fieldName As String = e.Form.Controls("ComboBox1").value
        Dim D As Object = e.Form.Controls("TextBox1")
        ' Only these three column names build a filter. Any other ComboBox1 value leaves sFilter
        ' empty, so the check at the end changes nothing.
        Select Case fieldName
            Case "供应商名称"
                If D.Value IsNot Nothing Then
                    sFilter = "供应商名称 = '" & Replace(D.Value, "'", "''") & "'"
                Else
                    ' An empty text box removes filtering instead of filtering on an empty value.
                    Tables("供应商选择_Table1").ApplyFilter = False
                End If
            Case "联系人"
                If D.Value IsNot Nothing Then
                    sFilter = "联系人 = '" & Replace(D.Value, "'", "''") & "'"
                Else
                    Tables("供应商选择_Table1").ApplyFilter = False
                End If
            Case "手机号"
                If D.Value IsNot Nothing Then
                    sFilter = "手机号 = '" & Replace(D.Value, "'", "''") & "'"
                Else
                    Tables("供应商选择_Table1").ApplyFilter = False
                End If
        End Select
        ' VB treats a Nothing string as "" in comparisons, so the filter is set only when one of
        ' the cases above built an expression.
        If sFilter > "" Then Tables("供应商选择_Table1").Filter = sFilter
    End Sub

    ''' <summary>
    ''' Gated by Functions.Execute("net20sp1"), which stops before any file is written when it
    ''' returns False. Otherwise it fills the split-order template from Attachments, saves the
    ''' result under Reports and opens it in Excel for print preview.
    ''' </summary>
    Public Sub Click_b92af5be(ByVal e As Foxtable.ControlEventArgs)
        If Functions.Execute("net20sp1") = False Then Exit Sub
        Dim Book As New XLS.Book(ProjectPath & "Attachments\拆分单.xls")
        Dim FileName As String = ProjectPath & "Reports\拆分单.xls"
        ' Build must run before Save so the saved file holds the generated report rather than the
        ' bare template.
        Book.Build()
        Book.Save(FileName)
        Dim App As New Microsoft.Office.Interop.Excel.Application
        Dim xlBook As Microsoft.Office.Interop.Excel.Workbook
        xlBook = App.Workbooks.Open(FileName)
        Dim xlSheet As Microsoft.Office.Interop.Excel.Worksheet
        xlSheet = xlBook.Worksheets(1)
        ' Excel is made visible so the user can see the preview. Quit closes the Excel instance
        ' once the preview call returns.
        App.Visible = True
        xlSheet.PrintPreview()
        App.Quit()
    End Sub

    Public Sub BeforeClose_ba01ff8c(ByVal e As Foxtable.FormEventArgs)
        ' Refuses to close the form while the current product row is in any state other than
        ' Unchanged. A table with no current row closes freely.
        If Tables("商品资料").Current IsNot Nothing AndAlso Tables("商品资料").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then e.Cancel = True
    End Sub

    ''' <summary>
    ''' Groups 销售收款 by 收款项目, summing 收款金额 per item, with a grand total over all rows ("*"). Groups
    ''' are drawn above their data as a collapsible tree.
    ''' </summary>
    Public Sub Click_bae103bf(ByVal e As Foxtable.ControlEventArgs)
        With Tables("销售收款")
            ' Clearing first keeps repeated clicks from stacking duplicate groups.
            .SubtotalGroups.Clear()
            .GroupAboveData = True
            .TreeVisible = True
            .SpillNode = True

            Dim SubtotalGroup As SubtotalGroup

            SubtotalGroup = New SubtotalGroup
            SubtotalGroup.Aggregate = AggregateEnum.Sum
            SubtotalGroup.GroupOn = "收款项目"
            SubtotalGroup.TotalOn = "收款金额"
            SubtotalGroup.Caption = "{0} 小计"
            .SubtotalGroups.Add(SubtotalGroup)

            SubtotalGroup = New SubtotalGroup
            SubtotalGroup.Aggregate = AggregateEnum.Sum
            SubtotalGroup.GroupOn = "*"
            SubtotalGroup.TotalOn = "收款金额"
            SubtotalGroup.Caption = "总计"
            .SubtotalGroups.Add(SubtotalGroup)

            ' Groups are applied in the order they were added: item subtotals first, then the
            ' overall total.
            .Subtotal()

            .ResumeRedraw()
            .ShowCell(.Rows.Count - 1, 0)

        End With

    End Sub

    Public Sub Click_bb0d6cc0(ByVal e As Foxtable.ControlEventArgs)
        ' Deletes only an unaudited record. AndAlso ensures Current is read only when the table
        ' has rows. The row is unlocked before Delete, and afterwards Button5 is disabled while
        ' Button8 is enabled.
        If Tables("商品报溢").Rows.Count > 0 AndAlso Tables("商品报溢").Current("是否审核") = False Then
            Tables("商品报溢").Current.Locked = False
            Tables("商品报溢").Current.Delete()
            e.Form.Controls("Button5").Enabled = False
            e.Form.Controls("Button8").Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' After this form loads, closes every other open form bound to the same table, except 导航. One
    ''' form per table stays open, and the current form is skipped by name.
    ''' </summary>
    Public Sub AfterLoad_bb121fac(ByVal e As Foxtable.FormEventArgs)
        Dim frm As WinForm.Form
        For Each frm In Forms
            '要打开的窗体和当前窗体在同一个表
            If frm.TableName = e.Form.TableName Then
                '窗体是打开的才需要关闭
                If frm.Opened = True Then
                    If frm.Name <> "导航" Then
                        If frm.Name <> e.Form.Name Then frm.Close()
                    End If
                End If
            End If
        Next
    End Sub

    Public Sub CheckedChanged_bb13eeca(ByVal e As Foxtable.ControlEventArgs)
        Dim s As String
        Dim Flag As Boolean = e.Form.Controls("CheckBox1").Checked
        ' Concatenating a Boolean yields "是否审核 = True" or "是否审核 = False". s is therefore never
        ' empty, and the filter is always applied.
        s = "是否审核 = " & Flag
        If s > "" Then Tables("商品拆分").Filter = s
    End Sub

    Public Sub NodeMouseDoubleClick_bb1f5998(ByVal e As Foxtable.TreeViewEventArgs)
        Dim text As String = e.Node.Text
        ' The root level clears the filter to show every product. A deeper node filters on its own
        ' text, so a node "饮料" gives [商品类型] = '饮料'.
        If e.Node.Level = 0 Then
            Tables("出入库商品_Table1").Filter = ""
        Else
            Tables("出入库商品_Table1").Filter = "[商品类型] = '" & text & "'"
        End If
    End Sub

    Public Sub Click_bb36b45c(ByVal e As Foxtable.ControlEventArgs)
        ' The form opens first, then 商品拆分 becomes the main table and shows only unaudited rows.
        ' The stock-check and overflow buttons below follow the same pattern.
        Forms("商品拆分").Open()
        MainTable = Tables("商品拆分")
        Tables("商品拆分").Filter = "是否审核 = False"
    End Sub

    Public Sub Click_bb371b36(ByVal e As Foxtable.ControlEventArgs)
        ' Discards unsaved edits on the current split row before the management form closes, so
        ' nothing stays pending.
        Tables("商品拆分").Current.Reject()
        Forms("拆分管理").Close()

    End Sub

    Public Sub Click_bb762d20(ByVal e As Foxtable.ControlEventArgs)
        Forms("库存盘点").Open()
        MainTable = Tables("库存盘点")
        Tables("库存盘点").Filter = "是否调库 = False"
    End Sub

    Public Sub Click_bbac1e63(ByVal e As Foxtable.ControlEventArgs)
        ' AddNew runs before the form opens so the form's bound controls edit the new row. The
        ' deposit and transfer buttons below do the same.
        Tables("员工信息").AddNew()
        Forms("添加员工").Open()
    End Sub

    ''' <summary>
    ''' Marks 入库管理 as selected with a 3D border, clears the border on the other seven pictures, and
    ''' switches TabControl1 to its third page (index 2).
    ''' </summary>
    Public Sub Click_bbb38844(ByVal e As Foxtable.ControlEventArgs)
        Dim pic1 As WinForm.PictureBox = e.Form.Controls("系统提醒")
        pic1.BorderStyle = BorderStyle.None
        Dim pic2 As WinForm.PictureBox = e.Form.Controls("入库管理")
        pic2.BorderStyle = BorderStyle.Fixed3D
        Dim pic3 As WinForm.PictureBox = e.Form.Controls("基础数据")
        pic3.BorderStyle = BorderStyle.None
        Dim pic4 As WinForm.PictureBox = e.Form.Controls("出库管理")
        pic4.BorderStyle = BorderStyle.None
        Dim pic5 As WinForm.PictureBox = e.Form.Controls("库存管理")
        pic5.BorderStyle = BorderStyle.None
        Dim pic6 As WinForm.PictureBox = e.Form.Controls("财务管理")
        pic6.BorderStyle = BorderStyle.None
        Dim pic7 As WinForm.PictureBox = e.Form.Controls("统计报表")
        pic7.BorderStyle = BorderStyle.None
        Dim pic8 As WinForm.PictureBox = e.Form.Controls("系统管理")
        pic8.BorderStyle = BorderStyle.None
        e.Form.Controls("TabControl1").SelectedIndex = 2
    End Sub

    Public Sub Click_bc1fad8a(ByVal e As Foxtable.ControlEventArgs)
        Forms("商品报溢").Open()
        MainTable = Tables("商品报溢")
        Tables("商品报溢").Filter = "是否审核 = False"
    End Sub

    ''' <summary>
    ''' Builds three levels on 存取款信息: quarters of 日期, 操作类型 within each quarter, then a grand total.
    ''' </summary>
    Public Sub Click_bce4566b(ByVal e As Foxtable.ControlEventArgs)
        With Tables("存取款信息")
            .SubtotalGroups.Clear()
            .GroupAboveData = True
            .TreeVisible = True
            .SpillNode = True

            Dim SubtotalGroup As SubtotalGroup

            SubtotalGroup = New SubtotalGroup
            SubtotalGroup.Aggregate = AggregateEnum.Sum
            SubtotalGroup.GroupOn = "日期"
            SubtotalGroup.TotalOn = "金额"
            SubtotalGroup.Caption = "{0}季 累计"
            SubtotalGroup.DateGroup = DateGroupEnum.Quarter
            ' Upto makes each quarter show a running total, so Q1 = 100 and Q2 = 50 displays 150
            ' on the Q2 line. This matches the 累计 caption.
            SubtotalGroup.Upto = True
            .SubtotalGroups.Add(SubtotalGroup)

            SubtotalGroup = New SubtotalGroup
            SubtotalGroup.Aggregate = AggregateEnum.Sum
            SubtotalGroup.GroupOn = "操作类型"
            SubtotalGroup.TotalOn = "金额"
            SubtotalGroup.Caption = "{0} 小计"
            .SubtotalGroups.Add(SubtotalGroup)

            SubtotalGroup = New SubtotalGroup
            SubtotalGroup.Aggregate = AggregateEnum.Sum
            SubtotalGroup.GroupOn = "*"
            SubtotalGroup.TotalOn = "金额"
            SubtotalGroup.Caption = "总计"
            .SubtotalGroups.Add(SubtotalGroup)

            .Subtotal()

            .ResumeRedraw()
            .ShowCell(.Rows.Count - 1, 0)

        End With

    End Sub

    Public Sub Click_bdf17f66(ByVal e As Foxtable.ControlEventArgs)
        Syscmd.Table.QuickMerge()
    End Sub

    Public Sub Click_be2cdfc4(ByVal e As Foxtable.ControlEventArgs)
        Tables("存取款信息").AddNew()
        Forms("添加存取款").Open()
    End Sub

    Public Sub AfterLoad_be5cb64e(ByVal e As Foxtable.FormEventArgs)
        Dim treeview As WinForm.TreeView = e.Form.Controls("TreeView1")
        Dim FileName As String
        FileName = ProjectPath & "Product.foxtr"
        ' The tree is loaded only when Product.foxtr exists in the project folder, so a missing
        ' file leaves it empty without an error.
        If FileSys.FileExists(FileName) Then treeview.Load(FileName)
        ' Reads the warehouse from ComboBox1 on the 整合管理 form, so the filter follows that form's
        ' current selection.
        Dim 仓库ID As String = Forms("整合管理").Controls("ComboBox1").value
        Tables("被整合商品_Table1").Filter = "仓库ID = '" & 仓库ID & "'"
    End Sub

    Public Sub Click_bf61c9e0(ByVal e As Foxtable.ControlEventArgs)
        Tables("商品调拨").AddNew()
        Forms("调拨明细").Open()
    End Sub

    ''' <summary>
    ''' Same layout as the sales-payment subtotals, grouped by 付款人 over 付款金额.
    ''' </summary>
    Public Sub Click_bfbd2590(ByVal e As Foxtable.ControlEventArgs)
        With Tables("采购付款")
            .SubtotalGroups.Clear()
            .GroupAboveData = True
            .TreeVisible = True
            .SpillNode = True

            Dim SubtotalGroup As SubtotalGroup

            SubtotalGroup = New SubtotalGroup
            SubtotalGroup.Aggregate = AggregateEnum.Sum
            SubtotalGroup.GroupOn = "付款人"
            SubtotalGroup.TotalOn = "付款金额"
            SubtotalGroup.Caption = "{0} 小计"
            .SubtotalGroups.Add(SubtotalGroup)

            SubtotalGroup = New SubtotalGroup
            SubtotalGroup.Aggregate = AggregateEnum.Sum
            SubtotalGroup.GroupOn = "*"
            SubtotalGroup.TotalOn = "付款金额"
            SubtotalGroup.Caption = "总计"
            .SubtotalGroups.Add(SubtotalGroup)

            .Subtotal()

            .ResumeRedraw()
            .ShowCell(.Rows.Count - 1, 0)

        End With

    End Sub

    ''' <summary>
    ''' Takes a payment for the current outbound order. Only users with the 收款 role may post, and a
    ''' blank amount or an account not found stops before anything is changed.
    ''' </summary>
    Public Sub Click_bfdcaab0(ByVal e As Foxtable.ControlEventArgs)
        If User.IsRole("收款") Then
            Dim frow As Foxtable.Row, srow As Foxtable.Row
            frow = Tables("出库单信息").Current
            srow = Tables("销售收款").Current
            ' Reads the same row as srow. A blank amount stops here, before any field changes.
            If Tables("销售收款").Current.IsNull("收款金额") Then
                MessageBox.Show("收款金额不能为空!")
                Exit Sub
            End If
            If DataTables("银行账户信息").Find("[名称] = '" & e.Form.Controls("ComboBox3").value & "'") Is Nothing Then
                MessageBox.Show("银行账户不能为空!")
                Exit Sub
            End If
            ' Reduces the order's arrears by the payment. Arrears 500 minus 200 leaves 300 and
            ' 是否结账 False; a payment of 500 or more leaves 0 or less and sets it True.
            frow("欠款金额") = frow("欠款金额") - srow("收款金额")
            If frow("欠款金额") > 0 Then
                frow("是否结账") = False
            Else
                frow("是否结账") = True
            End If

            '结账时同时生成入账凭证,调整银行账户金额
            Dim accountName As String = e.Form.Controls("ComboBox3").value
            ' Repeats the lookup checked above, so the row is known to exist, then adds the
            ' payment to that account's 金额.
            Dim accountRow As Foxtable.DataRow = DataTables("银行账户信息").Find("[名称] = '" & accountName & "'")
            accountRow("金额") = accountRow("金额") + srow("收款金额")

            ' Saves the order header and payment rows one by one, then the whole bank-account
            ' table holding the adjusted balance.
            Tables("出库单信息").Current.Save()
            Tables("销售收款").Current.Save()
            DataTables("银行账户信息").Save()
            Forms("销售收款").Close()
        Else
            MessageBox.Show("你无收款权限!")
        End If

    End Sub

    ''' <summary>
    ''' Same flow as the split-order report, using the 入库单 template.
    ''' </summary>
    Public Sub Click_bff46e19(ByVal e As Foxtable.ControlEventArgs)
        If Functions.Execute("net20sp1") = False Then Exit Sub
        Dim Book As New XLS.Book(ProjectPath & "Attachments\入库单.xls")
        Dim FileName As String = ProjectPath & "Reports\入库单.xls"
        Book.Build()
        Book.Save(FileName)
        Dim App As New Microsoft.Office.Interop.Excel.Application
        Dim xlBook As Microsoft.Office.Interop.Excel.Workbook
        xlBook = App.Workbooks.Open(FileName)
        Dim xlSheet As Microsoft.Office.Interop.Excel.Worksheet
        xlSheet = xlBook.Worksheets(1)
        App.Visible = True
        xlSheet.PrintPreview()
        App.Quit()
    End Sub

    Public Sub Click_c056762f(ByVal e As Foxtable.ControlEventArgs)
        ' Opens the customer edit form on the current row after unlocking it. An empty table does
        ' nothing.
        If Tables("客户基本资料").Rows.Count > 0 Then
            Tables("客户基本资料").Current.Locked = False
            Forms("添加客户").Open()
        End If
    End Sub

    Public Sub Click_c093cbab(ByVal e As Foxtable.ControlEventArgs)
        Dim key As String = e.Form.Controls("TextBox1").value
        ' Looks up at least one detail line whose 整合单号 equals TextBox1's value. The key is placed
        ' into the expression without quotes.
        Dim srow As Foxtable.DataRow = DataTables("整合明细").Find("整合单号 = " & key)
        Dim frow As Row = Tables("商品整合").Current
        If Not srow Is Nothing Then
            Tables("商品整合").Current.Save()
            DataTables("整合明细").Save()
            ' After saving, the header is locked against edits until an edit button unlocks it.
            ' Buttons 4, 7 and 8 are enabled and Button5 is disabled.
            Tables("商品整合").Current.Locked = True
            e.Form.Controls("Button4").Enabled = True
            e.Form.Controls("Button5").Enabled = False
            e.Form.Controls("Button8").Enabled = True
            e.Form.Controls("Button7").Enabled = True
            MessageBox.Show("已保存!!")
        Else
            MessageBox.Show("整合商品不能为空!!")

        End If

    End Sub

    Public Sub Click_c10ba20c(ByVal e As Foxtable.ControlEventArgs)
        Dim cmb1 As WinForm.ComboBox = e.Form.Controls("ComboBox4")
        ' Fills ComboBox4's list with the distinct 学历 values already stored in 员工信息.
        cmb1.ComboList = DataTables("员工信息").GetComboListString("学历")
    End Sub

    Public Sub Click_c1111e0c(ByVal e As Foxtable.ControlEventArgs)
        ' Same unlock-then-open flow as the customer edit button, applied to the current employee.
        If Tables("员工信息").Rows.Count > 0 Then
            Tables("员工信息").Current.Locked = False
            Forms("添加员工").Open()
        End If
    End Sub

    Public Sub AfterLoad_c3ca4216(ByVal e As Foxtable.FormEventArgs)
        Dim frm As WinForm.Form
        For Each frm In Forms
            '要打开的窗体和当前窗体在同一个表
            If frm.TableName = e.Form.TableName Then
                '窗体是打开的才需要关闭
                If frm.Opened = True Then
                    If frm.Name <> "导航" Then
                        If frm.Name <> e.Form.Name Then frm.Close()
                    End If
                End If
            End If
        Next
    End Sub

    Public Sub Click_c3ca4216(ByVal e As Foxtable.ControlEventArgs)
        ' Returns focus to the main table after a click, but only when the sender is a button.
        If TypeOf (e.Sender) Is WinForm.Button Then MainTable.Focus()
    End Sub

    Public Sub Click_c4d5d486(ByVal e As Foxtable.ControlEventArgs)
        Forms("商品整合").Open()
        MainTable = Tables("商品整合")
    End Sub

    Public Sub Enter_c4ebf004(ByVal e As Foxtable.ControlEventArgs)
        Dim cmb1 As WinForm.ComboBox = e.Form.Controls("ComboBox4")
        ' Runs on Enter, so the colour list is rebuilt from 商品资料 each time the box gets focus.
        cmb1.ComboList = DataTables("商品资料").GetComboListString("颜色")
    End Sub

    Public Sub Click_c57621f6(ByVal e As Foxtable.ControlEventArgs)
        Dim key As String = e.Form.Controls("TextBox1").value
        ' A save happens only when the order already has at least one detail line.
        Dim srow As Foxtable.DataRow = DataTables("出库单明细").Find("出库单号 = " & key)
        Dim frow As Row = Tables("出库单信息").Current
        If Not srow Is Nothing Then
            Dim strTotal As String = e.Form.Controls("TextBox7").value
            ' The total from TextBox7 sets both 实收总金额 and 欠款金额, so a newly saved order starts
            ' fully owed. The payment handler above then reduces 欠款金额.
            frow("实收总金额") = strTotal
            frow("欠款金额") = strTotal
            Tables("出库单信息").Current.Save()
            DataTables("出库单明细").Save()
            Tables("出库单信息").Current.Locked = True
            e.Form.Controls("Button4").Enabled = True
            e.Form.Controls("Button5").Enabled = False
            e.Form.Controls("Button8").Enabled = True
            e.Form.Controls("Button7").Enabled = True
            MessageBox.Show("已保存!!")
        Else
            MessageBox.Show("出库商品不能为空!!")

        End If

    End Sub

    Public Sub AfterLoad_c603bbf9(ByVal e As Foxtable.FormEventArgs)
        Dim total As String = e.Form.Controls("TextBox7").value
        Dim r As Row = Tables("出库单信息").Current
        ' Stamps the current outbound order's 日期 with the current time each time the form loads.
        If r IsNot Nothing Then r("日期") = Now()

        'child
        Dim t As Table = Tables("出库单明细"), m As Table = Tables("出库单信息")
        ' With no current order the filter "False" hides every detail row. Otherwise only the
        ' current order's lines are shown.
        If m.Current Is Nothing Then
            t.Filter = "False"
        Else
            t.Filter = "出库单号 = " & m.Current("出库单号")
        End If


        If r IsNot Nothing Then total = r("实收总金额")
        ' Buttons 7 and 8 stay disabled until a successful save in Click_c57621f6 enables them.
        e.Form.Controls("Button8").Enabled = False
        e.Form.Controls("Button7").Enabled = False
    End Sub

    Public Sub Click_c6527a7c(ByVal e As Foxtable.ControlEventArgs)
        ' Unlike the other open buttons, no filter is applied after setting the main table.
        Forms("商品报损").Open()
        MainTable = Tables("商品报损")

    End Sub

End Module
