Imports Foxtable

Public Module UserCode
    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
        Dim s = Tables("供应商选择_Table1").Current
        Dim t = Tables("入库单信息").Current
        t("供应商") = s("供应商名称")
        t("供应商ID") = s("供应商ID")
        ' Closes only after both supplier fields are copied into the receipt.
        Forms("供应商选择").Close()
    End Sub
End Module
