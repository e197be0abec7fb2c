' Event handlers for a Foxtable project's forms, each attached by the host to a button, tree view,
' check box or form load or close event. Most work on the current row of a named Table: they add a
' row and open an entry form, validate, save and lock it, reject it and close, or unlock and
' delete it. Others build filters from control values, load tree layouts from files under
' ProjectPath, write permission lists from checked nodes, add received quantities to stock, and
' fill XLS templates for an Excel print preview. The handlers keep no state of their own and share
' only the host's tables, forms and MainTable.
Option Compare Text

Imports Foxtable
Imports Foxtable.Cmd
Imports System.IO
Imports System.Reflection

Partial Public Module UserCode

    ''' <summary>
    ''' With no selected node the move is skipped, but the tree still takes focus back from the
    ''' button.
    ''' </summary>
    Public Sub Click_1352889b(ByVal e As Foxtable.ControlEventArgs)
        Dim tv1 As WinForm.TreeView = e.Form.Controls("TreeView1")
        Dim node As WinForm.TreeNode = tv1.SelectedNode
        If node Is Nothing = False Then
            node.MoveLeft()
        End If
        tv1.Select()
    End Sub

    ''' <summary>
    ''' Only users in the 确认入库 role get past this check. Button3 is disabled at once, so this form
    ''' cannot confirm the same receipt twice.
    ''' </summary>
    Public Sub Click_14e9fcc3(ByVal e As Foxtable.ControlEventArgs)
        If User.IsRole("确认入库") Then
            With Tables("入库单信息").Current
                .Item("是否入库") = True
                e.Form.Controls("Button3").Enabled = False
                Dim nid As Integer = e.Form.Controls("TextBox5").value
                ' TextBox5's value is converted to Integer and compared without quotes, so 采购单ID
                ' is matched as a number.
                Dim detailRows As List(Of Foxtable.DataRow) = DataTables("入库单明细").Select("采购单ID =" & nid)
                If detailRows.Count > 0 Then
                    For Each detailRow As Foxtable.DataRow In detailRows
                        ' A product row matches only when both its warehouse and its 商品编号 equal
                        ' the receipt's 仓库ID and the detail's 货品编号. Details with no matching
                        ' product are skipped. For example, stock 10 plus a detail 数量 of 5 becomes
                        ' 15.
                        Dim productRow As Foxtable.DataRow = DataTables("商品资料").Find("[仓库ID]  = '" & .Item("仓库ID") & "'" & "And [商品编号] = '" & detailRow.Item("货品编号") & "'")
                        If productRow Is Nothing = False Then
                            productRow.Item("库存数量") += detailRow.Item("数量")
                        End If
                    Next
                End If
            End With
        Else
            MessageBox.Show("你无确认入库权限!")
        End If

    End Sub

    Public Sub AfterLoad_14f229a4(ByVal e As Foxtable.FormEventArgs)
        Dim tv1 As WinForm.TreeView = e.Form.Controls("TreeView1")
        ' The tree is rebuilt from its saved layout file when one exists; otherwise it keeps its
        ' designer nodes.
        Dim paths As String = ProjectPath & "Product1.foxtr"
        If FileSys.FileExists(paths) Then
            tv1.Load(paths)
        End If
    End Sub

    Public Sub Click_15694c8b(ByVal e As Foxtable.ControlEventArgs)
        Forms("仓库设置").Open()
    End Sub


    Public Sub Click_15f2fce6(ByVal e As Foxtable.ControlEventArgs)
        Dim filter As String
        ' ComboBox1 picks the column to search, and TextBox1 holds the value. A caption that
        ' matches no Case leaves filter empty, so nothing changes.
        Dim filtercaption As String = e.Form.Controls("ComboBox1").value
        With e.Form.Controls("TextBox1")
            Select Case filtercaption
                Case "商品编号"
                    If .Value IsNot Nothing Then
                        ' Each single quote is doubled so the value stays inside the quoted
                        ' literal: O'Neil becomes 'O''Neil'.
                        filter = "商品编号 = '" & Replace(.Value & "", "'", "''") & "'"
                    Else
                        ' An empty box clears the current filter and leaves filter empty, so the
                        ' assignment below is skipped.
                        Tables("商品资料").ApplyFilter = False
                    End If
                Case "商品名称"
                    If .Value IsNot Nothing Then
                        filter = "商品名称 = '" & Replace(.Value & "", "'", "''") & "'"
                    Else
                        Tables("商品资料").ApplyFilter = False
                    End If
                Case "所属仓库"
                    If .Value IsNot Nothing Then
                        filter = "仓库ID = '" & Replace(.Value & "", "'", "''") & "'"
                    Else
                        Tables("商品资料").ApplyFilter = False
                    End If
                Case "条形码"
                    If .Value IsNot Nothing Then
                        filter = "条形码 = '" & Replace(.Value & "", "'", "''") & "'"
                    Else
                        Tables("商品资料").ApplyFilter = False
                    End If
                Case "拼音码"
                    If .Value IsNot Nothing Then
                        filter = "拼音码 = '" & Replace(.Value & "", "'", "''") & "'"
                    Else
                        Tables("商品资料").ApplyFilter = False
                    End If
            End Select
        End With
        If filter > "" Then
            Tables("商品资料").Filter = filter
        End If
    End Sub

    ''' <summary>
    ''' The name is required. After saving, the row is locked so the form cannot edit it further
    ''' until it is unlocked.
    ''' </summary>
    Public Sub Click_166f8f7a(ByVal e As Foxtable.ControlEventArgs)
        If Tables("供应商信息").Current.isnull("供应商名称") Then
            MessageBox.Show("供应商名称不能为空!")
        Else
            Tables("供应商信息").Current.Save()
            Tables("供应商信息").Current.Locked = True
            Forms("新增供应商").Close()
        End If

    End Sub

    Public Sub Click_16e1a522(ByVal e As Foxtable.ControlEventArgs)
        Dim tv1 As WinForm.TreeView = e.Form.Controls("TreeView1")
        Dim node As WinForm.TreeNode = tv1.SelectedNode
        If node Is Nothing Then Exit Sub
        ' The new node goes into the selected node's own collection at the selected node's index,
        ' so it lands just before it. With index 2, the new node takes 2 and the selected one
        ' moves to 3.
        Dim index As Integer = node.Index
        If node.ParentNode Is Nothing Then
            node = tv1.Nodes.Insert("新节点", index)
        Else
            node = node.ParentNode.Nodes.Insert("新节点", index)
        End If
        tv1.SelectedNode = node
        tv1.Select()
        ' The new node is selected and its label opened for editing, so the user can type its name
        ' straight away.
        tv1.BeginEdit()
    End Sub

    Public Sub Click_17616e2d(ByVal e As Foxtable.ControlEventArgs)
        ' The row is unlocked first, because the save handlers lock rows after saving.
        If Tables("供应商信息").Rows.Count > 0 Then
            Tables("供应商信息").Current.Locked = False
            Tables("供应商信息").Current.Delete()

        End If

    End Sub

    Public Sub Click_17c44ce9(ByVal e As Foxtable.ControlEventArgs)
        ' Reject drops the current row's unsaved changes before the entry form closes.
        Tables("转账信息").Current.Reject()
        Forms("添加转账").Close()
    End Sub



    Public Sub Enter_18add086(ByVal e As Foxtable.ControlEventArgs)
        Dim combobox1 As WinForm.ComboBox = e.Form.Controls("ComboBox1")
        ' The list is refilled from the column's current values each time the box gets focus, so
        ' newly entered 所属区域 values show up.
        combobox1.ComboList = DataTables("员工信息").GetComboListString("所属区域")
    End Sub

    Public Sub Click_19050ee1(ByVal e As Foxtable.ControlEventArgs)
        ' AddNew makes the new row current, and the form opened next works on that row.
        Tables("商品资料").AddNew()
        Forms("添加商品").Open()
    End Sub

    Public Sub AfterLoad_19b42d51(ByVal e As Foxtable.FormEventArgs)
        Dim tv1 As WinForm.TreeView = e.Form.Controls("TreeView1")
        Dim paths As String = ProjectPath & "Product.foxtr"
        If FileSys.FileExists(paths) Then
            tv1.Load(paths)
        End If
    End Sub


    Public Sub Click_1a3471dc(ByVal e As Foxtable.ControlEventArgs)
        If Tables("银行账户信息").Rows.Count > 0 Then
            Tables("银行账户信息").Current.Locked = False
            Tables("银行账户信息").Current.Delete()
        End If
    End Sub

    Public Sub Click_1a4ec1e4(ByVal e As Foxtable.ControlEventArgs)
        Dim process As New Foxtable.Process
        process.File = "http://www.vendor.example/"
        process.Start()
    End Sub

    Public Sub AfterLoad_1ab18dfd(ByVal e As Foxtable.FormEventArgs)
        Dim detailTable As Table = Tables("出库单信息_Table2")
        Dim orderTable As Table = Tables("出库单信息")
        ' Only the details of the current order are shown. With no current order, the filter is
        ' cleared instead. The number is appended without quotes, so 出库单号 is compared as a number.
        If orderTable.Current Is Nothing Then
            detailTable.Filter = False
        Else
            detailTable.Filter = "出库单号 = " & orderTable.Current.Item("出库单号")
        End If
        ' The detail view is read-only here.
        Tables("出库单信息_Table2").AllowEdit = False
    End Sub


    Public Sub Click_1b768567(ByVal e As Foxtable.ControlEventArgs)
        Dim edrow As Foxtable.Row = Tables("入库单信息").Current
        ' Deletion requires at least one row and an unaudited current row. Audited rows get a
        ' warning instead.
        If Tables("入库单信息").Rows.Count > 0 AndAlso edrow.item("是否审核") = False Then
            Tables("入库单信息").Current.Locked = False
            Tables("入库单信息").Current.Delete()
        Else
            MessageBox.Show("已审核单据不能删除!!", "提示", _
    MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Public Sub Click_1b8c5ee9(ByVal e As Foxtable.ControlEventArgs)
        ' When the named function returns False, no report is produced.
        If Functions.Execute("net20sp1") = False Then
            Return
        End If

        '使用Foxtable.XLS形成报表模板
        Dim ReportBook As New Foxtable.XLS.Book(ProjectPath & "Attachments\拆分单.xls")
        ' The template under Attachments is built and saved under Reports with the same file name.
        ' That saved copy is what Excel opens.
        Dim ReportFileName As String = ProjectPath & "Reports\拆分单.xls"

        '生成
        ReportBook.Build()
        ReportBook.Save(ReportFileName)

        '使用EXCEL打开生成的报表
        Dim ExcelApp As New Microsoft.Office.Interop.Excel.ApplicationClass()

        Dim ExcelBook = ExcelApp.Workbooks.Open(ReportFileName)
        Dim ExcelSheet = CType(ExcelBook.Worksheets(1), Microsoft.Office.Interop.Excel.Worksheet)


        '打印预览
        ExcelApp.Visible = True
        ExcelSheet.PrintPreview()

        ExcelApp.Quit()
    End Sub

    Public Sub Click_1b943af7(ByVal e As Foxtable.ControlEventArgs)
        Forms("供应商设置").Open()
        ' MainTable switches the main window to the supplier table alongside the form.
        MainTable = Tables("供应商信息")
    End Sub


    Public Sub Click_1c1aa10f(ByVal e As Foxtable.ControlEventArgs)
        Dim dncode As String = e.Form.Controls("TextBox1").value
        ' Find with an empty sort and index 0 returns the first detail row whose 盘点单号 equals
        ' TextBox1. Saving goes ahead only if such a row exists.
        Dim dr As Foxtable.DataRow = DataTables("盘点明细").Find("盘点单号 = " & dncode, "", 0)
        If dr Is Nothing = False Then
            Tables("库存盘点").Current.Save()
            ' The header row and every 盘点明细 row are saved. The header is locked, Button5 is
            ' disabled and Buttons 4, 7 and 8 are enabled.
            DataTables("盘点明细").Save()
            Tables("库存盘点").Current.Locked = True
            e.Form.Controls("Button4").Enabled = True
            e.Form.Controls("Button5").Enabled = False
            e.Form.Controls("Button8").Enabled = True
            e.Form.Controls("Button7").Enabled = True
            MessageBox.Show("已保存!!")
        Else
            MessageBox.Show("盘点商品不能为空!!")
        End If

    End Sub

    Public Sub Click_1c486ef6(ByVal e As Foxtable.ControlEventArgs)
        Dim dr0 As Foxtable.Row = Tables("跟单记录").AddNew()
        ' The new follow-up record gets the current date and time before its form opens.
        dr0.Item("跟单日期") = Now
        Forms("添加跟单").Open()
    End Sub


    Public Sub Click_1c70311b(ByVal e As Foxtable.ControlEventArgs)
        ' A warehouse must be chosen before products can be added to the report.
        If Tables("商品报溢").Current.isnull("仓库ID") Then
            MessageBox.Show("报溢仓库不能为空!")
        Else
            Forms("报溢商品").Open()
        End If
    End Sub

    Public Sub CheckedChanged_1c7e75e6(ByVal e As Foxtable.ControlEventArgs)
        Dim IsAudit As Boolean = e.Form.Controls("CheckBox1").Checked
        Dim IsJz As Boolean = e.Form.Controls("CheckBox2").Checked
        Dim IsCk As Boolean = e.Form.Controls("CheckBox3").Checked
        Dim filter As String

        ' All three flags always go into the filter. For example, checked, unchecked and checked
        ' gives "是否审核 = True And 是否结账 = False And 是否出库 = True".
        filter &= "是否审核 = " & IsAudit
        If filter > "" Then
            filter = filter & " And "
        End If
        filter &= "是否结账 = " & IsJz
        If filter > "" Then
            filter = filter & " And "
        End If
        filter &= "是否出库 = " & IsCk

        If filter > "" Then
            Tables("出库单信息").Filter = filter
        End If
    End Sub

    Public Sub AfterCheckNode_1d2c75eb(ByVal e As Foxtable.TreeViewEventArgs)
        Dim TreeView1 As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")
        Dim TreeView2 As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView2")
        Dim Node1 As Foxtable.WinForm.TreeNode = TreeView1.SelectedNode, Node2 As Foxtable.WinForm.TreeNode
        Dim permissionValue As String
        ' The permission list is written only while TreeView2 has focus and a module node is
        ' selected in TreeView1. Check changes at other times leave 授权 untouched.
        If TreeView2.Focused AndAlso Node1 Is Nothing = False Then
            Dim dr As Foxtable.DataRow
            ' A root node maps to the module row whose 子模块 is null. A child node maps to the row
            ' for its parent's module and its own name as 子模块.
            If Node1.Level = 0 Then
                dr = DataTables("授权").Find("模块 = '" & Node1.Name & "' And 子模块 Is Null")
            Else
                dr = DataTables("授权").Find("模块 = '" & Node1.ParentNode.Name & "' And 子模块 = '" & Node1.Name & "'")
            End If
            If dr Is Nothing = False Then
                For Each Node2 In TreeView2.AllNodes
                    If Node2.Checked Then
                        ' The names of checked nodes are joined with leading commas: A and B give
                        ' ",A,B", which the Trim below turns into "A,B". With none checked, 用户 is
                        ' set to Nothing. If no matching 授权 row exists, nothing is stored.
                        permissionValue &= "," & Node2.Name
                    End If
                Next
                If permissionValue > "" Then
                    dr.Item("用户") = permissionValue.Trim(",")
                Else
                    dr.Item("用户") = Nothing
                End If
            End If
        End If


    End Sub

    Public Sub Click_1d64616d(ByVal e As Foxtable.ControlEventArgs)
        Forms("客户信息").Open()
        ' MainTable switches the main window to the customer table.
        MainTable = Tables("客户基本资料")
    End Sub

    Public Sub Click_1da2eb14(ByVal e As Foxtable.ControlEventArgs)
        ' The new follow-up record's unsaved changes are discarded before its form closes.
        Tables("跟单记录").Current.Reject()
        Forms("添加跟单").Close()
    End Sub

    Public Sub Click_1de5ac01(ByVal e As Foxtable.ControlEventArgs)
        Tables("供应商信息").AddNew()
        Forms("新增供应商").Open()
    End Sub

    Public Sub Click_1e4dbfac(ByVal e As Foxtable.ControlEventArgs)
        Tables("销售收款").AddNew()
        Forms("其他收入").Open()

    End Sub


    Public Sub Click_1e50bd2c(ByVal e As Foxtable.ControlEventArgs)
        ' The summary is grouped by the month of 日期 and by 出库单类型, with 实收总金额 totalled, and the
        ' result is built as a new table named 出库单统计.
        Dim dtb As New GroupTableBuilder("出库单统计", DataTables("出库单信息"))
        With dtb
            .Groups.AddDef("日期", DateGroupEnum.Month, "月")
            .Groups.AddDef("出库单类型")
            .Totals.AddDef("实收总金额", True)
            .Subtotal = True                                    '是否显示小计
            .GroupProportion = True                         '是否显示组比例
            .GrandProportion = True                        '是否显示总计比例
            .SamePeriodGrowth = True                      '是否显示本期同比增长率
            .CircleGrowth = True                                '是否显示本期环比增长率
            .Build()
        End With

        MainTable = Tables("出库单统计")                                              '打开分组表
        ' The 返回 form opens on the built table, its label names the source table, and its text box
        ' explains the statistics.
        Forms("返回").OpenTo("出库单统计")
        Dim lab0 As WinForm.Label = Forms("返回").Controls("Label1")
        lab0.Text = "出库单信息"
        Forms("返回").Controls("TextBox1").Value = "提示: 统计各出库类型销售总金额,并计算各月的环比和同比增长率,以及该月占全年销售额的比例."
        MainTable.Focus()
    End Sub

    Public Sub Click_1eb1c65e(ByVal e As Foxtable.ControlEventArgs)
        If Functions.Execute("net20sp1") = False Then
            Return
        End If

        '使用Foxtable.XLS形成报表模板
        Dim ReportBook As New Foxtable.XLS.Book(ProjectPath & "Attachments\盘点单.xls")
        Dim ReportFileName As String = ProjectPath & "Reports\盘点单.xls"

        '生成
        ReportBook.Build()
        ReportBook.Save(ReportFileName)

        '使用EXCEL打开生成的报表
        Dim ExcelApp As New Microsoft.Office.Interop.Excel.ApplicationClass()

        Dim ExcelBook = ExcelApp.Workbooks.Open(ReportFileName)
        Dim ExcelSheet = CType(ExcelBook.Worksheets(1), Microsoft.Office.Interop.Excel.Worksheet)


        '打印预览
        ExcelApp.Visible = True
        ExcelSheet.PrintPreview()

        ExcelApp.Quit()
    End Sub

    Public Sub BeforeClose_2185a2e6(ByVal e As Foxtable.FormEventArgs)
        ' Closing is cancelled while the current 仓库信息 row has any change not yet saved or
        ' rejected, that is, any row state other than Unchanged.
        If Tables("仓库信息").Rows.Count > 0 _
           AndAlso Tables("仓库信息").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
            e.Cancel = True
            MessageBox.Show("还有信息未保存,请先保存信息或取消!!")
        End If
    End Sub


    Public Sub Click_219dd7d1(ByVal e As Foxtable.ControlEventArgs)
        ' 仓库ID is checked before 仓库名称, so only the first missing field is reported.
        If Tables("仓库信息").Current.isnull("仓库ID") Then
            MessageBox.Show("仓库ID不能为空!")
        Else
            If Tables("仓库信息").Current.isnull("仓库名称") Then
                MessageBox.Show("名称不能为空!")
            Else
                Tables("仓库信息").Current.Save()
                Tables("仓库信息").Current.Locked = True
                Forms("新增仓库").Close()
            End If
        End If

    End Sub


    Public Sub Click_22df346f(ByVal e As Foxtable.ControlEventArgs)
        Forms("系统注册").Open()
    End Sub

    Public Sub AfterLoad_2320e8af(ByVal e As Foxtable.FormEventArgs)
        Dim tv1 As WinForm.TreeView = e.Form.Controls("TreeView1")
        Dim paths As String = ProjectPath & "Product.foxtr"
        If FileSys.FileExists(paths) Then
            tv1.Load(paths)
        End If
    End Sub

    Public Sub NodeMouseDoubleClick_24395e27(ByVal e As Foxtable.TreeViewEventArgs)
        ' The warehouse comes from the 整合管理 form's ComboBox1, not from the tree.
        Dim WareHouseID As String = Forms("整合管理").Controls("ComboBox1").value
        Dim PtypeName As String = e.Node.Text
        ' A double-clicked root node filters by warehouse only. A deeper node also filters by its
        ' text as 商品类型.
        If e.Node.Level = 0 Then
            Tables("整合商品_Table1").Filter = "[仓库ID] = '" & WareHouseID & "'"
        Else
            Tables("整合商品_Table1").Filter = "[商品类型] = '" & PtypeName & "' And [仓库ID] = '" & WareHouseID & "'"
        End If

    End Sub

    Public Sub Click_246655f6(ByVal e As Foxtable.ControlEventArgs)
        Syscmd.Table.QuickMerge()
    End Sub


    Public Sub AfterLoad_24926c5f(ByVal e As Foxtable.FormEventArgs)
        Dim detailTable As Table = Tables("商品报溢_Table2")
        Dim reportTable As Table = Tables("商品报溢")
        ' Same pattern as the outbound form: only the current report's details are shown, matched
        ' as a number, and the view is read-only.
        If reportTable.Current Is Nothing Then
            detailTable.Filter = False
        Else
            detailTable.Filter = "报溢单号 = " & reportTable.Current.Item("报溢单号")
        End If
        Tables("商品报溢_Table2").AllowEdit = False
    End Sub


End Module
