' When the 商品报损 form is open, limits 商品报损_Table2 to rows whose 报损单号 matches the current 商品报损 row,
' and drops that filter when no row is current.
Option Compare Text

Imports Foxtable

Public Module UserCode

    Public Sub CurrentChanged(ByVal e As Foxtable.TableEventArgs)
        '第一个表格不能用Filter筛选，用Filter筛选无法用e.Row.Current取得
        If Forms("商品报损").Opened Then
            Dim t As Table = Tables("商品报损_Table2")
            With Tables("商品报损")
                If .Current Is Nothing Then
                    t.Filter = False
                Else
                    t.Filter = "报损单号 = " & .Current("报损单号")
                End If
            End With
        End If

    End Sub


End Module
