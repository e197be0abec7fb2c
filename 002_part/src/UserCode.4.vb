' Event handlers for a Foxtable inventory project that work on shared tables and forms through
' GlobalProperties. Search buttons read a field name from ComboBox1 and a value from TextBox1,
' then build a filter expression and assign it to a table's Filter. Checkbox and tree-node
' handlers build filters in the same way. Navigation handlers open a form and then make its table
' the MainTable, while save, cancel and delete handlers unlock, save, reject or delete the current
' row. Option Compare Text makes the string comparisons and the Select Case matching below
' case-insensitive.
Option Compare Text
Imports System
Imports System.Data
Imports System.Math
Imports System.Windows.Forms
Imports Foxtable

Partial Public Module UserCode

    ''' <summary>
    ''' Searches the overflow table. 报溢单号 is joined without quotes, so it is compared as a number.
    ''' Text values are wrapped in single quotes with embedded quotes doubled, so A'B becomes
    ''' 'A''B'. An empty text box switches filtering off and leaves StrTemp unset.
    ''' </summary>
    Public Sub Click_2c118dd7(ByVal e As Foxtable.ControlEventArgs) '每一窗体的每一控件的特定事件发生时运行,e.Form表示事件源窗体
        Dim StrTemp As String
        Dim field As String = e.Form.Controls("ComboBox1").value
        Dim K As Object = e.Form.Controls("TextBox1")
        ' A field name that matches no case leaves StrTemp unset, so the table's filter is left
        ' unchanged.
        Select Case field

            Case "报溢单号"
                If K.Value IsNot Nothing Then '第二个查询条件
                    StrTemp = "报溢单号 = " & K.Value
                Else '当两个插入框都为空时,显示所有资料
                    GlobalProperties.Tables("商品报溢").ApplyFilter = False
                End If
            Case "报溢仓库"
                If K.Value IsNot Nothing Then '第二个查询条件
                    StrTemp = "仓库ID = '" & CStr(K.Value).Replace("'", "''") & "'"
                Else '当两个插入框都为空时,显示所有资料
                    GlobalProperties.Tables("商品报溢").ApplyFilter = False
                End If
            Case "经手人"
                If K.Value IsNot Nothing Then '第二个查询条件
                    StrTemp = "经手人 = '" & CStr(K.Value).Replace("'", "''") & "'"
                Else '当两个插入框都为空时,显示所有资料
                    GlobalProperties.Tables("商品报溢").ApplyFilter = False
                End If
        End Select
        K = Nothing
        ' An unset string compares equal to "", so the Filter is only assigned when a case built
        ' an expression.
        If StrTemp > "" Then
            GlobalProperties.Tables("商品报溢").Filter = StrTemp
        End If
    End Sub

    ''' <summary>
    ''' Combines all three status checkboxes into one conjunction, and an unchecked box filters for
    ''' False rather than ignoring that column. For example, with only CheckBox1 checked the filter
    ''' becomes "是否审核 = True And 是否结账 = False And 是否出库 = False".
    ''' </summary>
    Public Sub CheckedChanged_2c7ad3d6(ByVal e As Foxtable.ControlEventArgs) '每一窗体的每一控件的特定事件发生时运行,e.Form表示事件源窗体
        Dim Stemp As String
        Dim AuditState As Boolean = e.Form.Controls("CheckBox1").Checked '是否审核
        Dim checkout As Boolean = e.Form.Controls("CheckBox2").Checked '是否收款
        Dim shipped As Boolean = e.Form.Controls("CheckBox3").Checked '是否出库
        Stemp = "是否审核 = " & AuditState
        If Stemp > "" Then Stemp = Stemp & " And "
        Stemp = Stemp & "是否结账 = " & checkout
        If Stemp > "" Then Stemp = Stemp & " And "
        Stemp = Stemp & "是否出库 = " & shipped
        If Stemp > "" Then GlobalProperties.Tables("出库单信息").Filter = Stemp
    End Sub

    ''' <summary>
    ''' Double-clicking the level-0 root clears the filter and shows every customer. A node at any
    ''' deeper level filters on its own text alone, without its parent's text.
    ''' </summary>
    Public Sub NodeMouseDoubleClick_2c880dbc(ByVal e As Foxtable.TreeViewEventArgs) '双击树形节点触发的事件。
        Dim Str As String = e.Node.Text '变量Str就用来表示我们在树形控件单击的节点的包含的值
        If e.Node.Level = 0 Then '当双击根目录 "全部",查寻所有单号
            GlobalProperties.Tables("客户基本资料").Filter = ""
        Else '否则当双击选中某个节点,会查询当前的单号
            GlobalProperties.Tables("客户基本资料").Filter = "[客户分类] = '" & Str & "'"
        End If
    End Sub

    ''' <summary>
    ''' Closes every other open form bound to the same table, except 导航 and this form itself. This
    ''' leaves one working form per table alongside navigation.
    ''' </summary>
    Public Sub AfterLoad_2cc3e225(ByVal e As Foxtable.FormEventArgs) '窗体载入完成后，初始化对象之后，首次显示之前发生。UI已可用
        For Each item As WinForm.Form In GlobalProperties.Forms
            If item.TableName = e.Form.TableName AndAlso item.Opened AndAlso item.Name <> "导航" AndAlso item.Name <> e.Form.Name Then
                item.Close()
            End If
        Next

        ' Redraw is suspended while Button6's click handler runs, so 商品资料 repaints once
        ' afterwards; keep StopRedraw and ResumeRedraw paired around the click.
        GlobalProperties.Tables("商品资料").StopRedraw()
        e.Form.Controls("Button6").PerformClick()
        GlobalProperties.Tables("商品资料").ResumeRedraw()
    End Sub
    Public Sub Click_2cc3e225(ByVal e As Foxtable.ControlEventArgs) '鼠标单击时发生
        ' Other controls that share this handler do nothing; only a button returns focus to the
        ' main table.
        If TypeOf e.Sender Is WinForm.Button Then
            GlobalProperties.MainTable.Focus()
        End If
    End Sub

    Public Sub Click_2ce4640a(ByVal e As Foxtable.ControlEventArgs) '每一窗体的每一控件的特定事件发生时运行,e.Form表示事件源窗体
        ' The warehouse must be set on the current loss record before the goods form is opened.
        If GlobalProperties.Tables("商品报损").Current.IsNull("仓库ID") Then
            MessageBox.Show("报损仓库不能为空!")
        Else

            GlobalProperties.Forms("报损商品").Open()
        End If
    End Sub

    Public Sub Click_2d3b72fb(ByVal e As Foxtable.ControlEventArgs) '每一窗体的每一控件的特定事件发生时运行,e.Form表示事件源窗体
        ' The row count is checked first so that Current is never read on an empty table. Audited
        ' rows are not deleted.
        If GlobalProperties.Tables("商品整合").Rows.Count > 0 AndAlso GlobalProperties.Tables("商品整合").Current("是否审核") = False Then
            ' The row is unlocked first so that its lock does not stop the delete.
            GlobalProperties.Tables("商品整合").Current.Locked = False
            GlobalProperties.Tables("商品整合").Current.Delete()
            ' After a delete, Button5 is disabled and Button8 is enabled.
            e.Form.Controls("Button5").Enabled = False
            e.Form.Controls("Button8").Enabled = True
        End If
    End Sub

    Public Sub Enter_2de047ef(ByVal e As Foxtable.ControlEventArgs) '每一窗体的每一控件的特定事件发生时运行,e.Form表示事件源窗体
        Dim C As WinForm.ComboBox = e.Form.Controls("ComboBox4")
        ' The list of distinct 客户来源 values is rebuilt each time the box gains focus, so values
        ' entered since the last visit appear.
        C.ComboList = GlobalProperties.DataTables("客户基本资料").GetComboListString("客户来源")
    End Sub

    Public Sub Click_2e135817(ByVal e As Foxtable.ControlEventArgs) '每一窗体的每一控件的特定事件发生时运行,e.Form表示事件源窗体
        ' Unsaved changes to the current row are rejected before the form closes.
        GlobalProperties.Tables("出库单信息").Current.Reject()
        GlobalProperties.Forms("出库单管理").Close()
    End Sub
    Public Sub Click_2e813d9d(ByVal e As Foxtable.ControlEventArgs) '每一窗体的每一控件的特定事件发生时运行,e.Form表示事件源窗体
        ' With no suppliers there is no current row to unlock, so the edit form is not opened.
        If GlobalProperties.Tables("供应商信息").Rows.Count > 0 Then
            GlobalProperties.Tables("供应商信息").Current.Locked = False
            GlobalProperties.Forms("新增供应商").Open()
        End If
    End Sub

    Public Sub Click_2f0c6ae0(ByVal e As Foxtable.ControlEventArgs) '每一窗体的每一控件的特定事件发生时运行,e.Form表示事件源窗体
        GlobalProperties.Forms("商品汇总").Open()
        ' The form is opened first, and then its table becomes the MainTable.
        GlobalProperties.MainTable = GlobalProperties.Tables("商品资料")
    End Sub

    Public Sub Click_30e083e7(ByVal e As Foxtable.ControlEventArgs) '每一窗体的每一控件的特定事件发生时运行,e.Form表示事件源窗体
        ' Each sibling navigation handler gives its own picture a Fixed3D border and sets every
        ' other picture to None. It then selects its own tab page, which is index 4 here and 5 in
        ' the 财务管理 handler.
        Dim PicReminder As WinForm.PictureBox = e.Form.Controls("系统提醒")
        PicReminder.BorderStyle = BorderStyle.None
        Dim PicStorageManaget As WinForm.PictureBox = e.Form.Controls("库存管理")
        PicStorageManaget.BorderStyle = BorderStyle.Fixed3D
        Dim PicBasicData As WinForm.PictureBox = e.Form.Controls("基础数据")
        PicBasicData.BorderStyle = BorderStyle.None
        Dim PicInbound As WinForm.PictureBox = e.Form.Controls("入库管理")
        PicInbound.BorderStyle = BorderStyle.None
        Dim PicOutbound As WinForm.PictureBox = e.Form.Controls("出库管理")
        PicOutbound.BorderStyle = BorderStyle.None
        Dim PicFinance As WinForm.PictureBox = e.Form.Controls("财务管理")
        PicFinance.BorderStyle = BorderStyle.None
        Dim PicStat As WinForm.PictureBox = e.Form.Controls("统计报表")
        PicStat.BorderStyle = BorderStyle.None
        Dim PicSystem As WinForm.PictureBox = e.Form.Controls("系统管理")
        PicSystem.BorderStyle = BorderStyle.None
        e.Form.Controls("TabControl1").SelectedIndex = 4
    End Sub

    Public Sub Click_3147c5f1(ByVal e As Foxtable.ControlEventArgs) '每一窗体的每一控件的特定事件发生时运行,e.Form表示事件源窗体
        GlobalProperties.Forms("入库明细统计").Open()
        GlobalProperties.MainTable = GlobalProperties.Tables("入库单明细")
    End Sub

    Public Sub Click_31a319cd(ByVal e As Foxtable.ControlEventArgs) '每一窗体的每一控件的特定事件发生时运行,e.Form表示事件源窗体
        ' An empty name blocks the save. A saved row is locked against further edits before the
        ' form closes.
        If GlobalProperties.Tables("员工信息").Current.IsNull("姓名") Then
            MessageBox.Show("姓名不能为空!")
        Else
            GlobalProperties.Tables("员工信息").Current.Save()
            GlobalProperties.Tables("员工信息").Current.Locked = True
            GlobalProperties.Forms("添加员工").Close()
        End If
    End Sub

    Public Sub Click_325ed115(ByVal e As Foxtable.ControlEventArgs) '删除
        ' Deletes the current transfer detail row, unlocking it first. Nothing happens on an empty
        ' table.
        If GlobalProperties.Tables("调拨明细").Rows.Count > 0 Then
            GlobalProperties.Tables("调拨明细").Current.Locked = False

            GlobalProperties.Tables("调拨明细").Current.Delete()
        End If
    End Sub

    Public Sub AfterLoad_32bdf46e(ByVal e As Foxtable.FormEventArgs) '窗体载入完成后，初始化对象之后，首次显示之前发生。UI已可用
        Dim Tree As WinForm.TreeView = e.Form.Controls("TreeView1")
        ' The tree layout is loaded from Product.foxtr in the project folder only when that file
        ' exists; otherwise the tree keeps its designed nodes.
        Dim FileName As String = GlobalProperties.ProjectPath & "Product.foxtr"
        If GlobalProperties.FileSys.FileExists(FileName) Then
            Tree.Load(FileName)
        End If
        ' Reads the warehouse selected on the 调拨明细 form, so that form must be open. An empty
        ' selection joins as "" and gives 仓库ID = ''.
        Dim Id As String = GlobalProperties.Forms("调拨明细").Controls("ComboBox1").value
        GlobalProperties.Tables("调拨商品_Table1").Filter = "仓库ID = '" & Id & "'"
    End Sub

    Public Sub Enter_334574d9(ByVal e As Foxtable.ControlEventArgs) '每一窗体的每一控件的特定事件发生时运行,e.Form表示事件源窗体
        Dim C As WinForm.ComboBox = e.Form.Controls("ComboBox5")
        ' The 生产厂家 list is refreshed on each entry, in the same way as ComboBox4's list.
        C.ComboList = GlobalProperties.DataTables("商品资料").GetComboListString("生产厂家")
    End Sub

    Public Sub Click_338fdab8(ByVal e As Foxtable.ControlEventArgs) '每一窗体的每一控件的特定事件发生时运行,e.Form表示事件源窗体
        ' Deletes the current inbound detail row, unlocking it first. Nothing happens on an empty
        ' table.
        If GlobalProperties.Tables("入库单明细").Rows.Count > 0 Then
            GlobalProperties.Tables("入库单明细").Current.Locked = False
            GlobalProperties.Tables("入库单明细").Current.Delete()
        End If
    End Sub

    Public Sub Click_3565c288(ByVal e As Foxtable.ControlEventArgs)
        ' A new count row is added before the form opens, so the form starts on that new row.
        GlobalProperties.Tables("库存盘点").AddNew()
        GlobalProperties.Forms("盘点管理").Open()
    End Sub


    Public Sub BeforeClose_361e5c4f(ByVal e As Foxtable.FormEventArgs) '窗体关闭前，控件不可用。如果Cancel为True，将取消关闭
        ' Closing is cancelled while the current supplier row is Added, Modified or Deleted rather
        ' than Unchanged. The row-count test keeps Current from being read on an empty table.
        If GlobalProperties.Tables("供应商信息").Rows.Count > 0 AndAlso GlobalProperties.Tables("供应商信息").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
            e.Cancel = True
            MessageBox.Show("还有信息未保存,请先保存信息或取消!!")
        End If
    End Sub

    Public Sub Click_36847584(ByVal e As Foxtable.ControlEventArgs) '每一窗体的每一控件的特定事件发生时运行,e.Form表示事件源窗体
        GlobalProperties.Forms("客户窗口1").Open()
        GlobalProperties.MainTable = GlobalProperties.Tables("客户基本资料")
    End Sub

    Public Sub NodeMouseDoubleClick_3780be2d(ByVal e As Foxtable.TreeViewEventArgs) '双击树形节点触发的事件。
        Dim Str, Id As String
        ' The warehouse comes from the open 报溢管理 form. Every filter here keeps that warehouse
        ' condition, and deeper nodes add the goods type.
        Id = GlobalProperties.Forms("报溢管理").Controls("ComboBox1").value
        Str = e.Node.Text '变量Str就用来表示我们在树形控件单击的节点的包含的值
        If e.Node.Level = 0 Then '当双击根目录 "全部",查寻所有单号
            ' The root node shows all goods in the selected warehouse.
            GlobalProperties.Tables("报溢商品_Table1").Filter = "[仓库ID] = '" & Id & "'"
        Else '否则当双击选中某个节点,会查询当前的单号
            GlobalProperties.Tables("报溢商品_Table1").Filter = "[商品类型] = '" & Str & "' And [仓库ID] = '" & Id & "'"
        End If
    End Sub

    Public Sub Click_3809d464(ByVal e As Foxtable.ControlEventArgs) '每一窗体的每一控件的特定事件发生时运行,e.Form表示事件源窗体
        ' Discards the unsaved receipt row and then closes the form.
        GlobalProperties.Tables("销售收款").Current.Reject()
        GlobalProperties.Forms("其他收入").Close()
    End Sub

    Public Sub Click_3824ea5e(ByVal e As Foxtable.ControlEventArgs) '每一窗体的每一控件的特定事件发生时运行,e.Form表示事件源窗体

        GlobalProperties.Forms("库存盘点").Open()
        GlobalProperties.MainTable = GlobalProperties.Tables("库存盘点")

        ' The list opens on items that have not yet been counted.
        GlobalProperties.Tables("库存盘点").Filter = "是否盘点 = False"
    End Sub

    Public Sub CheckedChanged_383c6d38(ByVal e As Foxtable.ControlEventArgs) '每一窗体的每一控件的特定事件发生时运行,e.Form表示事件源窗体
        Dim Stemp As String
        Dim AuditState As Boolean = e.Form.Controls("CheckBox1").Checked '是否审核
        ' The filter follows the checkbox in both states: checked shows audited records and
        ' unchecked shows unaudited ones, so there is no state that shows all.
        Stemp = "是否审核 = " & AuditState
        If Stemp > "" Then GlobalProperties.Tables("商品报损").Filter = Stemp
    End Sub

    ''' <summary>
    ''' Works the same as the overflow search above but on 商品资料, with every value quoted. For
    ''' example, 所属仓库 is mapped to the 仓库ID column.
    ''' </summary>
    Public Sub Click_391fd7be(ByVal e As Foxtable.ControlEventArgs) '每一窗体的每一控件的特定事件发生时运行,e.Form表示事件源窗体
        Dim StrTemp As String
        Dim field As String = e.Form.Controls("ComboBox1").value
        Dim K As Object = e.Form.Controls("TextBox1")
        Select Case field
            Case "商品编号"
                If K.Value IsNot Nothing Then '第二个查询条件
                    StrTemp = "商品编号 = '" & CStr(K.Value).Replace("'", "''") & "'"
                Else '当两个插入框都为空时,显示所有资料
                    GlobalProperties.Tables("商品资料").ApplyFilter = False
                End If
            Case "商品名称"
                If K.Value IsNot Nothing Then '第二个查询条件
                    StrTemp = "商品名称 = '" & CStr(K.Value).Replace("'", "''") & "'"
                Else '当两个插入框都为空时,显示所有资料
                    GlobalProperties.Tables("商品资料").ApplyFilter = False
                End If
            Case "所属仓库"
                If K.Value IsNot Nothing Then '第二个查询条件
                    StrTemp = "仓库ID = '" & CStr(K.Value).Replace("'", "''") & "'"
                Else '当两个插入框都为空时,显示所有资料
                    GlobalProperties.Tables("商品资料").ApplyFilter = False
                End If
            Case "条形码"
                If K.Value IsNot Nothing Then '第二个查询条件
                    StrTemp = "条形码 = '" & CStr(K.Value).Replace("'", "''") & "'"
                Else '当两个插入框都为空时,显示所有资料
                    GlobalProperties.Tables("商品资料").ApplyFilter = False
                End If
            Case "拼音码"
                If K.Value IsNot Nothing Then '第二个查询条件
                    StrTemp = "拼音码 = '" & CStr(K.Value).Replace("'", "''") & "'"
                Else '当两个插入框都为空时,显示所有资料
                    GlobalProperties.Tables("商品资料").ApplyFilter = False
                End If
        End Select
        K = Nothing
        If StrTemp > "" Then
            GlobalProperties.Tables("商品资料").Filter = StrTemp
        End If
    End Sub

    Public Sub Click_3a7c26fb(ByVal e As Foxtable.ControlEventArgs) '每一窗体的每一控件的特定事件发生时运行,e.Form表示事件源窗体
        Dim Tree As WinForm.TreeView = e.Form.Controls("TreeView1")
        Dim Node As WinForm.TreeNode
        ' A root node named 新节点 is added and selected. The tree gets focus and label editing
        ' starts, so the user can type the name at once.
        Node = Tree.Nodes.Add("新节点")
        Tree.SelectedNode = Node
        Tree.Select()
        Tree.BeginEdit()
    End Sub

    Public Sub Click_3b42bfb0(ByVal e As Foxtable.ControlEventArgs)
        Syscmd.Project.SwitchUser()
    End Sub

    Public Sub Click_3b453cab(ByVal e As Foxtable.ControlEventArgs) '每一窗体的每一控件的特定事件发生时运行,e.Form表示事件源窗体
        ' Builds the table 入库单统计 from 入库单信息. Rows are grouped by the month of 日期, columns by 仓库ID
        ' and then 入库单类型, and both amount columns are summed.
        Dim B As New CrossTableBuilder("入库单统计", GlobalProperties.DataTables("入库单信息"))
        B.HGroups.AddDef("日期", DateGroupEnum.Month, "月")
        B.VGroups.AddDef("仓库ID")
        B.VGroups.AddDef("入库单类型")
        B.Totals.AddDef("实付总金额", "实付总金额", False)
        B.Totals.AddDef("欠款金额", "欠款金额", False)
        ' Adds total rows and columns and proportion figures in both directions.
        B.HorizontalTotal = True
        B.VerticalTotal = True
        B.HorizontalProportion = True
        B.VerticalProportion = True
        B.Build()
        ' The MainTable is set after Build because the result table does not exist until Build
        ' runs.
        GlobalProperties.MainTable = GlobalProperties.Tables("入库单统计")
        ' The 返回 form is opened to the new table, and its label and hint text describe the
        ' statistics.
        GlobalProperties.Forms("返回").OpenTo("入库单统计")
        Dim Lbl As WinForm.Label = GlobalProperties.Forms("返回").Controls("Label1")
        Lbl.Text = "入库单信息"
        GlobalProperties.Forms("返回").Controls("TextBox1").Value = "提示: 统计各月入库单支出总金额和欠款金额,并计算各月的环比和同比增长率,以及该月占全年入库单的比例."
        GlobalProperties.MainTable.Focus()
    End Sub

    Public Sub Click_3da0f18d(ByVal e As Foxtable.ControlEventArgs) '每一窗体的每一控件的特定事件发生时运行,e.Form表示事件源窗体
        ' Highlights the 财务管理 picture and selects tab page 5, following the same pattern as the
        ' 库存管理 handler.
        Dim PicReminder As WinForm.PictureBox = e.Form.Controls("系统提醒")
        PicReminder.BorderStyle = BorderStyle.None
        Dim PicFinance As WinForm.PictureBox = e.Form.Controls("财务管理")
        PicFinance.BorderStyle = BorderStyle.Fixed3D
        Dim PicBasicData As WinForm.PictureBox = e.Form.Controls("基础数据")
        PicBasicData.BorderStyle = BorderStyle.None
        Dim PicInbound As WinForm.PictureBox = e.Form.Controls("入库管理")
        PicInbound.BorderStyle = BorderStyle.None
        Dim PicOutbound As WinForm.PictureBox = e.Form.Controls("出库管理")
        PicOutbound.BorderStyle = BorderStyle.None
        Dim PicStorageManaget As WinForm.PictureBox = e.Form.Controls("库存管理")
        PicStorageManaget.BorderStyle = BorderStyle.None
        Dim PicStat As WinForm.PictureBox = e.Form.Controls("统计报表")
        PicStat.BorderStyle = BorderStyle.None
        Dim PicSystem As WinForm.PictureBox = e.Form.Controls("系统管理")
        PicSystem.BorderStyle = BorderStyle.None
        e.Form.Controls("TabControl1").SelectedIndex = 5
    End Sub

    Public Sub Click_3e572024(ByVal e As Foxtable.ControlEventArgs) '每一窗体的每一控件的特定事件发生时运行,e.Form表示事件源窗体
        ' Opens the outbound list and makes its table the MainTable.
        GlobalProperties.Forms("出库单信息").Open()
        GlobalProperties.MainTable = GlobalProperties.Tables("出库单信息")
    End Sub

    Public Sub Click_3eb34a05(ByVal e As Foxtable.ControlEventArgs) '每一窗体的每一控件的特定事件发生时运行,e.Form表示事件源窗体
        ' The form is named 调拨信息, but the table that becomes the MainTable is 商品调拨.
        GlobalProperties.Forms("调拨信息").Open()
        GlobalProperties.MainTable = GlobalProperties.Tables("商品调拨")

    End Sub

    Public Sub AfterLoad_3f4979d0(ByVal e As Foxtable.FormEventArgs) '窗体载入完成后，初始化对象之后，首次显示之前发生。UI已可用
        Dim DetailTable As Table = GlobalProperties.Tables("商品报损_Table2")
        With GlobalProperties.Tables("商品报损")
            ' With no current loss record the filter is False, which matches no detail rows.
            If .Current Is Nothing Then
                DetailTable.Filter = False
            Else
                ' Shows only the detail rows of the current loss number, which is joined unquoted
                ' as a number.
                DetailTable.Filter = "报损单号 = " & .Current("报损单号")

            End If
        End With
        ' The detail table becomes read-only on this form.
        GlobalProperties.Tables("商品报损_Table2").AllowEdit = False

    End Sub
End Module
