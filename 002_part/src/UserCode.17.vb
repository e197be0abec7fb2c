' Event handlers for several Foxtable forms that open editing forms, filter tables, set navigation
' and button states, and build reports. Many handlers act on whichever row is current in a table,
' so their effect depends on the row the user last selected. The header and detail pairs
' (库存盘点/盘点明细, 商品报损/报损明细, 入库单信息/入库单明细) share one pattern: detail rows are filtered to the current
' header's number, or hidden when there is none. The 授权 handlers keep each tree node's Name equal
' to the module or sub-module value it stands for, so edits to the tree and lookups in the table
' stay in step.
Option Compare Text
Imports Foxtable
Imports Foxtable.GlobalProperties
Partial Public Module UserCode

    Public Sub AfterLoad_ebe37b60(ByVal e As Foxtable.FormEventArgs)
        Dim r As Row = Tables("库存盘点").Current
        ' Only the date is stamped on load; no row is added here, so the form works on whichever
        ' 库存盘点 row was current when it opened.
        If r IsNot Nothing Then r("盘点日期") = Now
        Dim tb As Table = Tables("盘点明细")
        Dim OrderTable As Table = Tables("库存盘点")
        If OrderTable.Current Is Nothing Then
            ' "False" is a filter no row passes, so the detail grid is empty rather than showing
            ' every 盘点明细 row.
            tb.Filter = "False"
        Else
            tb.Filter = "盘点单号 = " & OrderTable.Current("盘点单号")
        End If
        e.Form.Controls("Button8").Enabled = False
        e.Form.Controls("Button7").Enabled = False
    End Sub

    Public Sub Click_ec272807(ByVal e As Foxtable.ControlEventArgs)
        ' AddNew normally makes the new row current, so the filter below follows the new 报损 header
        ' rather than the one selected before.
        Dim r As Row = Tables("商品报损").AddNew()
        r("报损日期") = Now
        Dim tb As Table = Tables("报损明细")
        Dim OrderTable As Table = Tables("商品报损")
        If OrderTable.Current Is Nothing Then
            tb.Filter = "False"
        Else
            tb.Filter = "报损单号 = " & OrderTable.Current("报损单号")
        End If
        ' Button4/Button5 are turned on and Button8/Button7 off together. Any handler that
        ' reverses this state has to change all four buttons.
        e.Form.Controls("Button4").Enabled = True
        e.Form.Controls("Button5").Enabled = True
        e.Form.Controls("Button8").Enabled = False
        e.Form.Controls("Button7").Enabled = False
    End Sub

    Public Sub Click_ecc3ebd6(ByVal e As Foxtable.ControlEventArgs)


        Dim filterType As String = e.Form.Controls("ComboBox1").value
        Dim searchBox As Object = e.Form.Controls("TextBox1")
        Dim filter As String

        Select Case filterType
            Case "商品编号"
                If searchBox.Value IsNot Nothing Then
                    ' Doubling single quotes keeps the value inside the quoted literal, e.g.
                    ' O'Neil becomes '商品编号 = 'O''Neil''.
                    filter = "商品编号 = '" & CStr(searchBox.Value).Replace("'", "''") & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If

            Case "商品名称"
                If searchBox.Value IsNot Nothing Then
                    filter = "商品名称 = '" & CStr(searchBox.Value).Replace("'", "''") & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If

            Case "所属仓库"
                If searchBox.Value IsNot Nothing Then
                    ' The 所属仓库 choice filters on the 仓库ID column, so the text box must hold a
                    ' warehouse ID, not a warehouse name.
                    filter = "仓库ID = '" & CStr(searchBox.Value).Replace("'", "''") & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If

            Case "条形码"
                If searchBox.Value IsNot Nothing Then
                    filter = "条形码 = '" & CStr(searchBox.Value).Replace("'", "''") & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If

            Case "拼音码"
                If searchBox.Value IsNot Nothing Then
                    filter = "拼音码 = '" & CStr(searchBox.Value).Replace("'", "''") & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If


        End Select

        ' When the box is empty, filter stays Nothing and ApplyFilter is turned off above instead. A
        ' ComboBox choice outside these cases leaves the current filter unchanged.
        If filter > "" Then Tables("商品资料").Filter = filter


    End Sub

    Public Sub Click_edee95a6(ByVal e As Foxtable.ControlEventArgs)
        Dim pic2 As WinForm.PictureBox = e.Form.Controls("系统提醒")
        ' Exactly one navigation picture, 系统管理, gets the raised Fixed3D border to mark it as
        ' selected, and all the others are reset to None.
        pic2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Dim pic As WinForm.PictureBox = e.Form.Controls("系统管理")
        pic.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D


        Dim pic1 As WinForm.PictureBox = e.Form.Controls("基础数据")
        pic1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Dim pic0 As WinForm.PictureBox = e.Form.Controls("入库管理")
        pic0.BorderStyle = System.Windows.Forms.BorderStyle.None
        Dim pic3 As WinForm.PictureBox = e.Form.Controls("出库管理")
        pic3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Dim pic4 As WinForm.PictureBox = e.Form.Controls("库存管理")
        pic4.BorderStyle = System.Windows.Forms.BorderStyle.None
        Dim pic5 As WinForm.PictureBox = e.Form.Controls("财务管理")
        pic5.BorderStyle = System.Windows.Forms.BorderStyle.None
        Dim pic6 As WinForm.PictureBox = e.Form.Controls("统计报表")
        pic6.BorderStyle = System.Windows.Forms.BorderStyle.None

        ' Tab index 7 is the page paired with this picture. Adding or reordering tabs changes
        ' which page opens.
        e.Form.Controls("TabControl1").SelectedIndex = 7
    End Sub

    Public Sub Click_eee8d054(ByVal e As Foxtable.ControlEventArgs)
        Dim r As Row = Tables("入库单信息").AddNew()
        r("日期") = Now
        Dim tb As Table = Tables("入库单明细")
        Dim OrderTable As Table = Tables("入库单信息")
        If OrderTable.Current Is Nothing Then
            tb.Filter = "False"
        Else
            ' The detail column is 采购单ID but it is matched against the header's 入库单号, so the two
            ' columns must hold the same values for details to appear.
            tb.Filter = "采购单ID = " & OrderTable.Current("入库单号")
        End If
        e.Form.Controls("Button4").Enabled = True
        e.Form.Controls("Button5").Enabled = True
        e.Form.Controls("Button8").Enabled = False
        e.Form.Controls("Button7").Enabled = False
    End Sub

    Public Sub Click_ef01cc11(ByVal e As Foxtable.ControlEventArgs)

        Dim r As Row = tables("入库单信息").Current
        ' AndAlso checks the row count first, so r("是否审核") is read only when the table has rows.
        ' An empty table therefore shows the warning instead of failing.
        If Tables("入库单信息").Rows.Count > 0 AndAlso r("是否审核") = False Then
            ' The row is unlocked before the form opens so that the form can edit it; already
            ' reviewed rows stay locked.
            Tables("入库单信息").Current.Locked = False
            Forms("入库单管理").Open()

        Else
            MessageBox.Show("已审核单据不能修改!!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Public Sub AfterSelectNode_ef18c5d1(ByVal e As Foxtable.TreeViewEventArgs)

        Dim userTree As WinForm.TreeView = e.Form.Controls("TreeView2")

        Dim dr As DataRow
        If e.Node.Level = 0 Then
            ' A top-level node matches the module's own row, which is the one whose 子模块 is null. A
            ' child node matches by parent Name plus its own Name.
            dr = DataTables("授权").Find("模块 = '" & e.Node.Name & "' And 子模块 Is Null")
        Else
            dr = DataTables("授权").Find("模块 = '" & e.Node.ParentNode.Name & "' And 子模块 = '" & e.Node.Name & "'")
        End If

        Dim list As New List(Of String)
        ' 用户 holds a comma-separated list, e.g. "A,B" becomes {"A","B"}. Entries are not trimmed,
        ' so they must match user node Names exactly. With no row or a null 用户 the list stays
        ' empty and every user is unchecked.
        If (Not dr Is Nothing) AndAlso (Not dr.IsNull("用户")) Then list.AddRange(dr("用户").Split(","))


        Dim n As WinForm.TreeNode
        For Each n In userTree.AllNodes
            n.Checked = list.Contains(n.Name)

        Next
    End Sub

    Public Sub AfterEditNode_ef18c5d1(ByVal e As Foxtable.TreeNodeEditEventArgs)
        ' An empty name is refused, which keeps the 模块/子模块 lookups from matching blank values.
        If e.NewText = "" Then
            e.Cancel = True
            Exit Sub
        End If


        If e.Node.Level = 0 Then
            Dim dt As Datatable = DataTables("授权")
            Dim dr As DataRow = dt.Find("模块 = '" & e.NewText & "' And 子模块 Is Null")
            If Not dr Is Nothing Then
                MessageBox.Show("此模块已经存在!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                e.Cancel = True
                Exit Sub
            End If

            ' Every row with the old module name is renamed, both the module row and all its
            ' sub-module rows, so the children stay attached to the renamed module.
            For Each dr In dt.Select("模块 = '" & e.Node.Name & "'")
                dr("模块") = e.NewText
            Next
            ' The Name is updated only after the table rows, because AfterSelectNode later finds
            ' rows by Name. Nodes deeper than level 1 fall through without any change.
            e.Node.Name = e.NewText
        ElseIf e.Node.Level = 1 Then
            Dim dt As Datatable = DataTables("授权")
            Dim ModuleName As String = e.Node.ParentNode.Name
            Dim dr As DataRow = dt.Find("模块 = '" & ModuleName & "' And 子模块 = '" & e.NewText & "'")
            If Not dr Is Nothing Then
                MessageBox.Show("此子模块已经存在!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                e.Cancel = True
                Exit Sub
            End If

            ' The row is found by the node's old Name, since e.Node.Name still holds the pre-edit
            ' value at this point.
            dr = dt.Find("模块 = '" & ModuleName & "' And 子模块  = '" & e.Node.Name & "'")
            dr("子模块") = e.NewText
            e.Node.Name = e.NewText
        End If
    End Sub


    Public Sub NodeMouseDoubleClick_ef18c5d1(ByVal e As Foxtable.TreeViewEventArgs)
        Dim treeview As WinForm.TreeView = e.Sender
        ' Focusing the tree on double-click triggers Enter below, which removes the "←" marker.
        treeview.Select()
    End Sub

    Public Sub Enter_ef18c5d1(ByVal e As Foxtable.ControlEventArgs)
        Dim treeview As WinForm.TreeView = e.Sender
        Dim node As WinForm.TreeNode = treeview.SelectedNode
        If Not node Is Nothing Then
            ' Trim("←") strips every leading and trailing arrow. Repeated Leave/Enter cycles
            ' therefore never pile up markers, and lookups that use Name are unaffected because
            ' only Text changes.
            node.Text = node.Text.Trim("←")
        End If
    End Sub

    Public Sub Leave_ef18c5d1(ByVal e As Foxtable.ControlEventArgs)
        Dim treeview As WinForm.TreeView = e.Sender
        Dim node As WinForm.TreeNode = treeview.SelectedNode
        If Not node Is Nothing Then
            ' The arrow keeps the selected node visible as selected while focus is on another
            ' control.
            node.Text &= "←"
        End If
    End Sub

    Public Sub Enter_efa98b2e(ByVal e As Foxtable.ControlEventArgs)
        Dim ctlcombobox3 As WinForm.ComboBox = e.Form.Controls("ComboBox3")
        ' The list is rebuilt on each Enter, so 客户阶段 values added since the last visit appear
        ' without reopening the form.
        ctlcombobox3.ComboList = DataTables("客户基本资料").GetComboListString("客户阶段")
    End Sub

    Public Sub Click_efe21a02(ByVal e As Foxtable.ControlEventArgs)
        If Tables("银行账户信息").Rows.Count > 0 Then
            Tables("银行账户信息").Current.Locked = False
            Forms("添加账户").Open()
        Else
            Exit Sub
        End If
    End Sub

    Public Sub NodeMouseDoubleClick_f1532378(ByVal e As Foxtable.TreeViewEventArgs)
        Dim productType As String = e.Node.Text
        If e.Node.Level = 0 Then  '如果是一级节点
            ' A top-level node clears the filter and shows every product. Deeper nodes filter on
            ' their own Text, which is not quote-escaped.
            tables("商品资料").Filter = ""
        Else                           '如果是二级节点
            tables("商品资料").Filter = "[商品类型] = '" & productType & "'"
        End If
    End Sub

    Public Sub Click_f1a4def9(ByVal e As Foxtable.ControlEventArgs)
        ' Reject discards the current row's unsaved changes; a row added but never saved is
        ' removed.
        Tables("商品报溢").Current.Reject()  '撤消添加，可防止表中出现空行
        Forms("报溢管理").Close()
    End Sub

    Public Sub AfterLoad_f2170937(ByVal e As Foxtable.FormEventArgs)
        Dim tv As WinForm.TreeView = e.Form.Controls("TreeView1")
        Dim path As String = Globalproperties.ProjectPath & "Product1.foxtr"
        ' When the saved tree file is absent, the tree keeps the nodes set at design time.
        If Globalproperties.FileSys.FileExists(Path) Then
            tv.Load(path)
        End If
    End Sub

    Public Sub Click_f3800738(ByVal e As Foxtable.ControlEventArgs)
        Dim tbl As Table = Tables("存取款信息")
        '清除以前的汇总组
        tbl.SubtotalGroups.Clear()

        '汇总数据在每组的下侧
        tbl.GroupAboveData = True
        '显示明细数据
        tbl.TreeVisible = True
        '显示在主节点上
        tbl.SpillNode = True

        '第一个分组,统计各月存取款余额,累计值
        Dim g As New SubtotalGroup
        g.Aggregate = AggregateEnum.Total
        g.GroupOn = "日期"
        g.TotalOn = "金额"
        g.Caption = "{0}月 累计"
        g.DateGroup = DateGroupEnum.Month
        ' Upto makes each month's line a running total from the start rather than that month
        ' alone.
        g.Upto = True
        tbl.SubtotalGroups.Add(g)

        '第二个分组,按操作类型分组汇总
        g = New SubtotalGroup
        g.Aggregate = AggregateEnum.Total
        g.GroupOn = "操作类型"
        g.TotalOn = "金额"
        g.Caption = "{0} 小计"
        tbl.subtotalgroups.add(g)
        '第三个分组,计算总计
        g = New SubtotalGroup
        g.Aggregate = AggregateEnum.Total
        ' "*" puts all rows into one group, which produces a single grand-total line.
        g.GroupOn = "*"
        g.TotalOn = "金额"
        g.Caption = "总计"

        tbl.SubtotalGroups.Add(g)
        '汇总
        tbl.Subtotal()
        '完成后显示改变
        tbl.ResumeRedraw()
        '显示最后一行
        tbl.ShowCell(tbl.Rows.Count(True) - 1, 0)

    End Sub

    Public Sub Click_f46c2a1c(ByVal e As Foxtable.ControlEventArgs)
        Dim r As Row = Tables("库存盘点").Current
        ' The current 库存盘点 row is deleted only when 是否调库 is False. The row is unlocked first so
        ' the delete is not blocked.
        If Tables("库存盘点").Rows.Count > 0 AndAlso r("是否调库") = False Then
            Tables("库存盘点").Current.Locked = False
            Tables("库存盘点").Current.Delete()
        End If
    End Sub

    Public Sub Click_f4f41886(ByVal e As Foxtable.ControlEventArgs)

        Tables("客户基本资料").AddNew()
        Forms("添加客户").Open()
    End Sub

    Public Sub Click_f548ff9a(ByVal e As Foxtable.ControlEventArgs)
        Dim builder As New GroupTableBuilder("收入统计", DataTables("销售收款"))

        '添加分组字段
        builder.Groups.AddDef("收款日期", DateGroupEnum.Year, "年")
        ' The year group comes before week so that the same week number in different years forms
        ' separate groups.
        builder.Groups.AddDef("收款日期", DateGroupEnum.Week, "周")
        '添加汇总字段
        builder.Totals.AddDef("收款金额")
        '需要汇总表返回所占比例
        builder.GrandProportion = True
        '需要同比增长率
        builder.SamePeriodGrowth = True
        '需要环比增长率
        builder.CircleGrowth = True
        Builder.Build()

        ' The main table is set before the form opens so the form's grid and the Focus call at the
        ' end act on the new 收入统计 table.
        Globalproperties.MainTable = Tables("收入统计")

        '构造完毕后，以弹出窗体的形式显示给用户。
        Forms("返回").OpenTo("收入统计")

        '下面设置标题及填充报表说明
        Dim lbl As WinForm.Label = Globalproperties.Forms("返回").Controls("Label1")
        lbl.Text = "销售收款"

        Globalproperties.Forms("返回").Controls("TextBox1").Value = "提示: 统计各周收入,并计算各周的环比和同比增长率,以及该周收入占全年收入的比例."

        '让主表获得焦点
        Globalproperties.MainTable.Focus()

    End Sub

    Public Sub Click_f563490b(ByVal e As Foxtable.ControlEventArgs)

        ' The form is opened first and the main table is switched afterwards, so the form opens
        ' against the previous main table.
        Globalproperties.Forms("出库单统计").Open()

        '设置主表。
        Globalproperties.MainTable = Globalproperties.Tables("出库单信息")


    End Sub

    Public Sub Click_f578de9d(ByVal e As Foxtable.ControlEventArgs)
        Dim tv As WinForm.TreeView = e.Form.Controls("TreeView1")
        Dim node As WinForm.TreeNode = tv.SelectedNode
        If node Is Nothing Then Exit Sub

        ' The new node is added as a child of the selected node. With no selection nothing is
        ' added.
        node = node.Nodes.Add("新节点")
        tv.SelectedNode = node
        tv.Select()
        ' The label edit starts at once, so the user names the node right away instead of keeping
        ' "新节点".
        tv.BeginEdit()


    End Sub

    Public Sub Click_f592db0a(ByVal e As Foxtable.ControlEventArgs)



        Globalproperties.Forms("商品资料").Open()


        Globalproperties.MainTable = Globalproperties.Tables("商品资料")

    End Sub

    Public Sub AfterLoad_f8ac53bf(ByVal e As Foxtable.FormEventArgs)
        ' Defaults are written into whatever 采购付款 row is current when the form loads.
        Dim r As Row = Globalproperties.Tables("采购付款").Current
        r("支付方式") = "现金"
        r("付款日期") = Now
    End Sub

    Public Sub Click_f8fee90b(ByVal e As Foxtable.ControlEventArgs)
        Dim tv As WinForm.TreeView = e.Form.Controls("TreeView1")
        Dim node As WinForm.TreeNode = tv.SelectedNode
        If Not node Is Nothing Then
            node.MoveUp()
        End If
        ' The tree gets focus again after the button click, so the moved node stays highlighted.
        tv.Select()
    End Sub

    Public Sub Click_f9a24cd9(ByVal e As Foxtable.ControlEventArgs)

        If Tables("跟单记录").Rows.Count > 0 Then
            ' The row is unlocked first so Delete is not blocked by a locked row.
            Tables("跟单记录").Current.Locked = False
            Tables("跟单记录").Current.Delete()
        Else
            Exit Sub
        End If
    End Sub

    Public Sub Click_f9e95673(ByVal e As Foxtable.ControlEventArgs)
        ' Only users with the 收款 role can open 销售收款; everyone else gets a message instead.
        If Globalproperties.User.IsRole("收款") Then
            Globalproperties.Forms("销售收款").Open()
        Else
            MessageBox.Show("你无收款权限!")
        End If

    End Sub

    Public Sub Click_fabb7972(ByVal e As Foxtable.ControlEventArgs)


        ' The export runs only when the project function net20sp1 returns something other than
        ' False.
        If Globalproperties.Functions.Execute("net20sp1") = False Then

            Exit Sub
        End If

        Dim book As New Foxtable.XLS.Book(Foxtable.GlobalProperties.ProjectPath & "Attachments\整合单.xls")
        Dim filepath As String = Foxtable.GlobalProperties.ProjectPath & "Reports\整合单.xls"
        ' Build fills the template's markup with table data before the result is saved under
        ' Reports, so the template itself stays unchanged.
        book.Build()
        book.Save(filepath)

        Dim excel As New Microsoft.Office.Interop.Excel.Application
        Dim workbook As Microsoft.Office.Interop.Excel.Workbook
        Dim worksheet As Microsoft.Office.Interop.Excel.Worksheet
        '用Microsoft.Office.Interop.Excel把上面创建的文件打开
        workbook = excel.Workbooks.Open(filepath)
        '在工作簿中获取一个活动表,取值从1开始.也可用表名,如这里可以用"Sheet1"
        worksheet = workbook.Worksheets(1)
        excel.Visible = True
        worksheet.PrintPreview()
        ' Quit runs after PrintPreview returns, which closes the Excel instance that was started
        ' for the preview.
        excel.Quit()
    End Sub


End Module
