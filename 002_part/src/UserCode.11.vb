' Event handlers for Foxtable forms that add rows and open editing forms, set MainTable, filter or
' subtotal tables, edit a tree view, print a report through Excel, and deduct a payment from a
' bank account balance. The handlers keep no state of their own. They pass work through Foxtable's
' global Tables, DataTables, Forms and MainTable, so a form opened here works on whatever row
' AddNew or a filter left current. Option Compare Text makes the string comparisons in this module
' case-insensitive, including the Select Case matches and the filter-string checks.
Option Compare Text

Imports Foxtable.GlobalProperties

Partial Public Module UserCode

    Public Sub Click_8c00ab4b(ByVal e As Foxtable.ControlEventArgs)
        '单击 按钮:取消本次
        If Tables("商品调拨").Rows.Count > 0 AndAlso Tables("商品调拨").Current("是否审核") = False Then
            ' The lock is cleared first so the row lock does not block the delete.
            Tables("商品调拨").Current.Locked = False
            Tables("商品调拨").Current.Delete()     '删除商品调拨里的这一行
            ' Disables Button5 and re-enables Button8 once the row is gone.
            e.Form.Controls("Button5").Enabled = False
            e.Form.Controls("Button8").Enabled = True
        End If
    End Sub

    Public Sub Click_8c5c342c(ByVal e As Foxtable.ControlEventArgs)
        '单击 按钮:打印
        If Functions.Execute("net20sp1") = False Then
            Exit Sub
        End If
        ' The .xls under Attachments serves as a template. Build fills it with data, and the
        ' result is saved under Reports, so the template itself stays unchanged.
        Dim book As New Foxtable.XLS.Book(ProjectPath & "Attachments\报损单.xls")
        Dim f As String
        f = ProjectPath & "Reports\报损单.xls"
        book.Build()
        book.Save(f)
        ' Opens the generated file in Excel through COM interop. It shows the first sheet's print
        ' preview, then quits Excel.
        Dim excel As New Microsoft.Office.Interop.Excel.Application
        Dim wk As Microsoft.Office.Interop.Excel.Workbook = excel.Workbooks.Open(f)
        Dim sheet As Microsoft.Office.Interop.Excel.Worksheet = wk.Worksheets.Item(1)
        excel.Visible = True
        sheet.PrintPreview()
        excel.Quit()
    End Sub

    Public Sub Click_8d619ce2(ByVal e As Foxtable.ControlEventArgs)
        '单击 按钮:添加子节点
        Dim tvw As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")
        Dim node As Foxtable.WinForm.TreeNode = tvw.SelectedNode
        ' With no selected node there is no parent to add under, so nothing happens.
        If node Is Nothing Then Exit Sub
        ' Replaces node with the new child so that the following lines select and edit the child,
        ' not its parent.
        node = node.Nodes.Add("新节点")
        tvw.SelectedNode = node
        tvw.Select()
        ' Label editing starts right away so the user can rename the placeholder text.
        tvw.BeginEdit()
    End Sub

    Public Sub Click_8db55bf5(ByVal e As Foxtable.ControlEventArgs)
        '单击 按钮:搜索
        Dim FilterString As String
        Dim field As String = e.Form.Controls("ComboBox1").value
        Dim t As Object = e.Form.Controls("TextBox1")
        Select Case field
            Case "商品编号"
                ' An empty box clears any filter instead of building one. FilterString then stays
                ' Nothing, and the check below skips assigning Filter.
                If t.Value IsNot Nothing Then
                    ' Single quotes in the input are doubled so the value stays inside the quoted
                    ' literal. For example, O'Neil becomes 'O''Neil'.
                    FilterString = "商品编号 = '" & t.Value.ToString().Replace("'", "''") & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If
            Case "商品名称"
                If t.Value IsNot Nothing Then
                    FilterString = "商品名称 = '" & t.Value.ToString().Replace("'", "''") & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If
            Case "所属仓库"
                If t.Value IsNot Nothing Then
                    ' The displayed choice maps to a different column: "所属仓库" filters on 仓库ID.
                    FilterString = "仓库ID = '" & t.Value.ToString().Replace("'", "''") & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If
            Case "条形码"
                If t.Value IsNot Nothing Then
                    FilterString = "条形码 = '" & t.Value.ToString().Replace("'", "''") & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If
            Case "拼音码"
                If t.Value IsNot Nothing Then
                    FilterString = "拼音码 = '" & t.Value.ToString().Replace("'", "''") & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If
        End Select
        ' Nothing compares equal to "" here, so this is False both for an empty box and for an
        ' unlisted field. In either case the current filter is left as it is.
        If FilterString > "" Then
            Tables("商品资料").Filter = FilterString
        End If
    End Sub

    Public Sub Click_8e46a6c8(ByVal e As Foxtable.ControlEventArgs)
        '单击 按钮:关闭
        e.Form.Close()
    End Sub

    Public Sub Click_8e6fc881(ByVal e As Foxtable.ControlEventArgs)
        '单击 按钮:添加商品拆分
        Tables("商品拆分").AddNew()
        Forms("拆分管理").Open()
    End Sub

    Public Sub Click_905fe24a(ByVal e As Foxtable.ControlEventArgs)
        '单击 按钮:添加商品整合
        Tables("商品整合").AddNew()
        Forms("整合管理").Open()
    End Sub

    Public Sub AfterLoad_9192eca0(ByVal e As Foxtable.FormEventArgs)
        '窗体:加载之后事件
        Dim f As Foxtable.WinForm.Form
        For Each f In Forms
            ' Closes other open forms bound to the same table, except the navigation form "导航" and
            ' this form itself.
            If f.TableName = e.Form.TableName AndAlso f.Opened AndAlso f.Name <> "导航" AndAlso f.Name <> e.Form.Name Then
                f.Close()
            End If
        Next
        ' Redraw is paused while the filter is cleared and Button6's handler runs, so the grid
        ' repaints once at the end.
        Tables("存取款信息").StopRedraw()
        Tables("存取款信息").Filter = ""
        e.Form.Controls("Button6").PerformClick
        Tables("存取款信息").ResumeRedraw()
    End Sub

    Public Sub Click_9192eca0(ByVal e As Foxtable.ControlEventArgs)
        '单击:用事件代码激活主表
        If TypeOf e.Sender Is Foxtable.WinForm.Button Then
            MainTable.Focus()
        End If
    End Sub

    Public Sub Click_91ce2f78(ByVal e As Foxtable.ControlEventArgs)
        '单击 按钮:客户跟进
        Forms("客户跟进").Open()
        MainTable = Tables("客户基本资料")
    End Sub

    Public Sub Click_923535ee(ByVal e As Foxtable.ControlEventArgs)
        '单击 按钮:添加商品
        Tables("商品资料").AddNew()
        Forms("添加商品").Open()
    End Sub

    Public Sub Click_92640bd4(ByVal e As Foxtable.ControlEventArgs)
        '单击 标签:____________________保存
        Dim payment As Foxtable.Row = Tables("采购付款").Current
        Dim accountName As String = e.Form.Controls("ComboBox3").value
        ' Checks run in order and stop at the first failure: payment item, then amount, then that
        ' an account with the chosen name exists.
        If Tables("采购付款").Current.IsNull("付款项目") Then
            MessageBox.Show("付款项目不能为空!")
        ElseIf Tables("采购付款").Current.IsNull("付款金额") Then
            MessageBox.Show("付款金额不能为空!")
        ElseIf DataTables("银行账户信息").Find("[名称] = '" & accountName & "'") Is Nothing Then
            MessageBox.Show("银行账户不能为空!")

        Else
            Dim Dr As Foxtable.DataRow = DataTables("银行账户信息").Find("[名称] = '" & accountName & "'")
            ' The payment amount is deducted from the account balance. For example, a balance of
            ' 1000 and a payment of 200 leave 800.
            Dr("金额") = Dr("金额") - payment("付款金额")
            ' The payment row is saved first, then the account table, then the form is closed.
            Tables("采购付款").Current.Save()
            DataTables("银行账户信息").Save()
            Forms("其他支出").Close()
        End If
    End Sub

    Public Sub Click_928dccee(ByVal e As Foxtable.ControlEventArgs)
        '单击 下降:下降节点
        Dim tvw As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")
        Dim node As Foxtable.WinForm.TreeNode = tvw.SelectedNode
        If node IsNot Nothing Then
            node.MoveDown()
        End If
        ' Focus returns to the tree even when no node was selected.
        tvw.Select()
    End Sub

    Public Sub Click_92a71a4d(ByVal e As Foxtable.ControlEventArgs)
        '单击 标签:出库单信息
        Forms("出库单信息").Open()
        MainTable = Tables("出库单信息")
        ' Only unsettled orders are listed.
        Tables("出库单信息").Filter = "是否结账 = False"

    End Sub

    Public Sub AfterLoad_940bc4f4(ByVal e As Foxtable.FormEventArgs)
        '窗体 采购付款管理:加载之后事件
        Dim a As Foxtable.Row = Tables("采购付款").Current
        ' Defaults for the current payment: cash as the payment method and the load time as the
        ' payment date.
        a("支付方式") = "现金"
        a("付款日期") = Now
    End Sub

    Public Sub Click_94d65e33(ByVal e As Foxtable.ControlEventArgs)
        '单击 按钮:季度
        Dim t As Foxtable.Table = Tables("转账信息")
        ' Removes earlier subtotal groups so a second click does not stack quarterly and monthly
        ' groupings.
        t.SubtotalGroups.Clear()
        t.GroupAboveData = True
        t.TreeVisible = True
        t.SpillNode = True

        Dim sg As Foxtable.SubtotalGroup
        sg = New Foxtable.SubtotalGroup
        sg.Aggregate = Foxtable.AggregateEnum.Sum
        sg.GroupOn = "操作日期"
        sg.TotalOn = "金额"
        ' {0} is replaced by each group's value, which here is the quarter taken from 操作日期.
        sg.Caption = "{0}季 小计"
        sg.DateGroup = Foxtable.DateGroupEnum.Quarter    '按季度小计
        t.SubtotalGroups.Add(sg)

        '汇总
        t.Subtotal()

        '恢复重绘
        t.ResumeRedraw()

        '滚动到最后一行
        t.ShowCell(t.Rows.count - 1)
    End Sub

    Public Sub Click_954d1174(ByVal e As Foxtable.ControlEventArgs)
        '单击 标签:________________________添加商品
        If Tables("商品整合").Current.IsNull("仓库ID") Then
            MessageBox.Show("整合仓库不能为空!")
        ElseIf Tables("商品整合").Current.IsNull("商品编号") Then
            MessageBox.Show("商品编号不能为空!")
        Else
            Forms("整合商品").Open()
        End If
    End Sub

    Public Sub Click_955d23c1(ByVal e As Foxtable.ControlEventArgs)
        '单击 按钮:月度
        Dim t As Foxtable.Table = Tables("转账信息")
        t.SubtotalGroups.Clear()
        t.GroupAboveData = True
        t.TreeVisible = True
        t.SpillNode = True

        Dim sg As Foxtable.SubtotalGroup
        sg = New Foxtable.SubtotalGroup
        sg.Aggregate = Foxtable.AggregateEnum.Sum
        sg.GroupOn = "操作日期"
        sg.TotalOn = "金额"
        sg.Caption = "{0}月 累计"
        sg.DateGroup = Foxtable.DateGroupEnum.Month   '按月度小计
        ' Upto turns each month's row into a running total from the first month, matching the 累计
        ' caption. For example, January 100 and February 50 show February as 150.
        sg.upto = True
        t.SubtotalGroups.Add(sg)

        '汇总
        t.Subtotal()

        '恢复重绘
        t.ResumeRedraw()

        '滚动到最后一行
        t.ShowCell(t.Rows.count - 1)
    End Sub

    Public Sub Click_9581c946(ByVal e As Foxtable.ControlEventArgs)
        '单击 标签:________________________初始化
        Foxtable.Syscmd.Project.Initialize()
    End Sub

    Public Sub Click_95dda0de(ByVal e As Foxtable.ControlEventArgs)
        '单击 标签:________________________合并去重
        Foxtable.Syscmd.Table.QuickMerge()
    End Sub

    Public Sub CheckedChanged_969de8ce(ByVal e As Foxtable.ControlEventArgs)
        '状态已经更改 复选框:是否审核 复选框:是否结账 复选框:是否入库
        Dim audited As Boolean = e.Form.Controls("CheckBox1").Checked
        Dim settled As Boolean = e.Form.Controls("CheckBox2").Checked
        Dim received As Boolean = e.Form.Controls("CheckBox3").Checked

        Dim fs As String
        ' Each Boolean concatenates as True or False. Because fs is never empty after the first
        ' assignment, every condition is always joined. With only CheckBox1 ticked, the filter is
        ' "是否审核 = True And 是否结账 = False And 是否入库 = False", so an unticked box requires False
        ' rather than dropping that condition.
        fs = "是否审核 = " & audited
        If fs > "" Then fs += " And "
        fs += "是否结账 = " & settled
        If fs > "" Then fs += " And "
        fs += "是否入库 = " & received

        If fs > "" Then
            Tables("入库单信息").Filter = fs
        End If
    End Sub

    Public Sub CheckedChanged_96ec00fb(ByVal e As Foxtable.ControlEventArgs)
        '状态已经更改 复选框:是否盘点 复选框:是否调库
        Dim counted As Boolean = e.Form.Controls("CheckBox1").Checked
        Dim adjusted As Boolean = e.Form.Controls("CheckBox2").Checked
        Dim fs As String
        ' Same pattern with two boxes. Leaving both unticked shows only rows that are neither
        ' counted nor adjusted.
        fs = "是否盘点 = " & counted
        If fs > "" Then fs += " And "
        fs += "是否调库 = " & adjusted
        If fs > "" Then
            Tables("库存盘点").Filter = fs
        End If
    End Sub

    Public Sub Enter_988577fd(ByVal e As Foxtable.ControlEventArgs)
        '获得焦点 下拉框:颜色
        Dim c As Foxtable.WinForm.ComboBox = e.Form.Controls("ComboBox4")
        ' The list is rebuilt from the 颜色 values each time the box gets focus, so colours entered
        ' since the last time are offered.
        c.ComboList = DataTables("商品资料").GetComboListString("颜色")
    End Sub

    Public Sub Click_99039d51(ByVal e As Foxtable.ControlEventArgs)
        '单击 标签:业务员销售分析
        '计算环比、同比和占全年销售额的比例
        Dim jst As New Foxtable.GroupTableBuilder("出库单统计", DataTables("出库单信息"))
        ' Rows are grouped first by month of 日期, shown under the caption 月, then by salesperson.
        ' This produces the per-month, per-salesperson totals that the proportion and growth
        ' options work from.
        jst.Groups.AddDef("日期", Foxtable.DateGroupEnum.Month, "月")
        jst.Groups.AddDef("业务员")
        jst.Totals.AddDef("实收总金额", True)
        jst.Subtotal = True                         '汇总
        jst.GroupProportion = True             '母项占母项汇总的比例
        jst.GrandProportion = True             '母项占总计的比例
        jst.SamePeriodGrowth = True         '同比增长，不同年份同一月份的销售额
        jst.CircleGrowth = True                 '环比增长, 上个月到这个月的销售额对比
        jst.Build()
        ' The built statistics table becomes MainTable and is shown in the "返回" form. The form's
        ' label and hint text are then set to describe the result.
        MainTable = Tables("出库单统计")
        Forms("返回").OpenTo("出库单统计")
        Dim BT As Foxtable.WinForm.Label = Forms("返回").Controls("Label1")
        BT.Text = "出库单信息"
        Forms("返回").Controls("TextBox1").Value = "提示: 统计各业务员销售总金额,并计算各月的环比和同比增长率,以及该月占全年销售额的比例."
        MainTable.Focus()
    End Sub

    Public Sub Click_993da67f(ByVal e As Foxtable.ControlEventArgs)
        '单击 按钮:商品资料管理
        Forms("商品资料").Open()
        MainTable = Tables("商品资料")
    End Sub

    Public Sub Click_9952b440(ByVal e As Foxtable.ControlEventArgs)
        '单击 图片:基础数据
        Dim a As Foxtable.WinForm.PictureBox
        Dim b As Foxtable.WinForm.PictureBox
        a = e.Form.Controls("系统提醒")
        ' Only the clicked picture gets a 3D border. Every other navigation picture is reset, and
        ' the tab control then switches to page 1.
        a.BorderStyle = BorderStyle.None
        Dim c As Foxtable.WinForm.PictureBox
        c = e.Form.Controls("基础数据")
        c.BorderStyle = BorderStyle.Fixed3D
        b = e.Form.Controls("入库管理")
        b.BorderStyle = BorderStyle.None
        Dim d As Foxtable.WinForm.PictureBox
        d = e.Form.Controls("出库管理")
        d.BorderStyle = BorderStyle.None
        Dim fs As Foxtable.WinForm.PictureBox
        fs = e.Form.Controls("库存管理")
        fs.BorderStyle = BorderStyle.None
        Dim zc As Foxtable.WinForm.PictureBox
        zc = e.Form.Controls("财务管理")
        zc.BorderStyle = BorderStyle.None
        Dim tj As Foxtable.WinForm.PictureBox
        tj = e.Form.Controls("统计报表")
        tj.BorderStyle = BorderStyle.None
        Dim xt As Foxtable.WinForm.PictureBox
        xt = e.Form.Controls("系统管理")
        xt.BorderStyle = BorderStyle.None
        e.Form.Controls("TabControl1").SelectedIndex = 1
    End Sub

    Public Sub AfterLoad_99b03931(ByVal e As Foxtable.FormEventArgs)
        '窗体 商品报溢:加载之后事件
        With Tables("商品报溢").Current
            ' The guard avoids touching the With target when there is no current row.
            If Tables("商品报溢").Current IsNot Nothing Then .Item("报溢日期") = Now
        End With

        With Tables("报溢明细")
            If Tables("商品报溢").Current Is Nothing Then
                ' The filter "False" matches no rows, so the detail grid is empty until an
                ' overflow record exists.
                .Filter = "False"
            Else
                ' The number is inserted unquoted, so the details are matched on the current
                ' record's 报溢单号 value.
                .Filter = "报溢单号 = " & Tables("商品报溢").Current("报溢单号")
            End If
        End With

        With e.Form
            ' Button8 and Button7 start disabled when the form loads.
            .Controls("Button8").Enabled = False
            .Controls("Button7").Enabled = False
        End With

    End Sub

    Public Sub AfterLoad_99f1718e(ByVal e As Foxtable.FormEventArgs)
        '窗体 客户跟进:加载之后事件
        Dim C As Foxtable.WinForm.Control
        For Each C In e.Form.Controls
            ' Rebinds controls from 客户基本资料 to the form's own table. For example, "客户基本资料.客户名称"
            ' becomes "客户跟进_Table1.客户名称". Unbound controls are skipped.
            If C.BindingField > "" AndAlso C.BindingField.StartsWith("客户基本资料.") Then
                C.BindingField = C.BindingField.Replace("客户基本资料.", "客户跟进_Table1.")
            End If
        Next

    End Sub

    Public Sub Click_9afcea8e(ByVal e As Foxtable.ControlEventArgs)
        '单击 按钮:取消
        Tables("入库单信息").Current.Reject()
        Forms("入库单管理").Close()
    End Sub

    Public Sub Click_9b1831a1(ByVal e As Foxtable.ControlEventArgs)
        '单击 按钮:商品报溢
        Forms("商品报溢").Open()
        MainTable = Tables("商品报溢")
    End Sub

    Public Sub Click_9b3e598b(ByVal e As Foxtable.ControlEventArgs)
        '单击 标签:库存生命分析
        Dim t As Foxtable.Table = Tables("商品资料")
        '先清除已有的汇总行组
        t.SubtotalGroups.Clear()
        '汇总时，将数据显示为树状，这样可以清楚的看到分组关系
        t.GroupAboveData = True
        t.TreeVisible = True
        t.SpillNode = True
        '定义各级小计的条件
        Dim sg As Foxtable.SubtotalGroup
        '按仓库分组，增加小计
        sg = New Foxtable.SubtotalGroup
        sg.Aggregate = Foxtable.AggregateEnum.Sum
        sg.GroupOn = "仓库ID"
        ' TotalOn lists both columns, separated by a comma, so each subtotal sums quantity and
        ' total value.
        sg.TotalOn = "库存数量,库存总价"
        sg.Caption = "{0} 小计"
        t.SubtotalGroups.Add(sg)
        '按商品编号分组，增加小计
        sg = New Foxtable.SubtotalGroup
        sg.Aggregate = Foxtable.AggregateEnum.Sum
        sg.GroupOn = "商品编号"
        sg.TotalOn = "库存数量,库存总价"
        sg.Caption = "{0} 小计"
        t.SubtotalGroups.Add(sg)
        '最后一级是对所有的行汇总,即总计
        sg = New Foxtable.SubtotalGroup
        sg.Aggregate = Foxtable.AggregateEnum.Sum
        ' "*" puts all rows in one group, which produces the single grand total below the
        ' warehouse and product levels.
        sg.GroupOn = "*"
        sg.TotalOn = "库存数量,库存总价"
        sg.Caption = "总计"
        t.SubtotalGroups.Add(sg)
        '汇总
        t.Subtotal()

        '恢复重绘
        t.ResumeRedraw()

        '滚动到最后一行
        t.ShowCell(t.Rows.count - 1)
    End Sub

    Public Sub Click_9bc789da(ByVal e As Foxtable.ControlEventArgs)
        '单击 按钮:库存盘点
        Forms("库存盘点").Open()
        MainTable = Tables("库存盘点")
    End Sub

    Public Sub Click_9bd16034(ByVal e As Foxtable.ControlEventArgs)
        '单击 标签:____________________取消本次
        If Tables("报溢明细").Rows.Count > 0 Then
            Tables("报溢明细").Current.Locked = False
            Tables("报溢明细").Current.Delete()     '删除报溢明细里的这一行
        End If
    End Sub

    Public Sub Click_9c892fe9(ByVal e As Foxtable.ControlEventArgs)
        '单击:右移节点
        Dim tvw As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")
        Dim node As Foxtable.WinForm.TreeNode = tvw.SelectedNode
        If node IsNot Nothing Then
            node.MoveRight()
        End If
        tvw.Select()
    End Sub

    Public Sub Click_9cede218(ByVal e As Foxtable.ControlEventArgs)
        '单击 按钮:客户跟进<授权指派>
        Forms("客户跟进").Open()
        MainTable = Tables("客户基本资料")
    End Sub

    Public Sub AfterLoad_9d1bc1d9(ByVal e As Foxtable.FormEventArgs)
        '窗体 采购付款信息:加载之后事件
        Dim f As Foxtable.WinForm.Form
        For Each f In Forms
            If f.TableName = e.Form.TableName AndAlso f.Opened AndAlso f.Name <> "导航" AndAlso f.Name <> e.Form.Name Then
                f.Close()
            End If
        Next
        ' Button6's handler runs before this handler clears the filter and any subtotals on 采购付款.
        e.Form.Controls("Button6").PerformClick
        Dim t As Foxtable.Table = Tables("采购付款")
        t.StopRedraw()
        t.Filter = ""  ''设置Filter为空,将不滤除任何数据
        t.ClearSubtotal()
        t.ResumeRedraw()
    End Sub

    Public Sub Click_9d1bc1d9(ByVal e As Foxtable.ControlEventArgs)
        '单击 标签:采购付款信息
        If TypeOf e.Sender Is Foxtable.WinForm.Button Then
            MainTable.Focus()
        End If
    End Sub

    Public Sub Click_9e4e179b(ByVal e As Foxtable.ControlEventArgs)
        '单击 按钮:________________________添加节点
        Dim tvw As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")
        tvw.Select()
        ' Starts label editing on whichever node is selected. It adds no node.
        tvw.BeginEdit()
    End Sub

End Module
