Option Compare Text

Public Module UserCode

    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
        ' 拆分明细 keeps only the product number and the quantity that approval adds to its stock.
        Dim newRow As Foxtable.DataRow = Foxtable.DataTables("拆分明细").AddNew(1)
        newRow("货品编号") = Foxtable.Tables("拆分商品_Table1").Current("商品编号")
        newRow("数量") = 1
        ' The split number comes from the management form's text box.
        newRow("拆分单号") = Foxtable.Forms("拆分管理").Controls("TextBox1").value
        Foxtable.Forms("拆分商品").Close()
    End Sub

End Module
