' Holds the button, tree and form event handlers for a Foxtable inventory and customer app. Search
' buttons turn a ComboBox field name and a TextBox value into a filter on a table. Approving a
' split moves stock between rows of 商品资料. Other handlers open, close, lock, unlock or delete the
' current row of a table. Option Compare Text makes the string comparisons here, including Select
' Case on field names and the `str > ""` test, ignore case.
Option Compare Text
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Interop.Excel
Imports System.Math
Imports System.Data.Odbc
Imports System.Linq
Imports Foxtable
Imports Foxtable.Interface
Partial Public Module UserCode
    ''' <summary>
    ''' Builds an equality filter on 客户基本资料 from the chosen field and typed value. Each Case doubles
    ''' single quotes so a value such as O'Brien stays inside the quoted literal. An empty box turns
    ''' filtering off and leaves str unset. A field name matching no Case changes nothing.
    ''' </summary>
    Public Sub Click_6ea335b1(ByVal e As Foxtable.ControlEventArgs) '按钮 Click 
        Dim str As String
        Dim lx As String = e.Form.Controls("ComboBox1").value '查询条件名称
        Dim tj As Object = e.Form.Controls("TextBox1")    '查询条件值
        Select Case lx
            Case "客户名称"
                If tj.Value IsNot Nothing Then
                    str = "客户名称 = '" & Replace(tj.Value, "'", "''") & "'"
                Else
                    Tables("客户基本资料").ApplyFilter = False
                End If
            Case "联系电话"
                If tj.Value IsNot Nothing Then
                    str = "联系电话 = '" & Replace(tj.Value, "'", "''") & "'"
                Else
                    Tables("客户基本资料").ApplyFilter = False
                End If
            Case "所属区域"
                If tj.Value IsNot Nothing Then
                    str = "所属区域 = '" & Replace(tj.Value, "'", "''") & "'"
                Else
                    Tables("客户基本资料").ApplyFilter = False
                End If
            Case "客户类型"
                If tj.Value IsNot Nothing Then
                    str = "客户类型 = '" & Replace(tj.Value, "'", "''") & "'"
                Else
                    Tables("客户基本资料").ApplyFilter = False
                End If
            Case "客户阶段"
                If tj.Value IsNot Nothing Then
                    str = "客户阶段 = '" & Replace(tj.Value, "'", "''") & "'"
                Else
                    Tables("客户基本资料").ApplyFilter = False
                End If
            Case "客户来源"
                If tj.Value IsNot Nothing Then
                    str = "客户来源 = '" & Replace(tj.Value, "'", "''") & "'"
                Else
                    Tables("客户基本资料").ApplyFilter = False
                End If
            Case "折扣等级"
                If tj.Value IsNot Nothing Then
                    str = "折扣等级 = '" & Replace(tj.Value, "'", "''") & "'"
                Else
                    Tables("客户基本资料").ApplyFilter = False
                End If
            Case "客户分类"
                If tj.Value IsNot Nothing Then
                    str = "客户分类 = '" & Replace(tj.Value, "'", "''") & "'"
                Else
                    Tables("客户基本资料").ApplyFilter = False
                End If
        End Select
        ' Only the local reference is cleared; the TextBox control itself is untouched.
        tj = Nothing

        ' str is still Nothing when the box was empty or no Case matched, and Nothing compares as
        ' an empty string, so the Filter is set only when a condition was built.
        If str > "" Then
            Tables("客户基本资料").Filter = str '筛选表信息
        End If
    End Sub

    Public Sub Click_6f703b6f(ByVal e As Foxtable.ControlEventArgs) '按钮 Click 
        ' Reject discards the unsaved edits on the current contact row before the form closes.
        Tables("相关联系人").Current.Reject()
        Forms("添加联系人").Close()
    End Sub

    Public Sub NodeMouseDoubleClick_6fae94af(ByVal e As Foxtable.TreeViewEventArgs) 'TreeView NodeMouseDoubleClick 
        ' The warehouse comes from the 调拨明细 form, not from the tree's own form, so that form must
        ' be open when a node is double-clicked.
        Dim ck As String = Forms("调拨明细").Controls("ComboBox1").value
        '仓库名称
        Dim productType As String = e.Node.text

        '给树形左边定位
        '定位商品资料表
        If e.Node.Level = 0 Then

            ' Double-clicking a root node lists every product in the chosen warehouse.
            Tables("调拨商品_Table1").Filter = "[仓库ID] = '" & ck & "'"
        Else
            ' A deeper node's text is taken as the product type, and both type and warehouse must
            ' match.
            Tables("调拨商品_Table1").Filter = "[商品类型] = '" & productType & "' And [仓库ID] = '" & ck & "'"
        End If
    End Sub

    ''' <summary>
    ''' Works like the customer search but against 商品资料. The 所属仓库 choice maps onto the 仓库ID column.
    ''' The value is placed between quotes as typed.
    ''' </summary>
    Public Sub Click_6fb9bc0b(ByVal e As Foxtable.ControlEventArgs) '按钮 Click 
        Dim str As String
        Dim lx As String = e.Form.Controls("ComboBox1").value '查询条件名称
        Dim tj As Object = e.Form.Controls("TextBox1")    '查询条件值
        Select Case lx
            Case "商品编号"
                If tj.Value IsNot Nothing Then
                    str = "商品编号 = '" & tj.Value & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If
            Case "商品名称"
                If tj.Value IsNot Nothing Then
                    str = "商品名称 = '" & tj.Value & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If
            Case "所属仓库"
                If tj.Value IsNot Nothing Then
                    str = "仓库ID = '" & tj.Value & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If
            Case "条形码"
                If tj.Value IsNot Nothing Then
                    str = "条形码 = '" & tj.Value & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If
            Case "拼音码"
                If tj.Value IsNot Nothing Then
                    str = "拼音码 = '" & tj.Value & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If
        End Select
        tj = Nothing

        If str > "" Then
            Tables("商品资料").Filter = str '筛选表信息
        End If
    End Sub

    Public Sub Click_711e0253(ByVal e As Foxtable.ControlEventArgs) '按钮 Click 
        ' Both warehouses on the current transfer row must be filled in before the product picker
        ' form opens.
        If Tables("商品调拨").Current.IsNull("调出仓库") = True Then
            MessageBox.Show("调出仓库不能为空!")
            Return
        End If
        If Tables("商品调拨").Current.IsNull("调入仓库") = True Then
            MessageBox.Show("调入仓库不能为空!")
            Return
        Else

            Forms("调拨商品").Open()
        End If
    End Sub

    Public Sub Click_7126c41f(ByVal e As Foxtable.ControlEventArgs) '按钮 Click 
        Dim tbl As Foxtable.Table = Tables("转账信息")
        Dim group As SubtotalGroup
        ' Clearing the existing groups first keeps repeated clicks from stacking duplicate
        ' subtotal levels.
        tbl.SubtotalGroups.Clear()
        tbl.GroupAboveData = True
        tbl.TreeVisible = True
        tbl.SpillNode = True

        'From这一行生成默认的年度分组（如果不需要，可以删除）
        group = New SubtotalGroup()
        '设置分组统计方式
        group.Aggregate = Foxtable.AggregateEnum.Sum
        '设置分组字段
        group.GroupOn = "操作日期"
        '设置统计列
        group.TotalOn = "金额"
        ' {0} is replaced by the year of each group. Rows from two different years therefore give
        ' two subtotal rows, each summing 金额.
        group.Caption = "{0}年 小计"
        '设置要分组的日期型部分
        group.DateGroup = Foxtable.DateGroupEnum.Year
        '添加分组到表格
        tbl.SubtotalGroups.Add(group)
        tbl.Subtotal()
        tbl.ResumeRedraw()
        ' Scrolls the grid to the last entry reported by Rows.Count(True).
        tbl.ShowCell(tbl.Rows.Count(True) - 1, 0)
    End Sub

    Public Sub Click_7128946e(ByVal e As Foxtable.ControlEventArgs) '按钮 Click 
        '打开表单
        Forms("入库单信息").Open()
        '设置主表格
        MainTable = Tables("入库单信息")
        '定位表格
        Tables("入库单信息").Filter = "是否审核 = False" '筛选表信息
    End Sub

    Public Sub Enter_7141ec79(ByVal e As Foxtable.ControlEventArgs) '按钮 Enter
        Dim dw As Foxtable.WinForm.ComboBox
        dw = e.Form.Controls("ComboBox2")
        ' Refills the unit dropdown from the 单位 column each time the control is entered, so units
        ' added since the form opened appear.
        dw.ComboList = Foxtable.DataTables("商品资料").GetComboListString("单位")
    End Sub

    Public Sub Click_71ad1ad4(ByVal e As Foxtable.ControlEventArgs) '按钮 Click 
        '打开表单
        Forms("出库单信息").Open()
        '设置主表格
        MainTable = Tables("出库单信息")
    End Sub
    '审核拆分单
    Public Sub Click_723e4920(ByVal e As Foxtable.ControlEventArgs) '按钮 Click 
        ' Only users with the 审核 role can approve; anyone else gets a message and nothing changes.
        If User.IsRole("审核") Then

            Dim row As Foxtable.Row = Tables("商品拆分").Current
            '当前行信息
            Dim detail As Foxtable.DataRow
            ' 通过拆分单号查找到商品拆分行
            Dim details As List(Of Foxtable.DataRow)
            ' The split is marked approved and Button7 disabled before the stock moves.
            row("是否审核") = True
            e.Form.Controls("Button7").Enabled = (False)
            ' The split number is read as an Integer, so the filters below compare it without
            ' quotes.
            Dim ddh As Integer = e.Form.Controls("TextBox1").value
            '定位商品拆分
            details = Foxtable.DataTables("拆分明细").Select("拆分单号 =" & ddh)
            Dim splitRow As Foxtable.DataRow = Foxtable.DataTables("商品拆分").Find("拆分单号 =" & ddh, "", 0)
            '定位商品资料
            Dim sourceRow As Foxtable.DataRow = Foxtable.DataTables("商品资料").Find("[仓库ID]  = '" & splitRow("仓库ID") & "'And [商品编号] = '" & splitRow("商品编号") & "'", "", 0)
            If Not sourceRow Is Nothing Then
                With sourceRow
                    .Item("库存数量") -= splitRow("数量")
                End With
            End If

            ' Saving happens only inside this branch. With no detail rows, the approval flag and
            ' the source stock change stay unsaved here.
            If details.Count > 0 Then
                For Each detail In details
                    '定位商品资料
                    Dim partRow As Foxtable.DataRow = Foxtable.DataTables("商品资料").Find("[仓库ID]  = '" & splitRow("仓库ID") & "'And [商品编号] = '" & detail("货品编号") & "'", "", 0)

                    If Not partRow Is Nothing Then
                        With partRow
                            .Item("库存数量") += detail("数量")
                        End With
                    End If
                Next
                ' Products are saved first, then the details, then the split row carrying the
                ' approval flag.
                Foxtable.DataTables("商品资料").Save()
                Foxtable.DataTables("拆分明细").Save()
                Foxtable.Tables("商品拆分").Current.Save()
            End If
            '如果没有审核权限
        Else
            MessageBox.Show("你无审核权限!")
            Exit Sub
        End If
    End Sub

    Public Sub Click_73249eaa(ByVal e As Foxtable.ControlEventArgs) '按钮 Click 
        Forms("授权").Open()
    End Sub

    Public Sub Click_73bb6629(ByVal e As Foxtable.ControlEventArgs) '按钮 Click 
        Dim str As String
        Dim lx As String = e.Form.Controls("ComboBox1").value '查询条件名称
        Dim tj As Object = e.Form.Controls("TextBox1")    '查询条件值
        Select Case lx
            Case "商品编号"
                If tj.Value IsNot Nothing Then
                    str = "商品编号 = '" & tj.Value & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If
            Case "商品名称"
                If tj.Value IsNot Nothing Then
                    str = "商品名称 = '" & tj.Value & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If
            Case "所属仓库"
                If tj.Value IsNot Nothing Then
                    str = "仓库ID = '" & tj.Value & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If
            Case "条形码"
                If tj.Value IsNot Nothing Then
                    str = "条形码 = '" & tj.Value & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If
            Case "拼音码"
                If tj.Value IsNot Nothing Then
                    str = "拼音码 = '" & tj.Value & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If
        End Select
        tj = Nothing

        If str > "" Then
            Tables("商品资料").Filter = str '筛选表信息
        End If
    End Sub

    Public Sub Click_73d0eaad(ByVal e As Foxtable.ControlEventArgs) '按钮 Click 
        ' The customer name and category must both be filled. The current user's name is then
        ' written to 业务员, the row is saved and locked, and the form closes.
        Dim row As Foxtable.Row = Tables("客户基本资料").Current
        If Tables("客户基本资料").Current.IsNull("客户名称") = True Then
            MessageBox.Show("客户名称不能为空!")
            Exit Sub
        End If
        If Tables("客户基本资料").Current.IsNull("客户分类") = True Then
            MessageBox.Show("客户分类不能为空!")
            Exit Sub
        Else
            row("业务员") = User.Name
            Tables("客户基本资料").Current.Save()
            Tables("客户基本资料").Current.Locked = True
            Forms("添加客户").Close()
        End If
    End Sub

    Public Sub Click_74d7a7cd(ByVal e As Foxtable.ControlEventArgs) '按钮 Click 
        If Tables("商品资料").Rows.Count > 0 Then
            ' The row is unlocked first so the delete can act on a row that was locked when it was
            ' saved.
            Tables("商品资料").Current.Locked = False
            Tables("商品资料").Current.Delete()
        End If
    End Sub

    Public Sub Click_7556136a(ByVal e As Foxtable.ControlEventArgs) '按钮 Click 
        If Tables("存取款信息").Rows.Count > 0 Then
            ' Unlocking before the form opens lets the current deposit or withdrawal row be edited
            ' there.
            Tables("存取款信息").Current.Locked = False
            Forms("添加存取款").Open()
        End If
    End Sub
    '删除拆分单


    Public Sub Click_7605a82f(ByVal e As Foxtable.ControlEventArgs) '按钮 Click
        Dim row As Foxtable.Row = Tables("商品拆分").Current

        ' Deletes only when the table has rows and the current split is not yet approved; approved
        ' splits stay.
        If Tables("商品拆分").Rows.Count > 0 AndAlso row("是否审核") = False Then
            Tables("商品拆分").Current.Locked = False
            Tables("商品拆分").Current.Delete()

        End If
    End Sub

    Public Sub Click_7616814d(ByVal e As Foxtable.ControlEventArgs) '按钮 Click 

        '表格和条码需使用net20sp1模式
        If Functions.Execute("net20sp1") = False Then

        Else
            Dim templetPath As String = ProjectPath & "Attachments\报溢单.xls"
            Dim filePath As String = ProjectPath & "Reports\报溢单.xls"


            Dim book As New Foxtable.XLS.Book(templetPath)
            ' Build fills the template in Attachments and saves the result under Reports,
            ' overwriting any earlier file of that name.
            book.Build()

            book.Save(filePath)


            '创建一个Excel程序
            Dim app As New Microsoft.Office.Interop.Excel.Application

            '打开文件
            Dim workbook As Microsoft.Office.Interop.Excel.Workbook = app.Workbooks.Open(filePath)

            '获取第一个工作表
            Dim sheet As Microsoft.Office.Interop.Excel.Worksheet = workbook.Worksheets(1)


            '让Excel处于可见状态
            app.Visible = True


            '打开打印预览
            sheet.PrintPreview()

            '退出Excel
            app.Quit()
        End If
    End Sub

    Public Sub AfterLoad_76c68d73(ByVal e As Foxtable.FormEventArgs) '表单 AfterLoad 
        'TreeView1加载外设文件
        '定义TreeView组件
        Dim tv As Foxtable.WinForm.TreeView
        '通过Controls集合获取TreeView组件
        tv = e.Form.Controls("TreeView1")

        '文件名
        Dim fileName As String
        ' The tree layout is read from Product.foxtr in the project folder. If that file is
        ' absent, the tree keeps whatever it was designed with.
        fileName = ProjectPath & "Product.foxtr"
        '加载文件的内容
        If FileSys.FileExists(fileName) Then
            tv.Load(fileName)
        End If
    End Sub

    Public Sub Click_77e35224(ByVal e As Foxtable.ControlEventArgs) '按钮 Click 
        ' Only an unapproved split is deleted; afterwards Button5 is disabled and Button8 enabled.
        If Tables("商品拆分").Rows.Count > 0 AndAlso Tables("商品拆分").Current("是否审核") = False Then
            ' As in the product delete, the row is unlocked so Delete can act on it.
            Tables("商品拆分").Current.Locked = False
            Tables("商品拆分").Current.Delete()
            e.Form.Controls("Button5").Enabled = (False)
            e.Form.Controls("Button8").Enabled = (True)
        End If

    End Sub
End Module
