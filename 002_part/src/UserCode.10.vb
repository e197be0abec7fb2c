' Event handlers for a Foxtable inventory project, reached through buttons, picture boxes, tree
' views and form loads, that work on the shared `GlobalProperties.Tables`, `Forms` and
' `MainTable`. Several handlers unlock a table's current row and then open an edit form. Cancel
' handlers discard edits with `Reject`, and save handlers validate, save and lock. One repeated
' pattern rebuilds subtotal groups on a table, and another builds a statistics table with
' `GroupTableBuilder`. `Option Compare Text` makes string comparisons case-insensitive, which
' affects the form-name checks and the `str > ""` test below.
Option Compare Text
Imports System
Imports System.Math
Imports System.Drawing
Imports System.Windows.Forms
Imports Foxtable

Partial Public Module UserCode

#Region "PictureBox2_Click"
''' <summary>
''' Acts only when `仓库信息` has rows. It unlocks the current row first so that the `新增仓库` form opened
''' next can change it. With an empty table, nothing happens.
''' </summary>
Public Sub Click_78356d29(ByVal e As  Foxtable.ControlEventArgs)
	 If GlobalProperties.Tables("仓库信息").Rows.Count > 0 Then
        GlobalProperties.Tables("仓库信息").Current.Locked = False
        GlobalProperties.Forms("新增仓库").Open()
    End If
End Sub
#End Region

#Region "统计报表_Click"
''' <summary>
''' Marks the clicked navigation box by giving `统计报表` a 3D border and clearing the border on the
''' other six boxes. If a navigation box is added, it needs its own reset line here, or two boxes
''' could look selected at once.
''' </summary>
Public Sub Click_78a2ce3c(ByVal e As  Foxtable.ControlEventArgs)
	 Dim Remind = ctype(e.Form.Controls("系统提醒"),WinForm.PictureBox)
    Remind.BorderStyle = BorderStyle.None

    Dim Report = ctype(e.Form.Controls("统计报表"),WinForm.PictureBox)
    Report.BorderStyle = BorderStyle.Fixed3D

    '设置基础数据状态
    Dim Base = ctype(e.Form.Controls("基础数据"),WinForm.PictureBox)
    Base.BorderStyle = BorderStyle.None

    '设置入库管理状态
    Dim Inb = ctype(e.Form.Controls("入库管理"),WinForm.PictureBox)
    Inb.BorderStyle = BorderStyle.None

    '设置出库管理状态
    Dim Outb = ctype(e.Form.Controls("出库管理"),WinForm.PictureBox)
    Outb.BorderStyle = BorderStyle.None
    '设置库存管理状态
    Dim Stock = ctype(e.Form.Controls("库存管理"),WinForm.PictureBox)
    Stock.BorderStyle = BorderStyle.None
    '设置财务管理状态
    Dim Fin = ctype(e.Form.Controls("财务管理"),WinForm.PictureBox)
    Fin.BorderStyle = BorderStyle.None
    '设置系统管理状态
    Dim Sys = ctype(e.Form.Controls("系统管理"),WinForm.PictureBox)
    ' The tab switch below uses a zero-based index, so 6 selects the seventh page of
    ' `TabControl1`.
    Sys.BorderStyle = BorderStyle.None

    '在TabControl1中切换到"报表"页
    e.Form.Controls("TabControl1").SelectedIndex = 6
End Sub
#End Region

#Region "入库单管理"
''' <summary>
''' A blank row is added to `入库单信息` before the form opens, so the form starts on a fresh receipt
''' instead of the previously current one.
''' </summary>
Public Sub Click_78ef2f22(ByVal e As  Foxtable.ControlEventArgs)
	 GlobalProperties.Tables("入库单信息").AddNew()
    GlobalProperties.Forms("入库单管理").Open()
End Sub
#End Region

#Region "新增同级结点_Click"
''' <summary>
''' Inserts a sibling at the selected node's own index, so the new node lands just before the
''' selected one and pushes it down. For example, a selected node at index 2 moves to 3 and the new
''' node takes 2. Root nodes use the tree's collection; other nodes use the parent's. With no
''' selection, nothing is added.
''' </summary>
Public Sub Click_7926c1e6(ByVal e As  Foxtable.ControlEventArgs)
	 Dim Tv As WinForm.TreeView = ctype(e.Form.Controls("TreeView1"),WinForm.TreeView)
    Dim Tv1 As WinForm.TreeNode = Tv.SelectedNode
    If Tv1 Is Nothing Then Exit Sub
    Dim Index As Integer = Tv1.Index
    If Tv1.ParentNode Is Nothing Then
        Tv1 = tv.Nodes.Insert("新节点", Index) '如果是根结点，则调用TreeView控件的Insert方法插入结点
    Else
        Tv1 = Tv1.ParentNode.Nodes.Insert("新节点", Index) '通过当前结点的父结点，调用父结点的Insert方法在指定位置插入新结点
    End If
    tv.SelectedNode = Tv1       '将插入的结点设置为选中结点
    Tv.Select()                 '将光标焦点置于TreeView控件中
    Tv.BeginEdit()              '开始在TreeView控件中编辑当前结点
End Sub
#End Region

#Region "按仓库分类查询"
''' <summary>
''' Groups are cleared first so repeated clicks do not stack duplicate groups. The first group
''' subtotals per `仓库ID`, with `{0}` replaced by the group value, so warehouse `W1` gets the caption
''' `W1 小计`. The second group, `"*"`, totals across all rows.
''' </summary>
Public Sub Click_7a00e5af(ByVal e As  Foxtable.ControlEventArgs)
	 Dim t1 As Table = GlobalProperties.Tables("商品资料")
    ' 清除小计统计组
    t1.SubtotalGroups.Clear()
    '显示分组父行
    t1.GroupAboveData = True
    t1.TreeVisible = True
    ' 分级嵌套显示
    t1.SpillNode = True
    ' 第一个统计组:按仓库ID分组,统计库存数量和库存总价
    Dim g As New SubtotalGroup
    g.Aggregate = AggregateEnum.Sum
    g.GroupOn = "仓库ID"
    g.TotalOn = "库存数量,库存总价"
    g.Caption = "{0} 小计"
    t1.SubtotalGroups.Add(g)
    ' 第二个统计组:统计总数
    g = New SubtotalGroup
    g.Aggregate = AggregateEnum.Sum
    g.GroupOn = "*"
    g.TotalOn = "库存数量,库存总价"
    g.Caption = "总计"
    t1.SubtotalGroups.Add(g)
    t1.Subtotal() ' 执行小计

    t1.ResumeRedraw()
    ' `Rows.Count(True)` minus one is the last row index, for example 9 when there are 10 rows, so
    ' the view scrolls to the bottom of the table after subtotalling.
    t1.ShowCell(t1.Rows.count(True) - 1, 0)
End Sub
#End Region

#Region "出库单管理"
Public Sub Click_7a158e6b(ByVal e As  Foxtable.ControlEventArgs)
	 GlobalProperties.Tables("出库单信息").AddNew()
    GlobalProperties.Forms("出库单管理").Open()
End Sub
#End Region

#Region "添加客户_取消_Click"
''' <summary>
''' `Reject` drops the unsaved changes to the current customer row before the form closes, so
''' cancelling leaves the table as it was.
''' </summary>
Public Sub Click_7a5082af(ByVal e As  Foxtable.ControlEventArgs)
	 GlobalProperties.Tables("客户基本资料").Current.Reject()
    GlobalProperties.Forms("添加客户").Close()
End Sub
#End Region

#Region "删除PictureBox1_Click"
''' <summary>
''' The row is unlocked before `Delete` so that its lock does not block the deletion. Only the
''' current row is removed.
''' </summary>
Public Sub Click_7ab95e5c(ByVal e As  Foxtable.ControlEventArgs)
	 If GlobalProperties.Tables("仓库信息").Rows.Count > 0 Then
        GlobalProperties.Tables("仓库信息").Current.Locked = False
        GlobalProperties.Tables("仓库信息").Current.Delete()
    End If
End Sub
#End Region

#Region "新增子结点_Click"
Public Sub Click_7b1819e9(ByVal e As  Foxtable.ControlEventArgs)
	 Dim Tv As WinForm.TreeView = ctype(e.Form.Controls("TreeView1"),WinForm.TreeView)
    ' The new node goes under the selected node, or at root level when no node is selected.
    Dim node As WinForm.TreeNode = If(Tv.SelectedNode Is Nothing, Tv.Nodes, Tv.SelectedNode.Nodes).Add("新节点")    '调用TreeView控件的Add方法添加结点
    Tv.SelectedNode = node      '将插入的结点设置为选中结点
    Tv.Select()                 '将光标焦点置于TreeView控件中
    Tv.BeginEdit()              '开始在TreeView控件中编辑当前结点
End Sub
#End Region

#Region "编辑联系人信息_Click"
''' <summary>
''' Uses the same unlock-then-open pattern as the warehouse editor, applied to the current `相关联系人`
''' row.
''' </summary>
Public Sub Click_7c5625c2(ByVal e As  Foxtable.ControlEventArgs)
	 If GlobalProperties.Tables("相关联系人").Rows.Count > 0 Then
        GlobalProperties.Tables("相关联系人").Current.Locked = False
        GlobalProperties.Forms("添加联系人").Open()
    End If
End Sub
#End Region

#Region "NodeMouseDoubleClick_7d2110de"
''' <summary>
''' A root node (level 0) clears the filter and shows every product. A deeper node filters on `商品类型`
''' equal to the node text. Single quotes are doubled, so `A'B` becomes `'A''B'` and stays one
''' string literal in the filter.
''' </summary>
Public Sub NodeMouseDoubleClick_7d2110de(ByVal e As  Foxtable.TreeViewEventArgs)
	 Dim Text As String = e.Node.Text
    If e.Node.Level = 0 Then
        GlobalProperties.Tables("出入库商品_Table1").Filter = ""
    Else
        GlobalProperties.Tables("出入库商品_Table1").Filter = "[商品类型] = '" & Replace(text, "'", "''") & "'"
    End If
End Sub
#End Region

#Region "添加跟单_保存_Click"
''' <summary>
''' Refuses to save while `跟单结果` is empty and leaves the form open. Otherwise it copies `TextBox1`
''' into `客户ID`, saves, and locks the row so it cannot be edited again until something unlocks it.
''' </summary>
Public Sub Click_7d57a121(ByVal e As  Foxtable.ControlEventArgs)
	 If GlobalProperties.Tables("跟单记录").Current.IsNull("跟单结果") Then
        MessageBox.Show("跟单结果不能为空!")
        Exit Sub
    End If
    Dim R As Row
    Dim text As String
    R = GlobalProperties.Tables("跟单记录").Current
    text = e.Form.Controls("TextBox1").value
    R("客户ID") = text
    GlobalProperties.Tables("跟单记录").Current.Save()
    GlobalProperties.Tables("跟单记录").Current.Locked = True
    GlobalProperties.Forms("添加跟单").Close()
End Sub
#End Region

#Region "出库单统计"
Public Sub Click_7da6d90a(ByVal e As  Foxtable.ControlEventArgs)
	 ' Builds a new table `出库单统计` from `出库单信息`. Rows are grouped by the quarter of `日期` and then
	 ' by `客户名称`, and `实收总金额` is summed with subtotals, shares and growth rates. The result
	 ' becomes the main table and is shown through the `返回` form. `Label1` on that form records
	 ' the source table name.
	 Dim gb As New GroupTableBuilder("出库单统计", GlobalProperties.DataTables("出库单信息"))

    ' 创建分组字段定义
    gb.Groups.AddDef("日期", DateGroupEnum.Quarter, "季")
    ' 创建分组字段定义
    gb.Groups.AddDef("客户名称")

    ' 创建汇总字段定义
    gb.Totals.AddDef("实收总金额", True)

    ' 汇总表中包含小计行
    gb.Subtotal = True

    ' 设置分类汇总表包含汇总项定占总和的比例项
    gb.GroupProportion = True
    ' 设置分类汇总表包含汇总项定占总和的比例项
    gb.GrandProportion = True

    ' 设置分类汇总表包含同期增长率项
    gb.SamePeriodGrowth = True

    ' 设置分类汇总表包含环比增长率项
    gb.CircleGrowth = True
    ' 生成Table对象
    gb.Build()

    ' 设置主表,Open后会显示在顶部
    GlobalProperties.MainTable = GlobalProperties.Tables("出库单统计")

    ' 打开返回窗体
    GlobalProperties.Forms("返回").OpenTo("出库单统计")

    Dim Label As WinForm.Label = GlobalProperties.Forms("返回").Controls("Label1")
    ' 设置Label1的Text属性,用于提示用户返回到哪张数据表
    Label.Text = "出库单信息"
    GlobalProperties.Forms("返回").Controls("TextBox1").Value = "提示: 统计不同客户的购买总金额,并计算各季度的环比和同比增长率,以及该季度占全年销售额的比例."

    GlobalProperties.MainTable.Focus()
End Sub
#End Region

#Region "采购付款"
''' <summary>
''' Uses the same subtotal pattern as the other grouped queries. It subtotals `付款金额` per `付款项目`,
''' adds a grand total over all rows, and then scrolls to the last row.
''' </summary>
Public Sub Click_7dee85b2(ByVal e As  Foxtable.ControlEventArgs)
	 Dim t1 As Table = GlobalProperties.Tables("采购付款")
    ' 清除小计统计组
    t1.SubtotalGroups.Clear()
    '显示分组父行
    t1.GroupAboveData = True
    t1.TreeVisible = True
    ' 分级嵌套显示
    t1.SpillNode = True
    ' 第一个统计组:按付款项目分组,统计付款金额
    Dim g As New SubtotalGroup
    g.Aggregate = AggregateEnum.Sum
    g.GroupOn = "付款项目"
    g.TotalOn = "付款金额"
    g.Caption = "{0} 小计"
    t1.SubtotalGroups.Add(g)
    ' 第二个统计组:统计总数
    g = New SubtotalGroup
    g.Aggregate = AggregateEnum.Sum
    g.GroupOn = "*"
    g.TotalOn = "付款金额"
    g.Caption = "总计"
    t1.SubtotalGroups.Add(g)
    t1.Subtotal() ' 执行小计

    t1.ResumeRedraw()
    t1.ShowCell(t1.Rows.count(True) - 1, 0)
End Sub
#End Region

#Region "Close_Click"
Public Sub Click_7f05eed8(ByVal e As  Foxtable.ControlEventArgs)
	 ' The config key joins `Register` with this machine's `ComputerId`, so each computer stores
	 ' its own `TextBox2` value.
	 ProjectConfig.SaveConfigValue("Register" & GlobalProperties.ComputerId, e.Form.Controls("TextBox2").Value)
    e.Form.Close()
End Sub
#End Region

#Region "商品报损"
''' <summary>
''' Stamps `报损日期` on the current loss record, if there is one. It then limits `报损明细` to that
''' record's `报损单号`. The filter `"False"` hides every detail row when there is no current record.
''' `Button8` and `Button7` start disabled.
''' </summary>
Public Sub AfterLoad_802af73c(ByVal e As  Foxtable.FormEventArgs)
	 If GlobalProperties.Tables("商品报损").Current IsNot Nothing Then GlobalProperties.Tables("商品报损").Current("报损日期") = Now()

    Dim Ds = GlobalProperties.Tables("报损明细")
    Dim Mas = GlobalProperties.Tables("商品报损")
    If Mas.Current Is Nothing Then
        Ds.Filter = "False"
    Else
        Ds.Filter = "报损单号 = " & mas.Current("报损单号")
    End If

    e.Form.Controls("Button8").Enabled = False
    e.Form.Controls("Button7").Enabled = False
End Sub
#End Region

#Region "拆分管理_保存_Click"
''' <summary>
''' Saves only if at least one `拆分明细` row carries the entered split number. For example, `1001`
''' builds the condition `拆分单号 = 1001`. On success it saves the master row and the detail table,
''' locks the master, and swaps the button states. Otherwise it warns and changes nothing.
''' </summary>
Public Sub Click_80465707(ByVal e As  Foxtable.ControlEventArgs)
	 Dim 拆分单号 As String

    拆分单号 = e.Form.Controls("TextBox1").value
    Dim R As DataRow
    R = GlobalProperties.DataTables("拆分明细").Find("拆分单号 = " & 拆分单号)
    If Not R Is Nothing Then
        GlobalProperties.Tables("商品拆分").Current.Save
            GlobalProperties.DataTables("拆分明细").Save
            GlobalProperties.Tables("商品拆分").Current.Locked = True
            e.Form.Controls("Button4").Enabled = True
            e.Form.Controls("Button5").Enabled = False

    e.Form.Controls("Button8").Enabled = True
    e.Form.Controls("Button7").Enabled = True
    MessageBox.Show("已保存!!")
    Else
        MessageBox.Show("拆分商品不能为空!!")
    End If
End Sub
#End Region

#Region "未结账入库单"
Public Sub Click_807539d2(ByVal e As  Foxtable.ControlEventArgs)
	 ' The form is opened before the main table is set and the filter is applied, so the form
	 ' shows only unsettled receipts once the filter takes effect.
	 GlobalProperties.Forms("入库单信息").Open()
    GlobalProperties.MainTable = GlobalProperties.Tables("入库单信息")
    ' Only receipts not yet settled are listed.
    GlobalProperties.Tables("入库单信息").Filter = "是否结账 = False"
End Sub
#End Region

#Region "收款明细_PictureBox12_Click"
Public Sub Click_826f9ca3(ByVal e As  Foxtable.ControlEventArgs)
	 GlobalProperties.Forms("收款明细").Open()
End Sub
#End Region

#Region "整合管理_打印_Click"
''' <summary>
''' Runs the project function `net20sp1` first and stops if it returns False. It then fills the
''' template in `Attachments`, saves the result under the same name in `Reports`, opens that file in
''' Excel, and shows a print preview of worksheet 1 (Excel sheets are one-based) before quitting
''' Excel.
''' </summary>
Public Sub Click_82ff1f34(ByVal e As  Foxtable.ControlEventArgs)
	 If GlobalProperties.Functions.Execute("net20sp1") = False Then
        Exit Sub
    End If

    ' 设置Excel模板路径和生成的报表文件路径
    Dim tplPath As String = GlobalProperties.ProjectPath & "Attachments\" & "整合单.xls"
    Dim reportPath As String = GlobalProperties.ProjectPath & "Reports\" & "整合单.xls"
    ' 创建一个报表
    Dim Report As New Foxtable.XLS.Book(tplPath)

    ' 生成当前报表
    Report.Build()

    ' 将报表另存为另一个文件
    Report.Save(reportPath)

    ' 打开刚生成的报表文件
    Dim Excel As Microsoft.Office.Interop.Excel.Application = New Microsoft.Office.Interop.Excel.ApplicationClass
    Dim Book As Microsoft.Office.Interop.Excel.Workbook = Excel.Workbooks.Open(reportPath)
    Dim Sheet As Microsoft.Office.Interop.Excel.Worksheet = Book.Worksheets(1)
    Excel.Visible = True
    Sheet.PrintPreview()
    ' 关闭Excel
    Excel.Quit()
End Sub
#End Region

#Region "供应商选择_Click"
Public Sub Click_830d00df(ByVal e As  Foxtable.ControlEventArgs)
	 GlobalProperties.Forms("供应商选择").Open()
End Sub
#End Region

#Region "收入统计"
''' <summary>
''' Builds `收入统计` from `销售收款`, grouped by the year and then the month of `收款日期`. It sums `收款金额` and
''' adds share and growth columns, then shows the result through the `返回` form with a hint text.
''' </summary>
Public Sub Click_84105743(ByVal e As  Foxtable.ControlEventArgs)
	 Dim gb As New GroupTableBuilder("收入统计", GlobalProperties.DataTables("销售收款"))

    ' 创建分组字段定义
    gb.Groups.AddDef("收款日期", DateGroupEnum.Year, "年")
    ' 创建分组字段定义
    gb.Groups.AddDef("收款日期", DateGroupEnum.Month, "月")

    ' 创建汇总字段定义
    gb.Totals.AddDef("收款金额", false)

    ' 设置分类汇总表包含汇总项定占总和的比例项
    gb.GrandProportion = True

    ' 设置分类汇总表包含同期增长率项
    gb.SamePeriodGrowth = True

    ' 设置分类汇总表包含环比增长率项
    gb.CircleGrowth = True
    ' 生成Table对象
    gb.Build()

    ' 设置主表,Open后会显示在顶部
    GlobalProperties.MainTable = GlobalProperties.Tables("收入统计")

    ' 打开返回窗体
    GlobalProperties.Forms("返回").OpenTo("收入统计")

    Dim Label As WinForm.Label = GlobalProperties.Forms("返回").Controls("Label1")
    ' 设置Label1的Text属性,用于提示用户返回到哪张数据表
    Label.Text = "销售收款"
    GlobalProperties.Forms("返回").Controls("TextBox1").Value = "提示: 统计各月收入,并计算各月的环比和同比增长率,以及该月收入占全年收入的比例."

    GlobalProperties.MainTable.Focus()
End Sub
#End Region

#Region "盘点管理_新增_Click"
Public Sub Click_84d8c2e6(ByVal e As  Foxtable.ControlEventArgs)
	 ' Creates a new stocktake row dated now. It then points the `盘点明细` filter at whichever `库存盘点`
	 ' row is current, or hides all detail rows when none is. Edit buttons 4 and 5 are enabled and
	 ' buttons 8 and 7 are disabled.
	 Dim r As Row = GlobalProperties.Tables("库存盘点").AddNew()
    r("盘点日期") = Now()
    Dim t2 = GlobalProperties.Tables("盘点明细")
    Dim t1 = GlobalProperties.Tables("库存盘点")
    If t1.Current Is Nothing Then
        t2.Filter = "False"
    Else
        t2.Filter = "盘点单号 = " & t1.Current("盘点单号")
    End If
    e.Form.Controls("Button4").Enabled = True
    e.Form.Controls("Button5").Enabled = True
    e.Form.Controls("Button8").Enabled = False
    e.Form.Controls("Button7").Enabled = False
End Sub
#End Region

#Region "仓库结点定位"
''' <summary>
''' Restores a saved tree layout from `Product.foxtr` in the project folder when that file exists.
''' It then filters `整合商品_Table1` by the warehouse chosen in `ComboBox1` of the `整合管理` form, so that
''' form must be open for the filter to have a value.
''' </summary>
Public Sub AfterLoad_84dbbecf(ByVal e As  Foxtable.FormEventArgs)
	 Dim TV As WinForm.TreeView = ctype(e.Form.Controls("TreeView1"),WinForm.TreeView)
    Dim path As String = GlobalProperties.ProjectPath & "Product.foxtr"
    If GlobalProperties.FileSys.FileExists(path) Then
        Tv.Load(path)
    End If
    Dim Com As String = GlobalProperties.Forms("整合管理").Controls("ComboBox1").value
    GlobalProperties.Tables("整合商品_Table1").Filter = "仓库ID = '" & COM & "'"
End Sub
#End Region

#Region "按入库单类型分类查询"
''' <summary>
''' Uses the subtotal pattern to sum `实付总金额` and `欠款金额` per `入库单类型`, followed by a grand total group
''' over all rows.
''' </summary>
Public Sub Click_8606563a(ByVal e As  Foxtable.ControlEventArgs)
	 Dim t1 As Table = GlobalProperties.Tables("入库单信息")
    ' 清除小计统计组
    t1.SubtotalGroups.Clear()
    '显示分组父行
    t1.GroupAboveData = True
    t1.TreeVisible = True
    ' 分级嵌套显示
    t1.SpillNode = True
    ' 第一个统计组:按入库单类型分组,统计实付总金额和欠款金额
    Dim g As New SubtotalGroup
    g.Aggregate = AggregateEnum.Sum
    g.GroupOn = "入库单类型"
    g.TotalOn = "实付总金额,欠款金额"
    g.Caption = "{0} 小计"

    t1.SubtotalGroups.Add(g)
    ' 第二个统计组:统计总数
    g = New SubtotalGroup
    g.Aggregate = AggregateEnum.Sum
    g.GroupOn = "*"
    g.TotalOn = "实付总金额,欠款金额"
    g.Caption = "总计"
    t1.SubtotalGroups.Add(g)
    t1.Subtotal() ' 执行小计

    t1.ResumeRedraw()
    t1.ShowCell(t1.Rows.count(True) - 1, 0)
End Sub
#End Region

#Region "按操作日期分类查询"
''' <summary>
''' Builds a single group that uses `DateGroup.Day`, so `操作日期` values are bucketed per calendar day
''' and each day's `金额` is summed. No grand total group is added.
''' </summary>
Public Sub Click_862fc62a(ByVal e As  Foxtable.ControlEventArgs)
	 Dim t1 As Table = GlobalProperties.Tables("转账信息")
    ' 清除小计统计组
    t1.SubtotalGroups.Clear()
    '显示分组父行
    t1.GroupAboveData = True
    t1.TreeVisible = True
    ' 分级嵌套显示
    t1.SpillNode = True
    ' 统计组:按操作日期逐日分组,统计金额
    Dim g As New SubtotalGroup
    g.Aggregate = AggregateEnum.Sum
    g.GroupOn = "操作日期"
    g.TotalOn = "金额"
    g.Caption = "{0}日 小计"
    g.DateGroup = DateGroupEnum.Day
    t1.SubtotalGroups.Add(g)
    t1.Subtotal() ' 执行小计

    t1.ResumeRedraw()
    t1.ShowCell(t1.Rows.count(True) - 1, 0)
End Sub
#End Region

#Region "日志记录_Click"
Public Sub Click_86495841(ByVal e As  Foxtable.ControlEventArgs)
	 Dim p = New Process()
    ' Starting a process on a text file hands it to the program that the system associates with
    ' that file type.
    p.File = "C:\log.txt"
    p.Start()
End Sub
#End Region

#Region "销售收款"
''' <summary>
''' Uses the subtotal pattern to sum `收款金额` per `收款人`, then adds a grand total over all rows.
''' </summary>
Public Sub Click_8657b03b(ByVal e As  Foxtable.ControlEventArgs)
	 Dim t1 As Table = GlobalProperties.Tables("销售收款")
    ' 清除小计统计组
    t1.SubtotalGroups.Clear()
    '显示分组父行
    t1.GroupAboveData = True
    t1.TreeVisible = True
    ' 分级嵌套显示
    t1.SpillNode = True
    ' 第一个统计组:按收款人分组,统计收款金额
    Dim g As New SubtotalGroup
    g.Aggregate = AggregateEnum.Sum
    g.GroupOn = "收款人"
    g.TotalOn = "收款金额"
    g.Caption = "{0} 小计"
    t1.SubtotalGroups.Add(g)
    ' 第二个统计组:统计总数
    g = New SubtotalGroup
    g.Aggregate = AggregateEnum.Sum
    g.GroupOn = "*"
    g.TotalOn = "收款金额"
    g.Caption = "总计"
    t1.SubtotalGroups.Add(g)
    t1.Subtotal() ' 执行小计

    t1.ResumeRedraw()
    t1.ShowCell(t1.Rows.count(True) - 1, 0)
End Sub
#End Region

#Region "客户类型_Enter"
''' <summary>
''' The list is rebuilt each time the box gains focus, so customer types added since the last visit
''' appear in the choices.
''' </summary>
Public Sub Enter_86f8149f(ByVal e As  Foxtable.ControlEventArgs)
	 Dim ComB As WinForm.ComboBox = ctype(e.Form.Controls("ComboBox1"),WinForm.ComboBox)
    ComB.ComboList = GlobalProperties.DataTables("客户基本资料").GetComboListString("客户类型", "", "")
End Sub
#End Region

#Region "其他支出_Click"
''' <summary>
''' Cancels the `其他支出` form by rejecting the pending edits on the current `采购付款` row.
''' </summary>
Public Sub Click_86fd0854(ByVal e As  Foxtable.ControlEventArgs)
	 GlobalProperties.Tables("采购付款").Current.Reject()
    GlobalProperties.Forms("其他支出").Close()
End Sub
#End Region

#Region "Button7_Click"
Public Sub Click_884ee0c1(ByVal e As  Foxtable.ControlEventArgs)
	 Syscmd.Project.Users()
End Sub
#End Region

#Region "删除PictureBox9_Click"
''' <summary>
''' The detail row is unlocked first so that the lock does not stop `Delete`. Nothing happens when
''' `出库单明细` is empty.
''' </summary>
Public Sub Click_8954adac(ByVal e As  Foxtable.ControlEventArgs)
	 If GlobalProperties.Tables("出库单明细").Rows.Count > 0 Then
        GlobalProperties.Tables("出库单明细").Current.Locked = False
        GlobalProperties.Tables("出库单明细").Current.Delete()
    End If
End Sub
#End Region

#Region "按商品编号分类查询"
''' <summary>
''' Uses the subtotal pattern to sum stock quantity and value per `商品编号`, then adds a grand total
''' group.
''' </summary>
Public Sub Click_8a4144c9(ByVal e As  Foxtable.ControlEventArgs)
	 Dim t1 As Table = GlobalProperties.Tables("商品资料")
    ' 清除小计统计组
    t1.SubtotalGroups.Clear()
    '显示分组父行
    t1.GroupAboveData = True
    t1.TreeVisible = True
    ' 分级嵌套显示
    t1.SpillNode = True
    ' 第一个统计组:按商品编号分组,统计库存数量和库存总价
    Dim g As New SubtotalGroup
    g.Aggregate = AggregateEnum.Sum
    g.GroupOn = "商品编号"
    g.TotalOn = "库存数量,库存总价"
    g.Caption = "{0} 小计"
    t1.SubtotalGroups.Add(g)
    ' 第二个统计组:统计总数
    g = New SubtotalGroup
    g.Aggregate = AggregateEnum.Sum
    g.GroupOn = "*"
    g.TotalOn = "库存数量,库存总价"
    g.Caption = "总计"
    t1.SubtotalGroups.Add(g)
    t1.Subtotal() ' 执行小计

    t1.ResumeRedraw()
    t1.ShowCell(t1.Rows.count(True) - 1, 0)
End Sub
#End Region

#Region "页面加载后，其他同名窗体全部关闭。"
''' <summary>
''' Closes every other open form bound to the same table, except `导航` and the form that just loaded.
''' Because of `Option Compare Text`, these name checks ignore case.
''' </summary>
Public Sub AfterLoad_8bc02643(ByVal e As  Foxtable.FormEventArgs)
	 Dim f As Foxtable.WinForm.Form
    For Each f In GlobalProperties.Forms
        If f.TableName = e.Form.TableName AndAlso f.Opened AndAlso f.Name <> "导航" AndAlso f.Name <> e.form.Name Then
            f.Close()
        End If
    Next
End Sub
#End Region

#Region "页面加载后，仓库结点定位"
''' <summary>
''' Loads the saved tree from `Product.foxtr` only when the file is present. Otherwise the tree
''' keeps the nodes it was designed with.
''' </summary>
Public Sub AfterLoad_8be25a86(ByVal e As  Foxtable.FormEventArgs)
		Dim TV1 As WinForm.TreeView = ctype(e.Form.Controls("TreeView1"),WinForm.TreeView)
    Dim Path1 As String = GlobalProperties.ProjectPath & "Product.foxtr"
    If GlobalProperties.FileSys.FileExists(path1) Then
        Tv1.Load(path1)
    End If
End Sub
#End Region

#Region "销售收款_取消_Click"
''' <summary>
''' `Reject` undoes the unsaved changes to the current receipt row, and then the form closes.
''' </summary>
Public Sub Click_8bec87fd(ByVal e As  Foxtable.ControlEventArgs)
	 GlobalProperties.Tables("销售收款").Current.Reject()
    GlobalProperties.Forms("销售收款").Close()
End Sub
#End Region

#Region "库存盘点查询"
''' <summary>
''' Builds a filter from the field chosen in `ComboBox1`. `盘点单号` is compared unquoted, while `仓库ID`
''' and `经手人` are quoted with doubled apostrophes, so `Li` gives `经手人 = 'Li'`. An empty `TextBox1`
''' turns `ApplyFilter` off, which shows all rows.
''' </summary>
Public Sub Click_8bfa1829(ByVal e As  Foxtable.ControlEventArgs)
	 Dim str As String
    Dim Com As String = e.Form.Controls("ComboBox1").value
    Select Case COM
        Case "盘点单号"
            If e.Form.Controls("TextBox1").Value IsNot Nothing Then
                str = "盘点单号 = " & e.Form.Controls("TextBox1").Value
            Else
                GlobalProperties.Tables("库存盘点").ApplyFilter = False
            End If
        Case "盘点仓库"
            If e.Form.Controls("TextBox1").Value IsNot Nothing Then
                str = "仓库ID = '" & CStr(e.Form.Controls("TextBox1").Value).Replace("'", "''") & "'"
            Else
                GlobalProperties.Tables("库存盘点").ApplyFilter = False
            End If
        Case "经手人"
            If e.Form.Controls("TextBox1").Value IsNot Nothing Then
                str = "经手人 = '" & CStr(e.Form.Controls("TextBox1").Value).Replace("'", "''") & "'"
            Else
                GlobalProperties.Tables("库存盘点").ApplyFilter = False
            End If
    End Select
    ' `str` stays `Nothing` when the text box is empty or the choice matches no case. `Nothing >
    ' ""` is False, so in that case the existing filter is left unchanged.
    If str > "" Then
        GlobalProperties.Tables("库存盘点").Filter = str
    End If
End Sub
#End Region

End Module
