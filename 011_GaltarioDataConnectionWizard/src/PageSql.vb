' Wizard page that shows the SQL script bound to ConnectionData.SQL and runs it on request. Reload
' binds the text box on its first call and afterwards only refreshes the text from ConnectionData.
' The page becomes complete only after the execute button runs the script through ExecuteScript.
Imports System.Windows.Forms
Imports Galtario.Forms

Public Class PageSql
    Inherits PageBase

    Friend Overrides Sub AutoResize()
    End Sub

    Friend Overrides Function Confirm() As Boolean
        Return True
    End Function

    Friend Overrides Sub Reload()
        If TextBoxSQL.DataBindings.Count = 0 Then
            TextBoxSQL.DataBindings.Add("Text", ConnectionData, "SQL")
            TextBoxSQL.Font = New Drawing.Font("Courier New", 9)
        Else
            TextBoxSQL.Text = ConnectionData.SQL
        End If
    End Sub

    Private Sub ButtonExecuteSQL_Click(sender As Object, e As System.EventArgs) Handles ButtonExecuteSQL.Click
        If Not String.IsNullOrEmpty(ConnectionData.ScriptExecuteConfirmMessage) Then
            Dim result As MsgBoxResult = MsgBox(ConnectionData.ScriptExecuteConfirmMessage, MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton3, ParentForm.Text)
            ' Only Yes proceeds. Cancel is the default button, and No or Cancel leave StepComplete
            ' unchanged.
            If result <> MsgBoxResult.Yes Then Exit Sub
        End If
        ExecuteScript.Invoke()
        StepComplete = True
    End Sub

    Private Sub TextBoxSQL_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TextBoxSQL.KeyUp
        ' Ctrl+A selects the whole script.
        If e.KeyCode = Keys.A And e.Control Then
            TextBoxSQL.SelectAll()
        End If
    End Sub

End Class
