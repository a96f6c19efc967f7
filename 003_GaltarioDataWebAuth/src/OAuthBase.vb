Imports System.Collections.Generic
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' OAuth 1.0a request signing with HMAC-SHA1 (RFC 5849, section 3.4).
''' </summary>
Friend NotInheritable Class OAuthBase

    Private Sub New()
    End Sub

    ''' <summary>Percent-encodes as RFC 3986 asks; Nothing gives "".</summary>
    Friend Shared Function UrlEncode(value As String) As String
        ' Nothing and "" both give ""; the Replace calls make sure !*'() come out percent-encoded
        ' whatever EscapeDataString leaves them as, so "a b!" becomes "a%20b%21".
        If String.IsNullOrEmpty(value) Then Return String.Empty
        Return Uri.EscapeDataString(value).Replace("!", "%21").Replace("*", "%2A").Replace("'", "%27").Replace("(", "%28").Replace(")", "%29")
    End Function

    Friend Shared Function UrlDecode(value As String) As String
        If value Is Nothing Then Return Nothing
        ' "+" becomes a space first, as form encoding uses it, so "a+b%2Bc" decodes to "a b+c".
        Return Uri.UnescapeDataString(value.Replace("+", " "))
    End Function

    ''' <summary>
    ''' Signs the request. normalizedUrl gets scheme, host, non-default port and path;
    ''' normalizedRequestParameters the sorted, encoded query and OAuth parameters.
    ''' </summary>
    Friend Shared Function GenerateSignature(url As Uri, httpMethod As String, consumerSecret As String, tokenSecret As String,
                                             parameters As IEnumerable(Of KeyValuePair(Of String, String)),
                                             ByRef normalizedUrl As String, ByRef normalizedRequestParameters As String) As String
        ' Query pairs are decoded and then encoded again, so "?q=a+b" and "?q=a%20b" both give the
        ' pair ("q", "a%20b").
        Dim list As New List(Of KeyValuePair(Of String, String))
        For Each pair In url.Query.TrimStart("?"c).Split({"&"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim i = pair.IndexOf("="c)
            ' A pair without "=" gets an empty value, so "?flag" gives ("flag", "").
            Dim name = If(i < 0, pair, pair.Substring(0, i)), value = If(i < 0, String.Empty, pair.Substring(i + 1))
            list.Add(New KeyValuePair(Of String, String)(UrlEncode(UrlDecode(name)), UrlEncode(UrlDecode(value))))
        Next
        For Each p In parameters
            list.Add(New KeyValuePair(Of String, String)(UrlEncode(p.Key), UrlEncode(p.Value)))
        Next
        ' Sorts ordinally on the encoded key and then on the value, so b=1, a=2, a=1 become
        ' a=1&a=2&b=1.
        list.Sort(Function(a, b) If(String.CompareOrdinal(a.Key, b.Key) <> 0, String.CompareOrdinal(a.Key, b.Key), String.CompareOrdinal(a.Value, b.Value)))
        normalizedRequestParameters = String.Join("&", list.Select(Function(p) p.Key & "=" & p.Value))

        normalizedUrl = String.Format(CultureInfo.InvariantCulture, "{0}://{1}", url.Scheme, url.Host)
        If Not ((url.Scheme = "http" AndAlso url.Port = 80) OrElse (url.Scheme = "https" AndAlso url.Port = 443)) Then
            normalizedUrl &= ":" & url.Port.ToString(CultureInfo.InvariantCulture)
        End If
        ' AbsolutePath has no query or fragment, because the query is already among the sorted
        ' parameters.
        normalizedUrl &= url.AbsolutePath

        ' The parameter string is encoded once more here, so its "=" and "&" appear as %3D and %26
        ' in the base string.
        Dim signatureBase = httpMethod.ToUpperInvariant() & "&" & UrlEncode(normalizedUrl) & "&" & UrlEncode(normalizedRequestParameters)
        ' The key is the encoded consumer secret, "&" and the encoded token secret; with "cs" and
        ' no token secret the key is "cs&".
        Using hmac As New HMACSHA1(Encoding.ASCII.GetBytes(UrlEncode(consumerSecret) & "&" & UrlEncode(tokenSecret)))
            Return Convert.ToBase64String(hmac.ComputeHash(Encoding.ASCII.GetBytes(signatureBase)))
        End Using
    End Function

End Class

''' <summary>
''' The oauth_* values of one signed request. Timestamp and nonce are made once per instance, so
''' the signature and the header that carries them agree.
''' </summary>
Friend Class OAuth1Parameters
    Friend Property oauth_consumer_key As String
    Friend Property oauth_token As String
    Friend Property oauth_callback As String
    Friend Property oauth_verifier As String
    Friend Property oauth_session_handle As String
    ''' <summary>
    ''' A property initializer runs once per instance, so every read returns the same count of
    ''' seconds since 1970-01-01 UTC.
    ''' </summary>
    Friend ReadOnly Property oauth_timestamp As String = CLng((DateTime.UtcNow - New DateTime(1970, 1, 1)).TotalSeconds).ToString(CultureInfo.InvariantCulture)
    ''' <summary>
    ''' Format "N" gives 32 hex digits without dashes.
    ''' </summary>
    Friend ReadOnly Property oauth_nonce As String = Guid.NewGuid().ToString("N")

    ''' <summary>The non-empty values, with signature method HMAC-SHA1 and version 1.0.</summary>
    Friend ReadOnly Property Parameters As IEnumerable(Of KeyValuePair(Of String, String))
        Get
            Dim result As New List(Of KeyValuePair(Of String, String))
            For Each p In {New KeyValuePair(Of String, String)("oauth_consumer_key", oauth_consumer_key),
                           New KeyValuePair(Of String, String)("oauth_token", oauth_token),
                           New KeyValuePair(Of String, String)("oauth_callback", oauth_callback),
                           New KeyValuePair(Of String, String)("oauth_verifier", oauth_verifier),
                           New KeyValuePair(Of String, String)("oauth_session_handle", oauth_session_handle),
                           New KeyValuePair(Of String, String)("oauth_signature_method", "HMAC-SHA1"),
                           New KeyValuePair(Of String, String)("oauth_timestamp", oauth_timestamp),
                           New KeyValuePair(Of String, String)("oauth_nonce", oauth_nonce),
                           New KeyValuePair(Of String, String)("oauth_version", "1.0")}
                ' Empty values are left out, so optional fields that were never set are not
                ' signed, while signature method, timestamp, nonce and version are always present.
                If Not String.IsNullOrEmpty(p.Value) Then result.Add(p)
            Next
            Return result
        End Get
    End Property
End Class
