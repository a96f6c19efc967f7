Imports System.Globalization
Imports System.Reflection

Imports Galtario.Core

Namespace TableViews.Forms
Friend Class FormDvAbout

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs before the replacement below, which edits whatever text the label holds at that
        ' point.
        LocalizationManager.Load(Me)

        Dim v As Version = Assembly.GetExecutingAssembly().GetName().Version

        LabelCopyrightAbout.Text = LabelCopyrightAbout.Text.Replace("X.X.X.X", String.Format(CultureInfo.InvariantCulture, "{0}.{1}", v.Major, v.Minor))
        v = Nothing

        ' Other languages keep the English logo set in the designer.
        Select Case LocalizationManager.CultureInfo.TwoLetterISOLanguageName
            Case "ru"
                PictureBoxLogo.Image = My.Resources.Resources.tableviews_logo_ru
        End Select
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Close()
    End Sub
End Class
End Namespace
