' Locates a localized compiled HTML help file and opens it through the Windows Forms help system.
' Load stores the chosen path in shared state, and ShowHelp does nothing until a Load call has
' found a file.
Option Explicit On 
Option Strict On
Namespace Help

''' <exclude />
Public NotInheritable Class AppHelp

	Private Shared Property HelpFile As String = Nothing

    Private Sub New()
		' * Prevent Instantiation. This is a utility class.
    End Sub

    Public Shared Sub Load(ByVal path As String, ByVal baseFileName As String, ByVal cultureInfo As Globalization.CultureInfo)

        If cultureInfo Is Nothing Then cultureInfo = New Globalization.CultureInfo("en-US")

		' Candidates run from most to least specific: for culture de-DE and base name App,
		' App_de-DE.chm, then App_de.chm, then App_en.chm; the first that exists wins.
		dim fileName as string = path & "\" & baseFileName  & "_" & cultureInfo.Name & ".chm"
		If System.IO.File.Exists(fileName) Then
			HelpFile = fileName
			Exit Sub
		End If

		fileName = path + "\" + baseFileName + "_" + cultureInfo.TwoLetterISOLanguageName + ".chm"
		If System.IO.File.Exists(fileName) Then
			HelpFile = fileName
			Exit Sub
		End If

		fileName = path + "\" + baseFileName + "_en.chm"
		If System.IO.File.Exists(fileName) Then
			HelpFile = fileName
			Exit Sub
		End If

		' When no candidate exists, a file found by an earlier Load is discarded.
		HelpFile = Nothing

    End Sub

    Public Shared Sub ShowHelp(ByVal parent As Windows.Forms.Control, ByVal command As Windows.Forms.HelpNavigator, ByVal parameter As Object)

        If String.IsNullOrEmpty(HelpFile) Then Exit Sub

        System.Windows.Forms.Help.ShowHelp(parent, HelpFile, command, parameter)
    End Sub


End Class
End Namespace
