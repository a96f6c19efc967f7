Imports System.Windows.Forms

''' <summary>
''' What the sign-in browser is given (ConsentUri, RedirectUrl) and what it hands back (AuthUri, AuthCookie).
''' </summary>
Friend Class AuthWebBrowserParameters
    Friend Property ConsentUri As Uri
    Friend Property RedirectUrl As String
    Friend Property AuthUri As Uri
    Friend Property AuthCookie As String
End Class

''' <summary>
''' Shows the provider's sign-in page. When the browser reaches RedirectUrl, the URL and the page
''' cookie are kept and the dialog closes with OK.
''' </summary>
Friend Class FormAuthWebBrowser
    Inherits Form

    Private ReadOnly Parameters As AuthWebBrowserParameters
    Private WithEvents Browser As New WebBrowser() With {.Dock = DockStyle.Fill, .ScriptErrorsSuppressed = True}

    Friend Sub New(parameters As AuthWebBrowserParameters)
        Me.Parameters = parameters
        Me.Text = parameters.ConsentUri.Host
        Me.ClientSize = New Drawing.Size(800, 600)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Controls.Add(Browser)
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        Browser.Navigate(Parameters.ConsentUri)
    End Sub

    Private Sub Browser_Navigated(sender As Object, e As WebBrowserNavigatedEventArgs) Handles Browser.Navigated
        If String.IsNullOrEmpty(Parameters.RedirectUrl) OrElse
            Not e.Url.ToString().StartsWith(Parameters.RedirectUrl, StringComparison.OrdinalIgnoreCase) Then Return
        Parameters.AuthUri = e.Url
        If Browser.Document IsNot Nothing Then Parameters.AuthCookie = Browser.Document.Cookie
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class
