' Orders objects by the text of a property named at construction, read by reflection, for sorting
' any list by any property.
Imports System.Collections.Generic
Imports System.Reflection

Public Class NamePropertyComparer(Of T)
 Implements IComparer(Of T)

 Public Property PropertyName As String
 Public Sub New(propertyName As String)
  Me.PropertyName = propertyName
 End Sub

#Region "IComparer<T> Members"
 Public Function Compare(x As T, y As T) As Integer Implements IComparer(Of T).Compare
  ' Nothing sorts before any object, and two Nothings are equal.
  If x Is Nothing Then
   If y Is Nothing Then Return 0
   Return -1
  End If
  If y Is Nothing Then Return 1

  Dim xpropertyInfo As PropertyInfo = x.[GetType]().GetProperty(PropertyName)
  Dim ypropertyInfo As PropertyInfo = y.[GetType]().GetProperty(PropertyName)

  ' Values compare ordinally and case-sensitively, so "Zeta" comes before "alpha".
  Return String.Compare(CStr(xpropertyInfo.GetValue(x, Nothing)), CStr(ypropertyInfo.GetValue(y, Nothing)), StringComparison.Ordinal)
 End Function
#End Region
End Class
