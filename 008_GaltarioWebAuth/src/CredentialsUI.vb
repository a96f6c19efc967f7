Imports System.Windows.Forms

Namespace Global.Galtario.WebAuthBrowser

    ''' <summary>
    ''' A plain user name and password dialog. The given values are shown and the entered ones
    ''' handed back; Cancel leaves them unchanged.
    ''' </summary>
    Friend NotInheritable Class CredentialsUI

        ''' <summary>
        ''' Holds only a shared method; the private constructor prevents creating instances.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' userName and password are written back only when the dialog ends with OK; on Cancel the
        ''' caller's values stay as they were.
        ''' </summary>
        Friend Shared Function PromptForPassword(message As String, ByRef userName As String, ByRef password As String) As MsgBoxResult
            ' Controls are placed at fixed pixel positions in a 320 by 150 client area. The Using
            ' block disposes the form and the listed controls together.
            Using form As New Form() With {.Text = "Sign in", .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterScreen,
                                           .MinimizeBox = False, .MaximizeBox = False, .ClientSize = New Drawing.Size(320, 150)},
                  textUser As New TextBox() With {.Name = "UserName", .Text = userName, .Bounds = New Drawing.Rectangle(90, 50, 220, 20)},
                  textPassword As New TextBox() With {.Name = "Password", .Text = password, .UseSystemPasswordChar = True, .Bounds = New Drawing.Rectangle(90, 80, 220, 20)},
                  buttonOK As New Button() With {.Text = "OK", .DialogResult = DialogResult.OK, .Bounds = New Drawing.Rectangle(150, 115, 75, 25)},
                  buttonCancel As New Button() With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Bounds = New Drawing.Rectangle(235, 115, 75, 25)}
                ' The three labels are created inline and owned by the form, which disposes them
                ' along with itself.
                form.Controls.AddRange({New Label() With {.Text = message, .Bounds = New Drawing.Rectangle(10, 8, 300, 36)},
                                        New Label() With {.Text = "User name:", .Bounds = New Drawing.Rectangle(10, 52, 80, 20)},
                                        New Label() With {.Text = "Password:", .Bounds = New Drawing.Rectangle(10, 82, 80, 20)},
                                        textUser, textPassword, buttonOK, buttonCancel})
                ' Enter triggers OK and Escape triggers Cancel.
                form.AcceptButton = buttonOK
                form.CancelButton = buttonCancel
                ' Any result other than OK, including closing the window from its title bar,
                ' counts as Cancel.
                If form.ShowDialog() <> DialogResult.OK Then Return MsgBoxResult.Cancel
                userName = textUser.Text
                password = textPassword.Text
                Return MsgBoxResult.Ok
            End Using
        End Function

    End Class

End Namespace
