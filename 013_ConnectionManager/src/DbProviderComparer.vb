' Orders providers by provider type, then class type, then provider ID compared ordinally, so IDs
' that differ only in case still sort apart; a Nothing argument throws ArgumentNullException.
Imports System.Collections.Generic
Namespace Galtario.Data
Public Class DbProviderComparer
	Implements IComparer(Of DbProvider)
	Public Function Compare(ByVal x As DbProvider, ByVal y As DbProvider) As Integer Implements IComparer(Of DbProvider).Compare
		If x Is Nothing Then
			Throw New ArgumentNullException("x")
		End If

		If y Is Nothing Then
			Throw New ArgumentNullException("y")
		End If

		If x.ProviderType < y.ProviderType Then
			Return -1
		ElseIf x.ProviderType > y.ProviderType Then
			Return 1
		ElseIf x.ProviderClassType < y.ProviderClassType Then
			Return -1
		ElseIf x.ProviderClassType > y.ProviderClassType Then
			Return 1
		Else
			Return String.Compare(x.ProviderID, y.ProviderID, StringComparison.Ordinal)
		End If
	End Function
End Class
End Namespace
