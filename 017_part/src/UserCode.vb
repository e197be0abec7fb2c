Option Compare Text

Public Module UserCode

    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
        Dim header As Foxtable.Row = Foxtable.Tables("商品整合").Current
        ' 商品整合 keeps only the merged product's number and name.
        For Each column As String In {"商品编号", "商品名称"}
            header(column) = Foxtable.Tables("被整合商品_Table1").Current(column)
        Next
        ' Closed only after copying, since the picker's current row is read above.
        Foxtable.Forms("被整合商品").Close()
    End Sub

End Module
