' Event handlers for Foxtable forms and buttons that work on shared global state: the Tables,
' Forms, DataTables and MainTable collections. Add buttons call AddNew first and then open a
' dialog, so the dialog edits the new row as the table's Current row; matching cancel buttons call
' Reject on that row and close the dialog. Query buttons turn a column chosen in ComboBox1 and a
' value typed in TextBox1 into a filter expression. Grouping buttons rebuild the subtotal tree of
' 存取款信息, and AfterLoad handlers close other open forms bound to the same table. Option Compare
' Text makes the string comparisons here case-insensitive.
Option Compare Text

Imports Foxtable

Partial Public Module UserCode
    ''' <summary>
    ''' Reject undoes the unsaved changes on the current 商品资料 row, which is the row the add dialog
    ''' was editing; the form is closed only after that.
    ''' </summary>
    Public Sub Click_008c427e(ByVal e As Foxtable.ControlEventArgs) '添加商品-取消按钮-Click
        GlobalProperties.Tables("商品资料").Current.Reject()
        GlobalProperties.Forms("添加商品").Close()
    End Sub

    ''' <summary>
    ''' MainTable is switched after the form opens so the main grid and the form both work on 出库单信息.
    ''' </summary>
    Public Sub Click_00a47e6a(ByVal e As Foxtable.ControlEventArgs) '修改出库单-Click
        Foxtable.GlobalProperties.Forms("出库单信息").Open(Integer.MaxValue, Integer.MaxValue)
        Foxtable.GlobalProperties.MainTable = Foxtable.GlobalProperties.Tables("出库单信息")
        ' The list shows only unapproved orders.
        Foxtable.GlobalProperties.Tables("出库单信息").Filter = "是否审核 = False"
    End Sub

    ''' <summary>
    ''' Saves a transfer: it checks the three required fields, moves the amount between two bank
    ''' account balances, then saves and locks the transfer row.
    ''' </summary>
    Public Sub Click_00c871d3(ByVal e As Foxtable.ControlEventArgs) '保存转账-Click
        '检查必填列是否已填写，如果没有填写，则取消保存，并给出提示
        If GlobalProperties.Tables("转账信息").Current.IsNull("转出账户") Then
            MessageBox.Show("转出账户不能为空!")
            ' Exit Sub leaves the dialog open, so the user can fill in the missing field and press
            ' save again.
            Exit Sub
        End If
        If GlobalProperties.Tables("转账信息").Current.IsNull("转入账户") Then
            MessageBox.Show("转入账户不能为空!")
            Exit Sub
        End If
        If GlobalProperties.Tables("转账信息").Current.IsNull("金额") Then
            MessageBox.Show("金额不能为空!")
            Exit Sub
        End If

        '计算数据，保存数据到数据表
        Dim num As Double = e.Form.Controls("TextBox1").value    '金额
        ' The amount and the account names come from the form's controls, not from the 转账信息 row
        ' itself.
        Dim toAccount, fromAccount As String      '转入账户，转出账户
        toAccount = e.Form.Controls("ComboBox2").value    '转入账户
        fromAccount = e.Form.Controls("ComboBox1").value    '转出账户

        Dim fromRow As Foxtable.DataRow, toRow As Foxtable.DataRow

        ' Find returns the first row (index 0) of 银行账户信息 whose 名称 equals the chosen name, with no
        ' sort order.
        toRow = GlobalProperties.DataTables("银行账户信息").Find("[名称] = '" & toAccount & "'", "", 0)
        fromRow = GlobalProperties.DataTables("银行账户信息").Find("[名称] = '" & fromAccount & "'", "", 0)
        ' The source is debited before the target is credited. Example: source 500, target 200,
        ' amount 100 gives 400 and 300. If both combos name the same account, fromRow and toRow
        ' are the same row, so the balance goes x-100 and then back to x.
        fromRow("金额") = fromRow("金额") - num
        toRow("金额") = toRow("金额") + num
        GlobalProperties.Tables("转账信息").Current.Save()
        ' Locking comes after Save because the amount has already been applied to the balances and
        ' the posted transfer should not be edited again.
        GlobalProperties.Tables("转账信息").Current.Locked = True
        GlobalProperties.Forms("添加转账").Close()
    End Sub

    Public Sub Click_02d68236(ByVal e As Foxtable.ControlEventArgs) '商品分类-删除按钮-Click
        'TreeView控件名：TreeView1
        '使用此对象可直接访问控件
        Dim tree = CType(e.Form.Controls("TreeView1"), Foxtable.WinForm.TreeView)
        ' SelectedNode is Nothing when no node is selected, so Delete runs only for a chosen node.
        Dim Selected = tree.SelectedNode
        If Not Selected Is Nothing Then
            Selected.Delete()
        End If
        ' Selecting the tree puts focus back on it after the deletion.
        tree.Select()
    End Sub

    ''' <summary>
    ''' The new row must exist before the dialog opens, because the dialog binds to the Current row;
    ''' the 添加账户 cancel handler rejects this row again.
    ''' </summary>
    Public Sub Click_0313db2b(ByVal e As Foxtable.ControlEventArgs) '资金管理-添加账户按钮-Click
        GlobalProperties.Tables("银行账户信息").AddNew()
        GlobalProperties.Forms("添加账户").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub Click_03516546(ByVal e As Foxtable.ControlEventArgs) '定制Q群
        ' Process.Start passes this URI to whatever handler is registered for the tencent scheme.
        System.Diagnostics.Process.Start("tencent://Message/?Uin=123456789 websiteName=q-zone.qq.com&Menu=yes")
    End Sub

    ''' <summary>
    ''' Adds a split header stamped with the current time, then limits 拆分明细 to that header's detail
    ''' rows and switches the buttons into editing mode.
    ''' </summary>
    Public Sub Click_0370f1c6(ByVal e As Foxtable.ControlEventArgs) '添加商品拆分-添加拆分按钮-Click
        Dim Row As Foxtable.Row = GlobalProperties.Tables("商品拆分").AddNew
        Row("拆分日期") = Now
        '新增拆分单后，允许在子表添加数据
        Dim detailTable As Foxtable.Table = GlobalProperties.Tables("拆分明细")
        With GlobalProperties.Tables("商品拆分")
            If .Current Is Nothing Then
                ' The filter "False" matches no rows, so the detail grid is empty when there is no
                ' current header.
                detailTable.Filter = "False"
            Else
                ' The number is not quoted, so the comparison is numeric. Example: header 12 gives
                ' "拆分单号 = 12".
                detailTable.Filter = "拆分单号 = " & .Current("拆分单号")
            End If
        End With
        ' Button4 and Button5 are enabled only once a header exists for the details to belong to.
        e.Form.Controls("Button4").Enabled = True
        e.Form.Controls("Button5").Enabled = True
        '锁定“添加拆分”，“返回列表”按钮
        e.Form.Controls("Button8").Enabled = False
        ' Button8 and Button7 are disabled so no second split can be started before this one is
        ' finished.
        e.Form.Controls("Button7").Enabled = False
    End Sub

    Public Sub Click_04210bc7(ByVal e As Foxtable.ControlEventArgs) '销售管理-添加其他按钮-Click
        ' The new 销售收款 row becomes Current before the 其他收入 dialog binds to it.
        GlobalProperties.Tables("销售收款").AddNew()
        GlobalProperties.Forms("其他收入").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    ''' <summary>
    ''' Query handler: the selected column name picks the case. A non-empty value builds an equality
    ''' filter, while an empty box turns filtering off so every transfer shows.
    ''' </summary>
    Public Sub Click_0631af43(ByVal e As Foxtable.ControlEventArgs) '调拨查询-查询按钮-Click
        Dim s As String
        'ComboBox控件名：ComboBox1
        Dim cbxText As String = e.Form.Controls("ComboBox1").value
        'TextBox控件名：TextBox1
        Dim focustextbox As Object = e.Form.Controls("TextBox1")
        ' If the combo text matches none of the cases, s stays Nothing and the table is left as it
        ' was.
        Select Case cbxText
            Case "调拨单号"
                If focustextbox.Value IsNot Nothing Then
                    '生成查询条件
                    s = "调拨单号 = " & focustextbox.Value
                Else
                    ' When filtering is switched off, s is never set, so the final check skips
                    ' assigning a new Filter.
                    GlobalProperties.Tables("商品调拨").ApplyFilter = False
                End If
            Case "调出仓库"
                If focustextbox.Value IsNot Nothing Then
                    ' Text columns are wrapped in single quotes. Example: 调出仓库 with A gives "调出仓库
                    ' = 'A'". 调拨单号 above is left unquoted and compared as a number.
                    s = "调出仓库 = " & "'" & focustextbox.Value & "'"
                Else
                    GlobalProperties.Tables("商品调拨").ApplyFilter = False
                End If
            Case "调入仓库"
                If focustextbox.Value IsNot Nothing Then
                    s = "调入仓库 = " & "'" & focustextbox.Value & "'"
                Else
                    GlobalProperties.Tables("商品调拨").ApplyFilter = False
                End If
            Case "经手人"
                If focustextbox.Value IsNot Nothing Then
                    s = "经手人 = " & "'" & focustextbox.Value & "'"
                Else
                    GlobalProperties.Tables("商品调拨").ApplyFilter = False
                End If
        End Select
        '将查询条件应用到表
        If s > "" Then
            ' A Nothing string compares as empty in VB, so s > "" is True only when one of the
            ' cases built a filter.
            GlobalProperties.Tables("商品调拨").Filter = s
        End If
    End Sub

    ''' <summary>
    ''' Only one form per bound table stays open: every other opened form with the same TableName is
    ''' closed, except 导航 and this form.
    ''' </summary>
    Public Sub AfterLoad_06b71f36(ByVal e As Foxtable.FormEventArgs)     '订单管理-AfterLoad
        Dim myform As Foxtable.WinForm.Form
        '同一时间只打开一个与本窗体同表的窗体
        For Each myform In GlobalProperties.Forms
            If myform.TableName = e.Form.TableName AndAlso myform.Opened Then
                If myform.Name <> "导航" AndAlso myform.Name <> e.Form.Name Then
                    myform.Close()
                End If
            End If
        Next
    End Sub

    Public Sub Click_07cfe483(ByVal e As Foxtable.ControlEventArgs)
        ' Discards the unsaved edits on the current 库存盘点 row before the dialog closes.
        GlobalProperties.Tables("库存盘点").Current.Reject()
        GlobalProperties.Forms("盘点管理").Close()
    End Sub


    Public Sub Click_08c61a2e(ByVal e As Foxtable.ControlEventArgs) '采购管理-添加其他按钮-Click
        ' The new 采购付款 row must exist before 其他支出 opens and binds to Current.
        GlobalProperties.Tables("采购付款").AddNew()
        GlobalProperties.Forms("其他支出").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    ''' <summary>
    ''' Same query pattern for 采购付款. All three choices are text columns, so each value is quoted.
    ''' </summary>
    Public Sub Click_0997cafd(ByVal e As Foxtable.ControlEventArgs) '采购付款查询-查询按钮-Click
        Dim s As String
        'ComboBox控件名：ComboBox1
        Dim cbxtext As String = e.Form.Controls("ComboBox1").value
        'TextBox控件名：TextBox1
        Dim focustextbox As Object = e.Form.Controls("TextBox1")
        Select Case cbxtext
            Case "付款项目"
                If focustextbox.Value IsNot Nothing Then
                    '生成查询条件
                    s = "付款项目 = " & "'" & focustextbox.Value & "'"
                Else
                    GlobalProperties.Tables("采购付款").ApplyFilter = False
                End If
            Case "收款人"
                If focustextbox.Value IsNot Nothing Then
                    s = "收款人 = " & "'" & focustextbox.Value & "'"
                Else
                    GlobalProperties.Tables("采购付款").ApplyFilter = False
                End If
            Case "付款人"
                If focustextbox.Value IsNot Nothing Then
                    s = "付款人 = " & "'" & focustextbox.Value & "'"
                Else
                    GlobalProperties.Tables("采购付款").ApplyFilter = False
                End If
        End Select
        '将查询条件应用到表
        If s > "" Then
            GlobalProperties.Tables("采购付款").Filter = s
        End If
    End Sub

    ''' <summary>
    ''' Same query pattern for 出库单信息. 仓库ID is also compared as quoted text.
    ''' </summary>
    Public Sub Click_09999aec(ByVal e As Foxtable.ControlEventArgs) '出库单查询-查询按钮-Click
        Dim s As String
        'ComboBox控件名：ComboBox1
        Dim cbxtext As String = e.Form.Controls("ComboBox1").value
        'TextBox控件名：TextBox1
        Dim focustextbox As Object = e.Form.Controls("TextBox1")
        Select Case cbxtext
            Case "出库单号"
                If focustextbox.Value IsNot Nothing Then
                    '生成查询条件
                    s = "出库单号 = " & "'" & focustextbox.Value & "'"
                Else
                    GlobalProperties.Tables("出库单信息").ApplyFilter = False
                End If
            Case "客户名称"
                If focustextbox.Value IsNot Nothing Then
                    s = "客户名称 = " & "'" & focustextbox.Value & "'"
                Else
                    GlobalProperties.Tables("出库单信息").ApplyFilter = False
                End If
            Case "出库单类型"
                If focustextbox.Value IsNot Nothing Then
                    s = "出库单类型 = " & "'" & focustextbox.Value & "'"
                Else
                    GlobalProperties.Tables("出库单信息").ApplyFilter = False
                End If
            Case "仓库ID"
                If focustextbox.Value IsNot Nothing Then
                    s = "仓库ID = " & "'" & focustextbox.Value & "'"
                Else
                    GlobalProperties.Tables("出库单信息").ApplyFilter = False
                End If
            Case "业务员"
                If focustextbox.Value IsNot Nothing Then
                    s = "业务员 = " & "'" & focustextbox.Value & "'"
                Else
                    GlobalProperties.Tables("出库单信息").ApplyFilter = False
                End If
        End Select
        '将查询条件应用到表
        If s > "" Then
            GlobalProperties.Tables("出库单信息").Filter = s
        End If
    End Sub

    Public Sub Click_09d1d484(ByVal e As Foxtable.ControlEventArgs) '资金管理-添加存取款按钮-Click
        ' Adds the deposit or withdrawal row first so 添加存取款 edits it as the Current row.
        GlobalProperties.Tables("存取款信息").AddNew()
        GlobalProperties.Forms("添加存取款").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    ''' <summary>
    ''' Fills the form with this machine's ComputerId and the code stored under the key "Register"
    ''' plus that id. The empty-string default leaves TextBox2 blank when nothing is stored.
    ''' </summary>
    Public Sub AfterLoad_09e97208(ByVal e As Foxtable.FormEventArgs)     '软件注册-AfterLoad
        'TextBox控件名：TextBox1
        e.Form.Controls("TextBox1").Value = GlobalProperties.ComputerId
        'TextBox控件名：TextBox2
        e.Form.Controls("TextBox2").Value = ProjectConfig.GetConfigValue("Register" & GlobalProperties.ComputerId, "")
    End Sub

    ''' <summary>
    ''' Rebuilds the summary as three levels: per calendar day of 日期, then per 操作类型 within each day,
    ''' then a grand total. Each level sums 金额.
    ''' </summary>
    Public Sub Click_0c89caf3(ByVal e As Foxtable.ControlEventArgs) '存取汇总表-日期分组按钮-Click
        Dim table As Foxtable.Table = GlobalProperties.Tables("存取款信息")
        ' Clearing first keeps groups from earlier button presses from piling up.
        table.SubtotalGroups.Clear()
        table.GroupAboveData = True
        table.TreeVisible = True
        table.SpillNode = True
        '添加一个分组
        Dim group1 As New Foxtable.SubtotalGroup
        '汇总方式改为求和
        group1.Aggregate = Foxtable.AggregateEnum.Sum
        '分组列
        group1.GroupOn = "日期"
        '汇总列
        group1.TotalOn = "金额"
        '节点标题中的汇总行 caption
        group1.Caption = "{0}日 小计"
        ' DateGroup.Day groups by date only, so different times on one day share a node. {0} in
        ' the caption takes the group's value.
        group1.DateGroup = Foxtable.DateGroupEnum.Day
        table.SubtotalGroups.Add(group1)
        Dim group2 As New Foxtable.SubtotalGroup
        '汇总方式改为求和
        group2.Aggregate = Foxtable.AggregateEnum.Sum
        group2.GroupOn = "操作类型"
        group2.TotalOn = "金额"    '金额
        group2.Caption = "{0} 小计"
        table.SubtotalGroups.Add(group2)

        Dim group3 As New Foxtable.SubtotalGroup
        '汇总方式改为求和
        group3.Aggregate = Foxtable.AggregateEnum.Sum
        ' GroupOn "*" puts every row into a single group, which yields the overall total row.
        group3.GroupOn = "*"
        group3.TotalOn = "金额"    '金额
        group3.Caption = "总计"
        table.SubtotalGroups.Add(group3)

        ' Subtotal builds the tree from the groups added above, and ShowCell then scrolls so that
        ' the row counted last by Rows.Count(True) is in view.
        table.Subtotal(False)
        table.ResumeRedraw()
        table.ShowCell(table.Rows.Count(True) - 1, 0)
    End Sub

    Public Sub Click_0cf1cc76(ByVal e As Foxtable.ControlEventArgs) '跟单记录-添加记录按钮-Click
        ' The row count is checked first, because an empty table has no Current row to unlock.
        If GlobalProperties.Tables("跟单记录").Rows.Count > 0 Then
            GlobalProperties.Tables("跟单记录").Current.Locked = False
            GlobalProperties.Forms("添加跟单").Open(Integer.MaxValue, Integer.MaxValue)
        End If
    End Sub

    Public Sub Click_0d255b9d(ByVal e As Foxtable.ControlEventArgs) '盘点单-打印按钮-Click
        ' Runs the project function net20sp1 and stops printing when it returns False.
        If GlobalProperties.Functions.Execute("net20sp1") = False Then Exit Sub
        Dim ExcelPath = GlobalProperties.ProjectPath & "Attachments\盘点单.xls"  '获取模板路径
        Dim ReportPath = GlobalProperties.ProjectPath & "Reports\盘点单.xls"    '生成的报表路径
        ' Book loads the template from Attachments and Build fills it, writing the result under
        ' Reports.
        Dim Book As New Foxtable.XLS.Book(ExcelPath)         '载入Excel模板
        Book.Build()              '生成Excel文件
        Book.Save(ReportPath)    '保存Excel文件
        '预览报表
        Dim ExcelApp As New Microsoft.Office.Interop.Excel.Application()
        ' The generated file is opened in an Excel instance made visible for the print preview of
        ' the first sheet; Quit then ends that Excel instance.
        Dim book1 As Microsoft.Office.Interop.Excel.Workbook = ExcelApp.Workbooks.Open(ReportPath)
        Dim sheet As Microsoft.Office.Interop.Excel.Worksheet = book1.Worksheets(1)
        ExcelApp.Visible = True
        sheet.PrintPreview()
        ExcelApp.Quit()
    End Sub

    Public Sub Click_0d49bc26(ByVal e As Foxtable.ControlEventArgs) '添加出库按钮-Click
        ' The new 出库单信息 row is added before 出库单管理 opens so the form edits it.
        GlobalProperties.Tables("出库单信息").AddNew()
        GlobalProperties.Forms("出库单管理").Open(Integer.MaxValue, Integer.MaxValue)

    End Sub

    Public Sub Click_0e030030(ByVal e As Foxtable.ControlEventArgs) '采购管理-快速付款按钮-Click
        ' Only users with the 入库审核 role may open the quick payment form; everyone else gets a
        ' message.
        If GlobalProperties.User.IsRole("入库审核") Then
            'Form控件名：采购付款
            GlobalProperties.Forms("采购付款").Open(Integer.MaxValue, Integer.MaxValue)
        Else
            MessageBox.Show("你无入库审核权限!")
        End If
    End Sub

    ''' <summary>
    ''' Same one-form-per-table rule as the other AfterLoad handlers: other open forms on this table
    ''' close, except 导航 and this one.
    ''' </summary>
    Public Sub AfterLoad_0ec739fd(ByVal e As Foxtable.FormEventArgs) '出库单管理-AfterLoad
        Dim myform As Foxtable.WinForm.Form
        '同一时间只打开一个与本窗体同表的窗体
        For Each myform In GlobalProperties.Forms
            If myform.TableName = e.Form.TableName AndAlso myform.Opened Then
                If myform.Name <> "导航" AndAlso myform.Name <> e.Form.Name Then
                    myform.Close()
                End If
            End If
        Next

    End Sub

    Public Sub Click_0f83574e(ByVal e As Foxtable.ControlEventArgs) '仓库设置-Click
        'Form控件名：仓库设置
        GlobalProperties.Forms("仓库设置").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    ''' <summary>
    ''' After closing other forms on the same table, it clicks Button6 for the user and then resets
    ''' 入库单信息.
    ''' </summary>
    Public Sub AfterLoad_0fd15f51(ByVal e As Foxtable.FormEventArgs)     'AfterLoad
        'Button控件名：入库单列表
        Dim myform As Foxtable.WinForm.Form
        '同一时间只打开一个与本窗体同表的窗体
        For Each myform In GlobalProperties.Forms
            If myform.TableName = e.Form.TableName AndAlso myform.Opened Then
                If myform.Name <> "导航" AndAlso myform.Name <> e.Form.Name Then
                    myform.Close()
                End If
            End If
        Next
        e.Form.Controls("Button6").PerformClick()     '默认先点击盘点批次列表按钮

        ' Redraw stays suspended while the filter and the subtotals are cleared, so the grid
        ' repaints only once.
        With (GlobalProperties.Tables("入库单信息"))
            .StopRedraw()
            .Filter = ""        '清除筛选条件
            .ClearSubtotal()        '解除汇总列
            .ResumeRedraw()
        End With
    End Sub

    Public Sub Click_0fd15f51(ByVal e As Foxtable.ControlEventArgs)     'Click
        ' Focus returns to the main table's grid only when a button raised the event.
        If TypeOf (e.Sender) Is Foxtable.WinForm.Button Then
            GlobalProperties.MainTable.Focus()
        End If
    End Sub

    Public Sub Click_0ff79fa7(ByVal e As Foxtable.ControlEventArgs) '拆分管理-添加拆分按钮-Click
        ' The new 商品拆分 row is added before 拆分管理 opens and binds to Current.
        GlobalProperties.Tables("商品拆分").AddNew()
        GlobalProperties.Forms("拆分管理").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub Click_10743117(ByVal e As Foxtable.ControlEventArgs) '添加账户-取消按钮-Click
        ' Reject drops the unsaved 银行账户信息 row that Click_0313db2b added before this dialog opened.
        GlobalProperties.Tables("银行账户信息").Current.Reject()
        GlobalProperties.Forms("添加账户").Close()

    End Sub

    Public Sub Click_10ce46cc(ByVal e As Foxtable.ControlEventArgs) '被整合商品录入-Click
        'Form控件名：被整合商品
        GlobalProperties.Forms("被整合商品").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub Click_10e6a69d(ByVal e As Foxtable.ControlEventArgs) '删除调拨单-Click
        ' Current is read before the row count check, but AndAlso reads 是否审核 only when rows exist,
        ' so an empty table skips the deletion.
        Dim row As Foxtable.Row = GlobalProperties.Tables("商品调拨").Current
        '没有审核的订单才可以删除
        If (GlobalProperties.Tables("商品调拨").Rows.Count > 0 AndAlso row("是否审核") = False) Then
            ' The row is unlocked before Delete so that a locked, unapproved transfer can still be
            ' removed.
            GlobalProperties.Tables("商品调拨").Current.Locked = False
            GlobalProperties.Tables("商品调拨").Current.Delete()
        End If
    End Sub

    Public Sub Click_1288263e(ByVal e As Foxtable.ControlEventArgs) '定制Q群
        System.Diagnostics.Process.Start("tencent://Message/?Uin=123456789 websiteName=q-zone.qq.com&Menu=yes")
    End Sub

    Public Sub Click_12c2a8e2(ByVal e As Foxtable.ControlEventArgs) '资金管理-存取款汇总-Click
        ' 存取款信息 becomes the main table, which the grouping buttons then regroup.
        Foxtable.GlobalProperties.Forms("存取款汇总").Open(Integer.MaxValue, Integer.MaxValue)
        Foxtable.GlobalProperties.MainTable = Foxtable.GlobalProperties.Tables("存取款信息")
    End Sub

    ''' <summary>
    ''' Same three-level summary as the day grouping, but per year. Example: rows from two years
    ''' give two year nodes captioned like "{0}年 小计", with 操作类型 subtotals inside each and one 总计
    ''' row.
    ''' </summary>
    Public Sub Click_12da031d(ByVal e As Foxtable.ControlEventArgs) '存取汇总表-年份分组按钮-Click
        Dim table As Foxtable.Table = GlobalProperties.Tables("存取款信息")
        table.SubtotalGroups.Clear()
        table.GroupAboveData = True
        table.TreeVisible = True
        table.SpillNode = True
        '添加一个分组
        Dim group1 As New Foxtable.SubtotalGroup
        '汇总方式改为求和
        group1.Aggregate = Foxtable.AggregateEnum.Sum
        '分组列
        group1.GroupOn = "日期"
        '汇总列
        group1.TotalOn = "金额"
        '节点标题中的汇总行 caption
        group1.Caption = "{0}年 小计"
        ' DateGroup.Year puts all dates of one calendar year under a single node.
        group1.DateGroup = Foxtable.DateGroupEnum.Year
        table.SubtotalGroups.Add(group1)
        Dim group2 As New Foxtable.SubtotalGroup
        '汇总方式改为求和
        group2.Aggregate = Foxtable.AggregateEnum.Sum
        group2.GroupOn = "操作类型"
        group2.TotalOn = "金额"    '金额
        group2.Caption = "{0} 小计"
        table.SubtotalGroups.Add(group2)

        Dim group3 As New Foxtable.SubtotalGroup
        '汇总方式改为求和
        group3.Aggregate = Foxtable.AggregateEnum.Sum
        group3.GroupOn = "*"
        group3.TotalOn = "金额"    '金额
        group3.Caption = "总计"
        table.SubtotalGroups.Add(group3)

        table.Subtotal(False)
        table.ResumeRedraw()
        table.ShowCell(table.Rows.Count(True) - 1, 0)
    End Sub
End Module
