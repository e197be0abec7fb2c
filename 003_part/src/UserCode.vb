' When a row is double-clicked, copies item fields from the current 被拆分商品_Table1 row into the
' current 商品拆分 row, sets 拆分单号 from TextBox1 on the 拆分管理 form, then closes the 被拆分商品 form.
Option Compare Text
Imports Foxtable
Imports Foxtable.Entity
Imports System.Data.OleDb
Imports System.Math
Imports Foxtable.UIBuilder
Imports System

Public Module UserCode

#Region "代码编辑器"

    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
        Dim header As Row = Tables("商品拆分").Current
        Dim source() As String = {"商品编号", "商品名称", "颜色", "规格", "单位", "最新进价"}
        ' Pairs with source by index, so keep both in step; 最新进价 fills 单价.
        Dim target() As String = {"商品编号", "商品名称", "颜色", "规格", "单位", "单价"}
        For i As Integer = 0 To source.Length - 1
            ' Each pass reads column source(i) from the picked row and writes it to column
            ' target(i) on the header row.
            header(target(i)) = Tables("被拆分商品_Table1").Current(source(i))
        Next
        Dim splitNo As String
        splitNo = Forms("拆分管理").Controls("TextBox1").value
        header("拆分单号") = splitNo
        ' The form closes only after every field and the split number are written.
        Forms("被拆分商品").Close()
    End Sub

#End Region

End Module
