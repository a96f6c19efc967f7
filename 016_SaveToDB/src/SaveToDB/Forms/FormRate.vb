Imports System.Net
Imports System.Text
Imports Galtario.Core

Namespace SaveToDB.Forms
''' <summary>
''' A dialog that lets the user rate the program on five radio buttons and sends the rating to a
''' vote server, together with the assembly version, an install identifier and the UI culture. On
''' load, the stored vote selects a button. RateValue maps the buttons to 1 (very good) through 5
''' (very bad). The rating is stored and the server's reply is shown only after the server answers
''' OK.
''' </summary>
Friend Class FormRate
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.RateValue = SaveToDB.AppReg.DbRegistry.Vote
        LocalizationManager.Load(Me)
    End Sub

    ''' <summary>
    ''' With no button checked, the getter returns 3. The setter also maps any value outside 1–5 to
    ''' the middle button, so a missing stored vote still shows a valid selection.
    ''' </summary>
    Private Property RateValue As Integer
        Get
            If Me.RadioButtonVeryGood.Checked Then Return 1
            If Me.RadioButtonGood.Checked Then Return 2
            If Me.RadioButtonSoSo.Checked Then Return 3
            If Me.RadioButtonBad.Checked Then Return 4
            If Me.RadioButtonVeryBad.Checked Then Return 5
            Return 3
        End Get
        Set(value As Integer)
            Select Case value
                Case 1
                    Me.RadioButtonVeryGood.Checked = True
                Case 2
                    Me.RadioButtonGood.Checked = True
                Case 3
                    Me.RadioButtonSoSo.Checked = True
                Case 4
                    Me.RadioButtonBad.Checked = True
                Case 5
                    Me.RadioButtonVeryBad.Checked = True
                Case Else
                    Me.RadioButtonSoSo.Checked = True
            End Select
        End Set
    End Property

    Private Sub ButtonRate_Click(sender As Object, e As EventArgs) Handles ButtonRate.Click
        Dim voteServerUrl As String = "http://www.vote-server.example/reg/vote.php"
        Dim voteUri As Uri = New Uri(voteServerUrl)
        Dim voteData As String = PackVoteData()
        Dim resServerAnswer As String = String.Empty
        Dim download_result As HttpStatusCode
        ' There are up to three attempts. After each failure the user picks Retry or Cancel, and
        ' Cancel leaves without saving. A third failure falls through to the check below even if
        ' Retry was chosen.
        For attempt As Integer = 1 To 3
            download_result = NetHelper.Download(voteUri, voteData, resServerAnswer)
            If download_result = HttpStatusCode.OK Then
                Exit For
            End If
            If MsgBox(LocalizationManager.GetString("It is an error occurred during connection.\r\nCheck your internet connection."), MsgBoxStyle.Exclamation Or MsgBoxStyle.RetryCancel) <> MsgBoxResult.Retry Then
                Return
            End If
        Next
        If download_result <> HttpStatusCode.OK Then
            MsgBox(LocalizationManager.GetString("It is an error occurred during connection.\r\nTry later, please."), MsgBoxStyle.Exclamation)
            Return
        End If
        ' Saving happens only after an OK answer, so a failed send keeps the previously stored
        ' vote.
        SaveToDB.AppReg.DbRegistry.Vote = Me.RateValue
        Dim fm As FormHtml = New FormHtml()
        Try
            fm.Text = LocalizationManager.GetString("Thank You!")
            ' The reply body is shown as HTML. Finally disposes the dialog however ShowDialog
            ' exits.
            fm.HtmlText = resServerAnswer
            fm.ShowDialog()
        Finally
            fm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Builds a form-style string such as
    ''' version=2.5&amp;voteid=&lt;guid&gt;&amp;vote=2&amp;language=en-US, with each value escaped.
    ''' </summary>
    Private Function PackVoteData() As String
        Dim version_string As String
        Dim assemblyVersion As Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        version_string = String.Format(Globalization.CultureInfo.InvariantCulture, "{0}.{1}", assemblyVersion.Major, assemblyVersion.Minor)
        assemblyVersion = Nothing
        Dim installId As String = SaveToDB.AppReg.DbRegistry.InstallID
        ' A GUID is created and persisted on first use, so later votes reuse the same identifier.
        If String.IsNullOrEmpty(installId) Then
            Dim newGuid As Guid = Guid.NewGuid()
            installId = newGuid.ToString()
            SaveToDB.AppReg.DbRegistry.InstallID = installId
        End If
        Dim sb As StringBuilder = New StringBuilder
        sb.AppendFormat("version={0}&", Uri.EscapeDataString(version_string))
        sb.AppendFormat("voteid={0}&", Uri.EscapeDataString(installId))
        sb.AppendFormat("vote={0}&", Uri.EscapeDataString(Me.RateValue.ToString(Globalization.CultureInfo.InvariantCulture)))
        sb.AppendFormat("language={0}", Uri.EscapeDataString(LocalizationManager.CultureInfo.Name))
        Return sb.ToString()
    End Function
End Class
End Namespace
