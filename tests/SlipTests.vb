Imports System.Linq
Imports Foxtable
Imports Xunit

' The slips of issues 10 and 16: the dashboard counters of 基础数据, the row-count guards on empty
' tables, the backup's file and the customer added from the navigation form.
Public Class SlipTests

    <Fact>
    Public Sub CountersReadTheirOwnFlagsAndShowZero()
        Dim folder = OpenProject()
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
        Host.Raise("Click_a450acce")
        Assert.Equal(1, form.Controls("报损未审核").Value)
        loss.Delete()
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
        Dim texts = Messages(Sub() Host.Raise(handler))
        Assert.Equal(If(message Is Nothing, New String() {}, {message}), texts)
    End Sub

    ' The user types a path into the backup's save dialog and saves.
    <Fact>
    Public Sub BackupCopiesTheDatabase()
        Dim folder = OpenProject(), copy = folder & "b.mdb"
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
        Assert.Equal(IO.File.ReadAllBytes(folder & "JXC.mdb"), IO.File.ReadAllBytes(copy))
    End Sub

    <Fact>
    Public Sub CustomerAddedFromNavigationSavesWithSalesman()
        Dim folder = OpenProject()
        Host.Raise("Click_6c0d396b")
        Dim r = Tables("客户基本资料").Current
        r("客户名称") = "C"
        r("客户分类") = "K"
        Forms("添加客户").Controls("ComboBox1").Value = "批发"
        Assert.Empty(Messages(Sub() Host.Raise("Click_73d0eaad")))
        OpenProject("管理员", folder)
        Dim saved = DataTables("客户基本资料").DataRows.Single()
        Assert.Equal({"管理员", "批发", "1"}, {saved("业务员"), saved("客户类型"), CStr(saved("客户ID"))})
    End Sub

End Class
