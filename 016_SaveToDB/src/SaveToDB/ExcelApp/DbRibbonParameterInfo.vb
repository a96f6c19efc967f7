' Carries one parameter field for a ribbon control, copied from a DbFieldBaseInfo along with its
' fixed-value list.
Namespace SaveToDB.ExcelApp
	Public Class DbRibbonParameterInfo
		Friend Label As String
		Friend SuperTip As String
		Friend Text As String
		Friend IsFixedValues As Boolean = False
        Friend Values As IList(Of KeyValuePair(Of String, Object))
		Friend MyTag As Object

		Friend Sub New(field As DbFieldBaseInfo, value As String)
			MyTag = field.Name
			Label = field.TranslatedName
			SuperTip = field.TranslatedDescription
			IsFixedValues = field.IsFixedValues
			' A Nothing value becomes an empty string, so Text is never Nothing after
			' construction.
			Text = If(value Is Nothing, String.Empty, value)
            Values = field.Values
		End Sub
	End Class
End Namespace
