Imports Galtario.Core

Namespace TableViews.Forms
Partial Friend Class FormSaveViewAs

    ''' <summary>
    ''' Fills the combo's drop-down with the given names; the user can still type a name not in the
    ''' list.
    ''' </summary>
    Friend WriteOnly Property ViewNames() As IList(Of String)
        Set(ByVal value As IList(Of String))
            ComboBoxName.DataSource = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the combo's edit text, so a typed name is returned as typed, not only a
    ''' list item.
    ''' </summary>
    Friend Property ViewName() As String
        Get
            Return ComboBoxName.Text
        End Get
        Set(ByVal value As String)
            ComboBoxName.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before the form is shown, because Load reads it once to choose the title.
    ''' </summary>
    Friend RenameMode As Boolean = False

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LocalizationManager.Load(Me)
        If RenameMode Then Me.Text = LocalizationManager.GetString("Rename Table View")
        ' Sets the initial state so OK starts disabled when the preset name is empty.
        UpdateButtons()
    End Sub

    ''' <summary>
    ''' TextUpdate covers typing and SelectedIndexChanged covers picking from the list; both recheck
    ''' the OK button.
    ''' </summary>
    Private Sub ComboBoxName_TextUpdate(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBoxName.TextUpdate
        UpdateButtons()
    End Sub

    Private Sub ComboBoxName_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBoxName.SelectedIndexChanged
        UpdateButtons()
    End Sub

    Private Sub UpdateButtons()
        ' A whitespace-only name such as "  " keeps OK disabled, just like an empty one.
        ButtonOK.Enabled = Not String.IsNullOrWhiteSpace(ComboBoxName.Text)
    End Sub

    Private Sub Form_HelpButtonClicked(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.HelpButtonClicked
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, "1100")
        ' Cancelling stops the form from entering its default question-mark help mode, since the
        ' topic has already been opened.
        e.Cancel = True
    End Sub

    Private Sub Form_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, "1100")
        ' Marking the request handled stops it from being passed on to parent controls.
        hlpevent.Handled = True
    End Sub

End Class
End Namespace
