Imports System.Security.Principal

Namespace Galtario.Helpers
	Friend NotInheritable Class AdminHelper
		Private Sub New()
		End Sub

		''' <summary>True when the process runs with administrator rights.</summary>
		Friend Shared Function IsRunAsAdmin() As Boolean
			' Under UAC a process that is not elevated gets False here even for an administrator
			' account, and Using disposes the identity once the check returns.
			Using identity As WindowsIdentity = WindowsIdentity.GetCurrent()
				Return New WindowsPrincipal(identity).IsInRole(WindowsBuiltInRole.Administrator)
			End Using
		End Function
	End Class
End Namespace
