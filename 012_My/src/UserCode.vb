Imports Foxtable

Public Module UserCode

    '本文件用于存放表、窗体、图表的事件代码
    '请不要修改本文件名、命名空间以及类名

    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
        '双击事件
        '参数e提供事件的事件数据和方法

        Dim source As String()     '窗体列对应于源表的列
        source = {"商品编号", "商品名称", "颜色", "规格", "单位", "最新进价"}

        Dim target As String() '窗体列对应于明细表的列
        target = {"货品编号", "货品名称", "颜色", "规格", "单位", "单价"}

        Dim NewRow As Foxtable.DataRow '用于添加明细表记录  


        NewRow = GlobalProperties.DataTables("出库单明细").AddNew(1)
        Dim header As Foxtable.Row = GlobalProperties.Tables("出库单信息").Current

        ' Columns pair by index, so target must keep the same order and at least the
        ' same length as source.
        For i As Integer = 0 To source.Length - 1

            NewRow(target(i)) = GlobalProperties.Tables("出库商品_Table1").Current(source(i))
        Next

        Dim num As String = GlobalProperties.Forms("出库单管理").Controls("TextBox1").value
        NewRow("数量") = 1
        NewRow("出库单号") = num
        ' The received total is copied from the order form's TextBox6, not summed from the detail
        ' rows.
        header("实收总金额") = GlobalProperties.Forms("出库单管理").Controls("TextBox6").value

        '关闭窗体
        GlobalProperties.Forms("出库商品").Close()
    End Sub

End Module
