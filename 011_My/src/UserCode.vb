' Handles Ribbon and quick-access-toolbar events. An idle handler keeps the Undo and Redo buttons
' enabled only while the current table can undo or redo. Click handlers pass on to the built-in
' save, undo, redo and filter commands, open the base-data form, and launch an external link. The
' two button references live in module fields and are looked up once.
Option Compare Text

Imports Foxtable

Public Module UserCode

#Region "Ribbon事件"

    ''' <summary>
    ''' Filled on the first idle call that finds a current table and stays Nothing until then.
    ''' </summary>
    Private Undo As RibbonMenu.Button
    Private Redo As RibbonMenu.Button

    Public Sub SystemIdle_ccb5d1fe()
        ' With no current table, the buttons are neither looked up nor changed.
        If GlobalProperties.CurrentTable Is Nothing Then Return

        If Undo Is Nothing Then
            Undo = GlobalProperties.QAT.Items("Undo")
            Redo = GlobalProperties.QAT.Items("Redo")
        End If

        If GlobalProperties.CurrentTable.CanUndo Then
            ' Enabled is written only when it differs, so repeated idle calls leave unchanged
            ' buttons alone.
            If Not Undo.Enabled Then Undo.Enabled = True
        Else
            If Undo.Enabled Then Undo.Enabled = False
        End If

        If GlobalProperties.CurrentTable.CanRedo Then
            If Not Redo.Enabled Then Redo.Enabled = True
        Else
            If Redo.Enabled Then Redo.Enabled = False
        End If

    End Sub 	'SystemIdle_ccb5d1fe
    Public Sub Click_b4d24434(ByVal e As RibbonButtonEventArgs) 	'快捷RibbonButton

        Syscmd.Project.Save()

    End Sub 	'Click_b4d24434
    Public Sub Click_fc750f76(ByVal e As RibbonButtonEventArgs) 	'撤销RibbonButton

        Syscmd.Edit.Undo()

    End Sub 	'Click_fc750f76
    Public Sub Click_62555174(ByVal e As RibbonButtonEventArgs) 	'重做RibbonButton

        Syscmd.Edit.Redo()

    End Sub 	'Click_62555174
    Public Sub Click_5c1f73fd(ByVal e As RibbonButtonEventArgs) 	'筛选RibbonCheckBox

        Syscmd.Table.ToggleSortAndFilter()

    End Sub 	'Click_5c1f73fd
    Public Sub Click_7f959a71(ByVal e As RibbonButtonEventArgs) 	'基础资料RibbonButton

        ' Every open form is closed before the base-data form opens.
        For Each Form As WinForm.Form In GlobalProperties.Forms
            Form.Close()
        Next

        GlobalProperties.Forms("基础数据").Open(Integer.MaxValue, Integer.MaxValue)

        GlobalProperties.MainTable = GlobalProperties.Tables("商品资料")

    End Sub 	'Click_7f959a71
    Public Sub Click_07c02250(ByVal e As RibbonButtonEventArgs) 	'QQRibbonButton

        ' Process.Start hands the URI to the shell, so whatever handler is registered for its
        ' scheme opens it.
        System.Diagnostics.Process.Start("tencent://Message/?Uin=123456789 websiteName=q-zone.qq.com&Menu=yes")

    End Sub 	'Click_07c02250

#End Region


End Module 	'UserCode
