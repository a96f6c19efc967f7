' Turns an OData object reference into the relative text used for a request. A function import
' becomes schema.name followed by URL-encoded parameters, and every other object type becomes
' schema.name alone. A null connection, object type, parameter list or value dictionary throws,
' while a missing object name or service URL yields Nothing.
Imports System.Text
Imports System.Globalization

Namespace Galtario.Data

''' <summary>
''' Builds an OData query string
''' </summary>
Public NotInheritable Class ODataQueryBuilder

    ''' <summary>
    ''' The private constructor keeps the class a holder for its shared method.
    ''' </summary>
    Private Sub New()
    End Sub

    ' *** QUERIES ***
    Public Shared Function BuildQuery(connection As DbObjectConnection,
                                      objectSchema As String,
                                      objectName As String,
                                      objectType As DbObjectType,
                                      parameters As IEnumerable(Of IDbQueryBuilderField),
                                      values As IDictionary(Of String, Object)
                                      ) As String

        If connection Is Nothing Then
            Throw New ArgumentNullException(NameOf(connection))
        End If
        If objectType Is Nothing Then
            Throw New ArgumentNullException(NameOf(objectType))
        End If
        If parameters Is Nothing Then
            Throw New ArgumentNullException(NameOf(parameters))
        End If
        If values Is Nothing Then
            Throw New ArgumentNullException(NameOf(values))
        End If

        ' With an empty name, or a connection without a service URL, no request can be formed, so
        ' the caller gets Nothing rather than an exception.
        If String.IsNullOrEmpty(objectName) Then
            Return Nothing
        End If

        If String.IsNullOrEmpty(connection.ServiceUrl) Then
            Return Nothing
        End If

        If objectType.IsODataFunctionImport Then

            ' function invocation
            Dim sb As New Text.StringBuilder

            sb.Append(objectSchema)
            sb.Append(".")
            sb.Append(objectName)

            Dim paramCount As Integer = 0

            ' parameters
            For Each p As IDbQueryBuilderField In parameters

                ' Parameters with no entry in values, or with a null value, are left out entirely.
                ' The separator is chosen by how many parameters have been written so far, and if
                ' none are written the result has no question mark.
                Dim pv As Object = Nothing
                If values.TryGetValue(p.Name, pv) AndAlso pv IsNot Nothing Then

                    paramCount += 1
                    If paramCount = 1 Then

                        sb.Append("?")
                    Else
                        sb.Append("&")
                    End If

                    sb.Append(p.Name)
                    sb.Append("=")

                    ' Strings are wrapped in encoded single quotes, with embedded quotes doubled
                    ' before escaping; other values use the invariant culture so decimals keep a
                    ' dot. Example: schema Svc, name Fn, string A = "a b" and B = 1.5 give
                    ' Svc.Fn?A=%27a%20b%27&B=1.5.
                    Select Case p.DataTypeProperties.ExcelType
                        Case DbExcelType.StringType
                            sb.Append("%27")
                            sb.Append(Uri.EscapeDataString(pv.ToString().Replace("'", "''")))
                            sb.Append("%27")

                        Case Else
                            sb.Append(Uri.EscapeDataString(Convert.ToString(pv, CultureInfo.InvariantCulture)))
                    End Select
                End If
            Next
            Return sb.ToString()
        End If

        If objectType.IsODataEntitySet Then

            ' build query for entity set
            Return objectSchema & "." & objectName
        End If

        Return objectSchema & "." & objectName
    End Function

End Class
End Namespace
