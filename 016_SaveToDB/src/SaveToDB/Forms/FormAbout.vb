Imports Galtario.Core
Imports SaveToDB.AppReg
Imports SaveToDB.AppReg.DbRegFunctions

Namespace SaveToDB.Forms
Friend Class FormAbout

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        LocalizationManager.Load(Me)
        Me.Text = LocalizationManager.GetString("About SaveToDB")

        '*** Get Install Date ***
        DbRegFunctions.RegInstallDate = DbRegistry.InstallDate


        '*** Add the AppVersion to the Copyright (About) String ***
        Dim v As Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        LabelCopyrightAbout.Text = LabelCopyrightAbout.Text.Replace("X.X.X.X", String.Format(Globalization.CultureInfo.InvariantCulture, "{0}.{1}", v.Major, v.Minor))
        v = Nothing


        Dim DaysLeft As Integer = DbRegFunctions.GetDaysLeft


        '*** Add the Additional Copyright (Reg) String ***
        If DbRegFunctions.IsCodeOK Then
            Dim FullName As String = DbRegRegistry.FirstName & " " & DbRegRegistry.LastName
            Dim Company As String = DbRegRegistry.Company
            Dim reg As New PCode(DbRegRegistry.ProductCode)
            ' The edition suffix is picked from the product number decoded out of the stored
            ' product code; any number other than 101 or 102 is labelled Express.
            Select Case reg.Product
                Case 101
                    'Change Title to Enterprise
                    LabelCopyrightAbout.Text = LabelCopyrightAbout.Text.Replace("SaveToDB", "SaveToDB Enterprise")
                Case 102
                    'Change Title to Personal
                    LabelCopyrightAbout.Text = LabelCopyrightAbout.Text.Replace("SaveToDB", "SaveToDB Personal")
                Case Else
                    'Change Title to Express
                    LabelCopyrightAbout.Text = LabelCopyrightAbout.Text.Replace("SaveToDB", "SaveToDB Express")
            End Select

            ' {2} is a line break, so name and company appear on separate lines with blank lines
            ' between.
            LabelCopyrightExpire.Text = LocalizationManager.GetString("This copy is licensed to{2}{2}{0}{2}{2}{1}", FullName, Company, vbNewLine)
        Else
            ' Without a valid code the label shows trial status: 0 means expired, 1 today, and any
            ' other value is shown as a day count.
            If DaysLeft = 0 Then
                LabelCopyrightExpire.Text = LocalizationManager.GetString("Trial period has expired")
            ElseIf DaysLeft = 1 Then
                LabelCopyrightExpire.Text = LocalizationManager.GetString("Trial period expires today")
            Else
                LabelCopyrightExpire.Text = LocalizationManager.GetString("Trial period expires in {0} days", DaysLeft)
            End If
        End If

        ' Only the two-letter language code is checked, so every Russian culture variant gets the
        ' Russian logo.
        Select Case LocalizationManager.CultureInfo.TwoLetterISOLanguageName
            Case "ru"
                'Change Logo to Russian
                PictureBoxLogo.Image = My.Resources.Resources.Logo_RU
            Case Else
                'Keep Logo to English
        End Select

    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Me.Close()
    End Sub

End Class
End Namespace
