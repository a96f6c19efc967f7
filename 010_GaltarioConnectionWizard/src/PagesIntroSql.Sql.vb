''' <summary>
''' Shows ConnectionData.SQL for editing and runs it through the host's ExecuteScript callback. Each
''' run marks the step complete, which in turn lets the host update its buttons. Ctrl+A selects the
''' whole script.
''' </summary>
Public Class PageSql

   Friend Overrides Sub AutoResize()
   End Sub
   Friend Overrides Function Confirm() As Boolean
      Return True
   End Function
   Friend Overrides Sub Reload()
      ' The binding is added only on the first reload so that edits flow back into
      ' ConnectionData.SQL. Later reloads copy the current SQL instead.
      If Me.TextBoxSQL.DataBindings.Count = 0 Then
         Me.TextBoxSQL.DataBindings.Add("Text", Me.ConnectionData, "SQL")
         Me.TextBoxSQL.Font = New System.Drawing.Font("Courier New", 9)
      Else
         Me.TextBoxSQL.Text = Me.ConnectionData.SQL
      End If
   End Sub


   Private Sub ButtonExecuteSQL_Click(sender As Object, e As EventArgs) Handles ButtonExecuteSQL.Click
      If Not String.IsNullOrEmpty(Me.ConnectionData.ScriptExecuteConfirmMessage) Then
         ' OkCancel (1) Or AbortRetryIgnore (2) gives 3, the Yes/No/Cancel set; DefaultButton3
         ' makes Cancel the default, and any answer except Yes stops the run.
         If MsgBox(Me.ConnectionData.ScriptExecuteConfirmMessage, MsgBoxStyle.DefaultButton3 Or MsgBoxStyle.Question Or MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore, Me.ParentForm.Text) <> MsgBoxResult.Yes Then
            Return
         End If
      End If
      ' Needs ExecuteScript to be assigned; the step is then marked complete whatever the script
      ' did.
      ExecuteScript.Invoke()
      Me.StepComplete = True
   End Sub

   Private Sub TextBoxSQL_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TextBoxSQL.KeyUp
      ' Selects all of the text when Ctrl+A is pressed.
      If (e.KeyCode = Keys.A And e.Control) Then
         TextBoxSQL.SelectAll()
      End If
   End Sub
End Class
