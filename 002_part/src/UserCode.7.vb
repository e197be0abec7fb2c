' Event handlers for a Foxtable inventory project. The audit handlers move stock between
' per-warehouse rows of the product table. Transfers subtract from the outgoing warehouse and add
' to the incoming one; assemblies add the finished product and subtract its components. Other
' handlers compute stocktake differences, print reports from XLS templates through Excel, and
' filter child tables by the current master row. The audit and stocktake handlers read the bill
' number from TextBox1 and change the current master row, so TextBox1 must show the same bill as
' that row.
Option Compare Text
Imports Foxtable
Imports Excel = Microsoft.Office.Interop.Excel

Partial Public Module UserCode

    ''' <summary>
    ''' Only users in the 审核 role get past this check; others see a message and nothing changes.
    ''' Stock moves in two passes over the detail lines, subtracting first and then adding. For
    ''' example, a line of 5 units with 20 in the outgoing warehouse and 3 in the incoming one
    ''' leaves 15 and 8.
    ''' </summary>
    Public Sub Click_57a77b2b(ByVal e As Foxtable.ControlEventArgs)
        If GlobalProperties.User.IsRole("审核") Then
            Dim row As Row = GlobalProperties.Tables("商品调拨").Current
            row("是否审核") = True
            e.Form.Controls("Button7").Enabled = False
            ' The bill number is concatenated unquoted into the filter, so 调拨单号 is compared as a
            ' number.
            Dim billNo As Integer = e.Form.Controls("TextBox1").value
            Dim mingxi As List(Of DataRow) = GlobalProperties.DataTables("调拨明细").Select("调拨单号 =" & billNo)

            '计算数量
            If mingxi.Count > 0 Then
                For Each rowss As DataRow In mingxi
                    ' Rows are keyed by warehouse ID plus product code, both quoted as text. Find
                    ' returns the first match or Nothing, and a line whose source row is missing
                    ' is not subtracted.
                    Dim sourceRow As DataRow = GlobalProperties.DataTables("商品资料").Find("[仓库ID]  = '" & row("调出仓库") & "'And [商品编号] = '" & rowss.Item("货品编号") & "'", "", 0)
                    If Not sourceRow Is Nothing Then
                        With sourceRow
                            .Item("库存数量") -= rowss("数量")
                        End With
                    End If

                Next
                For Each rowss As DataRow In mingxi
                    ' This pass runs after every subtraction has finished. A source row copied
                    ' below therefore already carries its reduced stock, but the copy's stock is
                    ' then overwritten anyway.
                    Dim daoru1 As DataRow = GlobalProperties.DataTables("商品资料").Find("[仓库ID]  = '" & row("调入仓库") & "'And [商品编号] = '" & rowss.Item("货品编号") & "'", "", 0)

                    If Not daoru1 Is Nothing Then
                        With daoru1
                            .Item("库存数量") += rowss.Item("数量")

                        End With
                    Else
                        ' With no destination row, a new one is made by copying every column of
                        ' the source warehouse's row for the same product; with neither, the line
                        ' is skipped.
                        Dim sourceRow As DataRow = GlobalProperties.DataTables("商品资料").Find("[仓库ID]  = '" & row("调出仓库") & "'And [商品编号] = '" & rowss.Item("货品编号") & "'", "", 0)
                        If sourceRow Is Nothing Then Continue For
                        ' The new row takes every column from the source row, then gets its own
                        ' stock and warehouse. Moving 5 units into a warehouse without a row
                        ' yields a new row holding 5.
                        Dim addrow1 As DataRow = GlobalProperties.DataTables("商品资料").AddNew(1)
                        For Each col As DataCol In GlobalProperties.DataTables("商品资料").DataCols
                            addrow1(col.Name) = sourceRow(col.Name)
                        Next
                        addrow1("库存数量") = rowss.Item("数量")
                        addrow1("仓库ID") = row("调入仓库")
                    End If
                Next

                ' Product stock is saved first, then the detail lines, then the master bill row.
                GlobalProperties.DataTables("商品资料").Save()
                GlobalProperties.DataTables("调拨明细").Save()
                GlobalProperties.Tables("商品调拨").Current.Save()
            End If
        Else
            MessageBox.Show("你无审核权限!")
        End If
    End Sub

    Public Sub Click_57c0cf9a(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Forms("商品资料").Open(Integer.MaxValue, Integer.MaxValue)
        GlobalProperties.MainTable = GlobalProperties.Tables("商品资料")

    End Sub

    ''' <summary>
    ''' Returns early when the function net20sp1 reports False. Otherwise it fills the 报损单 template
    ''' and overwrites the copy under Reports. That file is then opened in a new Excel instance for
    ''' print preview.
    ''' </summary>
    Public Sub Click_57c32af9(ByVal e As Foxtable.ControlEventArgs)
        If GlobalProperties.Functions.Execute("net20sp1") = False Then '网站无此函数时,可以删除此行代码
            Exit Sub
        End If

        Dim MyBook As New Foxtable.XLS.Book(GlobalProperties.ProjectPath & "Attachments\报损单.xls")

        '输出的文件路径如下:
        Dim OutputFile As String = GlobalProperties.ProjectPath & "Reports\报损单.xls"

        '执行生成文件
        MyBook.Build()

        '保存文件
        MyBook.Save(OutputFile)

        ' A fresh Excel instance is created on each click, and Quit is only reached once
        ' PrintPreview returns.
        Dim MyApp As Excel.Application = New Excel.ApplicationClass()
        Dim Bk As Excel.Workbook = MyApp.Workbooks.Open(OutputFile)
        Dim Sht As Excel.Worksheet = Bk.Worksheets(1)


        MyApp.Visible = True '让打开的文件在Excel中显示
        Sht.PrintPreview() '执行打印预览

        MyApp.Quit()
    End Sub

    ''' <summary>
    ''' Adds a transfer bill stamped with the current time, then narrows the detail grid to the
    ''' current bill's number.
    ''' </summary>
    Public Sub Click_5b06ab64(ByVal e As Foxtable.ControlEventArgs)
        Dim row As Row = GlobalProperties.Tables("商品调拨").AddNew 'AddNew新增一行数据
        row("调拨日期") = Now
        '子表过滤
        Dim t1 As Table = GlobalProperties.Tables("调拨明细")
        Dim t2 As Table = GlobalProperties.Tables("商品调拨")

        If t2.Current Is Nothing Then
            ' The filter text False matches no row, so the detail grid is empty while no bill is
            ' current.
            t1.Filter = "False"
        Else
            t1.Filter = "调拨单号 = " & t2.Current("调拨单号")
        End If
        t2 = Nothing


        ' Buttons 4 and 5 are enabled and buttons 8 and 7 disabled while a new bill is being
        ' entered.
        e.Form.Controls("Button4").Enabled = True
        e.Form.Controls("Button5").Enabled = True
        e.Form.Controls("Button8").Enabled = False
        e.Form.Controls("Button7").Enabled = False
    End Sub

    Public Sub Click_5b1fefc7(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Forms("出入库商品").Open(Integer.MaxValue, Integer.MaxValue)

    End Sub

    ''' <summary>
    ''' Assembly audit, gated by the same role check. The finished product's stock in the bill's
    ''' warehouse grows by the bill quantity. Each component line then shrinks its row in that same
    ''' warehouse. Assembling 2 units from lines of 4 and 2 gives +2, −4 and −2.
    ''' </summary>
    Public Sub Click_5b3222a6(ByVal e As Foxtable.ControlEventArgs)
        If GlobalProperties.User.IsRole("审核") Then
            Dim row As Row = GlobalProperties.Tables("商品整合").Current
            row("是否审核") = True
            e.Form.Controls("Button7").Enabled = False
            Dim billNo As Integer = e.Form.Controls("TextBox1").value
            Dim mingxi As List(Of DataRow) = GlobalProperties.DataTables("整合明细").Select("整合单号 =" & billNo)
            ' The bill row supplies the warehouse, finished product code and quantity; it is found
            ' by the number from TextBox1.
            Dim zhonghe As DataRow = GlobalProperties.DataTables("商品整合").Find("整合单号 =" & billNo, "", 0)

            Dim daoru As DataRow = GlobalProperties.DataTables("商品资料").Find("[仓库ID]  = '" & zhonghe("仓库ID") & "'And [商品编号] = '" & zhonghe("商品编号") & "'", "", 0)
            ' This increase happens before the detail-line count check, but it is saved only in
            ' the branch below.
            If Not daoru Is Nothing Then
                With daoru
                    .Item("库存数量") += zhonghe("数量")

                End With

            End If

            '计算数量
            If mingxi.Count > 0 Then
                For Each rowss As DataRow In mingxi
                    ' Components are looked up in the bill's warehouse, never in a different one.
                    Dim componentRow As DataRow = GlobalProperties.DataTables("商品资料").Find("[仓库ID]  = '" & zhonghe("仓库ID") & "'And [商品编号] = '" & rowss.Item("货品编号") & "'", "", 0)
                    If Not componentRow Is Nothing Then
                        With componentRow
                            .Item("库存数量") -= rowss("数量")

                        End With

                    End If


                Next


                GlobalProperties.DataTables("商品资料").Save()
                GlobalProperties.DataTables("整合明细").Save()
                GlobalProperties.Tables("商品整合").Current.Save()
            End If
        Else
            MessageBox.Show("你无审核权限!")
        End If

    End Sub

    ''' <summary>
    ''' Builds 入库单统计 from the inbound detail lines. Rows are grouped by product name, with quantity
    ''' and amount totals and subtotals. GrandProportion adds each group's share of the grand total.
    ''' The result becomes the main table and is shown in the 返回 form.
    ''' </summary>
    Public Sub Click_5b4fe03d(ByVal e As Foxtable.ControlEventArgs)
        Dim t As GroupTableBuilder = New GroupTableBuilder("入库单统计", GlobalProperties.DataTables("入库单明细"))
        '按货品名称分组
        t.Groups.AddDef("货品名称")
        '对"数量"字段进行合计
        t.Totals.AddDef("数量", False)
        t.Totals.AddDef("总金额", False)
        '进行小计
        t.Subtotal = True
        '统计百分比
        t.GrandProportion = True
        '执行统计表创建
        t.Build()

        '将主表设置为统计表
        GlobalProperties.MainTable = GlobalProperties.Tables("入库单统计")
        '打开"返回"窗口并显示统计表
        GlobalProperties.Forms("返回").OpenTo("入库单统计", Integer.MaxValue)

        ' The label and hint text are written after OpenTo so they land on the opened form's
        ' controls.
        CType(GlobalProperties.Forms("返回").Controls("Label1"), Foxtable.WinForm.Label).Text = "入库单明细"
        GlobalProperties.Forms("返回").Controls("TextBox1").Value = "提示: 统计入库商品数量和金额,并计算入库商品数量和金额的比例."

        GlobalProperties.MainTable.Focus()
    End Sub

    ''' <summary>
    ''' Same flow as the 报损单 print, using the 出库单 template and output file.
    ''' </summary>
    Public Sub Click_5b59dcef(ByVal e As Foxtable.ControlEventArgs)
        If GlobalProperties.Functions.Execute("net20sp1") = False Then '网站无此函数时,可以删除此行代码
            Exit Sub
        End If

        Dim MyBook As New Foxtable.XLS.Book(GlobalProperties.ProjectPath & "Attachments\出库单.xls")

        '输出的文件路径如下:
        Dim OutputFile As String = GlobalProperties.ProjectPath & "Reports\出库单.xls"

        '执行生成文件
        MyBook.Build()

        '保存文件
        MyBook.Save(OutputFile)

        Dim MyApp As Excel.Application = New Excel.ApplicationClass()
        Dim Bk As Excel.Workbook = MyApp.Workbooks.Open(OutputFile)
        Dim Sht As Excel.Worksheet = Bk.Worksheets(1)


        MyApp.Visible = True '让打开的文件在Excel中显示
        Sht.PrintPreview() '执行打印预览

        MyApp.Quit()
    End Sub

    Public Sub Click_5c2e1c60(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Forms("窗口1").Open(Integer.MaxValue, Integer.MaxValue)
        GlobalProperties.MainTable = GlobalProperties.Tables("商品资料")

    End Sub

    Public Sub Click_5c464852(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Tables("商品报溢").AddNew 'AddNew新增一行数据
        GlobalProperties.Forms("报溢管理").Open(Integer.MaxValue, Integer.MaxValue)

    End Sub

    ''' <summary>
    ''' ComboBox1 chooses the field to search and TextBox1 supplies the value. The split bill number
    ''' is concatenated unquoted as a number; the other fields are quoted as text. For example, 商品编号
    ''' with A01 gives 商品编号 = 'A01'. An empty box turns filtering off instead of building a filter.
    ''' </summary>
    Public Sub Click_5d861951(ByVal e As Foxtable.ControlEventArgs)
        '按拆分单号(默认),产品编号,产品名称,业务员查询
        Dim filter As String
        Dim field As String = e.Form.Controls("ComboBox1").value
        With e.Form.Controls("TextBox1")
            Select Case field
                Case "拆分单号"
                    If .Value IsNot Nothing Then
                        filter = "拆分单号 = " & .Value
                    Else
                        GlobalProperties.Tables("商品拆分").ApplyFilter = False
                    End If
                Case "商品编号"
                    If .Value IsNot Nothing Then
                        filter = "商品编号 = '" & .Value & "'"
                    Else
                        GlobalProperties.Tables("商品拆分").ApplyFilter = False
                    End If
                Case "商品名称"
                    If .Value IsNot Nothing Then
                        filter = "商品名称 = '" & .Value & "'"
                    Else
                        GlobalProperties.Tables("商品拆分").ApplyFilter = False
                    End If
                Case "经手人"
                    If .Value IsNot Nothing Then
                        filter = "经手人 = '" & .Value & "'"
                    Else
                        GlobalProperties.Tables("商品拆分").ApplyFilter = False
                    End If

            End Select
        End With
        ' The filter stays Nothing when the box is empty or the field matches no case. Nothing
        ' compares equal to an empty string, so no filter is assigned then.
        If filter > "" Then GlobalProperties.Tables("商品拆分").Filter = filter

    End Sub

    ''' <summary>
    ''' Gives the 系统提醒 picture box a 3D border and clears the border on the seven others, so only
    ''' that one looks selected. It then shows the first tab page.
    ''' </summary>
    Public Sub Click_5da8b08b(ByVal e As Foxtable.ControlEventArgs)
        Dim Btn1 As Foxtable.WinForm.PictureBox = e.Form.Controls("基础数据")
        Btn1.BorderStyle = Windows.Forms.BorderStyle.None

        Dim Btn2 As Foxtable.WinForm.PictureBox = e.Form.Controls("系统提醒")
        Btn2.BorderStyle = Windows.Forms.BorderStyle.Fixed3D

        Dim Btn3 As Foxtable.WinForm.PictureBox = e.Form.Controls("入库管理")
        Btn3.BorderStyle = Windows.Forms.BorderStyle.None

        Dim Btn4 As Foxtable.WinForm.PictureBox = e.Form.Controls("出库管理")
        Btn4.BorderStyle = Windows.Forms.BorderStyle.None

        Dim Btn5 As Foxtable.WinForm.PictureBox = e.Form.Controls("库存管理")
        Btn5.BorderStyle = Windows.Forms.BorderStyle.None

        Dim Btn6 As Foxtable.WinForm.PictureBox = e.Form.Controls("财务管理")
        Btn6.BorderStyle = Windows.Forms.BorderStyle.None

        Dim Btn7 As Foxtable.WinForm.PictureBox = e.Form.Controls("统计报表")
        Btn7.BorderStyle = Windows.Forms.BorderStyle.None

        Dim Btn8 As Foxtable.WinForm.PictureBox = e.Form.Controls("系统管理")
        Btn8.BorderStyle = Windows.Forms.BorderStyle.None


        '当前分页
        e.Form.Controls("TabControl1").SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' The 是否盘点 flag blocks a second run on the same stocktake. Each line's 盈亏 is the counted
    ''' amount minus the recorded amount; counted 8 against recorded 10 gives −2. Product stock is
    ''' not touched.
    ''' </summary>
    Public Sub Click_5dc5b45e(ByVal e As Foxtable.ControlEventArgs)
        Dim row As Row = GlobalProperties.Tables("库存盘点").Current

        If row("是否盘点") = False Then
            row("是否盘点") = True
            e.Form.Controls("Button7").Enabled = False



            Dim billNo As Integer = e.Form.Controls("TextBox1").value
            Dim mingxi As List(Of DataRow) = GlobalProperties.DataTables("盘点明细").Select("盘点单号 =" & billNo)

            '计算数量
            If mingxi.Count > 0 Then
                For Each rowss As DataRow In mingxi
                    ' Rerunning is only prevented by the flag above, and this value is recomputed
                    ' from the two columns rather than accumulated.
                    rowss("盈亏") = rowss("盘点数") - rowss("数量")


                Next

                GlobalProperties.DataTables("盘点明细").Save()
                GlobalProperties.Tables("库存盘点").Current.Save()

            End If
        Else
            MessageBox.Show("应经盘点过,请勿重复操作!!")
        End If

    End Sub

    Public Sub Click_5dcb2b18(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Tables("商品资料").AddNew 'AddNew新增一行数据
        GlobalProperties.Forms("添加商品").Open(Integer.MaxValue, Integer.MaxValue)


    End Sub

    ''' <summary>
    ''' The Boolean is concatenated as True or False, giving a filter such as 是否审核 = True. The
    ''' string is never empty, so the filter is always assigned.
    ''' </summary>
    Public Sub CheckedChanged_5dd52fc2(ByVal e As Foxtable.ControlEventArgs)
        '根据CheckBox控件的选择状态过滤"商品整合"
        Dim filter As String
        Dim iscom As Boolean = e.Form.Controls("CheckBox1").Checked
        filter = "是否审核 = " & iscom
        If filter > "" Then GlobalProperties.Tables("商品整合").Filter = filter
    End Sub

    Public Sub Click_5e604528(ByVal e As Foxtable.ControlEventArgs)
        ' Reject discards the unsaved edits of the current supplier row before the form closes.
        GlobalProperties.Tables("供应商信息").Current.Reject()
        GlobalProperties.Forms("新增供应商").Close()
    End Sub

    ''' <summary>
    ''' Narrows the split detail grid to the current split bill and makes it read-only.
    ''' </summary>
    Public Sub AfterLoad_5e96103d(ByVal e As Foxtable.FormEventArgs)

        '子表过滤
        Dim t1 As Table = GlobalProperties.Tables("商品拆分_Table2")
        Dim t2 As Table = GlobalProperties.Tables("商品拆分")

        If t2.Current Is Nothing Then
            ' The Boolean False is turned into the filter text False, which hides every row when
            ' no bill is current.
            t1.Filter = False
        Else
            t1.Filter = "拆分单号 = " & t2.Current("拆分单号")
        End If
        t2 = Nothing
        GlobalProperties.Tables("商品拆分_Table2").AllowEdit = False

    End Sub

    ''' <summary>
    ''' Re-points every control bound to a 客户基本资料 field at the same field of 客户跟进_Table1. Controls
    ''' with no binding or another prefix are left alone.
    ''' </summary>
    Public Sub AfterLoad_5ec10331(ByVal e As Foxtable.FormEventArgs)
        Dim c As Foxtable.WinForm.Control
        For Each c In e.Form.Controls
            If c.BindingField > "" Then
                If c.BindingField.StartsWith("客户基本资料.") Then
                    c.BindingField = c.BindingField.Replace("客户基本资料.", "客户跟进_Table1.")
                End If
            End If
        Next
    End Sub

    Public Sub Enter_603c3ed2(ByVal e As Foxtable.ControlEventArgs)
        Dim ComboBox As Foxtable.WinForm.ComboBox
        ComboBox = e.Form.Controls("ComboBox3")

        ' The list is rebuilt from the column's current values each time the box gains focus, so
        ' newly saved values appear.
        ComboBox.ComboList = GlobalProperties.DataTables("商品资料").GetComboListString("规格", "", "")
    End Sub

    Public Sub Enter_60467ada(ByVal e As Foxtable.ControlEventArgs)
        Dim ComboBox As Foxtable.WinForm.ComboBox
        ComboBox = e.Form.Controls("ComboBox1")

        ComboBox.ComboList = GlobalProperties.DataTables("跟单记录").GetComboListString("跟单方式", "", "")
    End Sub

    ''' <summary>
    ''' Moves the selected node one place down. With no selection only the focus changes, so
    ''' keyboard use of the tree can continue.
    ''' </summary>
    Public Sub Click_6104d14e(ByVal e As Foxtable.ControlEventArgs)

        Dim TreeView As Foxtable.WinForm.TreeView
        Dim node As Foxtable.WinForm.TreeNode
        '获取名为TreeView1的TreeView控件的引用
        TreeView = e.Form.Controls("TreeView1")

        '获取TreeView当前选择的树结点
        node = TreeView.SelectedNode

        If Not node Is Nothing Then
            '将选中节点下移
            node.MoveDown()

        End If
        '让TreeView获取焦点
        TreeView.Select()
    End Sub

    ''' <summary>
    ''' Same child filtering as for split bills, applied to assembly bills and their read-only
    ''' detail grid.
    ''' </summary>
    Public Sub AfterLoad_61602a75(ByVal e As Foxtable.FormEventArgs)
        '子表过滤
        Dim t1 As Table = GlobalProperties.Tables("商品整合_Table2")
        Dim t2 As Table = GlobalProperties.Tables("商品整合")

        If t2.Current Is Nothing Then
            t1.Filter = False
        Else
            t1.Filter = "整合单号 = " & t2.Current("整合单号")
        End If
        t2 = Nothing
        GlobalProperties.Tables("商品整合_Table2").AllowEdit = False
    End Sub

End Module
