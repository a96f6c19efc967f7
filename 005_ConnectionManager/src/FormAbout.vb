''' <summary>
''' The About box of the Help menu: the logo, the program name with its version, and OK.
''' </summary>
Public Class FormAbout

    Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        LocalizationManager.Load(Me)
        Me.Text = LocalizationManager.GetString("About gConnectionManager")

        Dim v As Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        Me.LabelProduct.Text = Me.LabelProduct.Text.Replace("X.X", String.Format(Globalization.CultureInfo.InvariantCulture, "{0}.{1}", v.Major, v.Minor))

    End Sub

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOK.Click
        Me.Close()
    End Sub

End Class
