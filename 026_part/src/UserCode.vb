Option Compare Text

Imports Foxtable

Public Module UserCode

    Public Sub CurrentChanged(ByVal e As Foxtable.TableEventArgs)
        ' While the window is open, the follow-ups, contacts and orders are the selected customer's,
        ' as its AfterLoad set them.
        If Forms("客户跟进").Opened Then
            Dim dt1 As Table = Tables("客户跟进_Table1")
            If dt1.Current Is Nothing Then
                Tables("跟单记录").Filter = False
                Tables("相关联系人").Filter = False
                Tables("客户跟进_Table4").Filter = False
            Else
                Tables("跟单记录").Filter = "客户ID = " & dt1.Current("客户ID")
                Tables("相关联系人").Filter = "客户ID = " & dt1.Current("客户ID")
                Tables("客户跟进_Table4").Filter = "客户ID = " & dt1.Current("客户ID")
            End If
        End If

    End Sub

End Module
