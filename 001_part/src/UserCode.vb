' Recomputes a row's 总金额 whenever its 数量 or 单价 changes, then copies TextBox6 into TextBox7 if the
' 出库单管理 form is open.
Option Compare Text

Imports Foxtable

Public Module UserCode

    '在此编写自定义过程和函数
    '在单元格内编写一行 =UserCode.自定义函数名(参数1,参数2,..) 来调用这里编写的函数

#Region "数据表事件"

    '单元格数据发生改变后，可以在这里编写代码
    Public Sub DataColChanged(ByVal e As DataColEventArgs)
        'e.DataRow 改变的DataRow
        'e.DataCol 改变的DataCol
        Dim Row As DataRow = e.DataRow
        ' Option Compare Text makes this column-name match ignore case.
        Select Case e.DataCol.Name
            Case "数量", "单价"
                ' Example: 单价 2.5 and 数量 4 give 总金额 10.
                Row("总金额") = Row("单价") * Row("数量")
                If GlobalProperties.Forms("出库单管理").Opened Then GlobalProperties.Forms("出库单管理").Controls("TextBox7").value = GlobalProperties.Forms("出库单管理").Controls("TextBox6").value
        End Select

    End Sub
#End Region
End Module
