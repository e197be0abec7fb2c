Option Compare Text

Imports Foxtable

Public Module UserCode

    Public Sub CurrentChanged(ByVal e As Foxtable.TableEventArgs)
        ' While the list is open, its line grid shows the current transfer's lines, as its AfterLoad set it.
        If Forms("调拨信息").Opened Then
            Dim t As Table = Tables("调拨信息_Table2")
            With Tables("商品调拨")
                If .Current Is Nothing Then
                    t.Filter = False
                Else
                    t.Filter = "调拨单号 = " & .Current("调拨单号")
                End If
            End With
        End If

    End Sub

End Module
