' On double-click, copies the customer name and customer ID from the current row of 客户选择_Table1
' into the current 出库单信息 row, then closes the 客户选择 form.
Option Compare Text
Option Explicit On

Imports Foxtable
Imports Foxtable.GlobalProperties

Public Module UserCode

    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
        Dim customer As Row = Tables("客户选择_Table1").Current
        Dim header As Row = Tables("出库单信息").Current
        header.Item("客户名称") = customer.Item("客户名称")
        header.Item("客户ID") = customer.Item("客户ID")
        Forms("客户选择").Close()
    End Sub
End Module
