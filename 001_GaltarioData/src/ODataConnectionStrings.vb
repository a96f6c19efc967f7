' Reads and builds the semicolon-separated connection strings used for OData sources. Each reader
' hands a key such as "Scope=" to GetTerm, which finds the key anywhere in the string and cuts out
' its value, whether quoted, braced or bare. MakeConnectionString writes the same keys and quotes
' an Accept value that holds a semicolon, so GetTerm can read it back whole. Readers return
' Nothing for a null, empty or missing value.
Imports System.Text

Namespace Galtario.Data
  Friend NotInheritable Class ODataConnectionStrings

    Private Sub New()
      MyBase.New()
    End Sub

    <DebuggerStepThrough>
    Private Shared Function GetTerm(ByVal s As String, ByVal name As String) As String
      ' The key match is case-insensitive and takes the first occurrence, and the key passed in
      ' must include its "=". An absent key, a key with nothing after it, or an opening quote or
      ' brace with no closing one all yield String.Empty. For "Accept=" in Accept="a;b";Scope=x
      ' the rest is "a;b";Scope=x, and the quote branch keeps a;b. In Scope=read;Accept=x the bare
      ' branch stops at the semicolon and keeps read.
      Dim i = s.IndexOf(name, StringComparison.OrdinalIgnoreCase)
      If i < 0 Then Return String.Empty
      s = s.Substring(i + name.Length).Trim
      If String.IsNullOrEmpty(s) Then Return String.Empty
      Select Case s.Substring(0, 1)
        Case """"
          ' Server=""
          If s.Length = 1 OrElse s.IndexOf(""""c, 1) < 0 Then Return String.Empty
          ' Server=123:Server = 123
          ' Server="123":Server = 123
          ' Server="123":Server = 123
          ' Server="123";Server = 123
          ' Server="123:45":Server = 123:45
          ' Server="123;45":Server = 123;45
          ' Server="":Server = ""

          s = s.Substring(1, s.IndexOf(""""c, 1) - 1).Trim
        Case "{"
          If s.Length = 1 OrElse s.IndexOf("}"c, 1) < 0 Then Return String.Empty
          s = s.Substring(1, s.IndexOf("}"c, 1) - 1).Trim
        Case Else
          If s.IndexOf(";"c) >= 0 Then s = s.Substring(0, s.IndexOf(";"c)).Trim
      End Select
      ' A bare value that ends in a quote before the next semicolon, such as abc", loses that
      ' quote and becomes abc.
      If s.EndsWith("""", StringComparison.Ordinal) Then s = s.Substring(0, s.Length - 1).Trim
      Return s
    End Function

    Friend Shared Function ServiceUrl(ByVal connectionString As String) As String
      If String.IsNullOrEmpty(connectionString) Then Return Nothing
      ' Service Document Url wins over Data Source when both are present, because the keys are
      ' tried in this order.
      Dim parts = New String() {"Service Document Url=", "Data Source="}
      Dim s As String
      For Each p In parts
        s = GetTerm(connectionString, p)
        If Not String.IsNullOrEmpty(s) Then Return s
      Next
      Return Nothing
    End Function

    Friend Shared Function HasMetadata(ByVal connectionString As String) As Boolean
      If String.IsNullOrEmpty(connectionString) Then Return False
      Dim parts = New String() {"HasMetadata="}
      Dim s As String
      For Each p In parts
        s = GetTerm(connectionString, p)
        If Not String.IsNullOrEmpty(s) Then
          ' UCase makes the test case-insensitive: "true" or "Yes" give True, and any other
          ' non-empty value gives False. The "True" written by MakeConnectionString reads back as
          ' True.
          Select Case UCase(s)
            Case "TRUE", "YES"
              Return True
            Case Else
              Return False
          End Select
        End If
      Next
      Return False
    End Function

    Friend Shared Function AuthProvider(ByVal connectionString As String) As String
      If String.IsNullOrEmpty(connectionString) Then Return Nothing
      Dim parts = New String() {"OAuth Provider="}
      Dim s As String
      For Each p In parts
        s = GetTerm(connectionString, p)
        If Not String.IsNullOrEmpty(s) Then Return s
      Next
      Return Nothing
    End Function

    Friend Shared Function Scope(ByVal connectionString As String) As String
      If String.IsNullOrEmpty(connectionString) Then Return Nothing
      Dim parts = New String() {"Scope="}
      Dim s As String
      For Each p In parts
        s = GetTerm(connectionString, p)
        If Not String.IsNullOrEmpty(s) Then Return s
      Next
      Return Nothing
    End Function

    Friend Shared Function Accept(ByVal connectionString As String) As String
      If String.IsNullOrEmpty(connectionString) Then Return Nothing
      Dim parts = New String() {"Accept="}
      Dim s As String
      For Each p In parts
        s = GetTerm(connectionString, p)
        If Not String.IsNullOrEmpty(s) Then Return s
      Next
      Return Nothing
    End Function

    Friend Shared Function ConnectionString(ByVal provider As DbProvider, ByVal serviceUrl As String, ByVal hasMetadata As Boolean, ByVal authProvider As String, ByVal scope As String, ByVal accept As String) As String
      Return MakeConnectionString(provider, serviceUrl, hasMetadata, authProvider, scope, accept)
    End Function

    Private Shared Function MakeConnectionString(ByVal provider As DbProvider, ByVal serviceUrl As String, ByVal hasMetadata As Boolean, ByVal authProvider As String, ByVal scope As String, ByVal accept As String) As String
      If provider Is Nothing Then Return Nothing
      Dim sb As New StringBuilder
      sb.Append(provider.ProviderName)
      ' Both URL keys carry the same serviceUrl, so ServiceUrl returns it whichever key it finds
      ' first. HasMetadata is written only when True, so an absent key reads back as False.
      sb.AppendFormat(";Data Source={0}", serviceUrl)
      sb.AppendFormat(";Service Document Url={0}", serviceUrl)
      If hasMetadata Then sb.AppendFormat(";HasMetadata={0}", hasMetadata)
      If Not String.IsNullOrEmpty(authProvider) Then sb.AppendFormat(";OAuth Provider={0}", authProvider)
      If Not String.IsNullOrEmpty(scope) Then sb.AppendFormat(";Scope={0}", scope)
      If Not String.IsNullOrEmpty(accept) Then sb.AppendFormat(";Accept={0}", If(accept.Contains(";"), """" & accept & """", accept))
      Return sb.ToString
    End Function
  End Class
End Namespace
