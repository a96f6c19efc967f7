' Shows the table formats of the active Excel workbook in a grid. The user ticks rows in the Apply
' column (column 0) and then saves, restores or clears those formats in the workbook or the
' database, or clears or applies default formatting on the sheets. On load the form adds a
' select-all box to the grid, binds the rows once through DbTableFormatInfo.Load, localizes the
' texts, shrinks the button font for long captions and sizes itself to the grid. Each action walks
' DbTableFormatInfoBindingSource.List, acts on the ticked rows and counts them. It then repaints
' the status column it changed, re-reads the shared DbTableFormatInfo selection flags to set which
' buttons are enabled, and reports the count. Database actions stop at the first failing row.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Text
Imports SaveToDB.Forms
Imports Galtario.Core

Namespace SaveToDB.Forms
Friend Class FormTableFormats

    ''' <summary>
    ''' Excel instance the form works on; it must be set before the form loads, because loading and
    ''' every button read Application.ActiveWorkbook.
    ''' </summary>
    Private _Application As Excel.Application
    Friend Property Application() As Excel.Application
        Get
            Return _Application
        End Get
        Set(ByVal value As Excel.Application)
            _Application = value
        End Set
    End Property

#Region "Form Handling"

    ''' <summary>
    ''' Header-area check box added to the grid's own controls; ticking or unticking it sets the
    ''' Apply cell of every row to match.
    ''' </summary>
    Private CheckBoxSelectAll As New CheckBox

    Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        CheckBoxSelectAll.Size = New Size(16, 16)
        ' The box sits one pixel lower when visual styles are turned off.
        CheckBoxSelectAll.Location = New Point(5, If(Windows.Forms.VisualStyles.VisualStyleInformation.IsEnabledByUser, 3, 4))
        AddHandler CheckBoxSelectAll.CheckedChanged, AddressOf CheckBoxSelect_CheckChanged
        If Not Windows.Forms.VisualStyles.VisualStyleInformation.IsEnabledByUser Then
            ' When visual styles are off, the box gets the system control colour as its
            ' background.
            CheckBoxSelectAll.BackColor = SystemColors.Control
        End If
        TableFormats.Controls.Add(CheckBoxSelectAll)

        ' Rows are bound before the final resize, which sizes the form by the grid.
        LoadTableFormats()

        LocalizationManager.Load(Me)

        Dim buttons() As Button = New Button() {ButtonSaveFormatsInWorkbook, ButtonSaveFormatsInDatabase,
                                           ButtonRestoreFormatsFromWorkbook, ButtonRestoreFormatsFromDatabase,
                                           ButtonClearFormatsInDatabase, ButtonClearFormatsInWorkbook,
                                           ButtonApplyDefaultFormat, ButtonClearTableFormat}
        Dim sizeName As Single
        ' If any caption, already localized, is longer than 20 characters, all eight buttons get a
        ' font 0.33 pt smaller than ButtonApplyDefaultFormat's, e.g. 8.25 becomes 7.92. Exit For
        ' makes it shrink once, not once per long caption.
        For Each b As Button In buttons
            If b.Text.Length > 20 Then
                sizeName = CSng(ButtonApplyDefaultFormat.Font.Size - 0.33)
                For Each o As Button In buttons
                    o.Font = New Drawing.Font(ButtonApplyDefaultFormat.Font.Name, sizeName)
                Next
                Exit For
            End If
        Next

        ' Sets the first enabled state of the buttons from the rows just loaded.
        UpdateTableFormatButtons()

        FormService.ResizeFormByDataGridView(Me, TableFormats, 30)
    End Sub

    Private Sub LoadTableFormats()
        ' Rows are loaded once; a grid that already has a data source is left as it is.
        If TableFormats.DataSource Is Nothing Then
            Me.Cursor = Cursors.WaitCursor
            Try
                ' Fills the binding source's list from the active workbook; automatic columns are
                ' turned off so the grid keeps its predefined columns.
                DbTableFormatInfo.Load(Application.ActiveWorkbook, DbTableFormatInfoBindingSource.List)
                TableFormats.AutoGenerateColumns = False
                TableFormats.DataSource = DbTableFormatInfoBindingSource
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Private Sub DataGridView_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles TableFormats.Leave
        ' Leaving the grid drops its selection highlight.
        DirectCast(sender, DataGridView).ClearSelection()
    End Sub

    Private Sub CheckBoxSelect_CheckChanged(ByVal sender As Object, ByVal e As EventArgs)
        With TableFormats
            For i As Integer = 0 To .RowCount - 1
                ' Each value assignment raises CellValueChanged on column 0, so the buttons are
                ' re-evaluated; EndEdit then commits any cell still being edited.
                .Item(0, i).Value = DirectCast(sender, CheckBox).Checked
            Next
            .EndEdit()
        End With
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Enabled states come only from the shared selection flags; e.g. restoring from the workbook
    ''' needs both OnSheetsSelected and InWBSelected, and saving to the database needs a sheet or
    ''' workbook selection plus ToDBSelected.
    ''' </summary>
    Private Sub UpdateTableFormatButtons()
        ButtonSaveFormatsInWorkbook.Enabled = DbTableFormatInfo.OnSheetsSelected
        ButtonRestoreFormatsFromWorkbook.Enabled = DbTableFormatInfo.OnSheetsSelected And DbTableFormatInfo.InWBSelected
        ButtonClearFormatsInWorkbook.Enabled = DbTableFormatInfo.InWBSelected
        ButtonClearTableFormat.Enabled = DbTableFormatInfo.OnSheetsSelected
        ButtonApplyDefaultFormat.Enabled = DbTableFormatInfo.OnSheetsSelected
        ButtonSaveFormatsInDatabase.Enabled = (DbTableFormatInfo.OnSheetsSelected Or DbTableFormatInfo.InWBSelected) And DbTableFormatInfo.ToDBSelected
        ButtonRestoreFormatsFromDatabase.Enabled = DbTableFormatInfo.InDBSelected
        ButtonClearFormatsInDatabase.Enabled = DbTableFormatInfo.InDBSelected And DbTableFormatInfo.ToDBSelected
    End Sub

    Private Sub DataGridViewTableFormats_CurrentCellDirtyStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TableFormats.CurrentCellDirtyStateChanged
        With TableFormats
            ' A clicked check box cell stays dirty until it is committed. Committing at once makes
            ' CellValueChanged fire on the click instead of when the cell loses focus. RowIndex >=
            ' 0 leaves out the header row.
            If .IsCurrentCellDirty AndAlso .CurrentCell.ColumnIndex() = 0 AndAlso .CurrentCell.RowIndex >= 0 Then
                .CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If
        End With
    End Sub

    ' Mono's grid raises no CurrentCellDirtyStateChanged, so a click on an Apply box is committed here too.
    Private Sub DataGridViewTableFormats_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles TableFormats.CellContentClick
        If e.ColumnIndex = 0 AndAlso e.RowIndex >= 0 Then TableFormats.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    Private Sub DataGridViewTableFormats_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles TableFormats.CellValueChanged
        ' Only the Apply column affects which buttons are enabled.
        If e.ColumnIndex = 0 Then
            UpdateTableFormatButtons()
        End If
    End Sub

#End Region

#Region "Format Buttons"

    ''' <summary>
    ''' If the add-in is not yet enabled for the active workbook, inserts the DbSheets and hides
    ''' them; used before saving to the workbook and before database save and restore.
    ''' </summary>
    Private Sub EnableAddIn()
        With Application.ActiveWorkbook
            If Not AddInGlobal.AddInEnabled(Application.ActiveWorkbook) Then
                DbSheets.Insert(Application.ActiveWorkbook)
                DbSheets.Show(Application.ActiveWorkbook) = False
            End If
        End With
    End Sub

    Private Sub ButtonClearTableFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClearTableFormat.Click
        Dim total As Integer = 0
        Me.Cursor = Cursors.WaitCursor
        Try
            For Each cellTableInfo As DbTableFormatInfo In DbTableFormatInfoBindingSource.List
                With cellTableInfo
                    ' Rows with no sheet name are skipped; total counts only the rows that were
                    ' processed.
                    If .Apply And Not String.IsNullOrEmpty(.SheetName) Then
                        .ClearTableFormat()
                        total += 1
                    End If
                End With
            Next
            UpdateTableFormatButtons()
        Finally
            Me.Cursor = Cursors.Default
        End Try

        ' Reports the count, e.g. three ticked rows with sheets give "3 table formats have been
        ' cleared".
        MsgBox(LocalizationManager.GetString("{0} table formats have been cleared", total), MsgBoxStyle.Information)
    End Sub

    Private Sub ButtonApplyDefaultFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonApplyDefaultFormat.Click
        Dim total As Integer = 0
        Me.Cursor = Cursors.WaitCursor
        Try
            For Each cellTableInfo As DbTableFormatInfo In DbTableFormatInfoBindingSource.List
                With cellTableInfo
                    If .Apply And Not String.IsNullOrEmpty(.SheetName) Then
                        .ApplyDefaultFormat()
                        total += 1
                    End If
                End With
            Next
            UpdateTableFormatButtons()
        Finally
            Me.Cursor = Cursors.Default
        End Try

        MsgBox(LocalizationManager.GetString("{0} table have been formatted with defaults", total), MsgBoxStyle.Information)
    End Sub

    Private Sub ButtonSaveFormatsInWorkbook_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSaveFormatsInWorkbook.Click
        ' Makes sure the add-in is enabled before formats are written into the workbook.
        EnableAddIn()
        Dim total As Integer = 0

        Me.Cursor = Cursors.WaitCursor
        Try
            For Each cellTableInfo As DbTableFormatInfo In DbTableFormatInfoBindingSource.List
                With cellTableInfo
                    If .Apply And Not String.IsNullOrEmpty(.SheetName) Then
                        .SaveInWorkbook()
                        total += 1
                    End If
                End With
            Next

            ' Repaints the SavedInWB column so it shows each row's state after the save.
            TableFormats.InvalidateColumn(ColumnSavedInWB.Index)
            UpdateTableFormatButtons()
        Finally
            Me.Cursor = Cursors.Default
        End Try

        MsgBox(LocalizationManager.GetString("{0} table formats have been successfully saved in the workbook", total), MsgBoxStyle.Information)
    End Sub

    Private Sub ButtonRestoreFormatsFromWorkbook_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRestoreFormatsFromWorkbook.Click
        Dim total As Integer = 0

        Me.Cursor = Cursors.WaitCursor
        Try
            For Each cellTableInfo As DbTableFormatInfo In DbTableFormatInfoBindingSource.List
                With cellTableInfo
                    ' Only rows that have a format saved in the workbook and a sheet are restored.
                    If .Apply And .SavedInWB And Not String.IsNullOrEmpty(.SheetName) Then
                        .LoadFromWorkbook()
                        total += 1
                    End If
                End With
            Next

            UpdateTableFormatButtons()
        Finally
            Me.Cursor = Cursors.Default
        End Try

        MsgBox(LocalizationManager.GetString("{0} table formats have been successfully restored from the workbook", total), MsgBoxStyle.Information)
    End Sub

    Private Sub ButtonClearFormatsInWorkbook_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClearFormatsInWorkbook.Click
        ' Any answer other than Yes, including Cancel, aborts; the default button is the second
        ' one, No.
        If MsgBox(LocalizationManager.GetString("This action will delete the selected table formats in this workbook.\r\nAre you sure?"), CType(vbExclamation + vbYesNoCancel + vbDefaultButton2, MsgBoxStyle)) <> vbYes Then Exit Sub
        Dim total As Integer = 0
        Me.Cursor = Cursors.WaitCursor
        Try
            For Each cellTableInfo As DbTableFormatInfo In DbTableFormatInfoBindingSource.List
                With cellTableInfo
                    ' No sheet-name check here, so ticked rows saved in the workbook are cleared
                    ' even when they have no sheet.
                    If .Apply And .SavedInWB Then
                        .ClearInWorkbook()
                        total += 1
                    End If
                End With
            Next

            TableFormats.InvalidateColumn(ColumnSavedInWB.Index)
            UpdateTableFormatButtons()
        Finally
            Me.Cursor = Cursors.Default
        End Try

        MsgBox(LocalizationManager.GetString("{0} table formats have been cleared in the workbook", total), MsgBoxStyle.Information)
    End Sub

    Private Sub ButtonClearFormatsInDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClearFormatsInDatabase.Click
        If MsgBox(LocalizationManager.GetString("This action will delete the selected table formats in the database.\r\nAre you sure?"), CType(vbExclamation + vbYesNoCancel + vbDefaultButton2, MsgBoxStyle)) <> vbYes Then Exit Sub
        Dim total As Integer = 0
        Me.Cursor = Cursors.WaitCursor
        Try
            For Each cellTableInfo As DbTableFormatInfo In DbTableFormatInfoBindingSource.List
                With cellTableInfo
                    ' Needs a non-empty DbFormatSaveQuery on the row's connection and a format
                    ' saved in the database. The first failure shows the loader's last message and
                    ' ends the loop. Rows cleared before it stay cleared, and the summary counts
                    ' only those.
                    If .Apply And Not String.IsNullOrEmpty(.Connection.DbFormatSaveQuery) And .SavedInDB Then
                        If Not .ClearInDatabase() Then
                            DbLoader.ShowLastMessage()
                            Exit For
                        Else
                            total += 1
                        End If
                    End If
                End With
            Next

            TableFormats.InvalidateColumn(ColumnSavedInDB.Index)
            UpdateTableFormatButtons()
        Finally
            Me.Cursor = Cursors.Default
        End Try

        MsgBox(LocalizationManager.GetString("{0} table formats have been successfully cleared in the database", total), MsgBoxStyle.Information)
    End Sub

    Private Sub ButtonSaveFormatsInDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSaveFormatsInDatabase.Click
        EnableAddIn()
        Dim total As Integer = 0
        ' Handed to SaveInDatabase and read after the loop to decide whether the summary warns
        ' about pivot views.
        Dim pivotSkipped As Boolean

        Me.Cursor = Cursors.WaitCursor
        Try
            For Each cellTableInfo As DbTableFormatInfo In DbTableFormatInfoBindingSource.List
                With cellTableInfo
                    If .Apply And Not String.IsNullOrEmpty(.Connection.DbFormatSaveQuery) Then
                        ' Each row is written to the workbook first, then to the database.
                        .SaveInWorkbook()
                        ' The first failure shows the loader's last message and stops; earlier
                        ' rows stay saved, and total counts only the successes.
                        If Not .SaveInDatabase(pivotSkipped) Then
                            DbLoader.ShowLastMessage()
                            Exit For
                        Else
                            total += 1
                        End If
                    End If
                End With
            Next
            TableFormats.InvalidateColumn(ColumnSavedInWB.Index)
            ' Both status columns are repainted, since both stores were written.
            TableFormats.InvalidateColumn(ColumnSavedInDB.Index)
            UpdateTableFormatButtons()
        Finally
            Me.Cursor = Cursors.Default
        End Try

        Dim message As String = LocalizationManager.GetString("{0} table formats have been successfully saved to the database", total)
        ' The summary gets the pivot note and the exclamation icon; otherwise it is shown as plain
        ' information.
        If pivotSkipped Then
            message &= "." & vbCrLf & vbCrLf & LocalizationManager.GetString("But pivot table views have been skipped as SaveToDB Express does not support this feature. To save pivot table views, you may upgrade your edition to SaveToDB Personal or SaveToDB Enterprise.")
            MsgBox(message, MsgBoxStyle.Exclamation)
        Else
            MsgBox(message, MsgBoxStyle.Information)
        End If
    End Sub

    Private Sub ButtonRestoreFormatsFromDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRestoreFormatsFromDatabase.Click
        EnableAddIn()
        Dim total As Integer = 0
        Me.Cursor = Cursors.WaitCursor
        Try
            For Each cellTableInfo As DbTableFormatInfo In DbTableFormatInfoBindingSource.List
                With cellTableInfo
                    ' Only rows with a format in the database; loading it is followed by
                    ' LoadFromWorkbook, the same step the workbook restore uses.
                    If .Apply And .SavedInDB Then
                        If Not .LoadFromDatabase() Then
                            ' On the first failure the loader's last message is shown and the
                            ' remaining rows are left untouched.
                            DbLoader.ShowLastMessage()
                            Exit For
                        Else
                            .LoadFromWorkbook()
                            total += 1
                        End If
                    End If
                End With
            Next

            TableFormats.InvalidateColumn(ColumnSavedInWB.Index)
            UpdateTableFormatButtons()
        Finally
            Me.Cursor = Cursors.Default
        End Try

        MsgBox(LocalizationManager.GetString("{0} table formats have been successfully restored from the database", total), MsgBoxStyle.Information)
    End Sub

#End Region

#Region "Help"

    ''' <summary>
    ''' One help topic id shared by the three help entry points below.
    ''' </summary>
    Private Shared Function GetTopicID() As String
        Return "1016"
    End Function

    Private Sub Form_HelpButtonClicked(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.HelpButtonClicked
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, GetTopicID())
        ' Cancelling the event stops the form from switching to the default help-cursor mode.
        e.Cancel = True
    End Sub

    Private Sub Form_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, GetTopicID())
        ' Marking the request handled keeps it from passing on to parent controls.
        hlpevent.Handled = True
    End Sub

    Private Sub ButtonHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, GetTopicID())
    End Sub
#End Region

End Class
End Namespace
