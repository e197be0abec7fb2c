' Foxtable form event handlers that filter tables by a field picked in a combo box, open forms and
' set the main table, add or delete rows, build a weekly cross-table, confirm outbound orders by
' lowering stock, and copy the database file as a backup. The handlers keep no state of their own
' and share data only through GlobalProperties tables and forms. For example, the cross-table
' handler writes a table name into the 返回 form's Label1, and the return handler later reads it to
' restore the main table. Option Compare Text makes string tests case-insensitive, including the
' Select Case on field names and sl > "".
Option Compare Text
Imports Foxtable

Partial Public Module UserCode
    ''' <summary>
    ''' ComboBox1 picks the column to match and TextBox1 supplies the value. Single quotes are
    ''' doubled, so O'Neil becomes 收款人 = 'O''Neil'. When the text box value is Nothing, filtering on
    ''' 销售收款 is switched off and no expression is built. When the combo text matches no case, sl
    ''' stays Nothing and the view is left as it was.
    ''' </summary>
    Public Sub Click_401b0cd3(ByVal e As Foxtable.ControlEventArgs) '销售收款过滤

        Dim sl As String
        Dim fi As String = e.Form.Controls("ComboBox1").value
        '获取过滤值
        Dim Cr = e.Form.Controls("TextBox1")

        '设置视图过滤

        Select Case fi
            Case "收款项目"
                If Cr.Value IsNot Nothing Then
                    sl = "收款项目 = '" & Replace(Cr.Value, "'", "''") & "'"
                Else
                    GlobalProperties.Tables("销售收款").ApplyFilter = False
                End If

            Case "收款人"
                If Cr.Value IsNot Nothing Then
                    sl = "收款人 = '" & Replace(Cr.Value, "'", "''") & "'"
                Else
                    GlobalProperties.Tables("销售收款").ApplyFilter = False
                End If

            Case "付款人"
                If Cr.Value IsNot Nothing Then
                    sl = "付款人 = '" & Replace(Cr.Value, "'", "''") & "'"
                Else
                    GlobalProperties.Tables("销售收款").ApplyFilter = False
                End If


        End Select


        Cr = Nothing

        '刷新视图
        If sl > "" Then
            ' In VB a Nothing string compares equal to "", so sl > "" is False unless a case above
            ' built an expression. The filter is therefore replaced only when there is a value to
            ' match.
            GlobalProperties.Tables("销售收款").Filter = sl


        End If

    End Sub

    ''' <summary>
    ''' Builds a cross-table named 入库单统计 from 入库单信息, shows it through the 返回 form, and stores 入库单信息
    ''' in that form's Label1 so the return handler (Click_4aa29777) can switch the main table back.
    ''' </summary>
    Public Sub Click_401ce30b(ByVal e As Foxtable.ControlEventArgs) '入库统计分析' 入库单统计

        '创建交叉表
        Dim cb As CrossTableBuilder = New CrossTableBuilder("入库单统计", GlobalProperties.DataTables("入库单信息"))

        ' 日期 is grouped by week under the caption 周. The two VGroups definitions then split the
        ' figures by 仓库ID and by 入库单类型, in that order.
        cb.HGroups.AddDef("日期", DateGroupEnum.Week, "周")
        cb.VGroups.AddDef("仓库ID")
        cb.VGroups.AddDef("入库单类型")
        cb.Totals.AddDef("实付总金额", "实付总金额")
        cb.Totals.AddDef("欠款金额", "欠款金额")
        '添加统计项
        cb.HorizontalTotal = True
        cb.VerticalTotal = True

        ' Adds percentage columns in both directions on top of the totals.
        cb.HorizontalProportion = True    '横向百分比
        cb.VerticalProportion = True    '纵向百分比
        cb.Build()    '交叉表开始生成
        ' The built table must become the main table before the 返回 form is opened and its label is
        ' filled in.
        GlobalProperties.MainTable = GlobalProperties.Tables("入库单统计")
        GlobalProperties.Forms("返回").OpenTo("入库单统计", Integer.MaxValue)

        '显示说明
        Dim lb As WinForm.Label = GlobalProperties.Forms("返回").Controls("Label1")
        lb.Text = "入库单信息"

        GlobalProperties.Forms("返回").Controls("TextBox1").Value = "提示: 统计各周入库单支出总金额和欠款金额,并计算各周的环比和同比增长率,以及该周占全年入库单的比例."
        GlobalProperties.MainTable.Focus()

    End Sub

    Public Sub Click_40509dd4(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Tables("商品资料").AddNew()
        GlobalProperties.Forms("添加商品").Open(Integer.MaxValue, Integer.MaxValue)

    End Sub

    ''' <summary>
    ''' AndAlso means the current row's 是否审核 is read only when the table has rows. Only unaudited
    ''' rows are deleted. The lock is cleared first so Delete can act on a locked row.
    ''' </summary>
    Public Sub Click_40632c77(ByVal e As Foxtable.ControlEventArgs) '删除商品整合中的商品

        Dim dr1 As Row = GlobalProperties.Tables("商品整合").Current
        If GlobalProperties.Tables("商品整合").Rows.Count > 0 AndAlso dr1("是否审核") = False Then
            GlobalProperties.Tables("商品整合").Current.Locked = False
            GlobalProperties.Tables("商品整合").Current.Delete()
        End If
    End Sub

    ''' <summary>
    ''' Gives only the 出库管理 picture box a Fixed3D border and clears the border on the other seven,
    ''' so one navigation image looks selected. It then switches TabControl1 to index 3.
    ''' </summary>
    Public Sub Click_4211e2a0(ByVal e As Foxtable.ControlEventArgs)

        '获取控件引用
        Dim PnBox As WinForm.PictureBox = e.Form.Controls("系统提醒")
        PnBox.BorderStyle = BorderStyle.None
        Dim PnBox1 As WinForm.PictureBox = e.Form.Controls("出库管理")
        PnBox1.BorderStyle = BorderStyle.Fixed3D
        Dim PnBox2 As WinForm.PictureBox = e.Form.Controls("基础数据")
        PnBox2.BorderStyle = BorderStyle.None
        Dim PnBox3 As WinForm.PictureBox = e.Form.Controls("入库管理")
        PnBox3.BorderStyle = BorderStyle.None
        Dim PnBox4 As WinForm.PictureBox = e.Form.Controls("库存管理")
        PnBox4.BorderStyle = BorderStyle.None
        Dim PnBox5 As WinForm.PictureBox = e.Form.Controls("财务管理")
        PnBox5.BorderStyle = BorderStyle.None
        Dim PnBox6 As WinForm.PictureBox = e.Form.Controls("统计报表")
        PnBox6.BorderStyle = BorderStyle.None
        Dim PnBox7 As WinForm.PictureBox = e.Form.Controls("系统管理")
        PnBox7.BorderStyle = BorderStyle.None

        e.Form.Controls("TabControl1").SelectedIndex = 3
    End Sub

    Public Sub Click_421bd9b9(ByVal e As Foxtable.ControlEventArgs) '出库管理窗体'出库单信息'

        ' The form is opened before 出库单信息 is made the main table and filtered.
        GlobalProperties.Forms("出库单信息").Open(Integer.MaxValue, Integer.MaxValue) ' 强调
        GlobalProperties.MainTable = GlobalProperties.Tables("出库单信息")  '查看出库历史

        ' Only unshipped orders are listed.
        GlobalProperties.Tables("出库单信息").Filter = "是否出库 = False"
    End Sub

    ''' <summary>
    ''' Unlike the 商品整合 delete, this deletes the current 整合明细 row whenever the table has any rows,
    ''' with no audit check. The lock is cleared first.
    ''' </summary>
    Public Sub Click_42acff77(ByVal e As Foxtable.ControlEventArgs) '删除整合明细

        If GlobalProperties.Tables("整合明细").Rows.Count > 0 Then
            GlobalProperties.Tables("整合明细").Current.Locked = False
            GlobalProperties.Tables("整合明细").Current.Delete()
        End If
    End Sub

    Public Sub Click_437e103a(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Forms("入库单信息").Open(Integer.MaxValue, Integer.MaxValue) ' 强调 '入库管理窗体
        GlobalProperties.MainTable = GlobalProperties.Tables("入库单信息")

    End Sub

    Public Sub Click_43a52ecc(ByVal e As Foxtable.ControlEventArgs)
        ' Runs the built-in quick-merge command on the current table.
        Syscmd.Table.QuickMerge()
    End Sub

    Public Sub Click_43d3148a(ByVal e As Foxtable.ControlEventArgs)

        GlobalProperties.Forms("转账汇总").Open(Integer.MaxValue, Integer.MaxValue)
        GlobalProperties.MainTable = GlobalProperties.Tables("转账信息")

    End Sub

    ''' <summary>
    ''' Loads the saved tree from Product.foxtr only if the file exists; Click_4adbb441 writes that
    ''' file. It then limits 报溢商品_Table1 to the warehouse chosen in the 报溢管理 form's ComboBox1,
    ''' doubling any quotes in the value.
    ''' </summary>
    Public Sub AfterLoad_44173a4a(ByVal e As Foxtable.FormEventArgs)    '报溢管理窗体

        Dim tv As WinForm.TreeView = e.Form.Controls("TreeView1")

        Dim FilePath As String = GlobalProperties.ProjectPath & "Product.foxtr"
        If GlobalProperties.FileSys.FileExists(FilePath) Then
            tv.Load(FilePath)
        End If

        Dim warehouseId As String = GlobalProperties.Forms("报溢管理").Controls("ComboBox1").value
        GlobalProperties.Tables("报溢商品_Table1").Filter = "仓库ID = '" & Replace(warehouseId, "'", "''") & "'"

    End Sub

    Public Sub Click_44a4372e(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Tables("商品资料").AddNew()
        GlobalProperties.Forms("添加商品").Open(Integer.MaxValue, Integer.MaxValue)

    End Sub

    ''' <summary>
    ''' Only users in the 确认出库 role get past this check. The current 出库单信息 row is marked 是否出库 = True
    ''' and Button3 is disabled. Then, for each 出库单明细 row whose 出库单号 equals the number in TextBox5,
    ''' the handler subtracts that row's 数量 from 库存数量 in the 商品资料 row with the same 仓库ID (the
    ''' order's 调出仓库) and 商品编号 (the detail's 货品编号). For example, stock 10 and a detail quantity of 3
    ''' leave 7.
    ''' </summary>
    Public Sub Click_456806bc(ByVal e As Foxtable.ControlEventArgs)    '减少库存商品

        If GlobalProperties.User.IsRole("确认出库") Then

            Dim orderRow As Row = GlobalProperties.Tables("出库单信息").Current
            orderRow("是否出库") = True
            e.Form.Controls("Button3").Enabled = False

            Dim orderNo As Integer = e.Form.Controls("TextBox5").value
            ' The order number is an Integer, so it goes into the expression without quotes.
            Dim detailRows As List(Of Foxtable.DataRow) = GlobalProperties.DataTables("出库单明细").Select("出库单号 =" & orderNo)
            If detailRows.Count > 0 Then
                For Each dr1 As Foxtable.DataRow In detailRows
                    ' The empty sort string and index 0 take the first matching product row.
                    Dim FindRow As Foxtable.DataRow = GlobalProperties.DataTables("商品资料").Find("[仓库ID]  = '" & orderRow("调出仓库") & "'And [商品编号] = '" & dr1("货品编号") & "'", "", 0)
                    ' A detail row with no matching product in that warehouse is skipped, and
                    ' nothing is reported.
                    If Not FindRow Is Nothing Then
                        FindRow("库存数量") -= dr1("数量")
                    End If
                Next
            End If
        Else
            System.Windows.Forms.MessageBox.Show("你无确认出库权限!")
        End If
    End Sub

    ''' <summary>
    ''' Follows the same pattern as the sales-receipt filter, applied to 商品资料.
    ''' </summary>
    Public Sub Click_45e824b2(ByVal e As Foxtable.ControlEventArgs) '商品过滤

        Dim sl As String
        Dim fi As String = e.Form.Controls("ComboBox1").value
        '获取过滤值
        Dim Cr = e.Form.Controls("TextBox1")

        '设置视图过滤

        Select Case fi
            Case "商品编号"
                If Cr.Value IsNot Nothing Then
                    sl = "商品编号 = '" & Replace(Cr.Value, "'", "''") & "'"
                Else
                    GlobalProperties.Tables("商品资料").ApplyFilter = False
                End If

            Case "商品名称"
                If Cr.Value IsNot Nothing Then
                    sl = "商品名称 = '" & Replace(Cr.Value, "'", "''") & "'"
                Else
                    GlobalProperties.Tables("商品资料").ApplyFilter = False
                End If

            Case "所属仓库"
                If Cr.Value IsNot Nothing Then
                    ' The combo text 所属仓库 maps to the column 仓库ID, not to a column of the same
                    ' name.
                    sl = "仓库ID = '" & Replace(Cr.Value, "'", "''") & "'"
                Else
                    GlobalProperties.Tables("商品资料").ApplyFilter = False
                End If

            Case "条形码"
                If Cr.Value IsNot Nothing Then
                    sl = "条形码 = '" & Replace(Cr.Value, "'", "''") & "'"
                Else
                    GlobalProperties.Tables("商品资料").ApplyFilter = False
                End If

            Case "拼音码"
                If Cr.Value IsNot Nothing Then
                    sl = "拼音码 = '" & Replace(Cr.Value, "'", "''") & "'"
                Else
                    GlobalProperties.Tables("商品资料").ApplyFilter = False
                End If


        End Select


        Cr = Nothing

        '刷新视图
        If sl > "" Then
            GlobalProperties.Tables("商品资料").Filter = sl


        End If


    End Sub

    Public Sub Click_461b720a(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Forms("商品资料").Open(Integer.MaxValue, Integer.MaxValue)
        GlobalProperties.MainTable = GlobalProperties.Tables("商品资料")
    End Sub

    Public Sub Click_46af3193(ByVal e As Foxtable.ControlEventArgs)

        GlobalProperties.Forms("调拨统计").Open(Integer.MaxValue, Integer.MaxValue)
        GlobalProperties.MainTable = GlobalProperties.Tables("调拨明细")


    End Sub

    ''' <summary>
    ''' Follows the same steps as the 报溢 loader but filters 报损商品_Table1 by the 报损管理 form's
    ''' ComboBox1.
    ''' </summary>
    Public Sub AfterLoad_47de46c4(ByVal e As Foxtable.FormEventArgs) '报损管理窗体'

        Dim tv As WinForm.TreeView = e.Form.Controls("TreeView1")

        Dim FilePath As String = GlobalProperties.ProjectPath & "Product.foxtr"
        If GlobalProperties.FileSys.FileExists(FilePath) Then
            tv.Load(FilePath)
        End If

        Dim warehouseId As String = GlobalProperties.Forms("报损管理").Controls("ComboBox1").value
        GlobalProperties.Tables("报损商品_Table1").Filter = "仓库ID = '" & Replace(warehouseId, "'", "''") & "'"

    End Sub


    ''' <summary>
    ''' Loads the tree from Product1.foxtr instead of Product.foxtr, and applies no filter.
    ''' </summary>
    Public Sub AfterLoad_48c818c3(ByVal e As Foxtable.FormEventArgs)

        Dim tv As WinForm.TreeView = e.Form.Controls("TreeView1")

        Dim FilePath As String = GlobalProperties.ProjectPath & "Product1.foxtr"
        If GlobalProperties.FileSys.FileExists(FilePath) Then
            tv.Load(FilePath)
        End If

    End Sub

    ''' <summary>
    ''' Follows the same quote-doubling filter pattern, applied to 供应商信息.
    ''' </summary>
    Public Sub Click_48e1da1b(ByVal e As Foxtable.ControlEventArgs) '供应商信息过滤

        Dim sl As String
        Dim fi As String = e.Form.Controls("ComboBox1").value
        '获取过滤值
        Dim Cr = e.Form.Controls("TextBox1")

        '设置视图过滤

        Select Case fi
            Case "供应商名称"
                If Cr.Value IsNot Nothing Then
                    sl = "供应商名称 = '" & Replace(Cr.Value, "'", "''") & "'"
                Else
                    GlobalProperties.Tables("供应商信息").ApplyFilter = False
                End If

            Case "联系人"
                If Cr.Value IsNot Nothing Then
                    sl = "联系人 = '" & Replace(Cr.Value, "'", "''") & "'"
                Else
                    GlobalProperties.Tables("供应商信息").ApplyFilter = False
                End If

            Case "手机号"
                If Cr.Value IsNot Nothing Then
                    sl = "手机号 = '" & Replace(Cr.Value, "'", "''") & "'"
                Else
                    GlobalProperties.Tables("供应商信息").ApplyFilter = False
                End If

        End Select


        Cr = Nothing

        '刷新视图
        If sl > "" Then
            GlobalProperties.Tables("供应商信息").Filter = sl


        End If


    End Sub

    ''' <summary>
    ''' The 销售收款 form opens only for users in the 出库审核 role.
    ''' </summary>
    Public Sub Click_49e20616(ByVal e As Foxtable.ControlEventArgs) '销售收款
        If GlobalProperties.User.IsRole("出库审核") Then
            GlobalProperties.Forms("销售收款").Open(Integer.MaxValue, Integer.MaxValue)
        Else
            System.Windows.Forms.MessageBox.Show("你出库无审核权限!")
        End If
    End Sub

    Public Sub Click_49e4e1dd(ByVal e As Foxtable.ControlEventArgs) '添加转账

        GlobalProperties.Tables("转账信息").AddNew()
        GlobalProperties.Forms("添加转账").Open(Integer.MaxValue, Integer.MaxValue)

    End Sub

    ''' <summary>
    ''' Reads the table name that the cross-table handler left in Label1. An empty label falls back
    ''' to 调拨明细. The 返回 form is closed only after the main table has been set.
    ''' </summary>
    Public Sub Click_4aa29777(ByVal e As Foxtable.ControlEventArgs) '返回调拨明细

        Dim lb As WinForm.Label = e.Form.Controls("Label1")
        If lb.Text = "" Then
            GlobalProperties.MainTable = GlobalProperties.Tables("调拨明细")
        Else
            GlobalProperties.MainTable = GlobalProperties.Tables(lb.Text)
        End If

        GlobalProperties.Forms("返回").Close()

    End Sub

    Public Sub Click_4adbb441(ByVal e As Foxtable.ControlEventArgs)
        Dim tv As WinForm.TreeView = e.Form.Controls("TreeView1")

        Dim FilePath As String = GlobalProperties.ProjectPath & "Product.foxtr"
        ' Overwrites the Product.foxtr tree file that the AfterLoad handlers read on their next
        ' load.
        tv.Save(FilePath, False)
    End Sub

    Public Sub Click_4ae84910(ByVal e As Foxtable.ControlEventArgs)

        GlobalProperties.Tables("出库单信息").AddNew()
        GlobalProperties.Forms("出库单管理").Open(Integer.MaxValue, Integer.MaxValue)

    End Sub

    Public Sub Click_4c7e7fad(ByVal e As Foxtable.ControlEventArgs)
        ' Reject discards the uncommitted edits on the current 商品报损 row before the form closes.
        GlobalProperties.Tables("商品报损").Current.Reject()
        GlobalProperties.Forms("报损管理").Close()
    End Sub

    ''' <summary>
    ''' Rebuilds ComboBox2's list from the 所属区域 values of 客户基本资料 each time the control is entered,
    ''' so values added since the last visit are offered.
    ''' </summary>
    Public Sub Enter_4ca0f2c2(ByVal e As Foxtable.ControlEventArgs)

        Dim cb As WinForm.ComboBox = e.Form.Controls("ComboBox2")
        cb.ComboList = GlobalProperties.DataTables("客户基本资料").GetComboListString("所属区域", "", "")

    End Sub

    ''' <summary>
    ''' With no current order, the detail filter is turned off. Otherwise 收款明细_Table1 shows only
    ''' rows whose 出库单号 equals the current order's number, which is put in without quotes.
    ''' </summary>
    Public Sub AfterLoad_4d2a794d(ByVal e As Foxtable.FormEventArgs) '收款明细窗体'收款管理_收款明细 与 出库单信息 ' 关联收款明细表
        Dim Table1 = GlobalProperties.Tables("收款明细_Table1")
        Dim orderTable = GlobalProperties.Tables("出库单信息")
        If orderTable.Current Is Nothing = True Then    '兼容Foxtable6.0和5.3
            Table1.Filter = False
        Else
            Table1.Filter = "出库单号 = " & orderTable.Current("出库单号")
        End If
        orderTable = Nothing

    End Sub

    Public Sub Enter_4dcddb3d(ByVal e As Foxtable.ControlEventArgs)
        Dim cb As WinForm.ComboBox = e.Form.Controls("ComboBox2")
        cb.ComboList = GlobalProperties.DataTables("商品资料").GetComboListString("单位", "", "")
    End Sub


    ''' <summary>
    ''' Offers a save dialog whose default name follows the pattern yyyyMMdd-HHmmss.mdb, then copies
    ''' JXC.mdb from the project folder to the chosen path. Cancelling copies nothing.
    ''' </summary>
    Public Sub Click_4dd78c5a(ByVal e As Foxtable.ControlEventArgs)

        Dim strDate, strNewpath As String

        Dim dtToday As DateTime = DateTime.Today

        strDate = Format(dtToday, "yyyyMMdd")


        Dim dtNow As DateTime = DateTime.Now

        Dim strBakTime = Format(dtNow, "HHmmss")

        Dim objSaveFileDialog As New SaveFileDialog()

        objSaveFileDialog.Filter = "Access文件|*.mdb"


        Dim strProjectFilePath As String = GlobalProperties.ProjectPath & "JXC.mdb"

        ' The default name starts with a backslash, followed by the date part and the time part
        ' joined by a hyphen.
        strNewpath = "\" & strDate & "-" & strBakTime & ".mdb"

        objSaveFileDialog.FileName = strNewpath


        If objSaveFileDialog.ShowDialog() = DialogResult.OK Then

            strNewpath = objSaveFileDialog.FileName
            ' The True argument lets the copy replace a file that already exists at the chosen
            ' path.
            GlobalProperties.FileSys.CopyFile(strProjectFilePath, strNewpath, True)
            MessageBox.Show("备份数据保存成功!" & strNewpath)

        End If

    End Sub

End Module
