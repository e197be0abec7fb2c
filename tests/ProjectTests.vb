Imports System.Linq
Imports Foxtable
Imports Xunit

' J1: the project opens through part 005 and each user loads the rows of its own group.
Public Class ProjectTests

    <Fact>
    Public Sub HeadquartersLoadsAllRowsOthersTheirOwn()
        ' OpenProject gives back the project folder with a trailing separator, since file names
        ' are joined to it directly; reopening the same folder later reads back the rows added
        ' here.
        Dim folder = OpenProject()
        Assert.True(IO.File.Exists(folder & "JXC.mdb"))
        AddRow("商品资料", "商品编号", "A1", "仓库ID", "WH01")
        AddRow("商品资料", "商品编号", "A2", "仓库ID", "WH02")
        ' The customers differ only in 业务员, and the employees differ only in 所属区域, so each filter
        ' below is checked by exactly one kept row and one dropped row.
        AddRow("客户基本资料", "客户名称", "甲", "业务员", "仓管员")
        AddRow("客户基本资料", "客户名称", "乙", "业务员", "管理员")
        AddRow("员工信息", "姓名", "张", "所属区域", "WH01")
        AddRow("员工信息", "姓名", "李", "所属区域", "总部")
        ' 管理员 sees both products, across WH01 and WH02, so that user gets no row filter.
        OpenProject("管理员", folder)
        Assert.Equal(2, GlobalProperties.DataTables("商品资料").DataRows.Count)
        ' 仓管员 gets one row per table: the WH01 product, the customer whose 业务员 is 仓管员, and the
        ' employee in WH01.
        OpenProject("仓管员", folder)
        Assert.Equal({"A1"}, GlobalProperties.DataTables("商品资料").DataRows.Select(Function(r) CStr(r("商品编号"))))
        Assert.Equal({"甲"}, GlobalProperties.DataTables("客户基本资料").DataRows.Select(Function(r) CStr(r("客户名称"))))
        Assert.Equal({"张"}, GlobalProperties.DataTables("员工信息").DataRows.Select(Function(r) CStr(r("姓名"))))
    End Sub

    ' The start opens the form named on the command line for the user named there.
    <Fact>
    Public Sub StartOpensTheFormNamedOnTheCommandLine()
        Dim folder = OpenProject(), shown As New IO.StringWriter, out = Console.Out
        ' GetDirectoryName of a path that ends in a separator returns that same path, so the
        ' separator is trimmed first. The working directory then becomes the folder's parent, from
        ' which Start.Main runs.
        Environment.CurrentDirectory = IO.Path.GetDirectoryName(folder.TrimEnd(IO.Path.DirectorySeparatorChar))
        ' Console output is captured so the form name that Main writes can be checked. The Finally
        ' restores the real writer even when Main throws.
        Console.SetOut(shown)
        Try
            Assert.Equal(0, Start.Main({"仓管员", "商品分类"}))
        Finally
            Console.SetOut(out)
        End Try
        Assert.True(GlobalProperties.Forms("商品分类").Opened AndAlso GlobalProperties.User.Name = "仓管员")
        Assert.Contains("[商品分类]", shown.ToString())
    End Sub

End Class
