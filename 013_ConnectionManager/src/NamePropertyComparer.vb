' Sorts objects of type T by a string property picked by name at runtime, reading it through
' reflection and putting null objects first.
Imports System.Reflection

Public Class NamePropertyComparer(Of T)
    Implements IComparer(Of T)

    Property PropertyName As String

    Public Sub New(ByVal propertyName As String)
        Me.PropertyName = propertyName
    End Sub

    Public Function Compare(x As T, y As T) As Integer Implements IComparer(Of T).Compare
        If x Is Nothing Then
            If y Is Nothing Then
                'both x and y are null
                Return 0
            Else
                'only x is null
                Return -1
            End If
        End If

        If y Is Nothing Then
            'only y is null
            Return 1
        End If

        ' The property is looked up on each object's runtime type rather than on T, so derived
        ' types are read through their own property of that name.
        Dim xProp As PropertyInfo = x.GetType().GetProperty(PropertyName)
        Dim yProp As PropertyInfo = y.GetType().GetProperty(PropertyName)

        ' Ordinal comparison goes by character code, so "B" sorts before "a".
        Return String.Compare(CType(xProp.GetValue(x, Nothing), String), CType(yProp.GetValue(y, Nothing), String), StringComparison.Ordinal)
    End Function
End Class
