' Click handlers for Foxtable forms. The first builds an equality filter on the 商品资料 table from
' the field picked in ComboBox1 and the value in TextBox1. The others delete the current
' stock-count row, unlock the current transfer row before opening an editing form, or open a form
' and then set the global MainTable. Option Compare Text makes string comparisons such as filter >
' "" ignore case.
Option Compare Text
Imports System
Imports System.Math
Imports System.Windows.Forms
Imports Foxtable
Imports Foxtable.Web
Imports Foxtable.Utilities
Partial Public Module UserCode

    '商品搜寻
    Public Sub Click_fb0ed64e(ByVal e As Foxtable.ControlEventArgs)
        ' filter stays Nothing when TextBox1 is empty or ComboBox1 holds none of the five listed
        ' fields.
        Dim filter As String
        Dim field As String = e.Form.Controls("ComboBox1").value
        With e.Form.Controls("TextBox1")
            Select Case field
                Case "商品编号"
                    If .Value IsNot Nothing Then
                        ' Quotes are doubled so that an input of a'b gives the literal 'a''b'
                        ' instead of ending the string early.
                        filter = "商品编号 = '" & Replace(.Value & "", "'", "''") & "'"
                    Else
                        ' An empty box turns off filtering on the table instead of building an
                        ' expression.
                        GlobalProperties.Tables("商品资料").ApplyFilter = False
                    End If
                Case "商品名称"
                    If .Value IsNot Nothing Then
                        filter = "商品名称 = '" & Replace(.Value & "", "'", "''") & "'"
                    Else
                        GlobalProperties.Tables("商品资料").ApplyFilter = False
                    End If
                Case "所属仓库"
                    If .Value IsNot Nothing Then
                        ' This choice filters the 仓库ID column, so the box must hold the warehouse
                        ' ID.
                        filter = "仓库ID = '" & Replace(.Value & "", "'", "''") & "'"
                    Else
                        GlobalProperties.Tables("商品资料").ApplyFilter = False
                    End If
                Case "条形码"
                    If .Value IsNot Nothing Then
                        filter = "条形码 = '" & Replace(.Value & "", "'", "''") & "'"
                    Else
                        GlobalProperties.Tables("商品资料").ApplyFilter = False
                    End If
                Case "拼音码"
                    If .Value IsNot Nothing Then
                        filter = "拼音码 = '" & Replace(.Value & "", "'", "''") & "'"
                    Else
                        GlobalProperties.Tables("商品资料").ApplyFilter = False
                    End If
            End Select
        End With
        ' Nothing compares as "", so the table's filter is only replaced when a case built an
        ' expression.
        If filter > "" Then
            GlobalProperties.Tables("商品资料").Filter = filter
        End If
    End Sub

    '删除库存盘点
    Public Sub Click_fbbaddc4(ByVal e As Foxtable.ControlEventArgs)
        ' AndAlso skips reading Current on an empty table. Rows already moved into stock (是否调库
        ' True) are kept.
        If GlobalProperties.Tables("库存盘点").Rows.Count > 0 AndAlso GlobalProperties.Tables("库存盘点").Current("是否调库") = False Then
            GlobalProperties.Tables("库存盘点").Current.Locked = False
            GlobalProperties.Tables("库存盘点").Current.Delete()
            e.Form.Controls("Button5").Enabled = False
            e.Form.Controls("Button8").Enabled = True
        End If
    End Sub

    ' 点击修改供货商资料，弹出另一个窗体
    Public Sub Click_fbbefc01(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Forms("供应商设置").Open
        GlobalProperties.MainTable = GlobalProperties.Tables("供应商信息")
    End Sub


    '添加转账信息
    Public Sub Click_fd681290(ByVal e As Foxtable.ControlEventArgs)
        If GlobalProperties.Tables("转账信息").Rows.Count > 0 Then
            ' The current row is unlocked so that the form opened next can edit it.
            GlobalProperties.Tables("转账信息").Current.Locked = False
            GlobalProperties.Forms("添加转账").Open
        End If
    End Sub

    ''''''''''''''''''''''''置新窗口的MainTable，即新窗口的主表
    Public Sub Click_ff921837(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Forms("出库明细统计").Open
        GlobalProperties.MainTable = GlobalProperties.Tables("出库单明细")
    End Sub

End Module
