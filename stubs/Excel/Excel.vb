' Stand-in for Excel's COM interop (Microsoft.Office.Interop.Excel): Excel cannot run here. Opening a
' workbook needs its file to exist; showing, print preview and quitting do nothing more.
Namespace Microsoft.Office.Interop.Excel

    Public Class Application
        Public Property Visible As Boolean
        Public ReadOnly Property Workbooks As New Workbooks
        Public Sub Quit()
            Visible = False
        End Sub
    End Class

    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Workbooks
        Public Function Open(file As String) As Workbook
            If Not IO.File.Exists(file) Then Throw New IO.FileNotFoundException("Workbook not found", file)
            Return New Workbook With {.FullName = file}
        End Function
    End Class

    Public Class Workbook
        Public Property FullName As String
        Public ReadOnly Property Worksheets As New Sheets
    End Class

    Public Class Sheets
        Default Public ReadOnly Property Item(index As Object) As Object
            Get
                Return New Worksheet
            End Get
        End Property
    End Class

    Public Class Worksheet
        Public Sub PrintPreview()
        End Sub
    End Class

End Namespace
