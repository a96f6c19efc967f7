Imports System.IO
Imports System.Net
Imports System.Runtime.Serialization
Imports System.Security
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

''' <summary>
''' Authentication data of OAuth 2.0: the user consents in the browser, the code (or, for
''' response type Token, the token itself) comes back on the redirect URL, and requests carry
''' "Authorization: Bearer". Tokens are serialized only through WebAuthSecurity.Protect.
''' </summary>
<DataContract()>
Friend Class AuthDataOAuth2
    Implements IAuthData

    ''' <summary>
    ''' Serialized so that a deserialized instance can find its provider again through
    ''' OAuthProviderCache, because AuthProvider itself is not a data member.
    ''' </summary>
    <DataMember()>
    Friend Property ProviderName As String

    <DataMember()>
    Friend scope As String

    ''' <summary>
    ''' DateTimeOffset.MinValue means no known expiry, and RefreshTokenIfNeeded then never refreshes
    ''' the token.
    ''' </summary>
    <DataMember()>
    Friend Property valid_to As DateTimeOffset

    ''' <summary>
    ''' The token lives only in a SecureString, and serialization reaches it through
    ''' access_token_encrypted, whose getter protects it and whose setter refills this field through
    ''' Unprotect's ByRef argument.
    ''' </summary>
    Private _access_token As SecureString
    <DataMember()>
    Friend Property access_token_encrypted As String
        Get
            Return WebAuthSecurity.Protect(_access_token)
        End Get
        Set(value As String)
            WebAuthSecurity.Unprotect(value, _access_token)
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing when the provider sent no refresh token, and RefreshTokenIfNeeded then fails
    ''' once the access token has expired.
    ''' </summary>
    Private _refresh_token As SecureString
    <DataMember()>
    Friend Property refresh_token_encrypted As String
        Get
            Return WebAuthSecurity.Protect(_refresh_token)
        End Get
        Set(value As String)
            WebAuthSecurity.Unprotect(value, _refresh_token)
        End Set
    End Property

    ''' <summary>
    ''' Not a data member, so it is Nothing after deserialization until RefreshTokenIfNeeded looks
    ''' it up by ProviderName.
    ''' </summary>
    Private AuthProvider As OAuthProvider

    Private Sub New()
    End Sub

    Friend Shared Function GetAuthData(authProvider As OAuthProvider, scope As String, ByRef authData As IAuthData) As Boolean
        ' valid_to starts at MinValue, so a token that arrives without expires_in is treated as
        ' never expiring.
        Dim auth = New AuthDataOAuth2() With {.AuthProvider = authProvider, .ProviderName = authProvider.ProviderName, .scope = scope, .valid_to = DateTimeOffset.MinValue}
        Dim isToken As Boolean = authProvider.ResponseType = OAuthResponseType.Token
        Dim url = authProvider.AuthorizationUrl & If(authProvider.AuthorizationUrl.Contains("?"), "&", "?") &
            "response_type=" & If(isToken, "token", "code") & "&client_id=" & OAuthBase.UrlEncode(authProvider.ClientId) &
            "&redirect_uri=" & OAuthBase.UrlEncode(authProvider.RedirectUrl) & If(String.IsNullOrEmpty(scope), "", "&scope=" & OAuthBase.UrlEncode(scope))

        Dim parameters = New AuthWebBrowserParameters() With {.ConsentUri = New Uri(url), .RedirectUrl = authProvider.RedirectUrl}
        Using form = New FormAuthWebBrowser(parameters)
            ' Fails when the user closes the dialog or when the browser never reached the redirect
            ' URL, which leaves AuthUri as Nothing.
            If form.ShowDialog() = DialogResult.Cancel OrElse parameters.AuthUri Is Nothing Then Return False
        End Using

        ' With response type Token the tokens arrive in the redirect's fragment
        ' (#access_token=…&expires_in=3600); otherwise a code arrives in the query and is traded
        ' for tokens at the access URL.
        If isToken Then
            If Not auth.ReadTokens(parameters.AuthUri.Fragment) Then Return False
        Else
            Dim code = GetTerm(parameters.AuthUri.Query, "code")
            If String.IsNullOrEmpty(code) Then Return False
            ' The code is sent together with the same redirect_uri that the consent URL carried.
            If Not auth.RequestTokens("grant_type=authorization_code&code=" & OAuthBase.UrlEncode(code) &
                                      "&redirect_uri=" & OAuthBase.UrlEncode(authProvider.RedirectUrl)) Then Return False
        End If
        ' authData is set only here, and every failure path above returns without touching it.
        authData = auth
        Return True
    End Function

    ''' <summary>Finds name's value in JSON ("name": "value") or form-encoded (name=value) text.</summary>
    Private Shared Function GetTerm(text As String, name As String) As String
        ' Tracing "?code=abc%2F1&state=x" with name "code": group 1 takes "abc%2F1", which stops
        ' at "&", and it decodes to "abc/1"; in the JSON text "\"expires_in\": 3600," it takes
        ' "3600"; the first match wins.
        Dim m = Regex.Match(text, "[""&?#]?\b" & name & """?\s*[:=]\s*""?([^""&,}\s]+)")
        Return If(m.Success, OAuthBase.UrlDecode(m.Groups(1).Value), Nothing)
    End Function

    Private Function ReadTokens(text As String) As Boolean
        Dim token = GetTerm(text, "access_token")
        ' Without an access token nothing on the instance changes.
        If String.IsNullOrEmpty(token) Then Return False
        _access_token = WebAuthSecurity.StringToSecureString(token)
        token = GetTerm(text, "refresh_token")
        ' A reply that carries no refresh token keeps the one already held, so a refresh grant
        ' does not lose it.
        If Not String.IsNullOrEmpty(token) Then _refresh_token = WebAuthSecurity.StringToSecureString(token)
        Dim expires As Integer
        ' expires_in 3600 sets valid_to to now plus one hour, while a missing, unparsable or
        ' non-positive value leaves valid_to as it was.
        If Integer.TryParse(GetTerm(text, "expires_in"), expires) AndAlso expires > 0 Then valid_to = DateTimeOffset.Now.AddSeconds(expires)
        Return True
    End Function

    ''' <summary>Posts the grant with the client credentials to the provider's access URL.</summary>
    Private Function RequestTokens(grant As String) As Boolean
        ' The client secret becomes a plain string only while the form body is built; the
        ' credentials go in the body, not in a header.
        Dim body = Encoding.UTF8.GetBytes(grant & "&client_id=" & OAuthBase.UrlEncode(AuthProvider.ClientId) &
                                          "&client_secret=" & OAuthBase.UrlEncode(WebAuthSecurity.SecureStringToString(AuthProvider.ClientSecret)))
        Dim request = CType(WebRequest.Create(AuthProvider.AccessUrl), HttpWebRequest)
        request.Method = "POST"
        request.ContentType = "application/x-www-form-urlencoded"
        request.Accept = "application/json"
        request.ContentLength = body.Length
        Using stream = request.GetRequestStream()
            stream.Write(body, 0, body.Length)
        End Using
        ' Only HTTP error statuses turn into False, so a failed connection or a timeout propagates
        ' as a WebException, as does a failure while writing the body above.
        Try
            Using response = request.GetResponse(), reader As New StreamReader(response.GetResponseStream())
                Return ReadTokens(reader.ReadToEnd())
            End Using
        Catch ex As WebException When ex.Status = WebExceptionStatus.ProtocolError
            ' The error response is closed so that its connection is released.
            If ex.Response IsNot Nothing Then ex.Response.Close()
            Return False
        End Try
    End Function

    ''' <summary>An expired token is renewed with the refresh token; without a provider the token is used as it is.</summary>
    Private Function RefreshTokenIfNeeded() As Boolean
        If AuthProvider Is Nothing Then AuthProvider = OAuthProviderCache.GetAuthProvider(ProviderName)
        ' Returns True without a request when no provider can be found, no expiry is known, or the
        ' token is still valid; for example, with valid_to at 10:00 and a call at 09:59, nothing
        ' is sent.
        If AuthProvider Is Nothing OrElse valid_to = DateTimeOffset.MinValue OrElse DateTimeOffset.Now < valid_to Then Return True
        ' The token has expired and cannot be renewed, so the caller must sign in again.
        If _refresh_token Is Nothing Then Return False
        Return RequestTokens("grant_type=refresh_token&refresh_token=" & OAuthBase.UrlEncode(WebAuthSecurity.SecureStringToString(_refresh_token)))
    End Function

    Friend Function SetUrlAuth(ByRef url As String) As Boolean Implements IAuthData.SetUrlAuth
        ' The URL stays unchanged because the token travels in the Authorization header, and this
        ' call only makes sure it is fresh before the request is built.
        Return RefreshTokenIfNeeded()
    End Function

    Friend Function SetRequestAuth(request As HttpWebRequest) As Boolean Implements IAuthData.SetRequestAuth
        ' Fails when the refresh fails or when no access token was ever read.
        If Not RefreshTokenIfNeeded() OrElse _access_token Is Nothing Then Return False
        request.Headers("Authorization") = "Bearer " & WebAuthSecurity.SecureStringToString(_access_token)
        Return True
    End Function

End Class
