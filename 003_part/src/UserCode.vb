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
        Dim A As Row = Tables("商品拆分").Current
        Dim TitleName() As String = {"商品编号", "商品名称", "颜色", "规格", "单位", "最新进价"}
        ' Pairs with TitleName by index, so keep both in step; 最新进价 fills 单价.
        Dim TitleName2() As String = {"商品编号", "商品名称", "颜色", "规格", "单位", "单价"}
        For i As Integer = 0 To TitleName.Length - 1
            A(TitleName2(i)) = Tables("被拆分商品_Table1").Current(TitleName(i))
        Next
        Dim SS As String
        SS = Forms("拆分管理").Controls("TextBox1").value
        A("拆分单号") = SS
        ' Closed only after copying, since the picker's current row is read above.
        Forms("被拆分商品").Close()
    End Sub

#End Region

End Module
