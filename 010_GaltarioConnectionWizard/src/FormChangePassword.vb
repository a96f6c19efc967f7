' Collects a new password twice and changes the SQL Server login password named in
' ConnectionString. The first text box is data-bound to Password, and OK is enabled only while
' that box has text. On OK, the two boxes must match before any server call is made. The form then
' closes with DialogResult.OK only if SqlConnection.ChangePassword succeeds. All three help entry
' points show the topic in TopicId.
Imports Galtario.Core
Imports Galtario.Data

Public Class FormChangePassword
    Public Property TopicId As String = "1021"
    Public Property ProviderName As String
    Public Property ConnectionString As String
    Public Property Password As String

    Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        TextBoxLogin.Text = DbConnectionStrings.UserName(ConnectionString)
        ' The binding copies the typed text into Password, and TestChangePassword reads that
        ' property rather than the text box.
        TextBoxPassword.DataBindings.Add("Text", Me, "Password")
        Me.ActiveControl = TextBoxPassword
        ButtonOK.Enabled = False
        LocalizationManager.Load(Me)
    End Sub

    Private Function TestChangePassword() As Boolean
        If String.IsNullOrEmpty(Password) Then Return False

        Dim cn As New DbObjectConnection()
        cn.SetConnectionString(ProviderName, ConnectionString)
        ' Forces the master database and the SQL Server .NET provider so that
        ' DatabaseConnectionString yields a SqlClient string; ChangePassword takes the login and
        ' current password from it.
        cn.Database = "master"
        cn.Provider = DbProviders.SqlServerNetProvider

        Try
            SqlClient.SqlConnection.ChangePassword(cn.DatabaseConnectionString, Password)
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try

        Return True
    End Function

    Private Function CheckPassword() As Boolean
        If TextBoxPassword.Text <> TextBoxConfirmPassword.Text Then
            MsgBox(LocalizationManager.GetString("The passwords you typed do not match. Type the new password in both text boxes."), _
                      MsgBoxStyle.Critical, Me.Text)
            Return False
        End If
        Return True
    End Function

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOK.Click
        ' The match check runs before contacting the server, and on a mismatch focus goes back to
        ' the first box.
        If Not CheckPassword() Then
            TextBoxPassword.Focus()
            Return
        End If

        If Not TestChangePassword() Then
            Return
        End If

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    Private Sub TextBoxPassword_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxPassword.TextChanged
        If TextBoxPassword.Text.Length = 0 Then
            ButtonOK.Enabled = False
        Else
            ButtonOK.Enabled = True
        End If
    End Sub

    Private Sub Form_HelpButtonClicked(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.HelpButtonClicked
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, TopicId)
        ' Setting Cancel stops the form from entering its default context-help mode.
        e.Cancel = True
    End Sub

    Private Sub Form_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, TopicId)
        hlpevent.Handled = True
    End Sub

    Private Sub ButtonHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, TopicId)
    End Sub

End Class
