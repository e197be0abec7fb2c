Option Compare Text

Imports Foxtable

Public Module UserCode

    Public Sub CurrentChanged(ByVal e As Foxtable.TableEventArgs)
        ' While the list is open, its line grid shows the current outbound order's lines, as its AfterLoad set it.
        If Forms("出库单信息").Opened Then
            Dim t As Table = Tables("出库单信息_Table2")
            With Tables("出库单信息")
                If .Current Is Nothing Then
                    t.Filter = False
                Else
                    t.Filter = "出库单号 = " & .Current("出库单号")
                End If
            End With
        End If

    End Sub

End Module
