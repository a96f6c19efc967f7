Imports System.Collections.Generic
Imports System.IO
Imports System.Net

''' <summary>
''' Finds service base URLs by probing the network and suggests providers and scopes. Probed paths
''' are remembered for the life of the process in one set per probe type.
''' </summary>
Friend NotInheritable Class Discoverer
  Private Shared DomainToProviderName As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

  ' discover collections
  Private Shared TestedServiceUrlsByMetadata As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) '. urls tested for $metadata
  Private Shared TestedServiceUrlsByServiceDocument As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) '. urls tested for service document

  Private Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Steps that need no request run first: the cache and known mappings, then metadata probing,
  ''' then service document probing. If neither probe finds anything, the formal URL is returned
  ''' as is, so a non-empty result does not prove a service exists.
  ''' </summary>
  Friend Shared Function DiscoverServiceUrl(url As String) As String
    Dim result As String

    ' directly handle null or empty url
    If Not UrlUtils.IsValidUrl(url) Then
      Return Nothing
    End If

    ' check if url already cached
    result = UrlCache.GetServiceUrl(url)
    If Not String.IsNullOrEmpty(result) Then
      Return result
    End If

    ' check if url maps to a known service url
    If UrlUtils.GetKnownServiceUrl(url, result) Then
      Return result
    End If

    ' target url had not matched known formats, so assume it is a formal ODATA feed or a controller/collection pair
    result = UrlUtils.GetFormalServiceUrl(url)
    If String.IsNullOrEmpty(result) Then
      Return Nothing
    End If
    Dim serviceUrl As String = DiscoverServiceUrlByMetadata(result)
    If Not String.IsNullOrEmpty(serviceUrl) Then
      Return serviceUrl
    End If

    ' test if the url maps to a service document
    serviceUrl = DiscoverServiceUrlByServiceDocument(result)
    If Not String.IsNullOrEmpty(serviceUrl) Then
      Return serviceUrl
    End If

    ' test if the target url is a formal service url
    Return result '. this will ping metadata if not cached
  End Function

  Private Shared Function DiscoverServiceUrlByMetadata(serviceUrl As String) As String
    Dim result As Integer
    Dim uriMin As String
    Dim uriTest As String

    Try
      ' initialize local vars
      Dim uriBase As Uri = New Uri(serviceUrl)
      Dim responseText As String = Nothing
      uriMin = uriBase.GetComponents(UriComponents.SchemeAndServer, UriFormat.Unescaped)
      uriTest = serviceUrl
      If Not uriTest.EndsWith("/", StringComparison.Ordinal) Then
        uriTest += "/"
      End If

      ' repeat until min base url passed in
      While uriTest.Length >= uriMin.Length '. repeat until min base url tested
        ' test this path
        If Not TestedServiceUrlsByMetadata.Contains(uriTest) Then
          result = GetUrlResponseText(uriTest + "$metadata", responseText, False)
          ' IndexOf > 0 needs at least one character before the match, such as the opening "<".
          If result = 200 AndAlso responseText.IndexOf("edmx:Edmx", StringComparison.OrdinalIgnoreCase) > 0 Then
            Return uriTest
          ElseIf result < 100 Then
            ' Values below 100 are WebExceptionStatus codes, meaning no HTTP answer came back.
            ' The path is not recorded, so a later call can retry it.
            Return Nothing '. networking failure, so do not recurse
          Else
            ' Only paths that did not match are recorded; a matching path is probed again on the
            ' next call.
            TestedServiceUrlsByMetadata.Add(uriTest) '. test further up tree, after skipping last token
          End If
        End If

        ' reduce path to test by one token
        uriTest = uriTest.Substring(0, uriTest.Substring(0, uriTest.Length - 1).LastIndexOf("/"c) + 1)
      End While

      ' control flow only reaches this if a base metadata url cannot be found
      Return Nothing
    Catch uae As ArgumentException
      ' Malformed input ends the probe with Nothing instead of throwing.
      Return Nothing
    Catch uue As UriFormatException
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Unlike the metadata probe, this keeps walking after a hit. The result is the shortest path
  ''' that answered 200 with a body starting with "&lt;?xml" or "{". Only probed paths that did
  ''' not match are recorded, so a later call skips them and probes hits again.
  ''' </summary>
  Private Shared Function DiscoverServiceUrlByServiceDocument(serviceUrl As String) As String
    Dim result As Integer
    Dim retVal As String = Nothing

    Try
      Dim uriMin As String
      Dim uriTest As String

      ' initialize local vars
      Dim uriBase As Uri = New Uri(serviceUrl)
      Dim responseText As String = Nothing
      uriMin = uriBase.GetComponents(UriComponents.SchemeAndServer, UriFormat.Unescaped)
      uriTest = serviceUrl
      If Not uriTest.EndsWith("/", StringComparison.Ordinal) Then
        uriTest += "/"
      End If

      ' repeat until min base url passed in
      While uriTest.Length >= uriMin.Length
        ' test this path
        If Not TestedServiceUrlsByServiceDocument.Contains(uriTest) Then
          result = GetUrlResponseText(uriTest, responseText, False)
          If result = 200 AndAlso responseText IsNot Nothing AndAlso (responseText.StartsWith("<?xml", StringComparison.OrdinalIgnoreCase) OrElse responseText.StartsWith("{", StringComparison.OrdinalIgnoreCase)) Then
            retVal = uriTest
          ElseIf result < 100 Then
            ' A network failure stops the walk and returns the best hit found so far.
            Return retVal '. networking failure, so do not recurse
          Else
            TestedServiceUrlsByServiceDocument.Add(uriTest) '. test further up tree, after skipping last token
          End If
        End If

        ' reduce path to test by one token
        uriTest = uriTest.Substring(0, uriTest.Substring(0, uriTest.Length - 1).LastIndexOf("/"c) + 1)
      End While
    Catch uae As ArgumentException

    Catch uue As UriFormatException

    End Try

    ' control flow reaches this if a base metadata url cannot be found or an error is encountered
    Return retVal
  End Function

  ''' <summary>
  ''' Probes once, without the tested-path sets, and can send authentication data.
  ''' </summary>
  Friend Shared Function DiscoverHasMetadata(serviceUrl As String, useAuthData As Boolean) As Boolean
    If Not UrlUtils.IsValidUrl(serviceUrl) Then
      Return False
    End If

    Dim metadataUrl As String = UrlUtils.GetMetadataUrl(serviceUrl)
    Dim responseText As String = Nothing
    Dim result As Integer = GetUrlResponseText(metadataUrl, responseText, useAuthData)
    If result = 200 AndAlso responseText.IndexOf("edmx:Edmx", StringComparison.OrdinalIgnoreCase) > 0 Then
      Return True
    End If
    Return False
  End Function

  ''' <summary>
  ''' Returns the HTTP status, or 400 for an empty URL. It returns 401 without sending anything
  ''' when authentication data cannot be applied. When no HTTP answer arrives it returns the
  ''' WebExceptionStatus value, below 100, and responseText is Nothing.
  ''' </summary>
  Friend Shared Function GetUrlResponseText(url As String, ByRef responseText As String, useAuthData As Boolean) As Integer
    If String.IsNullOrEmpty(url) Then Return 400
    If useAuthData AndAlso Not WebAuthClient.SetUrlAuth(url) Then Return 401

    ' Create the initial HTTP Web request to get the service document.
    Dim request As HttpWebRequest = WebRequest.Create(url)
    request.Method = "GET"
    request.Accept = "application/atom+xml,application/json;odata=verbose,application/xml"
    ' Redirects are not followed, so a probe sees the redirect status rather than the target's
    ' body.
    request.AllowAutoRedirect = False
    If useAuthData AndAlso Not WebAuthClient.SetRequestAuth(request) Then Return 401

    ' Read response
    Dim result As Integer
    Dim response As HttpWebResponse = Nothing

    Try
      response = request.GetResponse()
      Using sr As StreamReader = New StreamReader(response.GetResponseStream())
        responseText = sr.ReadToEnd()
      End Using
      result = CType(response.StatusCode, Integer)
    Catch ex As WebException
      responseText = Nothing
      ' An error status still carries a body; it is read so callers can inspect it.
      If ex.Status = WebExceptionStatus.ProtocolError Then
        response = ex.Response
        Using sr As StreamReader = New StreamReader(response.GetResponseStream())
          responseText = sr.ReadToEnd()
        End Using
        result = CType(response.StatusCode, Integer)
      Else
        result = CType(ex.Status, Integer)
      End If
    Finally
      ' Closes the response from either the success path or the error path.
      If response IsNot Nothing Then
        response.Close()
        response = Nothing
      End If
    End Try

    Return result
  End Function

  Friend Shared Sub AddOAuthProviderDomains(providerName As String, domains As String())
    ' A domain already mapped goes to the last provider added.
    For Each domain As String In domains
      DomainToProviderName(domain) = providerName
    Next domain
  End Sub

  ''' <summary>
  ''' Returns one suggested provider, all provider names when nothing narrows the choice, or
  ''' Nothing when cached auth data says no hint should be given.
  ''' </summary>
  Friend Shared Function DiscoverOAuthProviders(url As String) As String()
    ' has a url
    If String.IsNullOrEmpty(url) Then
      Return OAuthProviderCache.GetOAuthProviderNames() '. has no url, so return all providers
    End If

    ' check if service url
    Dim serviceUrl As String = UrlCache.GetServiceUrl(url)
    If Not String.IsNullOrEmpty(serviceUrl) Then
      Dim authData As IAuthData = Nothing
      If ServiceUrlCache.GetAuthData(serviceUrl, authData) Then
        If authData Is Nothing Then
          '. no auth test, so allow user to select
        ElseIf TypeOf authData Is AuthDataNone Then '. no auth required, so don't hint
          ' A placeholder that names a provider does not return here; it falls through to the
          ' domain checks.
          If String.IsNullOrEmpty(CType(authData, AuthDataNone).ProviderName) Then Return Nothing
        ElseIf TypeOf authData Is AuthDataOAuth1 Then '. oauth 1.0, so suggest that
          Return New String() {CType(authData, AuthDataOAuth1).ProviderName}
        ElseIf TypeOf authData Is AuthDataOAuth2 Then '. oauth 2.0, so suggest that
          Return New String() {CType(authData, AuthDataOAuth2).ProviderName}
        Else '. unknown auth model, so don't hint
          Return Nothing
        End If
      End If
    End If

    ' check if provider is known based on exact match
    If DomainToProviderName.ContainsKey(url) Then
      Return New String() {DomainToProviderName(url)}
    End If

    ' check if provider is known based on subset match
    For Each domain As KeyValuePair(Of String, String) In DomainToProviderName
      ' The first matching domain in dictionary order wins, which is why exact keys are checked
      ' before this scan.
      If url.IndexOf(domain.Key, StringComparison.OrdinalIgnoreCase) >= 0 Then
        Return New String() {domain.Value}
      End If
    Next

    ' mismatch case, return all providers
    Return OAuthProviderCache.GetOAuthProviderNames()
  End Function

  ''' <summary>
  ''' scopeRequired is True only for OAuth 2 providers of a known type. A scope returned from
  ''' cached data leaves it False.
  ''' </summary>
  Friend Shared Function DiscoverScopes(serviceUrl As String, providerName As String, ByRef scopeRequired As Boolean) As String()
    ' verify args and assume no scope required
    scopeRequired = False
    If String.IsNullOrEmpty(serviceUrl) OrElse String.IsNullOrEmpty(providerName) Then
      Return Nothing
    End If

    ' check provider for known scopes
    Dim authData As IAuthData = Nothing
    If ServiceUrlCache.GetAuthData(serviceUrl, authData) AndAlso TypeOf authData Is AuthDataOAuth2 Then
      Dim auth2 As AuthDataOAuth2 = CType(authData, AuthDataOAuth2)
      ' Provider names are compared case-sensitively here, unlike in the provider cache.
      If String.Equals(auth2.ProviderName, providerName) Then
        Return New String() {auth2.scope}
      End If
      auth2 = Nothing
    End If

    ' get provider and verify version
    Dim provider As OAuthProvider = OAuthProviderCache.GetAuthProvider(providerName)
    If provider Is Nothing OrElse provider.Version = OAuthVersion.V1 OrElse provider.ProviderType = OAuthProviderType.Unknown Then
      Return Nothing
    End If

    ' api is known, so scope values are required
    scopeRequired = True

    ' setting above assumes scopes are suggestions
    Dim scopes As String() = Nothing
    Select Case provider.ProviderType
      Case OAuthProviderType.Google
        Return New String() {serviceUrl}
      Case OAuthProviderType.WindowsAzureMarketplace
        Return New String() {New Uri(serviceUrl).GetComponents(UriComponents.SchemeAndServer, UriFormat.Unescaped)}
      Case OAuthProviderType.WindowsLive
        ' Needs at least one character before the match, so a URL starting with this text does
        ' not count.
        If serviceUrl.IndexOf("apis.live.net/v5.0/me", StringComparison.OrdinalIgnoreCase) > 0 Then
          Return New String() {"wl.basic"}
        End If
      ' No scope is known for these, so Nothing comes back while scopeRequired stays True.
      Case OAuthProviderType.Facebook
      Case OAuthProviderType.LinkedIn
      Case OAuthProviderType.Twitter
      Case OAuthProviderType.Yahoo
    End Select

    Return scopes
  End Function

End Class
