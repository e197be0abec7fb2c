' Keeps 总金额 equal to 进价 times 数量 by recomputing it whenever either column changes in a row.
Option Compare Text

Public Module UserCode
    '-----以下是表响应事件-----

    Public Sub DataColChanged(ByVal e As Foxtable.DataColEventArgs)
        Dim dr As Foxtable.DataRow = e.DataRow
        Select Case e.DataCol.Name
            ' Option Compare Text makes these column-name matches case-insensitive.
            Case "数量", "进价"
                dr("总金额") = dr("进价") * dr("数量")
        End Select
    End Sub

End Module
