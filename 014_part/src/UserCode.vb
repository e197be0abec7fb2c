Option Compare Text
Imports Foxtable
Public Module UserCode

    Public Sub DoubleClick(ByVal e As RowColEventArgs)
        '将 [调拨商品_Table1] 表的当前记录复制到 [调拨明细] 表中
        Dim newRow As DataRow

        Dim source = New String(5) {"商品编号", "商品名称", "颜色", "规格", "单位", "最新进价"}
        ' Target columns pair with source by index, so both arrays need the same order and length.
        Dim target = New String(5) {"货品编号", "货品名称", "颜色", "规格", "单位", "进价"}

        newRow = DataTables("调拨明细").AddNew(1)
        Dim d_No As String
        For idx = 0 To source.Length - 1
            newRow(target(idx)) = Tables("调拨商品_Table1").Current(source(idx))
        Next
        ' The transfer number comes from TextBox1 on the open transfer form.
        d_No = GlobalProperties.Forms("调拨明细").Controls("TextBox1").value

        newRow("数量") = 1
        newRow("调拨单号") = d_No

        Forms("调拨商品").Close()
    End Sub
End Module
