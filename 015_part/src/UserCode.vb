Option Compare Text

Imports Foxtable.GlobalProperties

Public Module UserCode

    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
        Dim source() As String = {"商品编号", "商品名称", "颜色", "规格", "单位", "最新进价"}
        ' Keep aligned with source by index: each picker column copies into the detail column at the
        ' same position.
        Dim target() As String = {"货品编号", "货品名称", "颜色", "规格", "单位", "进价"}

        Dim newRow As Foxtable.DataRow
        newRow = DataTables("整合明细").AddNew(1)
        For i As Integer = 0 To source.Length - 1
            newRow(target(i)) = Tables("整合商品_Table1").Current(source(i))
        Next
        ' The order number comes from the management form's text box.
        Dim mergeNo As String = Forms("整合管理").Controls("TextBox1").value
        newRow("数量") = 1
        newRow("整合单号") = mergeNo
        Forms("整合商品").Close()
    End Sub

End Module
