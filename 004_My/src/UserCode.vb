Option Compare Text
Imports Foxtable
Public Module UserCode
    '在此编写你的方法和属性
    Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)

        Dim arr1() As String = {"商品编号", "商品名称", "颜色", "规格", "单位", "最新进价"}
        ' Paired by index with arr1: picker column arr1(i) is copied into detail column arr2(i),
        ' so both arrays must keep the same length and order.
        Dim arr2() As String = {"货品编号", "货品名称", "颜色", "规格", "单位", "单价"}
        '获取入库单明细表，增加一行
        Dim drmx As Foxtable.DataRow = GlobalProperties.DataTables("入库单明细").AddNew(1)

        '入库单主表
        Dim drzb As Row = GlobalProperties.Tables("入库单信息").Current


        '循环复制商品编号、名称、颜色、规格、单位和单价
        Dim i As Integer
        For i = 0 To arr1.Length - 1
            drmx(arr2(i)) = GlobalProperties.Tables("出入库商品_Table1").Current(arr1(i))
        Next

        Dim cgid As String

        '获取采购单ID
        cgid = GlobalProperties.Forms("入库单管理").Controls("TextBox1").value

        '数量重新赋值
        drmx("数量") = 1
        ' Purchase order ID comes from TextBox1 on the receipt form.
        drmx("采购单ID") = cgid


        ''修改主表金额数据
        drzb("实付总金额") = GlobalProperties.Forms("入库单管理").Controls("TextBox6").value
        ''关闭出入库商品表单
        GlobalProperties.Forms("出入库商品").Close()

    End Sub

End Module
