' Handles Foxtable form and control events: form loads, button clicks, tree double-clicks, a combo
' box gaining focus and a check box change. Most handlers either narrow a detail table to the rows
' of the current header row through its Filter, add a row and then open the form that edits it, or
' build a grouped summary table and show it in the "返回" form. Handlers share state only through
' table Current rows, Filters and GlobalProperties.MainTable. Option Compare Text makes the
' module's string comparisons, such as temp > "", case-insensitive.
Option Compare Text
Imports Foxtable
Imports System
Imports System.IO
Imports System.Drawing.Color
Imports System.Math
Imports System.Windows.Forms
Imports System.Data
Imports Microsoft.Win32
Imports Microsoft.VisualBasic

Partial Public Module UserCode

    ''' <summary>
    ''' Stamps the current 商品调拨 row with the load time, then shows only the 调拨明细 rows of that
    ''' transfer, and starts with Button8 and Button7 disabled.
    ''' </summary>
    Public Sub AfterLoad_61def5b2(ByVal e As Foxtable.FormEventArgs)
        '请在此处输入事件代码
        Dim zd As Row
        zd = Tables("商品调拨").Current
        ' Now() stores the time of day as well as the date.
        If zd IsNot Nothing Then zd("调拨日期") = Now()

        Dim dt As Table
        dt = Tables("调拨明细")
        Dim ht As Table
        ht = Tables("商品调拨")
        If ht. Current Is Nothing Then
            ' The filter "False" matches no row, so the grid is empty rather than showing all
            ' rows.
            dt.Filter = "False"
            Else
                ' The number is joined without quotes, so the comparison is numeric; for example,
                ' 调拨单号 1005 gives "调拨单号 = 1005".
                dt.Filter = "调拨单号 = " & ht.Current("调拨单号")
        End If


        e.Form.Controls("Button8").Enabled = false
        e.Form.Controls("Button7").Enabled = false


    End Sub

    Public Sub Click_6294a01f(ByVal e As Foxtable.ControlEventArgs)
        '请在此处输入事件代码
        Forms("员工管理").Open
      GlobalProperties.MainTable = Tables("员工信息")
    End Sub

    Public Sub Click_62ae96d7(ByVal e As Foxtable.ControlEventArgs)
        '请在此处输入事件代码
        Forms("付款明细").Open

    End Sub

    ''' <summary>
    ''' AddNew runs before the form opens, so the form starts with the new row already in the table.
    ''' </summary>
    Public Sub Click_62e48cfb(ByVal e As Foxtable.ControlEventArgs)
        '请在此处输入事件代码
          Tables("商品资料").AddNew
          Forms("添加商品").Open
    End Sub

    Public Sub Click_635a3cb0(ByVal e As Foxtable.ControlEventArgs)
        '请在此处输入事件代码
         Dim bj As New GroupTableBuilder("调拨统计", [DataTables]("调拨明细"))
        bj.Groups.AddDef("货品名称")
        bj.Totals.AddDef("数量", False)
        bj.Totals.AddDef("总金额", False)
        bj.GrandProportion = True
        bj.Build

        ' The built table becomes the main table; then the "返回" form opens on it, with Label1
        ' naming the source table and TextBox1 holding a hint.
        GlobalProperties.MainTable = Tables("调拨统计")

        Forms("返回").OpenTo("调拨统计")
        Dim lab As WinForm.Label = Forms("返回").Controls("Label1")
        lab.Text = "调拨明细"
        Forms("返回").Controls("TextBox1").Value = "提示： 统计调拨商品的数量和金额，计算其咱总数量和金额的比例。"
        GlobalProperties.MainTable.Focus
    End Sub

    Public Sub Click_63da68b9(ByVal e As Foxtable.ControlEventArgs)
        '请在此处输入事件代码
        Tables("银行账户信息").AddNew
          Forms("银行现金管理").Open
    End Sub

    Public Sub Click_642303a3(ByVal e As Foxtable.ControlEventArgs)
        '请在此处输入事件代码
        Dim tview As WinForm.TreeView
    tview = e.Form.Controls("TreeView1")

    Dim nd As WinForm.TreeNode
    nd = tview.SelectedNode

    ' MoveRight runs only when a node is selected. Select then gives focus back to the tree.
    If Not nd Is Nothing Then
        nd.MoveRight
    End If
    tview.Select
    End Sub

    ''' <summary>
    ''' Builds an equality filter on the column named in ComboBox1, using the text in TextBox1.
    ''' </summary>
    Public Sub Click_64289d06(ByVal e As Foxtable.ControlEventArgs)
        '请在此处输入事件代码
        Dim temp As String
        Dim field As String
        Dim valu


        field = e.Form.Controls("ComboBox1").value
        
        ' valu holds the control itself, not its value, so the branches read valu.Value
        ' late-bound.
        valu = e.Form.Controls("TextBox1")

         Select Case field
                    Case "客户名称"
                        If valu.Value IsNot Nothing Then
                            ' Doubling single quotes keeps a value such as O'Brien as one literal,
                            ' 'O''Brien'.
                            temp = "客户名称 = '" & Replace(valu.Value, "'", "''") & "'"
                        Else
                            ' With an empty box the filter is switched off instead of set. temp
                            ' stays Nothing, which compares equal to "", so the test below skips
                            ' setting it.
                            Tables("客户选择_Table1").ApplyFilter = False
                        End If
                    Case "联系电话"
                        If valu.Value IsNot Nothing Then
                            temp = "联系电话 = '" & Replace(valu.Value, "'", "''") & "'"
                        Else
                            Tables("客户选择_Table1").ApplyFilter = False
                        End If
                    Case "所属区域"
                        If valu.Value IsNot Nothing Then
                            temp = "所属区域 = '" & Replace(valu.Value, "'", "''") & "'"
                        Else
                            Tables("客户选择_Table1").ApplyFilter = False
                        End If
                    Case "客户类型"
                        If valu.Value IsNot Nothing Then
                            temp = "客户类型 = '" & Replace(valu.Value, "'", "''") & "'"
                        Else
                            Tables("客户选择_Table1").ApplyFilter = False
                        End If
                    Case "客户阶段"
                        If valu.Value IsNot Nothing Then
                            temp = "客户阶段 = '" & Replace(valu.Value, "'", "''") & "'"
                        Else
                            Tables("客户选择_Table1").ApplyFilter = False
                        End If
                    Case "客户来源"
                         If valu.Value IsNot Nothing Then
                            temp = "客户来源 = '" & Replace(valu.Value, "'", "''") & "'"
                        Else
                            Tables("客户选择_Table1").ApplyFilter = False
                        End If
                    Case "折扣等级"
                         If valu.Value IsNot Nothing Then
                            temp = "折扣等级 = '" & Replace(valu.Value, "'", "''") & "'"
                        Else
                            Tables("客户选择_Table1").ApplyFilter = False
                        End If
            End Select

        valu = Nothing

        ' temp is also unset when ComboBox1 holds a name not listed above, so the existing filter
        ' is left alone.
        If temp > "" Then
             Tables("客户选择_Table1").Filter = temp
        End If


    End Sub

    Public Sub Click_6464697c(ByVal e As Foxtable.ControlEventArgs)
        '请在此处输入事件代码
        Dim zd As Row
        zd = Tables("库存盘点").Current
        ' AndAlso stops before reading zd("是否调库") when the table has no rows. The row is unlocked
        ' only when it has not yet been adjusted (是否调库 False).
        If (Tables("库存盘点").Rows.Count > 0) AndAlso (zd("是否调库") = False) Then
            Tables("库存盘点").Current.Locked = False
               
            Forms("盘点管理").Open

        End If
    End Sub

    Public Sub Click_657fff2d(ByVal e As Foxtable.ControlEventArgs)
        '请在此处输入事件代码
        If GlobalProperties.User.IsRole("付款") = True Then
              Forms("采购付款").Open
          Else
          System.Windows.Forms.MessageBox.Show("你无付款权限!")

         End if

    End Sub

    ''' <summary>
    ''' Same header-to-detail filtering as the 调拨明细 load, applied to 调拨信息_Table2. The table is then
    ''' made read-only.
    ''' </summary>
    Public Sub AfterLoad_65e1f6b1(ByVal e As Foxtable.FormEventArgs)
        '请在此处输入事件代码
        Dim dt As Table
        dt = Tables("调拨信息_Table2")
        Dim ht As Table
        ht = Tables("商品调拨")
        If ht. Current Is Nothing Then
            dt.Filter = "False"
            Else
                dt.Filter = "调拨单号 = " & ht.Current("调拨单号")
        End If

        Tables("调拨信息_Table2").AllowEdit = False
    End Sub

    Public Sub NodeMouseDoubleClick_65fbde8d(ByVal e As Foxtable.TreeViewEventArgs)
        '请在此处输入事件代码

        Dim warehouse As String
        Dim text As String
        ' The warehouse comes from the 报损管理 form's combo box, not from the tree.
        warehouse = Forms("报损管理").Controls("ComboBox1").value
        text = e.Node.Text

        ' The root node (level 0) shows every type in the warehouse. A child node adds its text as
        ' 商品类型; for example, node 饮料 with warehouse W1 gives "[商品类型] = '饮料' And [仓库ID] = 'W1'".
        If e.Node.Level = 0 Then
            Tables("报损商品_Table1").Filter = "[仓库ID] = '" & warehouse & "'"
        Else ' 双击子节点
            Tables("报损商品_Table1").Filter = "[商品类型] = '" & text & "' And [仓库ID] = '" & warehouse & "'"
        End If
    End Sub

    Public Sub Click_66288b2f(ByVal e As Foxtable.ControlEventArgs)
        '请在此处输入事件代码
         Dim bj As New GroupTableBuilder("收入统计", [DataTables]("销售收款"))
        ' Groups by year and then by quarter of 收款日期. SamePeriodGrowth compares each quarter with
        ' the same quarter of the year before, and CircleGrowth compares it with the quarter just
        ' before.
        bj.Groups.AddDef("收款日期", Foxtable.DateGroupEnum.Year, "年")
        bj.Groups.AddDef("收款日期", Foxtable.DateGroupEnum.Quarter, "季")
        bj.Totals.AddDef("收款金额", False)
        bj.GrandProportion = True
        bj.SamePeriodGrowth = True
        bj.CircleGrowth = True
        bj.Build

        GlobalProperties.MainTable = Tables("收入统计")

        Forms("返回").OpenTo("收入统计")
        Dim lab As WinForm.Label = Forms("返回").Controls("Label1")
        lab.Text = "销售收款"
        Forms("返回").Controls("TextBox1").Value = "提示: 统计各季度收入,并计算各季度的环比和同比增长率,以及该季度收入占全年收入的比例."
        GlobalProperties.MainTable.Focus
    End Sub

 Public Sub Click_666b5af4(ByVal e As Foxtable.ControlEventArgs)
    '请在此处输入事件代码
     ' 按另名获得表格
    Dim t As Table = Tables("入库单信息")

    ' 先清空原有的分组信息
    t.SubtotalGroups.Clear()

    ' 设置小计在分组节点的上方
    t.GroupAboveData = True

    ' 显示树状分组相对位置
    t.TreeVisible = True

    ' 树状分组节点内容溢出
    t.SpillNode = True

    ' 增加小计分组
    Dim sg As New SubtotalGroup
    ' The first group sums both columns per 供应商ID; its caption's {0} is replaced by the group
    ' value.
    sg.Aggregate = AggregateEnum.Sum
    sg.GroupOn = "供应商ID"
    sg.TotalOn = "实付总金额,欠款金额"
    sg.Caption = "{0} 小计"
    t.SubtotalGroups.Add(sg)

    ' 增加整体汇总
    sg = New SubtotalGroup
    sg.Aggregate = AggregateEnum.Sum
    ' GroupOn "*" makes one group over all rows, which gives the 总计 line.
    sg.GroupOn = "*"
    sg.TotalOn = "实付总金额,欠款金额"
    sg.Caption = "总计"
    t.SubtotalGroups.Add(sg)

    Dim r As Integer
    ' 分组并计算汇总行(这个过程会自动展开所有子节点)
    t.Subtotal()
    t.ResumeRedraw()
    ' The index is the row count less one; for example, 10 rows give 9.
    r = t.Rows.Count(True) - 1
    ' 定位到最后一个单元格
    t.ShowCell(r, 0)
    End Sub

    Public Sub Click_66c8f334(ByVal e As Foxtable.ControlEventArgs)
  
        '请在此处输入事件代码
       Tables("库存盘点").AddNew
          Forms("盘点管理").Open
    End Sub

    Public Sub Click_66ed2666(ByVal e As Foxtable.ControlEventArgs)
  
        '请在此处输入事件代码
        Tables("采购付款").AddNew
         Forms("其他支出").Open
    End Sub

    Public Sub Click_66f05dfe(ByVal e As Foxtable.ControlEventArgs)
        '请在此处输入事件代码
          if Tables("报损明细").Rows.Count > 0 Then
        Tables("报损明细").Current.Locked = false
            Tables("报损明细").Current.Delete()
        End If
    End Sub

    Public Sub NodeMouseDoubleClick_670538a3(ByVal e As Foxtable.TreeViewEventArgs)
        '请在此处输入事件代码
        Dim text As String
        text = e.Node.Text

            ' The root node clears the filter so every customer shows. Other nodes match 客户分类 to
            ' the node text.
            If e.Node.Level = 0 Then
                Tables("客户选择_Table1").Filter = ""
                Else
                    Tables("客户选择_Table1").Filter = "[客户分类] = '" & text & "'"
             End If

    End Sub

    Public Sub Click_67334f3c(ByVal e As Foxtable.ControlEventArgs)
        '请在此处输入事件代码
         Forms("报溢统计").Open
        GlobalProperties.MainTable = Tables("报溢明细")
    End Sub

    Public Sub AfterLoad_67aaa60c(ByVal e As Foxtable.FormEventArgs)
        '请在此处输入事件代码
        Dim zd As Row
        zd = Tables("存取款信息").Current
        zd("日期") = Now()
    End Sub

    Public Sub Click_68b23cf4(ByVal e As Foxtable.ControlEventArgs)
        '请在此处输入事件代码
         Dim bj As New GroupTableBuilder("报损统计", [DataTables]("报损明细"))
        bj.Groups.AddDef("货品名称")
        bj.Totals.AddDef("数量", False)
        bj.Totals.AddDef("总金额", False)
        bj.GrandProportion = True
        bj.Build

        GlobalProperties.MainTable = Tables("报损统计")

        Forms("返回").OpenTo("报损统计")
        Dim lab As WinForm.Label = Forms("返回").Controls("Label1")
        lab.Text = "报损明细"
        Forms("返回").Controls("TextBox1").Value = "提示： 统计报损商品的数量和金额，计算其占总数量和金额的比例。"
        GlobalProperties.MainTable.Focus
    End Sub

    Public Sub Click_68b26218(ByVal e As Foxtable.ControlEventArgs)
        '请在此处输入事件代码
         Dim bj As New GroupTableBuilder("出库单统计", [DataTables]("出库单信息"))
        ' Groups by quarter of 日期 and then by 仓库ID. GroupProportion gives each warehouse's share
        ' within its quarter, and GrandProportion its share of the whole total.
        bj.Groups.AddDef("日期", Foxtable.DateGroupEnum.Quarter, "季")
        bj.Groups.AddDef("仓库ID")
        bj.Totals.AddDef("实收总金额",true)
        bj.Subtotal = True
        bj.GroupProportion = True
        bj.GrandProportion = True
        bj.SamePeriodGrowth = True
        bj.CircleGrowth = True
        bj.Build

        GlobalProperties.MainTable = Tables("出库单统计")

        Forms("返回").OpenTo("出库单统计")
        Dim lab As WinForm.Label = Forms("返回").Controls("Label1")
        lab.Text = "出库单信息"
        Forms("返回").Controls("TextBox1").Value = "提示: 统计各季度各仓库的销售总金额,并计算各季度的环比和同比增长率,以及该季度占全年销售额的比例."
        GlobalProperties.MainTable.Focus
    End Sub

    Public Sub Click_69d3c1fd(ByVal e As Foxtable.ControlEventArgs)
        '请在此处输入事件代码
        Forms("入库单统计").Open
        GlobalProperties.MainTable = Tables("入库单信息")
    End Sub

    Public Sub AfterLoad_6a3098d2(ByVal e As Foxtable.FormEventArgs)
        '请在此处输入事件代码
        Dim zd As Row
        zd = Tables("转账信息").Current
        zd("操作日期") = Now()
    End Sub

    Public Sub Click_6ae6f561(ByVal e As Foxtable.ControlEventArgs)
        '请在此处输入事件代码
         Forms("调拨信息").Open
        GlobalProperties.MainTable = Tables("商品调拨")

        ' Only rows not yet audited (是否审核 False) are shown.
        Tables("商品调拨").Filter = "是否审核 = False"
    End Sub

    Public Sub AfterLoad_6b53b3d8(ByVal e As Foxtable.FormEventArgs)
        '请在此处输入事件代码
    Dim tview As WinForm.TreeView
    tview = e.Form.Controls("TreeView1")

    Dim path As String
    path = GlobalProperties.ProjectPath & "Product.foxtr"
    ' The tree is loaded from Product.foxtr in the project folder only if that file exists;
    ' otherwise it keeps its designed nodes.
    If GlobalProperties.FileSys.FileExists(path) Then
        tview.Load(path)
    End If
    End Sub

    Public Sub Enter_6b634598(ByVal e As Foxtable.ControlEventArgs)
        '请在此处输入事件代码
         Dim cbo As WinForm.ComboBox
    cbo = e.Form.Controls("ComboBox3")
    ' The list is rebuilt from the 规格 values of 商品资料 each time focus enters, so newly added
    ' specifications appear.
    cbo.ComboList = [DataTables]("商品资料").GetComboListString("规格")
    End Sub

    Public Sub Click_6b904605(ByVal e As Foxtable.ControlEventArgs)
        '请在此处输入事件代码
             Forms("被拆分商品").Open

    End Sub

    Public Sub AfterLoad_6ba6e05c(ByVal e As Foxtable.FormEventArgs)
        '请在此处输入事件代码
        Dim dt As Table
        dt = Tables("付款明细_Table1")
        Dim ht As Table
        ht = Tables("入库单信息")
        If ht. Current Is Nothing Then
            dt.Filter = "False"
            Else
                ' Payment rows are linked by matching 采购单ID to the current receipt's 入库单号, joined
                ' without quotes.
                dt.Filter = "采购单ID = " & ht.Current("入库单号")
        End If

    End Sub

    Public Sub Click_6bf4d85b(ByVal e As Foxtable.ControlEventArgs)
        '请在此处输入事件代码
    if Tables("存取款信息").Rows.Count > 0 Then
        Tables("存取款信息").Current.Locked = false
            Tables("存取款信息").Current.Delete()
         End If
    End Sub

    Public Sub Click_6c0d396b(ByVal e As Foxtable.ControlEventArgs)
        '请在此处输入事件代码
          Tables("客户基本资料").AddNew
          Forms("添加客户").Open
    End Sub

    Public Sub Click_6c39c203(ByVal e As Foxtable.ControlEventArgs)
        '请在此处输入事件代码
         Tables("商品调拨").Current.Reject()
          Forms("调拨明细").Close
    End Sub

    Public Sub CheckedChanged_6da8a29d(ByVal e As Foxtable.ControlEventArgs)
        '请在此处输入事件代码
        Dim bool As Boolean = e.Form.Controls("CheckBox1").Checked
         ' CStr turns the check state into "True" or "False", giving for example "是否审核 = True".
         Dim temp As String = "是否审核 = " & CStr(bool)

        If temp > "" Then
            Tables("商品调拨").Filter = temp
        End If
    End Sub

    Public Sub Click_6daff7e3(ByVal e As Foxtable.ControlEventArgs)
        '请在此处输入事件代码
         Dim bj As New GroupTableBuilder("出库单统计", [DataTables]("出库单明细"))
        bj.Groups.AddDef("货品名称")
        bj.Totals.AddDef("数量", False)
        bj.Totals.AddDef("总金额", False)
        bj.Subtotal = True
        bj.GrandProportion = True
        bj.Build

        GlobalProperties.MainTable = Tables("出库单统计")

        Forms("返回").OpenTo("出库单统计")
        Dim lab As WinForm.Label = Forms("返回").Controls("Label1")
        lab.Text = "出库单明细"
        Forms("返回").Controls("TextBox1").Value = "提示: 统计出库商品数量和金额,并计算出库商品数量和金额的比例."
        GlobalProperties.MainTable.Focus
    End Sub

    Public Sub Click_6df27c0d(ByVal e As Foxtable.ControlEventArgs)
        '请在此处输入事件代码
         
    ' 按另名获得表格
    Dim t As Table = Tables("采购付款")

    ' 先清空原有的分组信息
    t.SubtotalGroups.Clear()

    ' 设置小计在分组节点的上方
    t.GroupAboveData = True

    ' 显示树状分组相对位置
    t.TreeVisible = True

    ' 树状分组节点内容溢出
    t.SpillNode = True

    ' 增加小计分组
    Dim sg As New SubtotalGroup
    sg.Aggregate = AggregateEnum.Sum
    sg.GroupOn = "支付方式"
    sg.TotalOn = "付款金额"
    sg.Caption = "{0} 小计"
    t.SubtotalGroups.Add(sg)

    ' 增加整体汇总
    sg = New SubtotalGroup
    sg.Aggregate = AggregateEnum.Sum
    sg.GroupOn = "*"
    sg.TotalOn = "付款金额"
    sg.Caption = "总计"
    t.SubtotalGroups.Add(sg)

    Dim r As Integer
    ' 分组并计算汇总行(这个过程会自动展开所有子节点)
    t.Subtotal()
    t.ResumeRedraw()
    r = t.Rows.Count(True) - 1
    ' 定位到最后一个单元格
    t.ShowCell(r, 0)
    End Sub

    Public Sub Click_6e6165ff(ByVal e As Foxtable.ControlEventArgs)
        '请在此处输入事件代码
         if Tables("出库单信息").Rows.Count > 0 AndAlso Tables("出库单信息").Current("是否审核") = False Then
        Tables("出库单信息").Current.Locked = false
            Tables("出库单信息").Current.Delete()
            e.Form.Controls("Button5").Enabled = FALSE
            e.Form.Controls("Button8").Enabled = true
        End If
    End Sub

    Public Sub AfterLoad_6e962eb1(ByVal e As Foxtable.FormEventArgs)
        '请在此处输入事件代码
    Dim tview As WinForm.TreeView
    tview = e.Form.Controls("TreeView1")

    Dim path As String
    path = GlobalProperties.ProjectPath & "Product.foxtr"
    If GlobalProperties.FileSys.FileExists(path) Then
        tview.Load(path)
    End If

    Dim warehouse As String
    
    ' After the tree loads, 被拆分商品_Table1 is limited to the warehouse chosen in the 拆分管理 combo box.
    warehouse = Forms("拆分管理").Controls("ComboBox1").value
    Tables("被拆分商品_Table1").Filter = "仓库ID = '" & warehouse & "'"
    End Sub

End Module
