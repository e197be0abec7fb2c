' The project's own settings (such as the registration code), kept as "key=value" lines in the file
' Config.txt in the project folder.
Imports Foxtable

Public NotInheritable Class ProjectConfig

    Private Shared ReadOnly Property File As String
        Get
            Return GlobalProperties.ProjectPath & "Config.txt"
        End Get
    End Property

    Public Shared Function GetConfigValue(key As String, defaultValue As String) As String
        If IO.File.Exists(File) Then
            For Each line As String In IO.File.ReadAllLines(File)
                If line.StartsWith(key & "=") Then Return line.Substring(key.Length + 1)
            Next
        End If
        Return defaultValue
    End Function

    Public Shared Sub SaveConfigValue(key As String, value As Object)
        Dim lines As New List(Of String)
        If IO.File.Exists(File) Then lines.AddRange(IO.File.ReadAllLines(File))
        lines.RemoveAll(Function(line) line.StartsWith(key & "="))
        lines.Add(key & "=" & CStr(value))
        IO.File.WriteAllLines(File, lines)
    End Sub

End Class
