Imports System.IO

Namespace Core
    ''' <summary>
    ''' Holds only shared helpers; the private constructor prevents creating instances.
    ''' </summary>
    Public NotInheritable Class ExecuteHelper

        Private Sub New()
        End Sub

        Public Shared Function GetExecutingAssemblyDirectory() As String
            ' CodeBase is a file URI; LocalPath turns it into a file path whose directory is
            ' returned.
            Return Path.GetDirectoryName(New Uri(Reflection.Assembly.GetExecutingAssembly().CodeBase).LocalPath)
        End Function

        ''' <summary>Starts "file.exe arguments"; see the other overload.</summary>
        Public Shared Function StartProcess(command As String, workingDirectory As String, ByRef message As String) As Boolean
            ' Splits at the end of the first ".exe". For "C:\Tools\app.exe" -x, the file is
            ' C:\Tools\app.exe once its surrounding quotes are trimmed, and the arguments are -x.
            Dim i As Integer = command.IndexOf(".exe", StringComparison.OrdinalIgnoreCase) + 4
            ' With no ".exe", IndexOf gives -1 and i gives 3, so the whole command becomes the
            ' file name and there are no arguments.
            If i < 4 Then i = command.Length
            Return StartProcess(command.Substring(0, i).Trim().Trim(""""c), command.Substring(i).TrimStart(""""c).Trim(), workingDirectory, message)
        End Function

        ''' <summary>Starts a program (a relative name is looked for in workingDirectory first); message gets the error.</summary>
        Public Shared Function StartProcess(fileName As String, arguments As String, workingDirectory As String, ByRef message As String) As Boolean
            Try
                ' A relative name is resolved against workingDirectory only when the file exists
                ' there; otherwise it is passed on unchanged.
                If Not String.IsNullOrEmpty(workingDirectory) AndAlso Not Path.IsPathRooted(fileName) AndAlso File.Exists(Path.Combine(workingDirectory, fileName)) Then
                    fileName = Path.Combine(workingDirectory, fileName)
                End If
                ' UseShellExecute False means the name must be an executable, not a document or
                ' URL.
                Dim info As New ProcessStartInfo(fileName, arguments) With {.UseShellExecute = False}
                If Not String.IsNullOrEmpty(workingDirectory) Then info.WorkingDirectory = workingDirectory
                ' Dispose releases only the process handle; the started program keeps running.
                Process.Start(info).Dispose()
                Return True
            Catch ex As Exception When TypeOf ex Is ComponentModel.Win32Exception OrElse TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is IOException
                message = ex.Message
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Runs a command line with the command interpreter (cmd /c, or sh -c off Windows), waits for it and gives its
        ''' output and errors. True when it exits with 0.
        ''' </summary>
        Public Shared Function ExecuteCmd(command As String, workingDirectory As String, ByRef output As String) As Boolean
            Dim windows As Boolean = Environment.OSVersion.Platform = PlatformID.Win32NT
            ' Off Windows, the command is wrapped in double quotes with inner quotes escaped, so
            ' sh receives it as one argument: echo "a" becomes -c "echo \"a\"".
            Dim info As New ProcessStartInfo(If(windows, "cmd.exe", "/bin/sh"), If(windows, "/c ", "-c ") & If(windows, command, """" & command.Replace("""", "\""") & """")) With {
                .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .CreateNoWindow = True}
            If Not String.IsNullOrEmpty(workingDirectory) Then info.WorkingDirectory = workingDirectory
            Try
                Using p As Process = Process.Start(info)
                    ' Standard error is drained in the background while standard output is read,
                    ' so a child that fills one pipe cannot block. The output is stdout followed
                    ' by stderr, not interleaved.
                    Dim errors = p.StandardError.ReadToEndAsync()
                    output = p.StandardOutput.ReadToEnd() & errors.Result
                    ' Called after both streams have reached their end, so ExitCode is available
                    ' afterwards.
                    p.WaitForExit()
                    Return p.ExitCode = 0
                End Using
            Catch ex As Exception When TypeOf ex Is ComponentModel.Win32Exception OrElse TypeOf ex Is InvalidOperationException
                output = ex.Message
                Return False
            End Try
        End Function

    End Class
End Namespace
