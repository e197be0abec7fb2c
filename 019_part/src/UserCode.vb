Option Compare Text

Imports Foxtable

Public Module UserCode

    Public Sub CurrentChanged(ByVal e As Foxtable.TableEventArgs)
        ' While the list is open, its line grid shows the current stock-in order's lines, as its AfterLoad set it.
        If Forms("入库单信息").Opened Then
            Dim t As Table = Tables("入库单信息_Table2")
            With Tables("入库单信息")
                If .Current Is Nothing Then
                    t.Filter = False
                Else
                    t.Filter = "采购单ID = " & .Current("入库单号")
                End If
            End With
        End If

    End Sub

End Module
