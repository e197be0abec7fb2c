' Event handlers for Foxtable forms covering goods, suppliers, stock receipts, outbound orders,
' loss and overflow records and customer follow-up. They search a table by a chosen field, add a
' row and open its entry form, build grouped statistics tables, and save, approve or delete the
' current document. They communicate only through shared Foxtable state: the current row of each
' table, table filters, GlobalProperties.MainTable and the Enabled flags of numbered buttons,
' which several handlers toggle between them. Option Compare Text makes every string comparison
' here case-insensitive, including the form-name checks and the filter > "" tests.
Option Compare Text


Imports System.Data.OleDb
Imports System.Windows.Forms
Imports Foxtable

Partial Public Module UserCode

    ''' <summary>
    ''' Builds an equality filter on 商品资料 from the field picked in ComboBox1 and the text in
    ''' TextBox1; an empty box turns filtering off instead.
    ''' </summary>
    Public Sub Click_4ddc23df(ByVal e As Foxtable.ControlEventArgs)
        Dim filter As String
        Dim field As String = CStr(e.Form.Controls("ComboBox1").value)
        Dim textbox1 As Object = e.Form.Controls("TextBox1")

        Select Case field
            Case "商品编号"
                If textbox1.Value IsNot Nothing Then
                    ' Doubling each single quote keeps the value inside the quoted literal, so
                    ' O'Neil becomes '商品编号 = 'O''Neil''.
                    filter = "商品编号 = '" & Replace(textbox1.Value, "'", "''") & "'"
                Else
                    ' No filter string is built on this path, so the check at the end skips
                    ' assigning one and only ApplyFilter = False takes effect.
                    GlobalProperties.Tables("商品资料").ApplyFilter = False
                End If
            Case "商品名称"
                If textbox1.Value IsNot Nothing Then
                    filter = "商品名称 = '" & Replace(textbox1.Value, "'", "''") & "'"
                Else
                    GlobalProperties.Tables("商品资料").ApplyFilter = False
                End If

            Case "所属仓库"
                If textbox1.Value IsNot Nothing Then
                    ' The visible choice 所属仓库 maps to the 仓库ID column.
                    filter = "仓库ID = '" & Replace(textbox1.Value, "'", "''") & "'"
                Else
                    GlobalProperties.Tables("商品资料").ApplyFilter = False
                End If
            Case "条形码"
                If textbox1.Value IsNot Nothing Then
                    filter = "条形码 = '" & Replace(textbox1.Value, "'", "''") & "'"
                Else
                    GlobalProperties.Tables("商品资料").ApplyFilter = False
                End If
            Case "拼音码"
                If textbox1.Value IsNot Nothing Then
                    filter = "拼音码 = '" & Replace(textbox1.Value, "'", "''") & "'"
                Else
                    GlobalProperties.Tables("商品资料").ApplyFilter = False
                End If

        End Select
        textbox1 = Nothing
        ' filter starts as Nothing, and VB compares Nothing as an empty string, so this is False
        ' whenever no case built a filter, including an unmatched ComboBox value.
        If filter > "" Then
            GlobalProperties.Tables("商品资料").Filter = filter
        End If
    End Sub

    Public Sub Click_4e560bdf(ByVal e As Foxtable.ControlEventArgs)
        ' The new row becomes the one the 新增供应商 form edits when it opens.
        GlobalProperties.Tables("供应商信息").AddNew()
        GlobalProperties.Forms("新增供应商").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    ''' <summary>
    ''' Groups 采购付款 payments by year and quarter and totals 付款金额 with share-of-year, year-on-year
    ''' and period-on-period figures, then shows the result in the 返回 form.
    ''' </summary>
    Public Sub Click_4e81e2b9(ByVal e As Foxtable.ControlEventArgs)
        Dim builder = New GroupTableBuilder("支出统计", GlobalProperties.DataTables("采购付款"))
        builder.Groups.AddDef("付款日期", DateGroupEnum.Year, "年")
        builder.Groups.AddDef("付款日期", DateGroupEnum.Quarter, "季")
        builder.Totals.AddDef("付款金额", False)
        builder.GrandProportion = True '计算总计所占比例
        builder.SamePeriodGrowth = True '计算同比增长
        builder.CircleGrowth = True '计算环比增长
        builder.Build()

        ' MainTable is switched to the built table before opening 返回 on it, so the later Focus
        ' targets the statistics grid.
        GlobalProperties.MainTable = GlobalProperties.Tables("支出统计")
        GlobalProperties.Forms("返回").OpenTo("支出统计", Integer.MaxValue)

        ' Label1 records the source table name; TextBox1 gets a hint describing the figures.
        Dim label1 As Foxtable.WinForm.Label = GlobalProperties.Forms("返回").Controls("Label1")
        label1.Text = "采购付款"
        GlobalProperties.Forms("返回").Controls("TextBox1").Value = "提示: 统计各季度支出,并计算各季度的环比和同比增长率,以及该季度支出占全年支出的比例."
        GlobalProperties.MainTable.Focus()
    End Sub

    Public Sub Click_4e8620d2(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Tables("入库单信息").AddNew()
        GlobalProperties.Forms("入库单管理").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub Click_4f69bf9b(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Tables("商品资料").AddNew()
        GlobalProperties.Forms("添加商品").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub Click_51da2204(ByVal e As Foxtable.ControlEventArgs)
        ' Execution stops here unless the named project function returns True.
        If GlobalProperties.Functions.Execute("net20sp1") = False Then
            Return
        End If

        Dim excel As Microsoft.Office.Interop.Excel.Application
        ' The Book is built from the template in Attachments and written to Reports, so the
        ' template file itself is never changed.
        Dim bk = New Foxtable.XLS.Book(GlobalProperties.ProjectPath & "Attachments\调拨单.xls") '建一个Book对象


        Dim filename As String = GlobalProperties.ProjectPath & "Reports\调拨单.xls"
        bk.Build()
        bk.Save(filename) '保存为filename这个地址的文件。


        ' Excel opens the saved copy, so the Save above has to finish first; only the first
        ' worksheet is previewed.
        excel = New Microsoft.Office.Interop.Excel.ApplicationClass()
        Dim xbook As Microsoft.Office.Interop.Excel.Workbook = excel.Workbooks.Open(filename)
        Dim sheet As Microsoft.Office.Interop.Excel.Worksheet = xbook.Worksheets(1)
        excel.Visible = True
        sheet.PrintPreview()
        excel.Quit()
    End Sub

    Public Sub Click_51f10aa8(ByVal e As Foxtable.ControlEventArgs)
        ' Only an unapproved current receipt can be deleted; AndAlso skips reading Current when
        ' the table has no rows.
        If GlobalProperties.Tables("入库单信息").Rows.Count > 0 AndAlso GlobalProperties.Tables("入库单信息").Current("是否审核") = False Then
            '删除行
            GlobalProperties.Tables("入库单信息").Current.Locked = False '取消保护
            GlobalProperties.Tables("入库单信息").Current.Delete()

            e.Form.Controls("Button5").Enabled = False

            e.Form.Controls("Button8").Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Keeps a single form open per table (the 导航 form aside), starts a new entry by clicking
    ''' Button6, and resets the 采购付款 grid.
    ''' </summary>
    Public Sub AfterLoad_528169f1(ByVal e As Foxtable.FormEventArgs)
        '关闭所有同表的其它窗口
        For Each frm In GlobalProperties.Forms
            If frm.TableName = e.Form.TableName AndAlso frm.Opened AndAlso frm.Name <> "导航" AndAlso frm.Name <> e.Form.Name Then
                frm.Close()
            End If
        Next

        e.Form.Controls("Button6").PerformClick() '模拟点击新增按钮

        Dim dt As Table = GlobalProperties.Tables("采购付款")
        ' Clearing the filter and the subtotals between StopRedraw and ResumeRedraw lets the grid
        ' repaint once rather than after each change.
        dt.StopRedraw()
        '清除筛选，清除小计
        dt.Filter = ""
        dt.ClearSubtotal()

        dt.ResumeRedraw()
        dt = Nothing
    End Sub

    Public Sub Click_528169f1(ByVal e As Foxtable.ControlEventArgs)
        ' Any button click on this form returns keyboard focus to the main table grid.
        If TypeOf (e.Sender) Is Foxtable.WinForm.Button Then
            GlobalProperties.MainTable.Focus()
        End If
    End Sub

    Public Sub Click_5281f5b2(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Tables("商品报损").AddNew()
        GlobalProperties.Forms("报损管理").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub Click_528dd484(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Forms("支出统计").Open(Integer.MaxValue, Integer.MaxValue)
        ' MainTable is set after the form opens, so the payments table ends up as the main table.
        GlobalProperties.MainTable = GlobalProperties.Tables("采购付款")
    End Sub

    Public Sub Click_529c2029(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Tables("商品整合").AddNew()
        GlobalProperties.Forms("整合管理").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    ''' <summary>
    ''' Search for 商品报损 by single number, warehouse or handler; an empty box turns filtering off.
    ''' </summary>
    Public Sub Click_5303ae47(ByVal e As Foxtable.ControlEventArgs)
        Dim filter As String
        Dim field As String = CStr(e.Form.Controls("ComboBox1").value)
        Dim textbox1 As Object = e.Form.Controls("TextBox1")

        Select Case field
            Case "报损单号"
                If textbox1.Value IsNot Nothing Then
                    ' The single number is written without quotes, so it is compared as a number,
                    ' e.g. 报损单号 = 12.
                    filter = "报损单号 = " & textbox1.Value
                Else
                    GlobalProperties.Tables("商品报损").ApplyFilter = False
                End If

            Case "报损仓库"
                If textbox1.Value IsNot Nothing Then
                    filter = "仓库ID = '" & textbox1.Value & "'"
                Else
                    GlobalProperties.Tables("商品报损").ApplyFilter = False
                End If

            Case "经手人"
                If textbox1.Value IsNot Nothing Then
                    filter = "经手人 = '" & textbox1.Value & "'"
                Else
                    GlobalProperties.Tables("商品报损").ApplyFilter = False
                End If
        End Select
        textbox1 = Nothing

        If filter > "" Then
            GlobalProperties.Tables("商品报损").Filter = filter
        End If
    End Sub

    ''' <summary>
    ''' Adds an outbound order stamped with the current time and narrows the detail grid to that
    ''' order's lines.
    ''' </summary>
    Public Sub Click_53498bce(ByVal e As Foxtable.ControlEventArgs)
        Dim row As Row = GlobalProperties.Tables("出库单信息").AddNew()
        row("日期") = Now()

        Dim dt As Table = GlobalProperties.Tables("出库单明细")
        Dim parentDt As Table = GlobalProperties.Tables("出库单信息")
        If parentDt.Current Is Nothing Then
            ' The filter "False" matches no row, so the detail grid is empty while there is no
            ' current order.
            dt.Filter = "False"
        Else
            dt.Filter = "出库单号 = " & parentDt.Current("出库单号")
        End If
        parentDt = Nothing

        ' Button4 and Button5 are enabled and Button8 and Button7 disabled while the new order is
        ' being entered; the receipt save handler reverses some of these.
        e.Form.Controls("Button4").Enabled = True
        e.Form.Controls("Button5").Enabled = True

        e.Form.Controls("Button8").Enabled = False
        e.Form.Controls("Button7").Enabled = False
    End Sub

    ''' <summary>
    ''' Groups outbound orders by month and then warehouse, with subtotals, share of the parent
    ''' group and of the grand total, and growth rates on 实收总金额.
    ''' </summary>
    Public Sub Click_53cf465d(ByVal e As Foxtable.ControlEventArgs)
        Dim builder = New GroupTableBuilder("出库单统计", GlobalProperties.DataTables("出库单信息"))
        builder.Groups.AddDef("日期", DateGroupEnum.Month, "月")
        builder.Groups.AddDef("仓库ID")
        builder.Totals.AddDef("实收总金额", True)
        builder.Subtotal = True
        builder.GroupProportion = True '计算本级占上级的比例
        builder.GrandProportion = True '计算总计所占比例
        builder.SamePeriodGrowth = True '计算同比增长
        builder.CircleGrowth = True '计算环比增长
        builder.Build()



        GlobalProperties.MainTable = GlobalProperties.Tables("出库单统计")
        GlobalProperties.Forms("返回").OpenTo("出库单统计", Integer.MaxValue)

        Dim label1 As Foxtable.WinForm.Label = GlobalProperties.Forms("返回").Controls("Label1")
        label1.Text = "出库单信息"
        GlobalProperties.Forms("返回").Controls("TextBox1").Value = "提示: 统计各月各仓库的销售总金额,并计算各月的环比和同比增长率,以及该月占全年销售额的比例."

        GlobalProperties.MainTable.Focus()
    End Sub

    Public Sub Click_5477edb3(ByVal e As Foxtable.ControlEventArgs)


        ' Current is read before the row count is checked; on an empty table AndAlso stops before
        ' Row is indexed.
        Dim Row As Row = GlobalProperties.Tables("出库单信息").Current

        If GlobalProperties.Tables("出库单信息").Rows.Count > 0 AndAlso Row("是否审核") = False Then
            GlobalProperties.Tables("出库单信息").Current.Locked = False '取消保护
            GlobalProperties.Forms("出库单管理").Open(Integer.MaxValue, Integer.MaxValue)
        Else
            ' This message also appears when the table has no rows.
            MessageBox.Show("已审核单据不能修改!!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Saves the current receipt, but only if at least one detail line has 采购单ID equal to the
    ''' number in TextBox1.
    ''' </summary>
    Public Sub Click_5508aed7(ByVal e As Foxtable.ControlEventArgs)

        Dim row As Foxtable.DataRow
        Dim headerRow As Row
        Dim PID As String
        Dim money As Double
        PID = CStr(e.Form.Controls("TextBox1").value)


        ' PID is inserted unquoted, so 采购单ID is matched as a number; Find returns the first match
        ' or Nothing.
        row = GlobalProperties.DataTables("入库单明细").Find("采购单ID = " & PID)
        headerRow = GlobalProperties.Tables("入库单信息").Current
        If row IsNot Nothing Then

            money = CDbl(e.Form.Controls("TextBox7").value)
            ' The total from TextBox7 goes into both the paid total and the amount owed, so at
            ' save time the full amount counts as outstanding.
            headerRow("实付总金额") = money
            headerRow("欠款金额") = money


            ' The header is saved before its detail lines, and is locked afterwards so later edits
            ' and deletes must unlock it first.
            GlobalProperties.Tables("入库单信息").Current.Save() '保存
            GlobalProperties.DataTables("入库单明细").Save() '保存
            GlobalProperties.Tables("入库单信息").Current.Locked = True

            e.Form.Controls("Button4").Enabled = True
            e.Form.Controls("Button5").Enabled = False

            e.Form.Controls("Button8").Enabled = True
            e.Form.Controls("Button7").Enabled = True


            MessageBox.Show("已保存!!")
        Else
            MessageBox.Show("入库商品不能为空!!")
        End If

    End Sub

    ''' <summary>
    ''' Makes 客户基本资料 the main table and limits follow-up records, contacts and 客户跟进_Table4 to the
    ''' customer that is current in 客户跟进_Table1.
    ''' </summary>
    Public Sub AfterLoad_5509212a(ByVal e As Foxtable.FormEventArgs)
        GlobalProperties.MainTable = GlobalProperties.Tables("客户基本资料")

        With GlobalProperties.Tables("跟单记录")
            Dim dtr As Table = GlobalProperties.Tables("相关联系人")
            Dim dt As Table = GlobalProperties.Tables("客户跟进_Table4")
            Dim dt1 As Table = GlobalProperties.Tables("客户跟进_Table1")
            If dt1.Current Is Nothing Then
                ' CStr(False) gives "False", which hides all follow-up records, contacts and
                ' orders until a customer is current.
                .Filter = CStr(False)
                dtr.Filter = CStr(False)
                dt.Filter = CStr(False)
            Else
                ' Inside the With block, .Filter is the filter of 跟单记录; all three tables use the
                ' same 客户ID.
                .Filter = "客户ID = " & dt1.Current("客户ID")
                dtr.Filter = "客户ID = " & dt1.Current("客户ID")
                dt.Filter = "客户ID = " & dt1.Current("客户ID")
            End If
            dt1 = Nothing
        End With
    End Sub

    Public Sub AfterLoad_556a3d79(ByVal e As Foxtable.FormEventArgs)
        Dim row As Row = GlobalProperties.Tables("入库单信息").Current
        Dim money As Single
        money = CSng(e.Form.Controls("TextBox7").value)
        ' The date is refreshed each time the form loads, but only when a receipt is current.
        If row IsNot Nothing Then row("日期") = Now()

        Dim dt As Table = GlobalProperties.Tables("入库单明细")
        Dim parentDt As Table = GlobalProperties.Tables("入库单信息")
        If parentDt.Current Is Nothing Then
            dt.Filter = "False"
        Else
            ' Detail lines link to their header through 采购单ID, which holds the header's 入库单号.
            dt.Filter = "采购单ID = " & parentDt.Current("入库单号")
        End If
        parentDt = Nothing

        e.Form.Controls("Button8").Enabled = False
        e.Form.Controls("Button7").Enabled = False
    End Sub

    ''' <summary>
    ''' Closes every other open form bound to the same table except the 导航 form and this form
    ''' itself.
    ''' </summary>
    Public Sub AfterLoad_55fcf4c2(ByVal e As Foxtable.FormEventArgs)
        '关闭所有同表的其它窗口
        For Each frm In GlobalProperties.Forms
            If frm.TableName = e.Form.TableName AndAlso frm.Opened AndAlso frm.Name <> "导航" AndAlso frm.Name <> e.Form.Name Then
                frm.Close()
            End If
        Next

    End Sub

    Public Sub Click_5610f911(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Forms("入库单信息").Open(Integer.MaxValue, Integer.MaxValue) '用最大值标记，以弹出窗口避免被导航窗体覆盖
        GlobalProperties.MainTable = GlobalProperties.Tables("入库单信息")

        ' Only receipts not yet put into stock are listed.
        GlobalProperties.Tables("入库单信息").Filter = "是否入库 = False"

    End Sub

    ''' <summary>
    ''' Only users in the 审核 role can approve; approval marks the current overflow record approved
    ''' and adds each line's quantity to stock.
    ''' </summary>
    Public Sub Click_570a5993(ByVal e As Foxtable.ControlEventArgs)

        If GlobalProperties.User.IsRole("审核") Then

            Dim Row As Row = GlobalProperties.Tables("商品报溢").Current

            Row("是否审核") = True

            e.Form.Controls("Button7").Enabled = False


            Dim ID As Integer
            ID = e.Form.Controls("TextBox1").value
            Dim productRow As Foxtable.DataRow
            Dim filter As String
            Dim lst As List(Of Foxtable.DataRow)

            ' The record number comes from TextBox1 and is matched unquoted, as a number, against
            ' 报溢单号.
            lst = GlobalProperties.DataTables("报溢明细").Select("报溢单号 =" & ID)
            If lst.Count > 0 Then
                For Each dr As Foxtable.DataRow In lst

                    ' A product row is matched on the header's warehouse and the line's 货品编号,
                    ' which corresponds to 商品编号 in 商品资料.
                    filter = "[仓库ID]  = '" & Row("仓库ID") & "'And [商品编号] = '" & dr("货品编号") & "'"
                    productRow = GlobalProperties.DataTables("商品资料").Find(filter)


                    If productRow IsNot Nothing Then

                        ' Stock rises by the line quantity, e.g. 10 in stock plus a line of 3
                        ' gives 13; lines with no matching product are skipped.
                        productRow("库存数量") += dr("数量")

                    End If

                Next

                ' Saves run only when the record had detail lines: stock first, then the lines,
                ' then the approved header.
                GlobalProperties.DataTables("商品资料").Save()
                GlobalProperties.DataTables("报溢明细").Save()
                GlobalProperties.Tables("商品报溢").Current.Save()
            End If

        Else

            MessageBox.Show("你无审核权限!")

        End If


    End Sub

    ''' <summary>
    ''' Requires a contact name, then ties the contact to the customer in TextBox1, saves and locks
    ''' it, and closes the 添加联系人 form.
    ''' </summary>
    Public Sub Click_57645e37(ByVal e As Foxtable.ControlEventArgs)
        If GlobalProperties.Tables("相关联系人").Current.IsNull("联系人") Then
            MessageBox.Show("联系人不能为空!")
        Else
            Dim CID As String
            Dim Row As Row = GlobalProperties.Tables("相关联系人").Current
            CID = CStr(e.Form.Controls("TextBox1").value)
            ' 客户ID is set before Save so the stored contact carries the customer link the
            ' follow-up form filters on.
            Row("客户ID") = CID

            GlobalProperties.Tables("相关联系人").Current.Save()
            GlobalProperties.Tables("相关联系人").Current.Locked = True

            GlobalProperties.Forms("添加联系人").Close()

        End If

    End Sub

End Module
