Option Compare Text

Public Module UserCode

    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
        ' Paired by index: source(i) of the picked product fills target(i).
        Dim source As String() = {"商品编号", "商品名称"}
        Dim target As String() = {"货品编号", "货品名称"}
        Dim newRow As Foxtable.DataRow = Foxtable.DataTables("报损明细").AddNew(1)
        For i As Integer = 0 To source.Length - 1
            newRow(target(i)) = Foxtable.Tables("报损商品_Table1").Current(source(i))
        Next
        ' Each double-click adds one more line with a quantity of 1, even when the same product is
        ' already on the loss report, so repeated picks give separate lines.
        newRow("数量") = 1
        newRow("报损单号") = Foxtable.Forms("报损管理").Controls("TextBox1").value
        Foxtable.Forms("报损商品").Close()
    End Sub

End Module
