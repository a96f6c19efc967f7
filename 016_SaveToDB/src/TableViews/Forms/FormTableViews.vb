' A Windows Forms dialog for reordering, renaming and deleting the saved table views of a
' workbook, grouped by list name. On load it fills the combo box with list names from DvApp and
' preselects the list of the given ListObject or of the active sheet. Choosing a list loads that
' list's views into the list box. Each edit first changes ViewsList or ListNamesList in memory,
' writes the list back through DvApp, then rebinds the control and restores a selection, which in
' turn refreshes the button states.
Imports Excel = Microsoft.Office.Interop.Excel
Imports Galtario.ExcelCore
Imports Galtario.ExcelCore.Forms
Imports Galtario.Core

Namespace TableViews.Forms
Friend Class FormTableViews

    ''' <summary>
    ''' Set by the caller before the form loads; Form_Load reads its list names and its active
    ''' sheet.
    ''' </summary>
    Friend Property Workbook As Excel.Workbook
    ''' <summary>
    ''' Optional: when Nothing, the active sheet's "sheet:" name is preselected instead.
    ''' </summary>
    Friend Property ListObject As DvListObject

    ''' <summary>
    ''' Shared by the combo box binding and the delete handlers, which change it in place rather
    ''' than replacing it.
    ''' </summary>
    Private Property ListNamesList As IList(Of String) = Nothing
    Private Property ViewsList As IList(Of String) = Nothing

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LocalizationManager.Load(Me)

        ' Initialize ListNamesList and ComboBoxListName
        ListNamesList = DvApp.GetListNames(Workbook)
        ComboBoxListName.DataSource = ListNamesList
        If ListObject IsNot Nothing Then
            ' Setting the selection raises SelectedIndexChanged, which is what loads the views for
            ' the preselected list.
            ComboBoxListName.SelectedItem = DvApp.GetListName(ListObject)
        Else
            ComboBoxListName.SelectedItem = "sheet:" & ExcelFunctions.GetSheetName(Workbook.ActiveSheet)
        End If

        UpdateButtons()
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
    End Sub

    Private Sub UpdateComboBoxListName()
        ' Detached so that clearing and rebinding the source does not fire the handler and reload
        ' views halfway through the rebuild.
        RemoveHandler ComboBoxListName.SelectedIndexChanged, AddressOf ComboBoxListName_SelectedIndexChanged
        ComboBoxListName.DataSource = Nothing
        ' The list changed in place: its binding learns the new count before it is bound again.
        CType(ComboBoxListName.BindingContext(ListNamesList), CurrencyManager).Refresh()
        ComboBoxListName.DataSource = ListNamesList
        ' No selection is left here; callers set an index afterwards with the handler attached
        ' again, so that assignment loads the views.
        ComboBoxListName.SelectedIndex = -1
        AddHandler ComboBoxListName.SelectedIndexChanged, AddressOf ComboBoxListName_SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Does not refresh the buttons itself; callers set SelectedIndex afterwards, which raises the
    ''' event that calls UpdateButtons.
    ''' </summary>
    Private Sub UpdateListBoxViews()
        RemoveHandler ListBoxViews.SelectedIndexChanged, AddressOf ListBoxViews_SelectedIndexChanged
        ListBoxViews.DataSource = Nothing
        CType(ListBoxViews.BindingContext(ViewsList), CurrencyManager).Refresh()
        ListBoxViews.DataSource = ViewsList
        AddHandler ListBoxViews.SelectedIndexChanged, AddressOf ListBoxViews_SelectedIndexChanged
    End Sub

    Private Sub ComboBoxListName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxListName.SelectedIndexChanged
        Dim listName As String = ComboBoxListName.SelectedItem

        ViewsList = DvApp.GetViews(Workbook, listName)
        ' A new list instance is bound here, so no binding refresh is needed, unlike the in-place
        ' edits.
        ListBoxViews.DataSource = ViewsList

        UpdateButtons()
    End Sub

    Private Sub ListBoxViews_Leave(sender As Object, e As EventArgs) Handles ListBoxViews.Leave
        UpdateButtons()
    End Sub

    Private Sub ListBoxViews_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBoxViews.SelectedIndexChanged
        UpdateButtons()
    End Sub
    ''' <summary>
    ''' Only enabled when the index is above 0. For example, [A,B,C] with B at 1: removing B gives
    ''' [A,C], and inserting at 0 gives [B,A,C].
    ''' </summary>
    Private Sub ButtonUp_Click(sender As Object, e As EventArgs) Handles ButtonUp.Click
        Dim listName As String = ComboBoxListName.SelectedItem
        Dim viewNameSource As String = ListBoxViews.SelectedItem
        Dim index As Integer = ListBoxViews.SelectedIndex

        ViewsList.Remove(viewNameSource)
        ViewsList.Insert(index - 1, viewNameSource)
        DvApp.SetViews(Workbook, listName, ViewsList)
        UpdateListBoxViews()
        ListBoxViews.SelectedIndex = index - 1
    End Sub

    ''' <summary>
    ''' Only enabled below the last index. For example, [A,B,C] with B at 1 gives [A,C], then
    ''' [A,C,B].
    ''' </summary>
    Private Sub ButtonDown_Click(sender As Object, e As EventArgs) Handles ButtonDown.Click
        Dim listName As String = ComboBoxListName.SelectedItem
        Dim viewNameSource As String = ListBoxViews.SelectedItem
        Dim index As Integer = ListBoxViews.SelectedIndex

        ViewsList.Remove(viewNameSource)
        ViewsList.Insert(index + 1, viewNameSource)
        DvApp.SetViews(Workbook, listName, ViewsList)
        UpdateListBoxViews()
        ListBoxViews.SelectedIndex = index + 1
    End Sub

    Private Sub ButtonRename_Click(sender As Object, e As EventArgs) Handles ButtonRename.Click
        Dim listName As String = ComboBoxListName.SelectedItem
        Dim viewNameSource As String = ListBoxViews.SelectedItem

        Dim f As New FormSaveViewAs
        Dim viewNameDestination As String
        Dim index As Integer

        Try
            f.ViewNames = ViewsList

            f.ViewName = viewNameSource
            f.RenameMode = True

            If f.ShowDialog <> System.Windows.Forms.DialogResult.OK Then Exit Sub
            ' Read before the dialog is disposed; the Finally block also runs when Cancel exits
            ' early.
            viewNameDestination = f.ViewName

        Finally
            f.Dispose()
        End Try

        ' Renames
        If viewNameDestination = viewNameSource Then Return

        ' Replacing an existing name needs a Yes; No or Cancel aborts. On Yes, the old view's
        ' entry and its stored data are removed first.
        If ViewsList.IndexOf(viewNameDestination) >= 0 Then
            If MsgBox(LocalizationManager.GetString("The table view {0} exists.\r\nAre you sure you want to replace it with the table view {1}?", viewNameDestination, viewNameSource), _
                      CType(MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Exclamation, MsgBoxStyle)) <> MsgBoxResult.Yes Then Exit Sub
            ViewsList.Remove(viewNameDestination)
            DvApp.DeleteView(Workbook, listName, viewNameDestination)
        End If


        DvApp.RenameView(Workbook, listName, viewNameSource, viewNameDestination)

        ' Looked up after the removal above, because removing the destination can shift the
        ' source's position. For example, renaming C to A in [A,B,C] leaves C at 1 in [B,C],
        ' giving [B,A].
        index = ViewsList.IndexOf(viewNameSource)
        ViewsList(index) = viewNameDestination
        DvApp.SetViews(Workbook, listName, ViewsList)

        ' Update UI
        UpdateListBoxViews()
        ListBoxViews.SelectedItem = viewNameDestination
    End Sub

    Private Sub ButtonDelete_Click(sender As Object, e As EventArgs) Handles ButtonDelete.Click
        Dim listName As String = ComboBoxListName.SelectedItem
        Dim viewName As String = ListBoxViews.SelectedItem
        Dim index As Integer = ListBoxViews.SelectedIndex

        ViewsList.Remove(viewName)
        DvApp.DeleteView(Workbook, listName, viewName)
        DvApp.SetViews(Workbook, listName, ViewsList)

        ' Update UI
        UpdateListBoxViews()
        ' Keeps the same index so the next view becomes selected. For example, deleting C at 2
        ' from [A,B,C] leaves two items, so B at 1 is selected. If the list empties, the list name
        ' itself is removed and a neighbouring list is selected.
        If index < ViewsList.Count Then
            ListBoxViews.SelectedIndex = index
        Else
            If ViewsList.Count > 0 Then
                ListBoxViews.SelectedIndex = ViewsList.Count - 1
            Else
                ' Captured before the list name is removed, so the neighbour takes the freed
                ' position.
                index = ComboBoxListName.SelectedIndex
                ListNamesList.Remove(listName)
                DvApp.SetListNames(Workbook, ListNamesList)
                UpdateComboBoxListName()
                If ListNamesList.Count <> 0 Then
                    If index < ListNamesList.Count Then
                        ComboBoxListName.SelectedIndex = index
                    Else
                        ComboBoxListName.SelectedIndex = ListNamesList.Count - 1
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub ButtonDeleteAll_Click(sender As Object, e As EventArgs) Handles ButtonDeleteAll.Click
        Dim listName As String = ComboBoxListName.SelectedItem
        ' Enumerates before Clear, so the list is not modified while it is being iterated.
        For Each viewName As String In ViewsList
            DvApp.DeleteView(Workbook, listName, viewName)
        Next
        ViewsList.Clear()
        DvApp.SetViews(Workbook, listName, ViewsList)

        Dim index = ComboBoxListName.SelectedIndex
        ListNamesList.Remove(listName)
        DvApp.SetListNames(Workbook, ListNamesList)

        ' Update UI
        UpdateListBoxViews()
        UpdateComboBoxListName()

        If ListNamesList.Count <> 0 Then
            If index < ListNamesList.Count Then
                ComboBoxListName.SelectedIndex = index
            Else
                ComboBoxListName.SelectedIndex = ListNamesList.Count - 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' For example, with 3 items and index 2, Delete, Rename and Up are enabled but Down is not,
    ''' since 2 &lt; 2 is false. With no selection, only DeleteAll can be enabled.
    ''' </summary>
    Private Sub UpdateButtons()
        ButtonDelete.Enabled = ListBoxViews.SelectedIndex >= 0
        ButtonRename.Enabled = ButtonDelete.Enabled
        ButtonUp.Enabled = ButtonDelete.Enabled And ListBoxViews.SelectedIndex > 0
        ButtonDown.Enabled = ButtonDelete.Enabled And ListBoxViews.SelectedIndex < ListBoxViews.Items.Count - 1
        ButtonDeleteAll.Enabled = ListBoxViews.Items.Count > 0
    End Sub

    Private Sub Form_HelpButtonClicked(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.HelpButtonClicked
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, "1101")
        ' Cancelling stops the default help-cursor mode after the help topic opens.
        e.Cancel = True
    End Sub
    Private Sub Form_HelpRequested(sender As Object, hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, "1101")
        ' Marking the event handled stops it from reaching parent controls.
        hlpevent.Handled = True
    End Sub
    Private Sub ButtonHelp_Click(sender As Object, e As EventArgs) Handles ButtonHelp.Click
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, "1101")
    End Sub

End Class
End Namespace
