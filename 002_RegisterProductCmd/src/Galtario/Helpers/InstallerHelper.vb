Imports System.IO

Namespace Galtario.Helpers
	''' <summary>
	''' Finds the program folder and reg.exe in each registry view, and runs a process to its end.
	''' </summary>
	Friend NotInheritable Class InstallerHelper
		Private Sub New()
		End Sub

		Friend Shared Function GetAssemblyDirectory() As String
			Return Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
		End Function

		''' <summary>reg.exe of the operating system's own view.</summary>
		Friend Shared Function GetReg() As String
			Return Path.Combine(Environment.SystemDirectory, "reg.exe")
		End Function

		''' <summary>The 32-bit reg.exe (SysWOW64 on a 64-bit system).</summary>
		Friend Shared Function GetReg32() As String
			Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.SystemX86), "reg.exe")
		End Function

		''' <summary>The 64-bit reg.exe as a 32-bit process reaches it (Sysnative).</summary>
		Friend Shared Function GetReg64() As String
			Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Windows), "Sysnative", "reg.exe")
		End Function

		''' <summary>
		''' Runs fileName with arguments in folder and waits for it. Returns True when it exits with 0; otherwise message
		''' gets its error output (or why it did not start).
		''' </summary>
		Friend Shared Function ExecuteProcess(fileName As String, arguments As String, folder As String, ByRef message As String) As Boolean
			Dim info As New ProcessStartInfo(fileName, arguments) With {.WorkingDirectory = folder, .UseShellExecute = False, .CreateNoWindow = True,
				.RedirectStandardOutput = True, .RedirectStandardError = True}
			Try
				Using process As Process = Process.Start(info)
					Dim output As String = process.StandardOutput.ReadToEnd()
					Dim errors As String = process.StandardError.ReadToEnd()
					process.WaitForExit()
					If process.ExitCode = 0 Then Return True
					message = If(String.IsNullOrEmpty(errors), output, errors).Trim()
				End Using
			Catch ex As ComponentModel.Win32Exception
				message = ex.Message
			Catch ex As InvalidOperationException
				message = ex.Message
			End Try
			Return False
		End Function
	End Class
End Namespace
