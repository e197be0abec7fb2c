Option Compare Text

Imports Foxtable

Public Module UserCode

    Public Sub CurrentChanged(ByVal e As Foxtable.TableEventArgs)
        ' While the list is open, its line grid shows the current stocktake's lines, as its AfterLoad set it.
        If Forms("库存盘点").Opened Then
            Dim t As Table = Tables("库存盘点_Table2")
            With Tables("库存盘点")
                If .Current Is Nothing Then
                    t.Filter = False
                Else
                    t.Filter = "盘点单号 = " & .Current("盘点单号")
                End If
            End With
        End If

    End Sub

End Module
