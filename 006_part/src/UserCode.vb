' On double-click, copies the current product row into a new detail row, tags it with the order
' number from the form's text box, then closes the picker form.
Option Compare Text
Imports Foxtable

Public Module UserCode

    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)

        ' source(i) fills target(i), so both arrays must keep the same length and order.
        Dim source As String() = {"商品编号", "商品名称", "颜色", "规格", "单位", "最新进价"}
        Dim target As String() = {"货品编号", "货品名称", "颜色", "规格", "单位", "进价"}

        Dim newRow As DataRow = GlobalProperties.DataTables("报溢明细").AddNew(1)


        For i As Integer = 0 To source.Length - 1
            newRow(target(i)) = GlobalProperties.Tables("报溢商品_Table1").Current(source(i))
        Next


        Dim Code As String = GlobalProperties.Forms("报溢管理").Controls("TextBox1").value

        newRow("数量") = 0
        newRow("报溢单号") = Code

        GlobalProperties.Forms("报溢商品").Close()


    End Sub


End Module
