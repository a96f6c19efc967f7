' Dialog that records whether the user chose a pivot table and sends both help triggers to the
' same help topic.
Imports SaveToDB.Forms
Imports Galtario.Core

Namespace SaveToDB.Forms
Public Class FormInsertAs
    Const TopicId As String = "1001"
    Friend Property IsPivotTable As Boolean = False

    Private Sub ButtonOK_Click(sender As System.Object, e As System.EventArgs) Handles ButtonOK.Click
        ' IsPivotTable is only ever set to True here and never reset, so it stays True once set
        ' for this form instance.
        If Me.RadioButtonPivotTable.Checked Then
            Me.IsPivotTable = True
        End If
    End Sub

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LocalizationManager.Load(Me)
    End Sub

    Private Sub Form_HelpButtonClicked(sender As Object, e As System.ComponentModel.CancelEventArgs) _
         Handles Me.HelpButtonClicked
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, TopicId)
        ' Setting Cancel suppresses the form's default help-button behaviour after our help is
        ' shown.
        e.Cancel = True
    End Sub

    Private Sub Form_HelpRequested(sender As Object, hlpevent As System.Windows.Forms.HelpEventArgs) _
                Handles Me.HelpRequested
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, TopicId)
        ' Marking the event handled stops it from bubbling to parent controls.
        hlpevent.Handled = True
    End Sub

End Class
End Namespace
