' Lets the user set a new SQL Server password for the login named in the stored connection string.
' On load the login is shown, the password box is bound to the Password property, and OK stays
' disabled until something is typed. Clicking OK first requires both password boxes to match, then
' asks the server to change the password, and closes with OK only if that succeeds. Every help
' request opens the same topic.
Imports System.Data.SqlClient

Public Class FormChangePassword

    Public Property TopicId As String = "1021"
    Public Property ProviderName As String
    Public Property ConnectionString As String
    Public Property Password As String

    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.TextBoxLogin.Text = DbConnectionStrings.UserName(Me.ConnectionString)
        ' Binding lets TestChangePassword read the typed password through the Password property
        ' instead of from the control.
        Me.TextBoxPassword.DataBindings.Add("Text", Me, "Password")
        Me.ActiveControl = Me.TextBoxPassword

        ' TextBoxPassword_TextChanged enables OK once the box has any text.
        Me.ButtonOK.Enabled = False

        LocalizationManager.Load(Me)
    End Sub

    Private Function TestChangePassword() As Boolean
        ' An empty password fails without contacting the server or showing a message.
        If String.IsNullOrEmpty(Me.Password) Then
            Return False
        End If

        Dim connection As DbObjectConnection = New DbObjectConnection
        connection.SetConnectionString(Me.ProviderName, Me.ConnectionString)
        ' The copy is pointed at master with the SQL Server provider before its
        ' DatabaseConnectionString is passed to ChangePassword.
        connection.Database = "master"
        connection.Provider = DbProviders.SqlServerNetProvider

        Try
            SqlConnection.ChangePassword(connection.DatabaseConnectionString, Me.Password)
        Catch ex As Exception
            ' Any failure is shown to the user, and the False result keeps the dialog open.
            MsgBox(ex.Message)
            Return False
        End Try

        Return True
    End Function

    Private Function CheckPassword() As Boolean
        ' Ordinal comparison treats any difference in case as a mismatch.
        If Not String.Equals(Me.TextBoxPassword.Text, Me.TextBoxConfirmPassword.Text, StringComparison.Ordinal) Then
            MsgBox(LocalizationManager.GetString("The passwords you typed do not match. Type the new password in both text boxes."), MsgBoxStyle.Critical, Me.Text)
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        If Not CheckPassword() Then
            Me.TextBoxPassword.Focus()
            Return
        End If

        If Not TestChangePassword() Then
            Return
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    Private Sub TextBoxPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxPassword.TextChanged
        If Me.TextBoxPassword.Text.Length = 0 Then
            Me.ButtonOK.Enabled = False
        Else
            Me.ButtonOK.Enabled = True
        End If
    End Sub

    Private Sub Form_HelpButtonClicked(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.HelpButtonClicked
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, Me.TopicId)
        ' Cancelling stops the default help-cursor behaviour after the topic is shown.
        e.Cancel = True
    End Sub

    Private Sub Form_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, Me.TopicId)
        hlpevent.Handled = True
    End Sub

    Private Sub ButtonHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, Me.TopicId)
    End Sub

End Class
