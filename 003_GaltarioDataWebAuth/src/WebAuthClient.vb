Imports System.Collections.Generic
Imports System.Net

''' <summary>
''' Public entry to web sign-in: service discovery, the per-service auth data (stored with the
''' user's files as text) and applying it to URLs and requests.
''' </summary>
Public NotInheritable Class WebAuthClient

    Private Sub New()
    End Sub

    ''' <summary>
    ''' These members and the ones below that have no body of their own pass their arguments
    ''' unchanged to Discoverer, OAuthProviderCache, ServiceUrlCache or UrlCache.
    ''' </summary>
    Public Shared Function DiscoverServiceUrl(url As String) As String
        Return Discoverer.DiscoverServiceUrl(url)
    End Function

    Public Shared Function DiscoverHasMetadata(serviceUrl As String, useAuthData As Boolean) As Boolean
        Return Discoverer.DiscoverHasMetadata(serviceUrl, useAuthData)
    End Function

    Public Shared Function DiscoverOAuthProviders(url As String) As String()
        Return Discoverer.DiscoverOAuthProviders(url)
    End Function

    Public Shared Function DiscoverScopes(serviceUrl As String, providerName As String, ByRef scopeRequired As Boolean) As String()
        Return Discoverer.DiscoverScopes(serviceUrl, providerName, scopeRequired)
    End Function

    Public Shared Function GetUrlResponseText(url As String, ByRef responseText As String, useAuthData As Boolean) As Integer
        Return Discoverer.GetUrlResponseText(url, responseText, useAuthData)
    End Function

    ''' <summary>
    ''' Gets the URL with the given Accept, User-Agent and timeout (ms; 0 keeps the default) and returns the
    ''' HTTP status. Errors without an HTTP answer are thrown as WebException.
    ''' </summary>
    Public Shared Function GetUrlResponseText(url As String, accept As String, userAgent As String, timeout As Integer,
                                              ByRef responseText As String, useAuthData As Boolean) As Integer
        ' Cleared so that callers see Nothing after any early return.
        responseText = Nothing
        If String.IsNullOrEmpty(url) Then Return 400
        ' SetUrlAuth may rewrite url through ByRef, so it runs before the request is created, and
        ' a refused or cancelled sign-in gives 401 without a request.
        If useAuthData AndAlso Not SetUrlAuth(url) Then Return 401
        Dim request = CType(WebRequest.Create(url), HttpWebRequest)
        If Not String.IsNullOrEmpty(accept) Then request.Accept = accept
        If Not String.IsNullOrEmpty(userAgent) Then request.UserAgent = userAgent
        If timeout > 0 Then request.Timeout = timeout
        If useAuthData AndAlso Not SetRequestAuth(request) Then Return 401
        Dim response As HttpWebResponse
        Try
            response = CType(request.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Status = WebExceptionStatus.ProtocolError
            response = CType(ex.Response, HttpWebResponse)
        End Try
        Using reader As New IO.StreamReader(response.GetResponseStream())
            responseText = reader.ReadToEnd()
        End Using
        response.Close()
        ' The numeric HTTP status, for example 404 for NotFound.
        Return CInt(response.StatusCode)
    End Function

    Public Shared Function GetOAuthProviders() As IEnumerable(Of OAuthProvider)
        Return OAuthProviderCache.GetOAuthProviders()
    End Function

    Public Shared Sub AddServiceUrl(serviceUrl As String, providerName As String, scope As String)
        ServiceUrlCache.AddServiceUrl(serviceUrl, providerName, scope)
    End Sub

    Public Shared Function GetServiceUrl(url As String) As String
        Return UrlCache.GetServiceUrl(url)
    End Function

    Public Shared Function GetServiceAuthScope(serviceUrl As String) As String
        Return ServiceUrlCache.GetServiceAuthScope(serviceUrl)
    End Function

    Public Shared Function GetServiceAuthData(serviceUrl As String) As String
        Return ServiceUrlCache.GetServiceAuthData(serviceUrl)
    End Function

    Public Shared Sub SetServiceAuthData(serviceUrl As String, authData As String, overwrite As Boolean)
        ServiceUrlCache.SetServiceAuthData(serviceUrl, authData, overwrite)
    End Sub

    Public Shared Sub ClearServiceAuthData(serviceUrl As String)
        ServiceUrlCache.ClearServiceAuthData(serviceUrl)
    End Sub

    ''' <summary>False when the service needs a sign-in that was cancelled or refused.</summary>
    Public Shared Function SetUrlAuth(ByRef url As String) As Boolean
        Dim authData As IAuthData = Nothing
        If Not GetAuthData(url, authData) Then Return False
        ' No auth data means the service needs no sign-in, so the URL is used as it is.
        Return authData Is Nothing OrElse authData.SetUrlAuth(url)
    End Function

    Public Shared Function SetRequestAuth(request As HttpWebRequest) As Boolean
        Dim authData As IAuthData = Nothing
        ' The lookup uses the request's absolute URI, the same form of key that SetUrlAuth gets
        ' from its caller.
        If Not GetAuthData(request.RequestUri.AbsoluteUri, authData) Then Return False
        Return authData Is Nothing OrElse authData.SetRequestAuth(request)
    End Function

    ''' <summary>
    ''' Finds the auth data of the url's service; a URL of no known service needs none. An untested
    ''' placeholder is replaced by a sign-in: with its OAuth provider if it names one, else as the
    ''' server asks when probed anonymously (401: Windows credentials, a redirect: forms log-in).
    ''' </summary>
    Private Shared Function GetAuthData(url As String, ByRef authData As IAuthData) As Boolean
        ' Maps the URL to the service root that ServiceUrlCache stores its entries under.
        Dim serviceUrl As String = UrlCache.GetServiceUrl(url)
        ' When ServiceUrlCache holds no auth data for the service, the URL needs no sign-in and
        ' True is returned.
        If Not ServiceUrlCache.GetAuthData(serviceUrl, authData) Then Return True
        Dim placeholder = TryCast(authData, AuthDataNone)
        ' Real auth data, or a placeholder that was already probed, is used as it is.
        If placeholder Is Nothing OrElse placeholder.Tested Then Return True

        Dim result As IAuthData = Nothing
        If Not String.IsNullOrEmpty(placeholder.ProviderName) Then
            Dim provider As OAuthProvider = OAuthProviderCache.GetAuthProvider(placeholder.ProviderName)
            ' A provider name that OAuthProviderCache cannot resolve fails the sign-in.
            If provider Is Nothing Then Return False
            ' Only the OAuth 2 sign-in takes the placeholder's scope.
            If provider.Version = OAuthVersion.V1 Then
                If Not AuthDataOAuth1.GetAuthData(provider, result) Then Return False
            ElseIf Not AuthDataOAuth2.GetAuthData(provider, placeholder.scope, result) Then
                Return False
            End If
        Else
            Dim request = CType(WebRequest.Create(url), HttpWebRequest)
            request.Method = "HEAD"
            ' With automatic redirects off, the redirect status and its Location header are seen
            ' instead of the page they lead to.
            request.AllowAutoRedirect = False
            Dim response As HttpWebResponse
            Try
                response = CType(request.GetResponse(), HttpWebResponse)
            Catch ex As WebException When ex.Status = WebExceptionStatus.ProtocolError
                ' A protocol error still carries the server's response, for example a 401 with its
                ' headers.
                response = CType(ex.Response, HttpWebResponse)
            Catch ex As WebException
                Return True '. no answer: the request itself will tell
            End Try
            Dim location As String = response.Headers("Location")
            response.Close()
            ' Any status other than 401 or one of the four redirects counts as no sign-in needed.
            Select Case response.StatusCode
                Case HttpStatusCode.Unauthorized
                    If Not AuthDataWindows.GetAuthData(url, result) Then Return False
                ' 302, 301, 303 and 307 start a forms log-in, with the Location header as the
                ' log-in page.
                Case HttpStatusCode.Redirect, HttpStatusCode.MovedPermanently, HttpStatusCode.SeeOther, HttpStatusCode.TemporaryRedirect
                    If String.IsNullOrEmpty(location) OrElse Not AuthDataForms.GetAuthData(serviceUrl, location, result) Then Return False
                Case Else
                    placeholder.Tested = True '. no sign-in asked
                    Return True
            End Select
        End If
        ' The placeholder is replaced in the cache, so the next call finds real auth data and
        ' returns at the check above without probing again.
        ServiceUrlCache.SetAuthData(serviceUrl, result)
        authData = result
        Return True
    End Function

End Class
