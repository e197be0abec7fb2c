' Stand-in for the host program (namespace Foxtable): it opens a project folder, connects the outer
' data source through part 005's project events, loads the tables, builds the forms from the project
' file, and raises the handlers that the project file binds, found by reflection in the part
' assemblies. The real host is a whole desktop program that cannot run here; this plain stand-in does
' the host's part and no more. The Jet data source is replaced by an SQLite file (Mono.Data.Sqlite).
Imports System.Collections.Generic
Imports System.Linq
Imports System.Reflection
Imports System.Xml.Linq
Imports Mono.Data.Sqlite

Namespace Foxtable

    Public NotInheritable Class Host
        Friend Shared ReadOnly TableList As New Dictionary(Of String, Table)
        Friend Shared ReadOnly DataTableList As New Dictionary(Of String, DataTable)
        Friend Shared ReadOnly FormList As New List(Of WinForm.Form)
        Friend Shared ReadOnly UserList As New List(Of UserInfo)
        Friend Shared ReadOnly RedoStack As New List(Of UndoEntry)
        ' The handler of each grid's CurrentChanged, by the grid's name (a form's grid: "Form_Table1").
        Friend Shared ReadOnly CurrentChangedHandlers As New Dictionary(Of String, String)
        Public Shared ReadOnly Functions As New FunctionCollection
        Public Shared ReadOnly Commands As New List(Of String)
        Public Shared ProjectPath As String
        Public Shared User As UserInfo
        Public Shared CurrentTable As Table
        Public Shared MainTable As Table
        ' The ribbon's buttons (by name, with the handler each runs) and its SystemIdle handler.
        Friend Shared ReadOnly RibbonButtons As New Dictionary(Of String, RibbonMenu.Button)
        Friend Shared IdleHandler As String
        Private Shared Parts As New List(Of Assembly)
        Private Shared Connection As SqliteConnection

        ' Opens the project folder (ending in a path separator) for a user of the project file.
        Public Shared Sub Open(projectPath As String, userName As String, partAssemblies As IEnumerable(Of Assembly))
            Close()
            Host.ProjectPath = projectPath
            Parts = partAssemblies.ToList()
            Dim project = XDocument.Load(IO.Path.Combine(projectPath, "Project.xml")).Root
            For Each u In project.Element("Users").Elements("User")
                UserList.Add(New UserInfo(u.@Name, u.@Group, u.@Roles, CType([Enum].Parse(GetType(UserTypeEnum), u.@Type), UserTypeEnum)))
            Next
            User = UserList.First(Function(u) u.Name = userName)
            For Each t In project.Element("Tables").Elements("Table")
                CurrentChangedHandlers(t.@Name) = t.@CurrentChanged
            Next
            Connect()
            ' A data table's events and its columns that the host itself fills: AutoNumber columns
            ' (numbered when a row is added) and expression columns (computed, not stored).
            For Each d In project.Element("DataTables").Elements("DataTable")
                Dim table = DataTableList(d.@Name)
                table.DataColChangedHandler = d.@DataColChanged
                For Each c In d.Elements("DataCol")
                    If c.@AutoNumber = "True" Then table.AutoNumbers.Add(c.@Name)
                    If c.@Expression IsNot Nothing Then table.BaseTable.Columns.Add(c.@Name, GetType(Double), c.@Expression)
                Next
            Next
            For Each f In project.Element("Forms").Elements("Form")
                Dim form As New WinForm.Form(f.@Name, f.@Table) With {.Layout = f}
                For Each a In f.Attributes().Where(Function(x) x.Name.LocalName <> "Name" AndAlso x.Name.LocalName <> "Table" AndAlso x.Name.LocalName <> "AutoOpen")
                    form.Handlers(a.Name.LocalName) = a.Value
                Next
                BuildControls(form)
                FormList.Add(form)
            Next
            Dim ribbon = project.Element("Ribbon")
            If ribbon IsNot Nothing Then
                IdleHandler = ribbon.@SystemIdle
                For Each b In ribbon.Elements().Where(Function(x) x.Name.LocalName <> "QAT")
                    RibbonButtons(b.@Name) = New RibbonMenu.Button With {.Name = b.@Name, .Click = b.@Click}
                Next
                For Each b In ribbon.Elements("QAT").Elements()
                    GlobalProperties.QAT.Items(b.@Name).Click = b.@Command
                Next
            End If
            For Each f In project.Element("Forms").Elements("Form").Where(Function(x) x.@AutoOpen = "True")
                GlobalProperties.Forms(f.@Name).Open()
            Next
            InvokeProjectEvent("LoadUserSetting")
        End Sub

        ' Builds a form's controls as the layout designs them (again when the form closes).
        Friend Shared Sub BuildControls(form As WinForm.Form)
            form.Controls.Clear()
            For Each c In form.Layout.Elements("Control")
                Dim type = If(c.@Type = "Table", GetType(WinForm.Grid), GetType(WinForm.Form).Assembly.GetType("Foxtable.WinForm." & c.@Type, True))
                Dim control = CType(Activator.CreateInstance(type), WinForm.Control)
                control.Name = c.@Name
                control.Form = form
                For Each a In c.Attributes().Where(Function(x) x.Name.LocalName <> "Name" AndAlso x.Name.LocalName <> "Type" AndAlso x.Name.LocalName <> "Table")
                    If a.Name.LocalName = "BindingField" Then
                        control.BindingField = a.Value
                    ElseIf a.Name.LocalName = "SummaryField" Then
                        control.SummaryField = a.Value
                    ElseIf a.Name.LocalName = "DropForm" Then
                        CType(control, WinForm.DropDownBox).DropForm = a.Value
                    Else
                        control.Handlers(a.Name.LocalName) = a.Value
                    End If
                Next
                If TypeOf control Is WinForm.Grid Then
                    Dim grid As New Table(form.Name & "_" & control.Name, DataTableList(c.@Table))
                    grid.DoubleClickHandler = c.@DoubleClick
                    TableList(grid.Name) = grid
                End If
                form.Controls.Add(control)
            Next
        End Sub

        Public Shared Sub Close()
            If Connection IsNot Nothing Then Connection.Dispose()
            Connection = Nothing
            TableList.Clear()
            DataTableList.Clear()
            FormList.Clear()
            UserList.Clear()
            RedoStack.Clear()
            CurrentChangedHandlers.Clear()
            Commands.Clear()
            Functions.Clear()
            RibbonButtons.Clear()
            IdleHandler = Nothing
            CurrentTable = Nothing
            MainTable = Nothing
        End Sub

        ' Connects 进销存管理 as part 005 asks, creating the database from the .sql file beside it.
        Private Shared Sub Connect()
            Dim e As New BeforeConnectOuterDataSourceEventArgs("进销存管理", ProjectPath)
            InvokeProjectEvent("BeforeConnectOuterDataSource", e)
            Dim file = e.ConnectionString.Split(";"c).First(Function(p) p.StartsWith("Data Source=")).Substring("Data Source=".Length)
            Dim created = Not IO.File.Exists(file)
            Connection = New SqliteConnection("Data Source=" & file & ";Version=3")
            Connection.Open()
            If created Then
                Using cmd = Connection.CreateCommand()
                    cmd.CommandText = IO.File.ReadAllText(IO.Path.ChangeExtension(file, ".sql"))
                    cmd.ExecuteNonQuery()
                End Using
            End If
            Dim names As New List(Of String)
            Using cmd = Connection.CreateCommand()
                cmd.CommandText = "Select name From sqlite_master Where type = 'table' And name Not Like 'sqlite_%'"
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        names.Add(r.GetString(0))
                    End While
                End Using
            End Using
            For Each name In names
                Dim load As New BeforeLoadOuterTableEventArgs(name, "Select * From {" & name & "}", User)
                InvokeProjectEvent("BeforeLoadOuterTable", load)
                Dim data As New System.Data.DataTable(name)
                Using fill As New SqliteDataAdapter(load.SelectString.Replace("{", "[").Replace("}", "]"), Connection)
                    fill.Fill(data)
                End Using
                Dim adapter As New SqliteDataAdapter("Select * From [" & name & "]", Connection)
                Dim builder As New SqliteCommandBuilder(adapter) With {.ConflictOption = System.Data.ConflictOption.OverwriteChanges}
                adapter.InsertCommand = builder.GetInsertCommand(True).Clone()
                adapter.InsertCommand.CommandText &= "; Select last_insert_rowid() As [_Identify]"
                adapter.InsertCommand.UpdatedRowSource = System.Data.UpdateRowSource.FirstReturnedRecord
                adapter.UpdateCommand = builder.GetUpdateCommand(True)
                adapter.DeleteCommand = builder.GetDeleteCommand(True)
                Dim table As New DataTable(name, data) With {.Adapter = adapter}
                DataTableList(name) = table
                TableList(name) = New Table(name, table)
            Next
            ' The host always shows a main table: the first one, until code sets another.
            GlobalProperties.MainTable = TableList(names(0))
        End Sub

        ' The next number of an AutoNumber column: the highest saved or loaded, plus one.
        Friend Shared Function NextNumber(table As DataTable, col As String) As Integer
            Using cmd = Connection.CreateCommand()
                cmd.CommandText = "Select Max([" & col & "]) From [" & table.Name & "]"
                Dim saved = cmd.ExecuteScalar()
                Dim loaded = table.BaseTable.Compute("Max([" & col & "])", "")
                Return Math.Max(If(IsDBNull(saved), 0, CInt(saved)), If(IsDBNull(loaded), 0, CInt(loaded))) + 1
            End Using
        End Function

        Friend Shared Sub Save(table As DataTable, rows As System.Data.DataRow())
            If rows.Length > 0 Then table.Adapter.Update(rows)
        End Sub

        ' Runs a handler: "Part.Handler", or "Handler" of part 002.
        Public Shared Function Invoke(handler As String, ParamArray args As Object()) As Object
            Dim part = "002_part", name = handler
            If handler.Contains(".") Then
                part = handler.Substring(0, handler.IndexOf("."c))
                name = handler.Substring(part.Length + 1)
            End If
            Dim code = Parts.First(Function(a) a.GetName().Name = part).GetType("UserCode", True)
            Try
                Return code.GetMethod(name, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.IgnoreCase).Invoke(Nothing, args)
            Catch ex As TargetInvocationException
                Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                Throw
            End Try
        End Function

        ' Project events have fixed names in the parts' code.
        Private Shared Sub InvokeProjectEvent(name As String, ParamArray args As Object())
            For Each a In Parts
                Dim m = a.GetType("UserCode")?.GetMethod(name)
                If m IsNot Nothing Then Invoke(a.GetName().Name & "." & name, args)
            Next
        End Sub

        ' Raises a form event; returns True when a handler cancelled it.
        Friend Shared Function RaiseForm(form As WinForm.Form, eventName As String) As Boolean
            Dim handler As String = Nothing
            If Not form.Handlers.TryGetValue(eventName, handler) Then Return False
            Dim e As New FormEventArgs(form)
            Invoke(handler, e)
            Return e.Cancel
        End Function

        ' A control's event, as the user raises it: a disabled control does nothing, and after a
        ' control's Click the host raises its form's Click with that control as the sender.
        Friend Shared Sub RaiseControl(control As WinForm.Control, eventName As String, Optional e As Object = Nothing)
            If Not control.Enabled Then Return
            Dim form = control.Form, handler As String = Nothing
            If control.Handlers.TryGetValue(eventName, handler) Then Invoke(handler, If(e, New ControlEventArgs(form, control)))
            If eventName = "Click" AndAlso form.Handlers.TryGetValue("Click", handler) Then Invoke(handler, New ControlEventArgs(form, control))
        End Sub

        ' Raises a part 002 handler as the user's action does: on the form and control that the
        ' project file binds it to (on the form named here, where several forms bind it). A tree
        ' handler gets the node.
        Public Shared Sub Raise(handler As String, Optional formName As String = Nothing, Optional node As WinForm.TreeNode = Nothing, Optional newText As String = Nothing)
            Dim form As WinForm.Form = Nothing, sender As WinForm.Control = Nothing
            For Each f In FormList
                If formName IsNot Nothing AndAlso f.Name <> formName Then Continue For
                If f.Handlers.ContainsValue(handler) Then form = f
                For Each c In f.Controls
                    If c.Handlers.ContainsValue(handler) Then
                        form = f
                        sender = c
                    End If
                Next
            Next
            If form Is Nothing Then Throw New ArgumentException("No form binds " & handler)
            Dim e As Object
            If handler.StartsWith("AfterLoad") OrElse handler.StartsWith("BeforeClose") Then
                e = New FormEventArgs(form)
            ElseIf newText IsNot Nothing Then
                e = New TreeNodeEditEventArgs(form, sender, node, newText)
            ElseIf node IsNot Nothing Then
                e = New TreeViewEventArgs(form, sender, node)
            Else
                e = New ControlEventArgs(form, sender)
            End If
            If sender Is Nothing Then
                Invoke(handler, e)
            Else
                RaiseControl(sender, sender.Handlers.First(Function(h) h.Value = handler).Key, e)
            End If
        End Sub

        ' The user drops a drop-down box of a form down.
        Public Shared Sub DropDown(formName As String, boxName As String)
            CType(GlobalProperties.Forms(formName).Controls(boxName), WinForm.DropDownBox).ShowDropdown()
        End Sub

        ' The user double-clicks a grid.
        Public Shared Sub DoubleClick(tableName As String)
            Dim t = TableList(tableName)
            If t.DoubleClickHandler IsNot Nothing Then Invoke(t.DoubleClickHandler, New RowColEventArgs(t))
        End Sub

        ' The host is idle: raises the ribbon's SystemIdle.
        Public Shared Sub Idle()
            If IdleHandler IsNot Nothing Then Invoke(IdleHandler)
        End Sub

        ' The user clicks a ribbon button (or check box); a disabled one does nothing.
        Public Shared Sub RibbonClick(name As String)
            Dim b = RibbonButtons(name)
            If b.Enabled Then Invoke(b.Click, New RibbonButtonEventArgs())
        End Sub

        ' The user clicks a quick-access item: it runs its host command ("Edit.Undo") when enabled.
        Public Shared Sub QatClick(name As String)
            Dim b = GlobalProperties.QAT.Items(name)
            If Not b.Enabled Then Return
            Dim names = b.Click.Split("."c)
            GetType(Syscmd).GetNestedType(names(0)).GetMethod(names(1)).Invoke(Nothing, Nothing)
        End Sub

        Friend Class UndoEntry
            Public Table As DataTable
            Public Row As System.Data.DataRow
            Public Values As Object()
            Public WasAdded As Boolean
        End Class

        ' Takes back the current table's latest unsaved edit (its current row first).
        Friend Shared Sub Undo()
            If CurrentTable Is Nothing Then Return
            Dim changed = CurrentTable.DataTable.BaseTable.Select("", "", System.Data.DataViewRowState.Added Or System.Data.DataViewRowState.ModifiedCurrent)
            If changed.Length = 0 Then Return
            Dim row = If(CurrentTable.Current IsNot Nothing AndAlso changed.Contains(CurrentTable.Current.DataRow.BaseRow), CurrentTable.Current.DataRow.BaseRow, changed.Last())
            RedoStack.Add(New UndoEntry With {.Table = CurrentTable.DataTable, .Row = row, .Values = row.ItemArray, .WasAdded = row.RowState = System.Data.DataRowState.Added})
            row.RejectChanges()
        End Sub

        Friend Shared Sub Redo()
            If CurrentTable Is Nothing Then Return
            Dim entry = RedoStack.LastOrDefault(Function(u) u.Table Is CurrentTable.DataTable)
            If entry Is Nothing Then Return
            RedoStack.Remove(entry)
            If entry.WasAdded Then entry.Table.BaseTable.Rows.Add(entry.Row)
            For Each c As System.Data.DataColumn In entry.Table.BaseTable.Columns
                If c.Expression = "" Then entry.Row(c) = entry.Values(c.Ordinal)
            Next
        End Sub
    End Class

    Public Enum UserTypeEnum
        User
        Administrator
    End Enum

    Public Class UserInfo
        Public ReadOnly Property Name As String
        Public ReadOnly Property Group As String
        Public ReadOnly Property Roles As String
        Public ReadOnly Property Type As UserTypeEnum
        Public Sub New(name As String, group As String, roles As String, type As UserTypeEnum)
            Me.Name = name
            Me.Group = group
            Me.Roles = If(roles, "")
            Me.Type = type
        End Sub
        Public Function IsRole(role As String) As Boolean
            Return Roles.Split(","c).Contains(role)
        End Function
    End Class

    Public Class FunctionCollection
        Private ReadOnly Items As New Dictionary(Of String, String)
        ' Joins a project function to a handler ("Part.Handler", or one of part 002).
        Public Sub Add(name As String, handler As String)
            Items(name) = handler
        End Sub
        Friend Sub Clear()
            Items.Clear()
        End Sub
        Public Function Execute(name As String, ParamArray args As Object()) As Object
            Return Host.Invoke(Items(name), args)
        End Function
    End Class

    Public Class TableCollection
        Default Public ReadOnly Property Item(name As String) As Table
            Get
                Return Host.TableList(name)
            End Get
        End Property
    End Class

    Public Class DataTableCollection
        Default Public ReadOnly Property Item(name As String) As DataTable
            Get
                Return Host.DataTableList(name)
            End Get
        End Property
    End Class

    Public Class FormCollection
        Implements IEnumerable(Of WinForm.Form)
        Default Public ReadOnly Property Item(name As String) As WinForm.Form
            Get
                Dim f = Host.FormList.FirstOrDefault(Function(x) x.Name = name)
                If f Is Nothing Then Throw New ArgumentException("No form named " & name)
                Return f
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of WinForm.Form) Implements IEnumerable(Of WinForm.Form).GetEnumerator
            Return Host.FormList.ToList().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class RibbonMenu
        Public Class Button
            Public Property Name As String
            Public Property Enabled As Boolean = True
            ' The handler a ribbon button runs, or the host command of a quick-access item.
            Friend Click As String
        End Class
    End Class

    Public Class QuickAccessToolbar
        Private ReadOnly Buttons As New Dictionary(Of String, RibbonMenu.Button)
        Default Public ReadOnly Property Items(name As String) As RibbonMenu.Button
            Get
                If Not Buttons.ContainsKey(name) Then Buttons(name) = New RibbonMenu.Button With {.Name = name}
                Return Buttons(name)
            End Get
        End Property
    End Class

    Public Module GlobalProperties
        Public ReadOnly Property Tables As New TableCollection
        Public ReadOnly Property DataTables As New DataTableCollection
        Public ReadOnly Property Forms As New FormCollection
        Public ReadOnly Property QAT As New QuickAccessToolbar
        Public ReadOnly Property FileSys As New FileSystem

        Public ReadOnly Property Functions As FunctionCollection
            Get
                Return Host.Functions
            End Get
        End Property

        ' Setting the main table shows it and makes it the current table.
        Public Property MainTable As Table
            Get
                Return Host.MainTable
            End Get
            Set(value As Table)
                Host.MainTable = value
                Host.CurrentTable = value
            End Set
        End Property

        Public ReadOnly Property CurrentTable As Table
            Get
                Return Host.CurrentTable
            End Get
        End Property

        Public ReadOnly Property User As UserInfo
            Get
                Return Host.User
            End Get
        End Property

        Public ReadOnly Property Users As List(Of UserInfo)
            Get
                Return Host.UserList
            End Get
        End Property

        Public ReadOnly Property ProjectPath As String
            Get
                Return Host.ProjectPath
            End Get
        End Property

        ' This machine's id: a hash of its name.
        Public ReadOnly Property ComputerId As String
            Get
                Using md5 = Security.Cryptography.MD5.Create()
                    Return BitConverter.ToString(md5.ComputeHash(Text.Encoding.UTF8.GetBytes(Environment.MachineName))).Replace("-", "").Substring(0, 16)
                End Using
            End Get
        End Property
    End Module

    Public Class FileSystem
        Public Function FileExists(file As String) As Boolean
            Return IO.File.Exists(file)
        End Function
        Public Sub CopyFile(source As String, target As String, Optional overwrite As Boolean = False)
            IO.File.Copy(source, target, overwrite)
        End Sub
    End Class

    ' The host's commands, doing the nearest real thing; each call is logged in Host.Commands.
    Public NotInheritable Class Syscmd
        Public NotInheritable Class Project
            Public Shared Sub Save()
                Host.Commands.Add("Project.Save")
                For Each t In Host.DataTableList.Values
                    t.Save()
                Next
            End Sub
            ''' <summary>
            ''' In this stub this only records the call; the host's command opens its user
            ''' management window.
            ''' </summary>
            Public Shared Sub Users()
                Host.Commands.Add("Project.Users")
            End Sub
            ''' <summary>
            ''' In this stub this only records the call, and the same user stays logged in; the
            ''' host's command lets another user log in.
            ''' </summary>
            Public Shared Sub SwitchUser()
                Host.Commands.Add("Project.SwitchUser")
            End Sub
            Public Shared Sub Initialize()
                Host.Commands.Add("Project.Initialize")
            End Sub
        End Class
        Public NotInheritable Class Edit
            Public Shared Sub Undo()
                Host.Commands.Add("Edit.Undo")
                Host.Undo()
            End Sub
            Public Shared Sub Redo()
                Host.Commands.Add("Edit.Redo")
                Host.Redo()
            End Sub
        End Class
        Public NotInheritable Class Table
            Public Shared Sub ToggleSortAndFilter()
                Host.Commands.Add("Table.ToggleSortAndFilter")
                If Host.CurrentTable IsNot Nothing Then Host.CurrentTable.ApplyFilter = Not Host.CurrentTable.ApplyFilter
            End Sub
            Public Shared Sub QuickMerge()
                Host.Commands.Add("Table.QuickMerge")
            End Sub
        End Class
    End Class

    Public Class Process
        Public Property File As String
        Public Sub Start()
            System.Diagnostics.Process.Start(File)
        End Sub
    End Class

    Public Class BeforeConnectOuterDataSourceEventArgs
        Public ReadOnly Property Name As String
        Public ReadOnly Property ProjectPath As String
        Public Property ConnectionString As String
        Public Sub New(name As String, projectPath As String)
            Me.Name = name
            Me.ProjectPath = projectPath
        End Sub
    End Class

    Public Class BeforeLoadInnerTableEventArgs
        Public Property DataTableName As String
        Public Property SelectString As String
    End Class

    Public Class BeforeLoadOuterTableEventArgs
        Public ReadOnly Property DataTableName As String
        Public Property SelectString As String
        Public ReadOnly Property User As UserInfo
        Public Sub New(name As String, selectString As String, user As UserInfo)
            DataTableName = name
            Me.SelectString = selectString
            Me.User = user
        End Sub
    End Class

    Public Class FormEventArgs
        Public ReadOnly Property Form As WinForm.Form
        Public Property Cancel As Boolean
        Public Sub New(form As WinForm.Form)
            Me.Form = form
        End Sub
    End Class

    Public Class ControlEventArgs
        Public ReadOnly Property Form As WinForm.Form
        Public ReadOnly Property Sender As Object
        Public Sub New(form As WinForm.Form, sender As Object)
            Me.Form = form
            Me.Sender = sender
        End Sub
    End Class

    Public Class TreeViewEventArgs
        Inherits ControlEventArgs
        Public ReadOnly Property Node As WinForm.TreeNode
        Public Sub New(form As WinForm.Form, sender As Object, node As WinForm.TreeNode)
            MyBase.New(form, sender)
            Me.Node = node
        End Sub
    End Class

    Public Class TreeNodeEditEventArgs
        Inherits TreeViewEventArgs
        Public ReadOnly Property NewText As String
        Public Property Cancel As Boolean
        Public Sub New(form As WinForm.Form, sender As Object, node As WinForm.TreeNode, newText As String)
            MyBase.New(form, sender, node)
            Me.NewText = newText
        End Sub
    End Class

    Public Class TableEventArgs
        Public ReadOnly Property Table As Table
        Public Sub New(table As Table)
            Me.Table = table
        End Sub
    End Class

    Public Class RowColEventArgs
        Inherits TableEventArgs
        Public Sub New(table As Table)
            MyBase.New(table)
        End Sub
    End Class

    Public Class DataColEventArgs
        Public ReadOnly Property DataRow As DataRow
        Public ReadOnly Property DataCol As DataCol
        Public Sub New(row As DataRow, col As DataCol)
            DataRow = row
            DataCol = col
        End Sub
    End Class

    Public Class RibbonButtonEventArgs
    End Class

End Namespace

Namespace Foxtable.XLS

    ' Stand-in for the host's report renderer: Build reads the template, Save writes the report file.
    Public Class Book
        Private ReadOnly Template As String
        Private Content As Byte()
        Public Sub New(template As String)
            Me.Template = template
        End Sub
        ''' <summary>
        ''' In this stub, Build copies the template's bytes unchanged, so Save writes the template's
        ''' own content as the report. The host's renderer instead fills the template with data.
        ''' </summary>
        Public Sub Build()
            Content = IO.File.ReadAllBytes(Template)
        End Sub
        Public Sub Save(file As String)
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(file))
            IO.File.WriteAllBytes(file, Content)
        End Sub
    End Class

End Namespace
