' Recomputes the row's 总金额 whenever its 数量 or 单价 column changes, then syncs two textboxes on an
' open form.
Option Compare Text
Imports Foxtable

Public Module UserCode

    ' 数据表数据列值发生变化事件
    ' 参数 e 提供触发此事件的数据行及数据列
    Public Sub DataColChanged(ByVal e As DataColEventArgs)
        Dim Dr As DataRow = e.DataRow
        Select Case e.DataCol.Name
            Case "数量", "单价"
                Dr("总金额") = Dr("单价") * Dr("数量")
                ' Copies TextBox6's value into TextBox7, but only while the 入库单管理 form is open.
                If Forms("入库单管理").Opened Then Forms("入库单管理").Controls("TextBox7").value = Forms("入库单管理").Controls("TextBox6").value
        End Select
    End Sub
End Module
