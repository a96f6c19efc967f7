' Opens product web pages in the default handler, using the site that matches the current UI
' language.
Imports System.Globalization
Imports System.ComponentModel
Imports System.IO

Namespace SaveToDB
    Friend NotInheritable Class DbWebPages
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Appends name to the localized base URL and returns False if starting the process raises
        ''' one of the listed exceptions.
        ''' </summary>
        Friend Shared Function OpenWebPage(ByVal name As String) As Boolean
            Dim website As String = GetWebsiteUrl() & name
            Try
                System.Diagnostics.Process.Start(website)
                OpenWebPage = True

            Catch ex As Win32Exception
                OpenWebPage = False
            Catch ex As ObjectDisposedException
                OpenWebPage = False
            Catch ex As FileNotFoundException
                OpenWebPage = False
            End Try

        End Function

        Friend Shared Function GetWebsiteUrl() As String
            ' Only the two-letter code "ru" selects the Russian site; every other language gets
            ' the default site.
            Select Case Galtario.Core.LocalizationManager.CultureInfo.TwoLetterISOLanguageName()
                Case "ru"
                    Return "http://ru.dbtool.example/"
                Case Else
                    Return "http://www.dbtool.example/"
            End Select
        End Function


    End Class
End Namespace
