' Lets the user edit a SQL string: the caller sets SQL before the form loads, the text box shows
' it, and OK writes the edited text back to SQL.
Imports Galtario.Core

Public Class FormSqlEditor
    ''' <summary>
    ''' Help topic opened by both help handlers below.
    ''' </summary>
    Private Const TopicId As String = "1001"

    Private _SQL As String
    Friend Property SQL() As String
        Get
            Return _SQL
        End Get
        Set(ByVal value As String)
            _SQL = value
        End Set
    End Property

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Load SQL into textbox
        TextBoxSQL.Text = SQL

        LocalizationManager.Load(Me)
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        ' Only OK copies the text back, so after Cancel the caller still reads the original SQL
        ' value.
        SQL = TextBoxSQL.Text
        Me.Close()
    End Sub

    Private Sub Form_HelpButtonClicked(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.HelpButtonClicked
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, TopicId)
        ' Cancelling keeps the form from entering the context-help cursor mode after the topic
        ' opens.
        e.Cancel = True
    End Sub

    Private Sub Form_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, TopicId)
        ' Marking the event handled stops it from passing on to the parent control.
        hlpevent.Handled = True
    End Sub
End Class
