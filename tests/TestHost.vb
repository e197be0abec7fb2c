' Test helpers: a temporary copy of project/ opened through the start's own code, rows made in its
' database, and the texts of the message boxes a handler shows (closed from a Windows Forms timer).
Imports System.Linq
Imports System.Windows.Forms
Imports Foxtable
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module TestHost

    ' Copies project/ (without a database) into a new folder and opens it for the user.
    Public Function OpenProject(Optional user As String = "管理员", Optional folder As String = Nothing) As String
        If folder Is Nothing Then
            folder = IO.Path.Combine(IO.Path.GetTempPath(), "jxc-" & Guid.NewGuid().ToString("N"), "project") & IO.Path.DirectorySeparatorChar
            Dim source = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "project"))
            For Each f In IO.Directory.GetFiles(source, "*", IO.SearchOption.AllDirectories)
                If f.EndsWith(".mdb") Then Continue For
                Dim target = folder & f.Substring(source.Length + 1)
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(target))
                IO.File.Copy(f, target)
            Next
        End If
        Start.OpenProject(folder, user)
        Return folder
    End Function

    ' Adds a row of column/value pairs to a data table and saves it.
    Public Function AddRow(table As String, ParamArray pairs As Object()) As Foxtable.DataRow
        Dim r = GlobalProperties.DataTables(table).AddNew()
        For i = 0 To pairs.Length - 1 Step 2
            r(CStr(pairs(i))) = pairs(i + 1)
        Next
        r.Save()
        Return r
    End Function

    ' The stock of a product in a warehouse (-1: no such row).
    Public Function Stock(code As String, warehouse As String) As Integer
        Dim r = GlobalProperties.DataTables("商品资料").Find("商品编号 = '" & code & "' And 仓库ID = '" & warehouse & "'")
        Return If(r Is Nothing, -1, CInt(r("库存数量")))
    End Function

    ' Runs the action and returns the text of each message box it showed, closing them.
    Public Function Messages(action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       For Each f In Application.OpenForms.Cast(Of Form).ToList()
                                           If f.GetType().Name.Contains("MessageBox") Then
                                               texts.Add(MessageText(f))
                                               f.Close()
                                           End If
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
        Return texts
    End Function

    Private Function MessageText(f As Form) As String
        For Each field In f.GetType().GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            If field.FieldType Is GetType(String) AndAlso field.Name.ToLower().Contains("text") Then Return CStr(field.GetValue(f))
        Next
        Return f.Text
    End Function

End Module
