Imports System.Linq
Imports Foxtable
Imports Xunit

' The slips of issues 10, 16 and 19: the dashboard counters of 基础数据, the row-count guards on empty
' tables, the backup's file, the customer added from the navigation form, the document forms'
' buttons and the order total box.
Public Class SlipTests

    <Fact>
    Public Sub CountersReadTheirOwnFlagsAndShowZero()
        Dim folder = OpenProject()
        ' Both outbound orders are unsettled and only one is shipped. The expected counts are 2
        ' for 订单未结账 and 1 for 订单未出库; the inbound pair below gives 2 and 1 the same way.
        AddRow("出库单信息", "出库单号", 1, "是否结账", False, "是否出库", True)
        AddRow("出库单信息", "出库单号", 2, "是否结账", False, "是否出库", False)
        AddRow("入库单信息", "入库单号", 1, "是否结账", False, "是否入库", True)
        AddRow("入库单信息", "入库单号", 2, "是否结账", False, "是否入库", False)
        OpenProject("管理员", folder)
        Dim form = GlobalProperties.Forms("基础数据")
        Assert.Equal(2, form.Controls("订单未结账").Value)
        Assert.Equal(1, form.Controls("订单未出库").Value)
        Assert.Equal(2, form.Controls("采购未结账").Value)
        Assert.Equal(1, form.Controls("采购未入库").Value)
        ' The last unapproved damage report is deleted: the refresh and the next load show 0.
        Dim loss = AddRow("商品报损", "是否审核", False)
        ' The first refresh counts the single unapproved report. After the report is deleted, the
        ' same refresh must drop the count to 0 rather than keep the old value.
        Host.Raise("Click_a450acce")
        Assert.Equal(1, form.Controls("报损未审核").Value)
        loss.Delete()
        ' Save writes the deletion through, so the reload below reads a table with no unapproved
        ' reports.
        loss.Save()
        Host.Raise("Click_a450acce")
        Assert.Equal(0, form.Controls("报损未审核").Value)
        OpenProject("管理员", folder)
        Assert.Equal(0, GlobalProperties.Forms("基础数据").Controls("报损未审核").Value)
    End Sub

    <Theory>
    <InlineData("Click_1b768567", "已审核单据不能删除!!")>
    <InlineData("Click_ef01cc11", "已审核单据不能修改!!")>
    <InlineData("Click_e378b902", Nothing)>
    <InlineData("Click_ea0cc227", Nothing)>
    <InlineData("Click_f46c2a1c", Nothing)>
    Public Sub RowCountGuardHoldsOnAnEmptyTable(handler As String, message As String)
        OpenProject()
        ' Messages gathers every text shown while the handler runs. A Nothing message means the
        ' handler must run on the empty table without showing anything.
        Dim texts = Messages(Sub() Host.Raise(handler))
        Assert.Equal(If(message Is Nothing, New String() {}, {message}), texts)
    End Sub

    ' The user types a path into the backup's save dialog and saves.
    <Fact>
    Public Sub BackupCopiesTheDatabase()
        ' The copy is written inside the project folder next to JXC.mdb, so that comparing the two
        ' files needs no other path.
        Dim folder = OpenProject(), copy = folder & "b.mdb"
        ' Host.Raise blocks inside the modal save dialog. A WinForms timer still ticks on the UI
        ' thread during that modal loop, so every 50 ms it looks for the dialog, types the copy
        ' path into the combo box that shows the .mdb name, and presses the accept button.
        Using timer As New Windows.Forms.Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       For Each f In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).Where(Function(x) x.GetType().Name = "DialogForm").ToList()
                                           f.Controls.OfType(Of Windows.Forms.ComboBox).First(Function(c) c.Text.EndsWith(".mdb")).Text = copy
                                           f.AcceptButton.PerformClick()
                                       Next
                                   End Sub
            timer.Start()
            Assert.Equal({"备份数据保存成功!" & copy}, Messages(Sub() Host.Raise("Click_4dd78c5a")))
        End Using
        ' The two files must be byte for byte equal, which proves the backup copies the whole
        ' database.
        Assert.Equal(IO.File.ReadAllBytes(folder & "JXC.mdb"), IO.File.ReadAllBytes(copy))
    End Sub

    <Fact>
    Public Sub CustomerAddedFromNavigationSavesWithSalesman()
        Dim folder = OpenProject()
        ' The navigation button opens 添加客户 on a new 客户基本资料 row, which is then edited through
        ' Tables(...).Current.
        Host.Raise("Click_6c0d396b")
        Dim r = Tables("客户基本资料").Current
        r("客户名称") = "C"
        r("客户分类") = "K"
        Forms("添加客户").Controls("ComboBox1").Value = "批发"
        ' An empty message list means the save passed its checks and showed no error or
        ' confirmation.
        Assert.Empty(Messages(Sub() Host.Raise("Click_73d0eaad")))
        OpenProject("管理员", folder)
        Dim saved = DataTables("客户基本资料").DataRows.Single()
        ' 业务员 takes the logged-in user's name, 客户类型 takes the value from ComboBox1, and 客户ID is 1
        ' because this is the only customer.
        Assert.Equal({"管理员", "批发", "1"}, {saved("业务员"), saved("客户类型"), CStr(saved("客户ID"))})
    End Sub

    ' 拆分管理's Button5 saves the split; 盘点管理's Button8, enabled by its save, starts the next stocktake.
    <Fact>
    Public Sub DocumentFormButtonsSaveAndStartNew()
        OpenProject()
        Host.Raise("Click_8e6fc881")
        AddRow("拆分明细", "拆分单号", 1, "货品编号", "B", "数量", 1)
        Dim c = Forms("拆分管理").Controls
        ' After the save, Button5 must be disabled so the same split cannot be saved twice.
        Assert.Equal({"已保存!!"}, Messages(Sub() c("Button5").PerformClick()))
        Assert.False(c("Button5").Enabled)
        Host.Raise("Click_3565c288")
        AddRow("盘点明细", "盘点单号", 1, "货品编号", "B")
        c = Forms("盘点管理").Controls
        Assert.Equal({"已保存!!"}, Messages(Sub() c("Button5").PerformClick()))
        ' Button8 is enabled only by the save. The new stocktake it starts gets number 2, one past
        ' the saved stocktake 1.
        c("Button8").PerformClick()
        Assert.Equal(2, Tables("库存盘点").Current("盘点单号"))
    End Sub

    ' An unapproved order opened again from its list and saved unchanged keeps its total.
    <Theory>
    <InlineData("Click_ef01cc11", "Click_5508aed7", "入库单信息", "入库单号", "实付总金额", "入库单明细", "采购单ID")>
    <InlineData("Click_5477edb3", "Click_c57621f6", "出库单信息", "出库单号", "实收总金额", "出库单明细", "出库单号")>
    Public Sub OrderSavedUnchangedKeepsItsTotal(edit As String, save As String, table As String, num As String, total As String, lines As String, lineNum As String)
        Dim folder = OpenProject()
        ' The header total and 欠款金额 are set to 2.5 and the line's 总金额 matches them. Any rounding
        ' to a whole number, or any recomputation that disagrees with the line, would change the
        ' saved "2.5|2.5".
        AddRow(table, num, 1, total, 2.5, "欠款金额", 2.5)
        AddRow(lines, lineNum, 1, "总金额", 2.5)
        OpenProject("管理员", folder)
        Host.Raise(edit)
        Assert.Equal({"已保存!!"}, Messages(Sub() Host.Raise(save)))
        OpenProject("管理员", folder)
        Dim saved = DataTables(table).DataRows.Single()
        Assert.Equal("2.5|2.5", saved(total) & "|" & saved("欠款金额"))
    End Sub

End Class
