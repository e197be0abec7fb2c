Option Compare Text

Imports Foxtable

Public Module UserCode

    Public Sub CurrentChanged(ByVal e As Foxtable.TableEventArgs)
        ' While the list is open, its line grid shows the current overflow report's lines, as its AfterLoad set it.
        If Forms("商品报溢").Opened Then
            Dim t As Table = Tables("商品报溢_Table2")
            With Tables("商品报溢")
                If .Current Is Nothing Then
                    t.Filter = False
                Else
                    t.Filter = "报溢单号 = " & .Current("报溢单号")
                End If
            End With
        End If

    End Sub

End Module
