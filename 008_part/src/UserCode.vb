' On double-click, copies 供应商名称 and 供应商ID from the current 供应商选择_Table1 row into the current 入库单信息
' row, then closes 供应商选择.
Imports Foxtable

Public Module UserCode
    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
        Dim supplier = Tables("供应商选择_Table1").Current
        Dim header = Tables("入库单信息").Current
        header("供应商") = supplier("供应商名称")
        header("供应商ID") = supplier("供应商ID")
        Forms("供应商选择").Close()
    End Sub
End Module
