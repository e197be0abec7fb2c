Option Compare Text
Imports Foxtable
Public Module UserCode
    '在此编写你的方法和属性
    Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)

        Dim source() As String = {"商品编号", "商品名称", "颜色", "规格", "单位", "最新进价"}
        ' Paired by index with source: picker column source(i) is copied into detail column target(i),
        ' so both arrays must keep the same length and order.
        Dim target() As String = {"货品编号", "货品名称", "颜色", "规格", "单位", "单价"}
        '获取入库单明细表，增加一行
        Dim newRow As Foxtable.DataRow = GlobalProperties.DataTables("入库单明细").AddNew(1)

        '入库单主表
        Dim header As Row = GlobalProperties.Tables("入库单信息").Current


        '循环复制商品编号、名称、颜色、规格、单位和单价
        Dim i As Integer
        For i = 0 To source.Length - 1
            newRow(target(i)) = GlobalProperties.Tables("出入库商品_Table1").Current(source(i))
        Next

        Dim purchaseId As String

        '获取采购单ID
        purchaseId = GlobalProperties.Forms("入库单管理").Controls("TextBox1").value

        '数量重新赋值
        newRow("数量") = 1
        ' Purchase order ID comes from TextBox1 on the receipt form.
        newRow("采购单ID") = purchaseId


        ''修改主表金额数据
        header("实付总金额") = GlobalProperties.Forms("入库单管理").Controls("TextBox6").value
        ''关闭出入库商品表单
        GlobalProperties.Forms("出入库商品").Close()

    End Sub

End Module
