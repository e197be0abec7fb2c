' Stand-in for the host program's forms and controls (namespace Foxtable.WinForm). The host's designed
' windows are not drawn: a form and its controls are plain in-memory objects built from the project
' file's layout, holding their values, and the host raises their bound handlers.
Imports System.Collections.Generic
Imports System.Linq

Namespace Foxtable.WinForm

    Public Class Form
        Public ReadOnly Property Name As String
        Public ReadOnly Property TableName As String
        Public ReadOnly Property Controls As New ControlCollection
        ' The box that dropped this form down (a drop-down form's host box).
        Public Property DropDownBox As New DropDownBox
        Public ReadOnly Handlers As New Dictionary(Of String, String)
        Public Property Opened As Boolean
        ' The table named by OpenTo.
        Public Property OpenedTo As String
        ' The form's design in the project file.
        Friend Layout As Xml.Linq.XElement

        Public Sub New(name As String, tableName As String)
            Me.Name = name
            Me.TableName = tableName
        End Sub

        ''' <summary>
        ''' Left and top are ignored in this stub; the host places the opened form at those
        ''' coordinates.
        ''' </summary>
        Public Sub Open(Optional left As Integer = 0, Optional top As Integer = 0)
            If Opened Then Return
            Opened = True
            Host.RaiseForm(Me, "AfterLoad")
        End Sub

        Public Sub OpenTo(target As String, Optional position As Integer = 0)
            OpenedTo = target
            Open()
        End Sub

        Public Sub Close()
            If Not Opened Then Return
            If Host.RaiseForm(Me, "BeforeClose") Then Return
            Opened = False
            ' A closed form is gone: opened again, it starts from its design.
            Host.BuildControls(Me)
            DropDownBox = New DropDownBox
        End Sub
    End Class

    Public Class ControlCollection
        Implements IEnumerable(Of Control)
        Private ReadOnly Items As New List(Of Control)
        Default Public ReadOnly Property Item(name As String) As Control
            Get
                Dim c = Items.FirstOrDefault(Function(x) x.Name = name)
                If c Is Nothing Then Throw New ArgumentException("No control named " & name)
                Return c
            End Get
        End Property
        Public Sub Add(c As Control)
            Items.Add(c)
        End Sub
        Friend Sub Clear()
            Items.Clear()
        End Sub
        Public Function Contains(name As String) As Boolean
            Return Items.Any(Function(x) x.Name = name)
        End Function
        Public Function GetEnumerator() As IEnumerator(Of Control) Implements IEnumerable(Of Control).GetEnumerator
            Return Items.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class Control
        Public Property Name As String
        Public Property Form As Form
        Public ReadOnly Handlers As New Dictionary(Of String, String)
        Public Property Enabled As Boolean = True
        Public Property Visible As Boolean = True
        Public Property Focused As Boolean
        Public Property Checked As Boolean
        Public Property SelectedIndex As Integer = -1
        ' "Table.Column": the value shows that column of the table's current row.
        Public Property BindingField As String = ""
        ' "Table.Column": the value is that column's sum over the rows the table shows.
        Public Property SummaryField As String = ""
        Private StoredValue As Object

        Public Property Value As Object
            Get
                If SummaryField <> "" Then
                    Dim parts = SummaryField.Split("."c)
                    Return GlobalProperties.Tables(parts(0)).Rows.Sum(Function(r) CDbl(r(parts(1))))
                End If
                If BindingField <> "" Then
                    Dim parts = BindingField.Split("."c)
                    Dim row = GlobalProperties.Tables(parts(0)).Current
                    If row Is Nothing OrElse row.IsNull(parts(1)) Then Return Nothing
                    Return row(parts(1))
                End If
                Return StoredValue
            End Get
            Set(value As Object)
                If BindingField <> "" Then
                    Dim parts = BindingField.Split("."c)
                    ' With no current row, a bound box has nothing to write to.
                    Dim row = GlobalProperties.Tables(parts(0)).Current
                    If row IsNot Nothing Then row(parts(1)) = value
                Else
                    StoredValue = value
                End If
            End Set
        End Property

        Public Overridable Property Text As String
            Get
                Return If(Value Is Nothing, "", CStr(Value))
            End Get
            Set(value As String)
                Me.Value = value
            End Set
        End Property

        Public Sub PerformClick()
            Host.RaiseControl(Me, "Click")
        End Sub

        Public Sub [Select]()
            Focused = True
        End Sub
    End Class

    Public Class TextBox
        Inherits Control
    End Class

    Public Class ComboBox
        Inherits Control
        Public Property ComboList As String = ""
    End Class

    Public Class NumericComboBox
        Inherits Control
    End Class

    Public Class CheckBox
        Inherits Control
    End Class

    Public Class Button
        Inherits Control
    End Class

    Public Class Label
        Inherits Control
    End Class

    Public Class TabControl
        Inherits Control
    End Class

    Public Class PictureBox
        Inherits Control
        Public Property BorderStyle As System.Windows.Forms.BorderStyle
    End Class

    ' A box whose drop-down shows the form named by DropForm.
    Public Class DropDownBox
        Inherits Control
        Public Property DropForm As String
        Public Property DroppedDown As Boolean

        Friend Sub ShowDropdown()
            DroppedDown = True
            Dim drop = GlobalProperties.Forms(DropForm)
            drop.DropDownBox = Me
            drop.Open()
        End Sub

        Public Sub CloseDropdown()
            DroppedDown = False
            If DropForm IsNot Nothing Then GlobalProperties.Forms(DropForm).Close()
        End Sub
    End Class

    ' A grid control on a form; its rows are the host's Table named "Form_Control".
    Public Class Grid
        Inherits Control
        Public Property TableName As String
    End Class

    Public Class TreeNodeCollection
        Implements IEnumerable(Of TreeNode)
        Friend ReadOnly Items As New List(Of TreeNode)
        Private ReadOnly Owner As TreeNode
        Private ReadOnly View As TreeView

        Friend Sub New(view As TreeView, owner As TreeNode)
            Me.View = view
            Me.Owner = owner
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As TreeNode
            Get
                Return Items(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(name As String) As TreeNode
            Get
                Return Items.FirstOrDefault(Function(n) n.Name = name)
            End Get
        End Property

        Public Function Contains(name As String) As Boolean
            Return Items.Any(Function(n) n.Name = name)
        End Function

        Public Function Add(text As String) As TreeNode
            Return Insert(text, Items.Count)
        End Function

        Public Function Add(name As String, text As String) As TreeNode
            Dim n = Insert(text, Items.Count)
            n.Name = name
            Return n
        End Function

        Public Function Insert(text As String, index As Integer) As TreeNode
            Dim n As New TreeNode(View) With {.Text = text, .Name = text}
            Put(n, index)
            Return n
        End Function

        Friend Sub Put(n As TreeNode, index As Integer)
            n.ParentNode = Owner
            n.Collection = Me
            Items.Insert(Math.Max(0, Math.Min(index, Items.Count)), n)
        End Sub

        Public Sub Clear()
            Items.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of TreeNode) Implements IEnumerable(Of TreeNode).GetEnumerator
            Return Items.ToList().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class TreeNode
        Public Property Text As String
        Public Property Name As String
        Public Property Checked As Boolean
        Public Property Expanded As Boolean
        Public Property ParentNode As TreeNode
        Public ReadOnly Property Nodes As TreeNodeCollection
        Public ReadOnly Property TreeView As TreeView
        Friend Collection As TreeNodeCollection

        Friend Sub New(view As TreeView)
            TreeView = view
            Nodes = New TreeNodeCollection(view, Me)
        End Sub

        Public ReadOnly Property Level As Integer
            Get
                Return If(ParentNode Is Nothing, 0, ParentNode.Level + 1)
            End Get
        End Property

        Public ReadOnly Property Index As Integer
            Get
                Return Collection.Items.IndexOf(Me)
            End Get
        End Property

        Public ReadOnly Property FullPath As String
            Get
                Return If(ParentNode Is Nothing, Text, ParentNode.FullPath & "\" & Text)
            End Get
        End Property

        Public Sub Delete()
            Collection.Items.Remove(Me)
            If TreeView.SelectedNode Is Me Then TreeView.SelectedNode = Nothing
        End Sub

        Public Sub MoveUp()
            Dim i = Index
            If i > 0 Then
                Collection.Items.RemoveAt(i)
                Collection.Items.Insert(i - 1, Me)
            End If
        End Sub

        Public Sub MoveDown()
            Dim i = Index
            If i < Collection.Items.Count - 1 Then
                Collection.Items.RemoveAt(i)
                Collection.Items.Insert(i + 1, Me)
            End If
        End Sub

        ' Becomes the next sibling of its parent.
        Public Sub MoveLeft()
            If ParentNode Is Nothing Then Return
            Dim parent = ParentNode
            Collection.Items.Remove(Me)
            parent.Collection.Put(Me, parent.Index + 1)
        End Sub

        ' Becomes the last child of its previous sibling.
        Public Sub MoveRight()
            Dim i = Index
            If i = 0 Then Return
            Dim previous = Collection.Items(i - 1)
            Collection.Items.RemoveAt(i)
            previous.Nodes.Put(Me, previous.Nodes.Count)
        End Sub

        Public Sub Expand()
            Expanded = True
        End Sub

        Public Sub ExpandAll()
            Expanded = True
            For Each n In Nodes
                n.ExpandAll()
            Next
        End Sub
    End Class

    Public Class TreeView
        Inherits Control
        Public ReadOnly Property Nodes As TreeNodeCollection
        Public Property SelectedNode As TreeNode
        Public Property Editing As Boolean

        Public Sub New()
            Nodes = New TreeNodeCollection(Me, Nothing)
        End Sub

        ' Every node, depth first.
        Public ReadOnly Property AllNodes As List(Of TreeNode)
            Get
                Dim list As New List(Of TreeNode)
                Dim walk As Action(Of TreeNodeCollection) = Sub(c)
                                                                For Each n In c
                                                                    list.Add(n)
                                                                    walk(n.Nodes)
                                                                Next
                                                            End Sub
                walk(Nodes)
                Return list
            End Get
        End Property

        Public Sub BeginEdit()
            Editing = True
        End Sub

        Public Sub ExpandAll()
            For Each n In Nodes
                n.ExpandAll()
            Next
        End Sub

        ' Builds the nodes from the distinct values of the "|"-separated columns of a data table.
        Public Sub BuildTree(table As String, columns As String)
            Nodes.Clear()
            Dim cols = columns.Split("|"c)
            For Each r In GlobalProperties.DataTables(table).DataRows
                Dim level = Nodes
                For Each c In cols
                    If r.IsNull(c) Then Exit For
                    Dim v = CStr(r(c))
                    If Not level.Contains(v) Then level.Add(v)
                    level = level(v).Nodes
                Next
            Next
        End Sub

        ' One line per node: its level in tabs, then name, text and checked state.
        Public Sub Save(file As String, Optional withChecked As Boolean = True)
            IO.File.WriteAllLines(file, AllNodes.Select(Function(n) New String(ControlChars.Tab, n.Level) & n.Name & ControlChars.Tab & n.Text & ControlChars.Tab & (withChecked AndAlso n.Checked)))
        End Sub

        Public Sub Load(file As String)
            Nodes.Clear()
            Dim parents As New List(Of TreeNode)
            For Each line In IO.File.ReadAllLines(file)
                Dim level = line.Length - line.TrimStart(ControlChars.Tab).Length
                Dim f = line.TrimStart(ControlChars.Tab).Split(ControlChars.Tab)
                Dim n = If(level = 0, Nodes, parents(level - 1).Nodes).Add(f(0), f(1))
                n.Checked = Boolean.Parse(f(2))
                If parents.Count > level Then parents.RemoveRange(level, parents.Count - level)
                parents.Add(n)
            Next
        End Sub
    End Class

End Namespace
