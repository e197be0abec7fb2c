Option Compare Text
Imports Foxtable

Public Module UserCode

    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)

        ' Paired by index: source(i) of the picked product fills target(i), so both arrays must
        ' keep the same length and order.
        Dim source As String() = {"商品编号", "商品名称", "颜色", "规格", "单位", "最新进价"}
        Dim target As String() = {"货品编号", "货品名称", "颜色", "规格", "单位", "进价"}

        Dim drl As DataRow = GlobalProperties.DataTables("报溢明细").AddNew(1)
        Dim row As Row = GlobalProperties.Tables("商品报溢").Current


        For i As Integer = 0 To source.Length - 1
            drl(target(i)) = GlobalProperties.Tables("报溢商品_Table1").Current(source(i))
        Next


        Dim Code As String = GlobalProperties.Forms("报溢管理").Controls("TextBox1").value

        drl("数量") = 0
        drl("报溢单号") = Code

        GlobalProperties.Forms("报溢商品").Close()


    End Sub


End Module
