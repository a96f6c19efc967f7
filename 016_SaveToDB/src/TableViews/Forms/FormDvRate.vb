Imports Galtario.Core

Namespace TableViews.Forms
Partial Friend Class FormDvRate

    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Any stored value outside 1 to 5, such as 0 or 7, falls through to the middle "so-so"
        ' choice in the setter.
        RateValue = DvRegistry.Vote

        LocalizationManager.Load(Me)

    End Sub

    ''' <summary>
    ''' Maps the radio buttons to 1 (very good) through 5 (very bad); the getter returns 3 when none
    ''' is checked, and the setter checks the 3 button for any out-of-range value, so a round trip
    ''' always yields 1 to 5.
    ''' </summary>
    Private Property RateValue() As Integer
        Get
            If RadioButtonVeryGood.Checked Then Return 1
            If RadioButtonGood.Checked Then Return 2
            If RadioButtonSoSo.Checked Then Return 3
            If RadioButtonBad.Checked Then Return 4
            If RadioButtonVeryBad.Checked Then Return 5
            Return 3
        End Get
        Set(ByVal value As Integer)
            Select Case value
                Case 1 : RadioButtonVeryGood.Checked = True
                Case 2 : RadioButtonGood.Checked = True
                Case 3 : RadioButtonSoSo.Checked = True
                Case 4 : RadioButtonBad.Checked = True
                Case 5 : RadioButtonVeryBad.Checked = True
                Case Else : RadioButtonSoSo.Checked = True
            End Select
        End Set
    End Property

    Private Sub ButtonRate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRate.Click

        Const Url As String = "http://vote.example/reg/vote.php"
        Dim Values As String = PackVoteData()

        Dim ResponseBuffer = String.Empty
        Dim Status As Net.HttpStatusCode

        ' Posts up to three times; after each failure the user chooses Retry or Cancel, and Cancel
        ' leaves the handler without saving the vote.
        For i = 1 To 3
            Status = NetHelper.Download(New Uri(Url), Values, ResponseBuffer)

            If Status = Net.HttpStatusCode.OK Then Exit For

            If MsgBox(LocalizationManager.GetString("It is an error occurred during connection.\r\nCheck your internet connection."),
                      MsgBoxStyle.Exclamation + MsgBoxStyle.RetryCancel) <> MsgBoxResult.Retry Then Return
        Next

        ' Reached with a non-OK status only when the third attempt also failed and the user still
        ' pressed Retry.
        If Status <> Net.HttpStatusCode.OK Then
            MsgBox(LocalizationManager.GetString("It is an error occurred during connection.\r\nTry later, please."),
                   MsgBoxStyle.Exclamation)
            Return
        End If

        ' The vote is stored only after the server answered OK, so a failed post keeps the
        ' previously stored vote.
        DvRegistry.Vote = RateValue

        Using Win = New FormHtml
            Win.Text = LocalizationManager.GetString("Thank You!")
            ' The server's response body is shown as HTML in the thank-you dialog.
            Win.HtmlText = ResponseBuffer
            Win.ShowDialog()
        End Using

    End Sub

    ''' <summary>
    ''' Builds a URL-encoded form body of four fields, e.g.
    ''' version=2.5&amp;voteid=&lt;guid&gt;&amp;vote=1&amp;language=en-US, with each value escaped
    ''' by EscapeDataString.
    ''' </summary>
    Private Function PackVoteData() As String

        Dim AppVer = Reflection.Assembly.GetExecutingAssembly.GetName.Version
        Dim AppVerStr = String.Format(Globalization.CultureInfo.InvariantCulture, "{0}.{1}", AppVer.Major, AppVer.Minor)
        AppVer = Nothing

        Dim InstallId = DvRegistry.InstallID
        ' An ID is generated and saved only when none is stored, so later votes from this install
        ' reuse the same ID.
        If String.IsNullOrEmpty(InstallId) Then
            Dim g = Guid.NewGuid
            InstallId = g.ToString
            DvRegistry.InstallID = InstallId
        End If

        Dim sb = New Text.StringBuilder

        sb.AppendFormat("version={0}&", Uri.EscapeDataString(AppVerStr))
        sb.AppendFormat("voteid={0}&", Uri.EscapeDataString(InstallId))
        sb.AppendFormat("vote={0}&", Uri.EscapeDataString(RateValue.ToString(Globalization.CultureInfo.InvariantCulture)))
        sb.AppendFormat("language={0}", Uri.EscapeDataString(LocalizationManager.CultureInfo.Name))

        Return sb.ToString

    End Function

End Class
End Namespace
