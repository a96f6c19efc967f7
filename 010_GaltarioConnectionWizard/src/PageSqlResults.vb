' Shows SQL output in a monospaced text box. Database info messages arrive through
' InfoMessageHandler and are appended one per line. The page has nothing to validate.
Imports Galtario.Data

Public Class PageSqlResults
    Inherits PageBase

    Friend Overrides Sub AutoResize()

    End Sub

    Friend Overrides Function Confirm() As Boolean
        Return True
    End Function
    Friend Overrides Sub Reload()
        TextBoxSqlResult.Font = New System.Drawing.Font("Courier New", 9.0!)
    End Sub

    Friend Sub InfoMessageHandler(ByVal sender As Object, ByVal e As Galtario.Data.DbInfoMessageEventArgs)
        AddSqlResultMessage(e.Message)
    End Sub

    Friend Sub AddSqlResultMessage(ByVal message As String)
        TextBoxSqlResult.Text &= message & vbCrLf
        ' Moves the caret to the end so ScrollToCaret shows the newest line. Update repaints at
        ' once, so the text appears even while other work holds the thread.
        TextBoxSqlResult.SelectionStart = TextBoxSqlResult.Text.Length - 1
        TextBoxSqlResult.ScrollToCaret()
        TextBoxSqlResult.Update()
    End Sub
End Class
