' Event handlers for a Foxtable inventory and finance project, each bound to a form control or
' form load. They filter tables, build summary tables, fill count and report sheets, and toggle
' locks and buttons around saves. Several handlers rely on others: the Button4/5/7/8 state set
' when a new 报溢 row is added is reversed by the 报损 save handler, and rows locked on save are
' unlocked again before deletion. Option Compare Text makes string comparisons such as form names
' and the `> ""` tests case-insensitive.
Option Compare Text

Imports System.Data.SqlClient
Imports System.Reflection
Imports System.IO
Imports Foxtable
Imports Foxtable.Util
Imports Foxtable.Util.Collections
Imports Foxtable.Web
Imports Foxtable.Util.Smtp
Imports Foxtable.Util.Ftp

Partial Public Module UserCode
    Public Sub Click_db507b53(ByVal e As Foxtable.ControlEventArgs)


        ''检查Net20SP1可用性
        If Foxtable.GlobalProperties.Functions.Execute("net20sp1") = False Then
            Exit Sub
        End If


        Dim app As Microsoft.Office.Interop.Excel.Application


        '打开Book 
        Dim book As New Foxtable.XLS.Book(Foxtable.GlobalProperties.ProjectPath + "Attachments\调拨单.xls")
        ''获取需要存取的Excel完整路径
        Dim path As String = Foxtable.GlobalProperties.ProjectPath + "Reports\调拨单.xls"
        '''''-----------------------------------------------------------
        ''''''执行编制
        book.Build()
        ' 保存
        book.Save(path)

        '''''-----------------------------------------------------------
        '''''下面使用打开并打印模板中的表单
        '创建Excel对象
        app = New Microsoft.Office.Interop.Excel.Application
        ''打开Excel模板
        Dim ebook As Microsoft.Office.Interop.Excel.Workbook
        ebook = app.Workbooks.Open(path)

        ''获取模板中第一张工作表
        Dim sheet As Microsoft.Office.Interop.Excel.Worksheet
        ' Excel interop collections are 1-based, so index 1 is the first worksheet.
        sheet = ebook.Worksheets(1)

        ''显示Excel界面
        app.Visible = True
        sheet.PrintPreview()
        ''关闭Excel
        app.Quit()

    End Sub

    Public Sub Click_dba4a2a7(ByVal e As Foxtable.ControlEventArgs)

        Syscmd.Project.Users()
        ' The 授权 form is closed after Syscmd.Project.Users is called.
        Forms("授权").Close()


    End Sub

    Public Sub AfterLoad_dd5358bf(ByVal e As Foxtable.FormEventArgs)


        Dim tbl As Table = Tables("库存盘点_Table2")

        With Tables("库存盘点")

            ' With no current 盘点 row, the Boolean False becomes the filter text "False", which no
            ' row satisfies. This leaves the detail grid empty.
            If .Current Is Nothing Then

                tbl.Filter = False

            Else

                ' The current 盘点单号 is appended unquoted; for example, 5 gives "盘点单号 = 5".
                tbl.Filter = "盘点单号 = " & .Current("盘点单号")

            End If

        End With

        ' The detail grid is read-only on this form.
        Tables("库存盘点_Table2").AllowEdit = False


    End Sub

    Public Sub Click_de1673eb(ByVal e As Foxtable.ControlEventArgs)

        ' The table is saved before the form closes, so edits made on it are written first.
        DataTables("授权").Save()
        e.Form.Close()

    End Sub

    Public Sub Click_de1be135(ByVal e As Foxtable.ControlEventArgs)

        Forms("银行现金管理").Open()

    End Sub

    Public Sub Click_df037dd6(ByVal e As Foxtable.ControlEventArgs)

        Dim docNo As String = e.Form.Controls("TextBox1").value
        ' Saving is allowed only when at least one 报损明细 row carries the number in TextBox1.
        ' Otherwise the warning is shown and nothing is saved or locked.
        Dim detailRow As DataRow = DataTables("报损明细").Find("报损单号 = " & docNo)
        If detailRow IsNot Nothing Then
            Tables("商品报损").Current.Save()
            DataTables("报损明细").Save()
            ' Once saved, the master row is locked and the buttons flip. Button5 goes off and
            ' query/print go on, which is the reverse of the state set in Click_e62fd16c.
            Tables("商品报损").Current.Locked = True
            e.Form.Controls("Button4").Enabled = True
            e.Form.Controls("Button5").Enabled = False
            e.Form.Controls("Button8").Enabled = True '查询按钮可用
            e.Form.Controls("Button7").Enabled = True '打印按钮可用
            MessageBox.Show("已保存!!")

        Else

            MessageBox.Show("报损商品不能为空!!")

        End If


    End Sub


    Public Sub AfterLoad_df6179d5(ByVal e As Foxtable.FormEventArgs)

        Dim tree1 As WinForm.TreeView = e.Form.Controls("TreeView1")
        Dim tree2 As WinForm.TreeView = e.Form.Controls("TreeView2")
        '将(模块|子模块)嵌套字段构建成树
        tree1.BuildTree("授权", "模块|子模块")

        ' Only users of type User are listed. Each one gets a top-level node named after them,
        ' plus a child node with the same name.
        For Each user As UserInfo In GlobalProperties.Users

            If user.Type = UserTypeEnum.User Then '如果用户是普通用户

                ' The Contains check stops a second top-level node for a repeated name. The child
                ' Add below still runs on every pass.
                If Not tree2.Nodes.Contains(user.Name) Then

                    tree2.Nodes.Add(user.Name)

                End If

                tree2.Nodes(user.Name).Nodes.Add(user.Name)

            End If

        Next

        ' Only the first root of the permission tree is expanded, which needs at least one 授权 row
        ' to exist. The user tree is expanded fully.
        tree1.Nodes(0).Expand()
        tree2.ExpandAll()

    End Sub

    Public Sub Click_df93a88e(ByVal e As Foxtable.ControlEventArgs)

        Dim warehouseId As String = e.Form.Controls("ComboBox1").value  '盘点仓库
        ' A Nothing value from the warehouse combo means none was chosen.
        If warehouseId IsNot Nothing Then
            Dim rowfrom As DataRow
            Dim countNo As String = e.Form.Controls("TextBox1").value '盘点单号
            Dim rowsSelected As List(Of DataRow) = DataTables("商品资料").Select("仓库ID ='" & warehouseId & "'") '筛选货品资料仓库字段相同的商品
            If rowsSelected.Count > 0 Then

                For Each rowfrom In rowsSelected

                    '定义用于同步的字段
                    Dim fromcols1() As String = {"商品编号", "商品名称", "颜色", "规格", "单位", "库存数量", "库存数量"}
                    ' The arrays pair by index. 库存数量 appears twice, so each new count line starts
                    ' with 数量 and 盘点数 equal to the book stock, and users then edit 盘点数.
                    Dim tocols1() As String = {"货品编号", "货品名称", "颜色", "规格", "单位", "数量", "盘点数"}

                    '将选中商品信息写入盘点明细
                    Dim rowpd As DataRow = DataTables("盘点明细").AddNew(1)
                    For i As Integer = 0 To fromcols1.Length - 1
                        rowpd(tocols1(i)) = rowfrom(fromcols1(i))
                    Next

                    '写入盘点单号
                    rowpd("盘点单号") = countNo
                Next


                ' Details are saved before the master row, and only when the warehouse had
                ' products. With none, nothing is saved and no message appears.
                DataTables("盘点明细").Save()   '保存商品明细
                Tables("库存盘点").Current.Save()  '保存所选仓库的信息到盘点主档中
            End If

        Else

            MessageBox.Show("盘点仓库不能为空!!")

        End If


    End Sub

    Public Sub AfterLoad_dfd4786f(ByVal e As Foxtable.FormEventArgs)

        For Each fm As Foxtable.WinForm.Form In Forms
            ' Closes other open forms bound to the same table, except the navigation form 导航 and
            ' this form itself.
            If fm.TableName = e.Form.TableName AndAlso fm.Opened AndAlso fm.Name <> "导航" AndAlso fm.Name <> e.Form.Name Then
                fm.Close()
            End If

        Next

        ' StopRedraw and ResumeRedraw bracket the filter reset and the Button6 click, so the grid
        ' repaints once. Whatever filter Button6's handler applies replaces the empty one set
        ' here.
        Tables("存取款信息").StopRedraw()
        Tables("存取款信息").Filter = ""
        e.Form.Controls("Button6").PerformClick()
        Tables("存取款信息").ResumeRedraw()


    End Sub

    Public Sub Click_dfd4786f(ByVal e As Foxtable.ControlEventArgs)

        ' Focus returns to the main table only when the sender is a button.
        If TypeOf (e.Sender) Is WinForm.Button Then

            GlobalProperties.MainTable.Focus()

        End If


    End Sub

    Public Sub NodeMouseDoubleClick_dfea800e(ByVal e As Foxtable.TreeViewEventArgs)

        ' The warehouse comes from ComboBox1 on the 拆分管理 form.
        Dim warehouseId As String = Forms("拆分管理").Controls("ComboBox1").value
        Dim productType As String = e.Node.Text  '拆分管理表中的商品类型
        ' A root node filters by warehouse alone. Deeper nodes also use the node text as 商品类型; for
        ' example, node 饮料 with warehouse W01 gives "[商品类型] = '饮料' And [仓库ID] = 'W01'".
        If e.Node.Level = 0 Then

            Tables("拆分商品_Table1").Filter = "[仓库ID] = '" & warehouseId & "'"

        Else

            Tables("拆分商品_Table1").Filter = "[商品类型] = '" & productType & "' And [仓库ID] = '" & warehouseId & "'"

        End If

    End Sub

    Public Sub Click_e0654b15(ByVal e As Foxtable.ControlEventArgs)

        Forms("商品整合").Open()
        MainTable = Tables("商品整合")

        Dim shxx As Boolean
        shxx = False '是否审核
        ' The Boolean is rendered as text, giving "是否审核 = False". The text is never empty, so the
        ' filter is always applied and shows unaudited rows.
        Dim shzt As String = "是否审核 = " & shxx
        If shzt > "" Then

            Tables("商品整合").Filter = shzt
        End If
    End Sub

    Public Sub CheckedChanged_e0727d83(ByVal e As Foxtable.ControlEventArgs)

        Dim chk1 As Boolean = e.Form.Controls("CheckBox1").Checked   '审核
        Dim chk2 As Boolean = e.Form.Controls("CheckBox2").Checked     '是否结账
        Dim chk3 As Boolean = e.Form.Controls("CheckBox3").Checked     ' 是否入库
        ' 将所选的几个条件用And关键字连接起来
        Dim Strchk As String = ""
        ' Each `> ""` test always passes, so all three conditions are always joined. An unticked
        ' box filters for False rather than being ignored; for example, only CheckBox1 ticked
        ' gives "是否审核 = True And 是否结账 = False And 是否入库 = False".
        Strchk = "是否审核 = " & chk1
        If Strchk > "" Then
            Strchk = Strchk & " And "
        End If

        Strchk = Strchk & "是否结账 = " & chk2
        If Strchk > "" Then
            Strchk = Strchk & " And "
        End If

        Strchk = Strchk & "是否入库 = " & chk3
        If Strchk > "" Then

            Tables("入库单信息").Filter = Strchk

        End If

    End Sub

    Public Sub Click_e2680b3c(ByVal e As Foxtable.ControlEventArgs)

        Dim tree1 As WinForm.TreeView = e.Form.Controls("TreeView1")
        Dim node As WinForm.TreeNode = tree1.SelectedNode
        ' This reads as (node Is Nothing) = False, meaning a node is selected.
        If node Is Nothing = False Then

            node.MoveLeft()

        End If

        ' Focus goes back to the tree whether or not a node moved.
        tree1.Select()


    End Sub

    Public Sub Click_e32ce11b(ByVal e As Foxtable.ControlEventArgs)

        ' The new 商品调拨 row is added before the detail form opens.
        Tables("商品调拨").AddNew()
        '打开明细窗体
        Forms("调拨明细").Open()

    End Sub

    Public Sub Click_e378b902(ByVal e As Foxtable.ControlEventArgs)

        Dim TableRow As Row = Tables("商品报损").Current
        ' Only rows not yet audited can be reopened. The lock set on save is cleared so the 报损管理
        ' form can edit the row.
        If (GlobalProperties.Tables("商品报损").Rows.Count > 0) AndAlso (TableRow("是否审核") = False) Then
            Tables("商品报损").Current.Locked = False
            Forms("报损管理").Open()
        End If

    End Sub

    Public Sub Click_e431e9b6(ByVal e As Foxtable.ControlEventArgs)

        '创建Build对象
        Dim bulider As New CrossTableBuilder("入库单统计", DataTables("入库单信息"))
        '定制行分组、列分组和汇总列
        bulider.HGroups.AddDef("日期", DateGroupEnum.Week, "周")
        ' Rows are grouped by week of 日期 and columns by warehouse, then by 入库单类型. Each cell sums
        ' 实付总金额 and 欠款金额, with totals and proportions in both directions.
        bulider.VGroups.AddDef("仓库ID")
        bulider.VGroups.AddDef("入库单类型")

        bulider.Totals.AddDef("实付总金额", "实付总金额")
        bulider.Totals.AddDef("欠款金额", "欠款金额")
        '显示总计
        bulider.HorizontalTotal = True
        bulider.VerticalTotal = True

        '显示比例
        bulider.HorizontalProportion = True
        bulider.VerticalProportion = True

        '构建交叉表
        bulider.Build()

        '设置新建的表为主表
        MainTable = Tables("入库单统计")

        '打开非模式返回窗体 , 将入库单统计追加到现有历史中
        Forms("返回").OpenTo("入库单统计")

        ' The 返回 form shows the source table name and a hint describing the statistics.
        Dim lb As WinForm.Label = Forms("返回").Controls("Label1")
        lb.Text = "入库单信息"

        Forms("返回").Controls("TextBox1").Value = "提示: 统计各周入库单支出总金额和欠款金额,并计算各周的环比和同比增长率,以及该周占全年入库单的比例."

        MainTable.Focus()

    End Sub

    Public Sub NodeMouseDoubleClick_e456155e(ByVal e As Foxtable.TreeViewEventArgs)

        Dim warehouseId As String = Forms("拆分管理").Controls("ComboBox1").value
        Dim productType As String = e.Node.Text  '拆分管理表中的商品类型
        If e.Node.Level = 0 Then

            Tables("被拆分商品_Table1").Filter = "[仓库ID] = '" & warehouseId & "'"

        Else

            Tables("被拆分商品_Table1").Filter = "[商品类型] = '" & productType & "' And [仓库ID] = '" & warehouseId & "'"

        End If

    End Sub

    Public Sub Click_e55c0c69(ByVal e As Foxtable.ControlEventArgs)

        Forms("客户选择").Open()

    End Sub

    Public Sub Click_e581c4e8(ByVal e As Foxtable.ControlEventArgs)

        ' The count check avoids acting on an empty table. The row is unlocked first so a lock
        ' does not block the delete.
        If GlobalProperties.Tables("转账信息").Rows.Count > 0 Then
            GlobalProperties.Tables("转账信息").Current.Locked = False
            GlobalProperties.Tables("转账信息").Current.Delete()
        End If

    End Sub

    Public Sub Click_e59cd5a4(ByVal e As Foxtable.ControlEventArgs)

        Tables("商品资料").AddNew()
        Forms("添加商品").Open()


    End Sub

    Public Sub Click_e5a1519b(ByVal e As Foxtable.ControlEventArgs)


        ' Fields are checked in order and only the first empty one is reported. The row is saved,
        ' locked and the form closed only when all three are filled.
        If Tables("银行账户信息").Current.IsNull("名称") Then

            MessageBox.Show("名称不能为空!")

        ElseIf Tables("银行账户信息").Current.IsNull("账号") Then

            MessageBox.Show("账号不能为空!")

        ElseIf Tables("银行账户信息").Current.IsNull("金额") Then

            MessageBox.Show("金额不能为空!")

        Else

            Tables("银行账户信息").Current.Save()
            Tables("银行账户信息").Current.Locked = True    '保存后锁定,,只有法定人员才能修改

            Forms("添加账户").Close()

        End If

    End Sub

    Public Sub Click_e5fdcfc0(ByVal e As Foxtable.ControlEventArgs)

        ''检查Net20SP1可用性
        If Foxtable.GlobalProperties.Functions.Execute("net20sp1") = False Then
            Exit Sub
        End If


        ' '创建对象 
        Dim app As Microsoft.Office.Interop.Excel.Application

        ' ' ''打开模板
        Dim book As New Foxtable.XLS.Book(Foxtable.GlobalProperties.ProjectPath + "Attachments\报溢单.xls")
        ' ' ''获取需要存取的Excel完整路径
        Dim path As String = Foxtable.GlobalProperties.ProjectPath + "Reports\报溢单.xls"
        ' ' ''-----------------------------------------------------------
        ' ' ' ' ' ' '执行编制
        book.Build()
        ' ''保存
        book.Save(path)
        ' '' '-----------------------------------------------------------
        ' '' ''下面使用打开并打印模板中的表单
        ' '' '创建Excel对象
        app = New Microsoft.Office.Interop.Excel.Application
        ' ' '打开Excel模板
        Dim ebook As Microsoft.Office.Interop.Excel.Workbook
        ' This follows the same Excel sequence as Click_db507b53, using the 报溢单 template.
        ebook = app.Workbooks.Open(path)

        '获取模板中第一张工作表
        Dim sheet As Microsoft.Office.Interop.Excel.Worksheet
        sheet = ebook.Worksheets(1)

        ' ' ''显示Excel界面
        app.Visible = True
        sheet.PrintPreview()
        ' ' ''关闭Excel
        app.Quit()



    End Sub

    Public Sub Click_e60f05c9(ByVal e As Foxtable.ControlEventArgs)

        Forms("盘点统计").Open()
        ' The main table is switched to 盘点明细 after the 盘点统计 form opens.
        GlobalProperties.MainTable = Tables("盘点明细")

    End Sub

    Public Sub Click_e61c8a70(ByVal e As Foxtable.ControlEventArgs)

        ' As with 转账信息, the row is unlocked before deletion and skipped when the table is empty.
        If GlobalProperties.Tables("员工信息").Rows.Count > 0 Then
            GlobalProperties.Tables("员工信息").Current.Locked = False
            GlobalProperties.Tables("员工信息").Current.Delete()
        End If

    End Sub

    Public Sub Click_e62fd16c(ByVal e As Foxtable.ControlEventArgs)

        Dim r As Row = Tables("商品报溢").AddNew()
        ' The new 报溢 row gets the current date and time as 报溢日期.
        r("报溢日期") = Now()

        '报溢单号与报溢明细建立主从子表的嵌套关系
        Dim tbl As Table = Tables("报溢明细")

        With Tables("商品报溢")

            ' The detail grid is filtered to the current 报溢单号. "False" hides every detail row when
            ' there is no current row.
            If .Current Is Nothing Then

                tbl.Filter = "False"

            Else

                tbl.Filter = "报溢单号 = " & .Current("报溢单号")

            End If

        End With

        '修改现有按钮的状态
        e.Form.Controls("Button4").Enabled = True
        ' This sets the editing state: save buttons on, query and print off until
        ' Click_df037dd6-style saving reverses it.
        e.Form.Controls("Button5").Enabled = True
        e.Form.Controls("Button8").Enabled = False
        e.Form.Controls("Button7").Enabled = False


    End Sub

    Public Sub Click_e6f1589c(ByVal e As Foxtable.ControlEventArgs)

        ' The current 拆分明细 row is unlocked before deletion, and nothing happens on an empty table.
        If GlobalProperties.Tables("拆分明细").Rows.Count > 0 Then
            GlobalProperties.Tables("拆分明细").Current.Locked = False
            GlobalProperties.Tables("拆分明细").Current.Delete()
        End If

    End Sub

    Public Sub Click_e8b85976(ByVal e As Foxtable.ControlEventArgs)

        '创建Build对象
        Dim bulider As New GroupTableBuilder("盘点统计", DataTables("盘点明细"))

        '定制分组列和汇总列
        bulider.Groups.AddDef("货品名称")
        ' Sums 盈亏 per 货品名称, with subtotals and each group's share of the grand total.
        bulider.Totals.AddDef("盈亏") '编制汇总列

        '显示小计与比例
        bulider.Subtotal = True
        bulider.GrandProportion = True

        '构建分组汇总表
        bulider.Build()

        '设置新建的表为主表
        MainTable = Tables("盘点统计")

        '打开非模式返回窗体 , 将盘点统计追加到现有历史中
        Forms("返回").OpenTo("盘点统计")

        Dim lb As WinForm.Label = Forms("返回").Controls("Label1")
        lb.Text = "盘点明细"

        Forms("返回").Controls("TextBox1").Value = "提示： 统计盘点商品的数量，计算其占总数量的比例。"

        MainTable.Focus()

    End Sub

    Public Sub Click_e8c830ef(ByVal e As Foxtable.ControlEventArgs)

        '创建Build对象
        Dim bulider As New GroupTableBuilder("报溢统计", DataTables("报溢明细"))

        '定制分组列和汇总列
        bulider.Groups.AddDef("货品名称")
        ' Sums 数量 and 总金额 per 货品名称 with grand proportions. Unlike 盘点统计, it has no subtotal.
        bulider.Totals.AddDef("数量") '编制汇总列
        bulider.Totals.AddDef("总金额") '编制汇总列


        '设置显示比例
        bulider.GrandProportion = True

        '构建分组汇总表
        bulider.Build()

        '设置新建的表为主表
        MainTable = Tables("报溢统计")

        '打开非模式返回窗体 , 将报溢统计追加到现有历史中
        Forms("返回").OpenTo("报溢统计")

        Dim lb As WinForm.Label = Forms("返回").Controls("Label1")
        lb.Text = "报溢明细"

        Forms("返回").Controls("TextBox1").Value = "提示： 统计报溢商品的数量和金额，计算其占总数量和金额的比例。"

        MainTable.Focus()

    End Sub

    Public Sub Click_e8eb6b2e(ByVal e As Foxtable.ControlEventArgs)

        Forms("商品报损").Open()
        MainTable = Tables("商品报损")

        ' Only unaudited 报损 rows are shown.
        Tables("商品报损").Filter = "是否审核 = False"

    End Sub

    Public Sub Click_e92fb149(ByVal e As Foxtable.ControlEventArgs)

        Tables("商品资料").AddNew()
        Forms("添加商品").Open()

    End Sub

    Public Sub Click_e9bae73e(ByVal e As Foxtable.ControlEventArgs)

        ' Reject discards unsaved changes on the current employee row before the form closes.
        GlobalProperties.Tables("员工信息").Current.Reject()
        GlobalProperties.Forms("添加员工").Close()

    End Sub

    Public Sub Click_ea0cc227(ByVal e As Foxtable.ControlEventArgs)

        Dim TableRow As Row = Tables("商品报损").Current
        ' Deletion follows the same rule as editing: the table must have rows and the current row
        ' must be unaudited.
        If (GlobalProperties.Tables("商品报损").Rows.Count > 0) AndAlso (TableRow("是否审核") = False) Then
            Tables("商品报损").Current.Locked = False
            Tables("商品报损").Current.Delete()
        End If

    End Sub

    Public Sub Click_ea11cfb2(ByVal e As Foxtable.ControlEventArgs)

        Dim tree1 As WinForm.TreeView = e.Form.Controls("TreeView1")
        Dim node As WinForm.TreeNode = tree1.SelectedNode
        ' Deletes the selected node, then focus returns to the tree.
        If node Is Nothing = False Then

            node.Delete()

        End If

        tree1.Select()

    End Sub

    Public Sub CheckedChanged_eb0a32cd(ByVal e As Foxtable.ControlEventArgs)

        Dim chk1 As Boolean = e.Form.Controls("CheckBox1").Checked
        ' The text is never empty, so the filter is always set. An unticked box shows rows with
        ' 是否审核 = False.
        Dim strRes As String = "是否审核 = " & chk1

        If strRes > "" Then
            Tables("商品报溢").Filter = strRes
        End If


    End Sub



End Module
