' Wizard page that logs SQL execution messages. InfoMessageHandler can be attached to an
' info-message event and forwards each message to AddSqlResultMessage, which appends a line,
' scrolls to the end and repaints at once.
Public Partial Class PageSqlResults
    Inherits PageBase

    Friend Overrides Sub AutoResize()

    End Sub

    Friend Overrides Function Confirm() As Boolean
        Return True
    End Function

    Friend Overrides Sub Reload()
        TextBoxSqlResult.Font = New Drawing.Font("Courier New", 9)
    End Sub

    Friend Sub InfoMessageHandler(sender As Object, e As DbInfoMessageEventArgs)
        AddSqlResultMessage(e.Message)
    End Sub

    Friend Sub AddSqlResultMessage(message As String)
        TextBoxSqlResult.Text &= message & vbCrLf
        TextBoxSqlResult.SelectionStart = TextBoxSqlResult.Text.Length - 1
        TextBoxSqlResult.ScrollToCaret()
        TextBoxSqlResult.Update()
    End Sub

End Class
