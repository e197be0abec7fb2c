' The start: does the host's part and no more. It opens the project folder for the user named on
' the command line (data source, tables and LoadUserSetting through part 005), joins every part's
' handlers as the project file binds them, hands the project function net20sp1 to the host, then
' opens the navigation form 基础数据, or the form named on the command line (as the host's form menu
' does), or runs the handler named there on its form, and prints what the user would see.
' Usage: Start.exe [user [form | handler [form]]], run from the folder that holds project/.
Imports System.Linq
Imports Foxtable

Public Module Start

    ' Opens a project folder for a user, with the part assemblies that lie beside this program.
    Public Sub OpenProject(projectPath As String, userName As String)
        Dim folder = AppDomain.CurrentDomain.BaseDirectory
        Dim parts = IO.Directory.GetFiles(folder, "0*_*.dll").Select(Function(f) Reflection.Assembly.LoadFrom(f))
        Host.Open(projectPath, userName, parts)
        Host.Functions.Add("net20sp1", "net20sp1")
    End Sub

    Public Function Main(args As String()) As Integer
        Dim project = IO.Path.GetFullPath("project") & IO.Path.DirectorySeparatorChar
        OpenProject(project, If(args.Length > 0, args(0), "管理员"))
        If args.Length > 1 AndAlso GlobalProperties.Forms.Any(Function(f) f.Name = args(1)) Then
            GlobalProperties.Forms(args(1)).Open()
        ElseIf args.Length > 1 Then
            Host.Raise(args(1), If(args.Length > 2, args(2), Nothing))
        Else
            GlobalProperties.Forms("基础数据").Open()
        End If
        For Each form In GlobalProperties.Forms.Where(Function(f) f.Opened)
            Console.WriteLine("[" & form.Name & "]")
            For Each c In form.Controls
                Console.WriteLine("  " & c.Name & " (" & c.GetType().Name & ")" & If(c.Value Is Nothing, "", " = " & CStr(c.Value)) & If(c.Enabled, "", " disabled") & If(c.Visible, "", " hidden"))
            Next
        Next
        Dim shown = GlobalProperties.MainTable
        If shown IsNot Nothing Then
            Dim cols = shown.DataTable.DataCols.Select(Function(c) c.Name).ToList()
            Console.WriteLine("[" & shown.Name & "] " & String.Join(" | ", cols))
            For Each r In shown.Rows
                Console.WriteLine("  " & String.Join(" | ", cols.Select(Function(c) CStr(r(c)))))
            Next
        End If
        Return 0
    End Function

End Module
