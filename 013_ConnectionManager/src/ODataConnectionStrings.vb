' Reads single settings from OData connection strings and builds such strings from their parts.
' Each reader looks up its key through GetTerm, which handles plain, quoted and braced values, and
' returns Nothing (or False) when the key is missing or its value is empty. MakeConnectionString
' writes the same keys the readers look for, and quotes Accept when it contains a semicolon so
' that GetTerm reads it back whole.
Imports System.Text

Friend NotInheritable Class ODataConnectionStrings

  Private Sub New()
  End Sub

  ''' <summary>
  ''' Finds the first case-insensitive occurrence of name anywhere in s, so a key can also match
  ''' inside a longer key. A value that starts with a quote or brace runs to the matching closer;
  ''' otherwise it runs to the next semicolon or the end. An unclosed quote or brace yields empty,
  ''' and one trailing quote is dropped. Example: for Accept="a;b";X=1, the Accept= value is a;b.
  ''' </summary>
  <DebuggerStepThrough()>
  Private Shared Function GetTerm(s As String, name As String) As String
    Dim idx = s.IndexOf(name, StringComparison.OrdinalIgnoreCase)
    If idx < 0 Then Return String.Empty

    s = s.Substring(idx + name.Length).Trim()
    If String.IsNullOrEmpty(s) Then Return String.Empty

    If s.Substring(0, 1) = """" Then
      If s.Length = 1 OrElse s.IndexOf(""""c, 1) < 0 Then Return String.Empty

      s = s.Substring(1, s.IndexOf(""""c, 1) - 1).Trim()
    ElseIf s.Substring(0, 1) = "{" Then
      If s.Length = 1 OrElse s.IndexOf("}"c, 1) < 0 Then Return String.Empty

      s = s.Substring(1, s.IndexOf("}"c, 1) - 1).Trim()
    ElseIf s.IndexOf(";"c) >= 0 Then
      s = s.Substring(0, s.IndexOf(";"c)).Trim()
    End If

    If s.EndsWith("""", StringComparison.Ordinal) Then
      s = s.Substring(0, s.Length - 1).Trim()
    End If

    Return s
  End Function

  ''' <summary>
  ''' Prefers Service Document Url and falls back to Data Source. MakeConnectionString writes the
  ''' same URL under both keys.
  ''' </summary>
  Friend Shared Function ServiceUrl(connectionString As String) As String
    If String.IsNullOrEmpty(connectionString) Then Return Nothing

    Dim terms = New String() {"Service Document Url=", "Data Source="}
    Dim s As String

    For Each term In terms
      s = GetTerm(connectionString, term)

      If Not String.IsNullOrEmpty(s) Then Return s
    Next

    Return Nothing
  End Function

  ''' <summary>
  ''' True only when the value reads TRUE or YES in any case, which matches the "True" that
  ''' MakeConnectionString writes.
  ''' </summary>
  Friend Shared Function HasMetadata(connectionString As String) As Boolean
    If String.IsNullOrEmpty(connectionString) Then Return False

    Dim terms = New String() {"HasMetadata="}
    Dim s As String

    For Each term In terms
      s = GetTerm(connectionString, term)

      If Not String.IsNullOrEmpty(s) Then
        Select Case UCase(s)
          Case "TRUE" : Return True
          Case "YES" : Return True
        End Select

        Return False
      End If
    Next

    Return False
  End Function

  Friend Shared Function AuthProvider(connectionString As String) As String
    If String.IsNullOrEmpty(connectionString) Then Return Nothing

    Dim terms = New String() {"OAuth Provider="}
    Dim s As String

    For Each term In terms
      s = GetTerm(connectionString, term)

      If Not String.IsNullOrEmpty(s) Then Return s
    Next

    Return Nothing
  End Function

  Friend Shared Function Scope(connectionString As String) As String
    If String.IsNullOrEmpty(connectionString) Then Return Nothing

    Dim terms = New String() {"Scope="}
    Dim s As String

    For Each term In terms
      s = GetTerm(connectionString, term)

      If Not String.IsNullOrEmpty(s) Then Return s
    Next

    Return Nothing
  End Function

  Friend Shared Function Accept(connectionString As String) As String
    If String.IsNullOrEmpty(connectionString) Then Return Nothing

    Dim terms = New String() {"Accept="}
    Dim s As String

    For Each term In terms
      s = GetTerm(connectionString, term)

      If Not String.IsNullOrEmpty(s) Then Return s
    Next

    Return Nothing
  End Function

  Friend Shared Function ConnectionString(provider As DbProvider, serviceUrl As String,
    hasMetadata As Boolean, authProvider As String, scope As String, accept As String) As String
    Return MakeConnectionString(provider, serviceUrl, hasMetadata, authProvider, scope, accept)
  End Function

  ''' <summary>
  ''' Returns Nothing when there is no provider. The provider name comes first, followed by
  ''' ;key=value pairs. HasMetadata is written only when true, and empty optional settings are left
  ''' out.
  ''' </summary>
  Private Shared Function MakeConnectionString(provider As DbProvider, serviceUrl As String,
    hasMetadata As Boolean, authProvider As String, scope As String, accept As String) As String
    If provider Is Nothing Then Return Nothing

    Dim sb = New StringBuilder()

    sb.Append(provider.ProviderName)
    sb.AppendFormat(";Data Source={0}", serviceUrl)
    sb.AppendFormat(";Service Document Url={0}", serviceUrl)
    If hasMetadata Then sb.AppendFormat(";HasMetadata={0}", hasMetadata)
    If Not String.IsNullOrEmpty(authProvider) Then sb.AppendFormat(";OAuth Provider={0}", authProvider)
    If Not String.IsNullOrEmpty(scope) Then sb.AppendFormat(";Scope={0}", scope)
    If Not String.IsNullOrEmpty(accept) Then sb.AppendFormat(";Accept={0}", If(accept.Contains(";"), """" & accept & """", accept))

    Return sb.ToString()
  End Function
End Class
