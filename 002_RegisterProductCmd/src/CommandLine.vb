Imports System.Reflection

''' <summary>
''' Parses a command line: item 0 is the program, then the parameters. An argument that starts with "/" and is not a
''' path is an option that sets the Boolean property of that name (/allusers sets AllUsers); any other option is
''' unknown. Parameter 1 names a member of the Mode property's enum, whose ParameterCount gives the allowed count.
''' </summary>
Friend MustInherit Class CommandLine
	Private ReadOnly Parameters As New List(Of String)
	Private ReadOnly Unknown As New List(Of String)

	Protected Sub ParseCommandLine(args() As String)
		For Each arg As String In args
			If Parameters.Count > 0 AndAlso arg.Length > 1 AndAlso arg(0) = "/"c AndAlso arg.IndexOfAny({"/"c, "\"c, "."c}, 1) < 0 Then
				Dim prop As PropertyInfo = Me.GetType().GetProperty(arg.Substring(1), BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
				If prop IsNot Nothing AndAlso prop.PropertyType Is GetType(Boolean) AndAlso prop.CanWrite Then
					prop.SetValue(Me, True, Nothing)
				Else
					Unknown.Add(arg)
				End If
			Else
				Parameters.Add(arg)
			End If
		Next
		Dim modeProp As PropertyInfo = Me.GetType().GetProperty("Mode")
		If modeProp IsNot Nothing AndAlso Count > 1 Then
			For Each name As String In [Enum].GetNames(modeProp.PropertyType)
				If String.Equals(name, Me(1), StringComparison.OrdinalIgnoreCase) Then modeProp.SetValue(Me, [Enum].Parse(modeProp.PropertyType, name), Nothing)
			Next
		End If
	End Sub

	''' <summary>Number of items, the program included.</summary>
	Public ReadOnly Property Count As Integer
		Get
			Return Parameters.Count
		End Get
	End Property

	''' <summary>The item at index, or Nothing past the end.</summary>
	Default Public ReadOnly Property Item(index As Integer) As String
		Get
			Return If(index >= 0 AndAlso index < Parameters.Count, Parameters(index), Nothing)
		End Get
	End Property

	Public ReadOnly Property UnknownOptions As IEnumerable(Of String)
		Get
			Return Unknown
		End Get
	End Property

	Public Function MinParameterCount() As Integer
		Dim attr As ParameterCountAttribute = ModeParameterCount()
		Return If(attr Is Nothing, 0, attr.Min)
	End Function

	Public Function MaxParameterCount() As Integer
		Dim attr As ParameterCountAttribute = ModeParameterCount()
		Return If(attr Is Nothing, 0, attr.Max)
	End Function

	Private Function ModeParameterCount() As ParameterCountAttribute
		Dim modeProp As PropertyInfo = Me.GetType().GetProperty("Mode")
		If modeProp Is Nothing Then Return Nothing
		Dim field As FieldInfo = modeProp.PropertyType.GetField(modeProp.GetValue(Me, Nothing).ToString())
		If field Is Nothing Then Return Nothing
		Return CType(Attribute.GetCustomAttribute(field, GetType(ParameterCountAttribute)), ParameterCountAttribute)
	End Function
End Class

''' <summary>
''' The least and the most command-line items (the program included) that a mode takes.
''' </summary>
<AttributeUsage(AttributeTargets.Field)>
Friend NotInheritable Class ParameterCountAttribute
	Inherits Attribute

	Public Sub New(min As Integer, max As Integer)
		Me.Min = min
		Me.Max = max
	End Sub

	Public ReadOnly Property Min As Integer
	Public ReadOnly Property Max As Integer
End Class
