' Shows a dialog that saves or reloads the database-connected tables of an Excel workbook, one
' table at a time, depending on DialogMode. A caller sets DialogMode, Workbook and, for reloads,
' optionally Sheets before the form loads; Form_Load then fills a binding source with one
' DbListObjectInfo row per matching table. The Start button queues every row marked Apply into
' TaskObjects, and RunNextTask hands the head of that queue to a BackgroundWorker. Each completion
' updates the row status and calls RunNextTask again, so the chain ends when the queue is empty or
' a cancel is seen. IsRunning and IsCanceling are the shared flags that gate buttons and stop the
' chain.
Imports Galtario.Core
Imports Microsoft.Office.Interop

Namespace SaveToDB.Forms
Public Class FormSaveLoad

    Friend Enum FormSaveLoadMode
        NotInitialized = 0
        Save = 1
        Load = 2
    End Enum

    Friend Property DialogMode As FormSaveLoadMode = FormSaveLoadMode.NotInitialized
    Friend Property Workbook As Excel.Workbook
    ''' <summary>
    ''' Sheet names that limit Load mode to tables on those sheets, compared case-insensitively; an
    ''' empty set means every sheet, and Save mode ignores it.
    ''' </summary>
    Friend ReadOnly Property Sheets As ISet(Of String) = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' The select-all box is built in code rather than in the designer, and Form_Load places it
    ''' inside the grid.
    ''' </summary>
    Private CheckBoxSelectAll As CheckBox = New CheckBox
    ''' <summary>
    ''' Pending rows for the current run; index 0 is always the next table to process, and items are
    ''' removed as they are started.
    ''' </summary>
    Private TaskObjects As List(Of DbListObjectInfo) = New List(Of DbListObjectInfo)
    ''' <summary>
    ''' True from the first started task until the queue empties or is canceled; it blocks a second
    ''' run and the Close button.
    ''' </summary>
    Private IsRunning As Boolean = False
    ''' <summary>
    ''' Set only by Cancel during a run; it does not stop the table in progress but is checked when
    ''' that table finishes.
    ''' </summary>
    Private IsCanceling As Boolean = False

#Region "Load"
    'Reuse the base class procedure to load information into class level variables
    Private Sub LoadObjectsForSave()
        Dim sHasNoChanges As String = LocalizationManager.GetString("Has no changes")
        Dim objListObjectInfo As DbListObjectInfo
        For Each objListObject As DbListObject In DbListObjects.GetListObjects(Workbook)
            ' Only editable connected tables can be saved; unchanged ones still appear, with a
            ' status, but start unchecked.
            If objListObject.IsConnectedTable AndAlso objListObject.IsEditable Then
                objListObjectInfo = New DbListObjectInfo(objListObject)
                If Not objListObject.HasChanges() Then
                    objListObjectInfo.Status = sHasNoChanges
                Else
                    objListObjectInfo.Apply = True
                End If
                BindingSourceDbListObjectInfo.Add(objListObjectInfo)
            End If
        Next
    End Sub

    Private Sub LoadObjectsForLoad()
        Dim sHasUnsavedChanges As String = LocalizationManager.GetString("Has unsaved changes")
        Dim objListObjectInfo As DbListObjectInfo
        For Each objListObject As DbListObject In DbListObjects.GetListObjects(Workbook)
            If objListObject.IsConnectedTable Then
                ' For example, with Sheets = {"Data"}, a table on sheet "DATA" is kept and one on
                ' "Report" is skipped.
                If Sheets.Count > 0 AndAlso Not Sheets.Contains(objListObject.Worksheet.Name) Then
                    Continue For
                End If
                objListObjectInfo = New DbListObjectInfo(objListObject)
                ' Every listed table starts checked for reload, even one with unsaved edits;
                ' RunNextTask asks about those.
                objListObjectInfo.Apply = True
                If objListObject.HasChanges() Then
                    objListObjectInfo.Status = sHasUnsavedChanges
                End If
                BindingSourceDbListObjectInfo.Add(objListObjectInfo)
            End If
        Next
    End Sub

    Private Sub LoadObjects()
        ' The shared applied counter is reset before rows are rebuilt, so it cannot carry over
        ' from an earlier opening of the dialog.
        DbListObjectInfo.AppliedCount = 0
        BindingSourceDbListObjectInfo.Clear()
        Select Case DialogMode
            Case FormSaveLoadMode.Save
                LoadObjectsForSave()
            Case FormSaveLoadMode.Load
                LoadObjectsForLoad()
        End Select
    End Sub
#End Region

#Region "Form"

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CheckBoxSelectAll.Size = New Size(16, 16)
        ' The vertical offset differs by one pixel depending on whether visual styles are on, so
        ' the box lines up with the header in both renderings.
        CheckBoxSelectAll.Location = New Point(5, If(Windows.Forms.VisualStyles.VisualStyleInformation.IsEnabledByUser, 3, 4))
        AddHandler CheckBoxSelectAll.CheckedChanged, AddressOf CheckBoxSelect_CheckChanged
        If Not Windows.Forms.VisualStyles.VisualStyleInformation.IsEnabledByUser Then
            CheckBoxSelectAll.BackColor = SystemColors.Control
        End If
        TableObjects.Controls.Add(CheckBoxSelectAll)

        LoadObjects()

        TableObjects.AutoGenerateColumns = False
        TableObjects.DataSource = BindingSourceDbListObjectInfo
        ' The CheckedChanged handler is already attached, so turning the box on here also runs the
        ' select-all logic over the freshly bound rows.
        CheckBoxSelectAll.Checked = DbListObjectInfo.AppliedCount = BindingSourceDbListObjectInfo.List.Count
        LocalizationManager.Load(Me)

        ' Resizing happens after binding so the form is sized to the loaded rows.
        FormService.ResizeFormByDataGridView(Me, TableObjects)

        Select Case DialogMode
            Case FormSaveLoadMode.Save
                ButtonStart.Text = LocalizationManager.GetString("Save")
                Text = LocalizationManager.GetString("Save Data Changes")
            Case FormSaveLoadMode.Load
                ButtonStart.Text = LocalizationManager.GetString("Load")
                Text = LocalizationManager.GetString("Reload Table Data")
        End Select

        UpdateButtons()
    End Sub

    Private Sub CheckBoxSelect_CheckChanged(sender As Object, e As EventArgs)
        Dim chkBox As CheckBox = DirectCast(sender, CheckBox)
        With TableObjects
            If chkBox.Checked Then
                Select Case DialogMode
                    Case FormSaveLoadMode.Save
                        For iLoop As Integer = 0 To .RowCount - 1
                            .Item(0, iLoop).Value = DirectCast(BindingSourceDbListObjectInfo.List(iLoop), DbListObjectInfo).DbListObject.HasChanges()
                        Next
                    Case FormSaveLoadMode.Load
                        For iLoop As Integer = 0 To .RowCount - 1
                            .Item(0, iLoop).Value = Not DirectCast(BindingSourceDbListObjectInfo.List(iLoop), DbListObjectInfo).DbListObject.HasChanges()
                        Next
                End Select
            Else
                For iLoop As Integer = 0 To .RowCount - 1
                    .Item(0, iLoop).Value = False
                Next
            End If
            .EndEdit()
        End With

        ' In Save mode the per-mode selection above stays; in Load mode every row is checked,
        ' tables with unsaved changes too, as RunNextTask asks about them before reloading.
        With TableObjects
            For iLoop As Integer = 0 To .RowCount - 1
                ' Rows are read back from the grid after the first loop, so in Save mode this
                ' keeps that loop's result instead of overwriting it.
                .Item(0, iLoop).Value = chkBox.Checked AndAlso (DialogMode <> FormSaveLoadMode.Save OrElse CBool(.Item(0, iLoop).Value))
            Next
            .EndEdit()
        End With

        UpdateButtons()
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        ' Cancel only raises a flag; the running worker finishes its table and RunNextTask then
        ' marks the rest as canceled.
        If IsRunning Then
            IsCanceling = True
        End If
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonStart.Click
        RunTaskAsync()
    End Sub

    Private Sub ButtonClose_Click(sender As Object, e As EventArgs) Handles ButtonFinish.Click
        If IsRunning Then
            ' Closing is ignored mid-run so the form stays open until the worker's completion
            ' handler and the task chain are done.
            Return
        End If
        Me.Close()
    End Sub

    Private Sub UpdateButtons()
        If IsRunning Then
            ButtonStart.Enabled = False
            ButtonCancel.Enabled = True
            ButtonFinish.Enabled = False
        Else
            ' Start is possible only when at least one row is marked Apply.
            ButtonStart.Enabled = DbListObjectInfo.AppliedCount > 0
            ButtonCancel.Enabled = False
            ButtonFinish.Enabled = True
        End If
    End Sub

    Private Sub TableObjects_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles TableObjects.CellValueChanged
        ' Only the Apply column can change what the buttons allow.
        If e.ColumnIndex <> 0 Then Return
        UpdateButtons()
    End Sub

    Private Sub TableObjects_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles TableObjects.CurrentCellDirtyStateChanged
        With TableObjects
            If .IsCurrentCellDirty Then
                'This fires the cell value changed handler
                If .CurrentCell.ColumnIndex = 0 AndAlso .CurrentCell.RowIndex >= 0 Then
                    ' Committing at once makes the new check value reach CellValueChanged and
                    ' UpdateButtons immediately, instead of only when the cell loses focus.
                    .CommitEdit(DataGridViewDataErrorContexts.Commit)
                End If
            End If
        End With
    End Sub

    ' Mono's grid raises no CurrentCellDirtyStateChanged, so a click on an Apply box is committed here too.
    Private Sub TableObjects_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles TableObjects.CellContentClick
        If e.ColumnIndex = 0 AndAlso e.RowIndex >= 0 Then TableObjects.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    Private Sub UpdateTableObjects()
        ' The bound objects change status outside the grid's knowledge, so these columns are
        ' redrawn explicitly.
        TableObjects.InvalidateColumn(ColumnApply.Index)
        TableObjects.InvalidateColumn(ColumnStatus.Index)
        TableObjects.InvalidateColumn(ColumnObject.Index)
    End Sub

    Private Sub UncheckSelectAll()
        ' Detaching the handler keeps the rows untouched; otherwise unchecking would clear every
        ' Apply box, including those of failed tables the user may want to retry.
        RemoveHandler CheckBoxSelectAll.CheckedChanged, AddressOf CheckBoxSelect_CheckChanged
        CheckBoxSelectAll.Checked = False
        AddHandler CheckBoxSelectAll.CheckedChanged, AddressOf CheckBoxSelect_CheckChanged
    End Sub
#End Region

#Region "Data"

    ''' <summary>
    ''' Errors come back through sError or the catch and end up in Status, so the worker itself does
    ''' not fail and an empty Status means success.
    ''' </summary>
    Private Shared Sub ReloadTable(info As DbListObjectInfo)
        Try
            Dim sError As String = Nothing
            ' When the user chose Yes in RunNextTask, the pending edits are saved instead of being
            ' discarded by a plain reload.
            If info.SaveBeforeReload Then
                DbDataTable.SaveChanges(info.DbListObject, True, False, sError)
            Else
                DbDataTable.ReloadQuery(info.DbListObject, True, False, sError)
            End If
            info.Status = sError
        Catch ex As Exception
            info.Status = ex.Message
        End Try
    End Sub

    Private Shared Sub SaveTable(info As DbListObjectInfo)
        Try
            Dim sError As String = Nothing
            DbDataTable.SaveChanges(info.DbListObject, True, False, sError)
            info.Status = sError
        Catch ex As Exception
            info.Status = ex.Message
        End Try
    End Sub

#Region "Async Tasks"

    Private Sub RunTaskAsync()
        If IsRunning Then Return
        ' The queue is rebuilt from the Apply flags at each start, so rows that succeeded earlier
        ' and were unchecked are not run again.
        TaskObjects.Clear()
        Dim info As DbListObjectInfo
        For Each o In BindingSourceDbListObjectInfo.List
            info = DirectCast(o, DbListObjectInfo)
            If info.Apply Then
                TaskObjects.Add(info)
            End If
        Next
        RunNextTask()
    End Sub

    Private Sub UpdateCancelStatus()
        Dim sCanceled As String = LocalizationManager.GetString("Canceled")
        ' Only rows still in the queue are marked; the table that just finished keeps its own
        ' result.
        For Each dbListObjectInfo As DbListObjectInfo In TaskObjects
            dbListObjectInfo.Status = sCanceled
        Next
        UpdateTableObjects()
    End Sub

    Private Sub RunNextTask()
        ' The cancel flag is handled before dequeuing, so a cancel raised during the last table
        ' still clears the flags and resets the buttons.
        If IsCanceling Then
            IsCanceling = False
            IsRunning = False
            UpdateCancelStatus()
            UncheckSelectAll()
            TaskObjects.Clear()
            UpdateButtons()
            Return
        End If
        ' An empty queue ends the chain; it also covers a start with no checked rows.
        If TaskObjects.Count = 0 Then
            IsRunning = False
            UncheckSelectAll()
            UpdateButtons()
            Return
        End If
        IsRunning = True
        Dim currObject As DbListObjectInfo = TaskObjects(0)
        Select Case DialogMode
            Case FormSaveLoadMode.Save
                ' In Save mode the head is dequeued at once since no question is asked.
                TaskObjects.RemoveAt(0)
                currObject.Status = LocalizationManager.GetString("Saving...")
            Case FormSaveLoadMode.Load
                If currObject.DbListObject.HasChanges() Then
                    Select Case MsgBox(LocalizationManager.GetString("Save the unsaved data of the table {0} before reload?", currObject.DbListObject.TranslatedName), MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question)
                        Case MsgBoxResult.No
                            currObject.SaveBeforeReload = False
                        ' Cancel in the prompt happens before RemoveAt, so the current table is
                        ' still queued and is marked Canceled with the rest.
                        Case MsgBoxResult.Cancel
                            UpdateCancelStatus()
                            UncheckSelectAll()
                            TaskObjects.Clear()
                            IsRunning = False
                            UpdateButtons()
                            Return
                        Case Else 'MsgBoxResult.Yes
                            currObject.SaveBeforeReload = True
                    End Select
                End If
                TaskObjects.RemoveAt(0)
                currObject.Status = LocalizationManager.GetString("Loading...")
        End Select
        UpdateTableObjects()
        UpdateButtons()

        ' The worker is started only when the previous run has completed, because each completion
        ' calls RunNextTask; this keeps RunWorkerAsync from being called while busy.
        BackgroundWorkerSaveLoad.RunWorkerAsync(currObject)
    End Sub

    Private Sub BackgroundWorkerSaver_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorkerSaveLoad.DoWork
        ' Passing the argument through as the result lets the completion handler find the same row
        ' object.
        e.Result = e.Argument
        Select Case DialogMode
            Case FormSaveLoadMode.Save
                SaveTable(DirectCast(e.Argument, DbListObjectInfo))
            Case FormSaveLoadMode.Load
                ReloadTable(DirectCast(e.Argument, DbListObjectInfo))
        End Select
    End Sub

    Private Sub BackgroundWorkerSaver_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorkerSaveLoad.RunWorkerCompleted
        Dim info As DbListObjectInfo = DirectCast(e.Result, DbListObjectInfo)
        If e.Error IsNot Nothing Then
            info.Status = e.Error.Message
        ElseIf String.IsNullOrEmpty(info.Status) Then
            info.Status = "OK"
            info.Apply = False
        End If
        info.UpdateListObject()
        UpdateTableObjects()
        ' Continuing from the completion handler keeps the tables strictly sequential, each one on
        ' the worker after the previous one is done.
        RunNextTask()
    End Sub

#End Region 'Async Tasks

#End Region 'Data

#Region "Help"

    Private Sub Form_HelpButtonClicked(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.HelpButtonClicked
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, GetTopicID())
        ' Cancelling the event keeps the default help cursor mode from starting after the topic is
        ' shown.
        e.Cancel = True
    End Sub

    Private Sub Form_HelpRequested(sender As Object, hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, GetTopicID())
        hlpevent.Handled = True
    End Sub

    Private Sub ButtonHelp_Click(sender As Object, e As EventArgs) Handles ButtonHelp.Click
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, GetTopicID())
    End Sub

    Private Function GetTopicID() As String
        ' Save mode and any unset mode share the same help topic.
        Select Case DialogMode
            Case FormSaveLoadMode.Save
                Return "1031"
            Case FormSaveLoadMode.Load
                Return "1032"
            Case Else
                Return "1031"
        End Select
    End Function
#End Region

End Class
End Namespace
