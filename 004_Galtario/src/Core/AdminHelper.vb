Imports System.IO
Imports System.Security.Principal

Namespace Core
    Public NotInheritable Class AdminHelper

        Private Sub New()
        End Sub

        Public Shared Function IsRunAsAdmin() As Boolean
            Return New WindowsPrincipal(WindowsIdentity.GetCurrent()).IsInRole(WindowsBuiltInRole.Administrator)
        End Function

        ''' <summary>True when the existing file cannot be opened for writing by this user.</summary>
        Public Shared Function IsAdminRequired(fileName As String) As Boolean
            If String.IsNullOrEmpty(fileName) OrElse Not File.Exists(fileName) Then Return False
            Try
                Using New FileStream(fileName, FileMode.Open, FileAccess.Write, FileShare.ReadWrite)
                End Using
                Return False
            Catch ex As UnauthorizedAccessException
                Return True
            Catch ex As Security.SecurityException
                Return True
            End Try
        End Function

        ''' <summary>Starts this program again elevated with the arguments; False when it did not start (e.g. the user declined).</summary>
        Public Shared Function RestartAsAdmin(arguments As String) As Boolean
            Dim info As New ProcessStartInfo(Reflection.Assembly.GetEntryAssembly().Location, arguments) With {.UseShellExecute = True, .Verb = "runas"}
            Try
                Process.Start(info)?.Dispose()
                Return True
            Catch ex As ComponentModel.Win32Exception
                Return False
            End Try
        End Function

    End Class
End Namespace
