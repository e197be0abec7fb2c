Imports System.Linq
Imports Foxtable
Imports Xunit

' J1: the project opens through part 005 and each user loads the rows of its own group.
Public Class ProjectTests

    <Fact>
    Public Sub HeadquartersLoadsAllRowsOthersTheirOwn()
        Dim folder = OpenProject()
        Assert.True(IO.File.Exists(folder & "JXC.mdb"))
        AddRow("商品资料", "商品编号", "A1", "仓库ID", "WH01")
        AddRow("商品资料", "商品编号", "A2", "仓库ID", "WH02")
        AddRow("客户基本资料", "客户名称", "甲", "业务员", "仓管员")
        AddRow("客户基本资料", "客户名称", "乙", "业务员", "管理员")
        AddRow("员工信息", "姓名", "张", "所属区域", "WH01")
        AddRow("员工信息", "姓名", "李", "所属区域", "总部")
        OpenProject("管理员", folder)
        Assert.Equal(2, GlobalProperties.DataTables("商品资料").DataRows.Count)
        OpenProject("仓管员", folder)
        Assert.Equal({"A1"}, GlobalProperties.DataTables("商品资料").DataRows.Select(Function(r) CStr(r("商品编号"))))
        Assert.Equal({"甲"}, GlobalProperties.DataTables("客户基本资料").DataRows.Select(Function(r) CStr(r("客户名称"))))
        Assert.Equal({"张"}, GlobalProperties.DataTables("员工信息").DataRows.Select(Function(r) CStr(r("姓名"))))
    End Sub

End Class
