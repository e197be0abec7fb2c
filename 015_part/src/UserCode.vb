Option Compare Text

Imports Foxtable.GlobalProperties

Public Module UserCode

    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
        Dim arr2() As String = {"商品编号", "商品名称", "颜色", "规格", "单位", "最新进价"}
        ' Keep aligned with arr2 by index: each picker column copies into the detail column at the
        ' same position.
        Dim arrNew() As String = {"货品编号", "货品名称", "颜色", "规格", "单位", "进价"}

        Dim DtrNew As Foxtable.DataRow
        DtrNew = DataTables("整合明细").AddNew(1)
        Dim rowcollection As Foxtable.Row
        rowcollection = Tables("商品整合").Current
        For i As Integer = 0 To arr2.Length - 1
            DtrNew(arrNew(i)) = Tables("整合商品_Table1").Current(arr2(i))
        Next
        ' The order number comes from the management form's text box.
        Dim Name As String = Forms("整合管理").Controls("TextBox1").value
        DtrNew("数量") = 1
        DtrNew("整合单号") = Name
        Forms("整合商品").Close()
    End Sub

End Module
