' Maps service URLs to the authentication data known for each, held in one shared dictionary whose
' keys compare case-sensitively. Most entry points normalize their input with
' UrlUtils.GetServiceUrl first, while GetAuthData and SetAuthData use the key exactly as passed.
' AddServiceUrl records provider and scope hints as an untested AuthDataNone placeholder.
' SetServiceAuthData replaces placeholders with data deserialized from JSON, and
' GetServiceAuthData serializes an entry back to JSON.
Imports System.Collections.Generic
Imports System.Security

Friend NotInheritable Class ServiceUrlCache
  Private Shared _ServiceUrlCache As New Dictionary(Of String, IAuthData)
  ''' <summary>
  ''' Used in both directions, so the strings stored and returned share one JSON format.
  ''' </summary>
  Private Shared Serializer As IWebAuthSerializer = New WebAuthSerializerJson()

  Private Sub New()
    MyBase.New()
  End Sub

  Friend Shared Function GetServiceUrls() As String()
    Return _ServiceUrlCache.Keys.ToArray()
  End Function

  Friend Shared Function FindServiceUrl(url As String, ByRef serviceUrl As String) As Boolean
    ' Check if exact match
    url = UrlUtils.GetServiceUrl(url)
    ' The exact lookup is case-sensitive, using the dictionary's default comparer.
    If _ServiceUrlCache.ContainsKey(url) Then
      serviceUrl = url
      Return True
    End If

    ' Check if generic match
    For Each serviceUrl In _ServiceUrlCache.Keys
      If url.StartsWith(serviceUrl, StringComparison.OrdinalIgnoreCase) Then
        Return True
      End If
    Next

    ' Cleared so that a miss does not leave the last key visited by the loop in the output.
    serviceUrl = Nothing
    Return False
  End Function

  Friend Shared Sub AddServiceUrl(ByVal serviceUrl As String, providerName As String, scope As String)
    If String.IsNullOrEmpty(serviceUrl) Then Exit Sub
    serviceUrl = UrlUtils.GetServiceUrl(serviceUrl)

    Dim authData As IAuthData = Nothing
    ' A new URL gets an untested placeholder. An existing entry is replaced by a fresh untested
    ' placeholder only when the provider differs, or the scope differs for anything but OAuth 1.0;
    ' this discards whatever auth data was stored. Otherwise the entry is left as it is.
    If Not _ServiceUrlCache.TryGetValue(serviceUrl, authData) Then
      _ServiceUrlCache.Add(serviceUrl, New AuthDataNone() With {.ProviderName = providerName, .scope = scope, .Tested = False})
    ElseIf TypeOf authData Is AuthDataNone Then
      With CType(authData, AuthDataNone)
        If Not String.Equals(.ProviderName, providerName) OrElse Not String.Equals(.scope, scope) Then
          _ServiceUrlCache(serviceUrl) = New AuthDataNone() With {.ProviderName = providerName, .scope = scope, .Tested = False}
        End If
      End With
    ElseIf TypeOf authData Is AuthDataOAuth1 Then
      With CType(authData, AuthDataOAuth1)
        If Not String.Equals(.ProviderName, providerName) Then
          _ServiceUrlCache(serviceUrl) = New AuthDataNone() With {.ProviderName = providerName, .scope = scope, .Tested = False}
        End If
      End With
    ElseIf TypeOf authData Is AuthDataOAuth2 Then
      With CType(authData, AuthDataOAuth2)
        If Not String.Equals(.ProviderName, providerName) OrElse Not String.Equals(.scope, scope) Then
          _ServiceUrlCache(serviceUrl) = New AuthDataNone() With {.ProviderName = providerName, .scope = scope, .Tested = False}
        End If
      End With
    ElseIf Not String.IsNullOrEmpty(providerName) Then
      _ServiceUrlCache(serviceUrl) = New AuthDataNone() With {.ProviderName = providerName, .scope = scope, .Tested = False}
    End If
  End Sub

  Friend Shared Function GetServiceAuthScope(ByVal serviceUrl As String) As String
    If String.IsNullOrEmpty(serviceUrl) Then
      Return Nothing
    End If
    serviceUrl = UrlUtils.GetServiceUrl(serviceUrl)
    Dim authData As IAuthData = Nothing
    ' Only OAuth 2.0 data and placeholders carry a scope; other types and misses yield Nothing.
    If _ServiceUrlCache.TryGetValue(serviceUrl, authData) AndAlso authData IsNot Nothing Then
      If TypeOf authData Is AuthDataOAuth2 Then
        Return CType(authData, AuthDataOAuth2).scope
      ElseIf TypeOf authData Is AuthDataNone Then
        Return CType(authData, AuthDataNone).scope
      End If
    End If
    Return Nothing
  End Function

  Friend Shared Function GetServiceAuthData(ByVal serviceUrl As String) As String
    If String.IsNullOrEmpty(serviceUrl) Then
      Return Nothing
    End If
    serviceUrl = UrlUtils.GetServiceUrl(serviceUrl)
    Dim auth As IAuthData = Nothing
    If _ServiceUrlCache.TryGetValue(serviceUrl, auth) AndAlso auth IsNot Nothing Then
      Return Serializer.WriteObject(auth)
    End If
    Return Nothing
  End Function

  Friend Shared Sub SetServiceAuthData(ByVal serviceUrl As String, authData As String, overwrite As Boolean)
    If String.IsNullOrEmpty(serviceUrl) Then
      Exit Sub
    End If
    serviceUrl = UrlUtils.GetServiceUrl(serviceUrl)

    ' An empty string means removal, and only when overwrite is set.
    If String.IsNullOrEmpty(authData) Then
      If overwrite Then
        ClearServiceAuthData(serviceUrl)
      End If
    Else
      Dim auth As IAuthData = Nothing
      ' Without overwrite, only a missing entry, a Nothing entry or an untested placeholder is
      ' replaced. For example, a placeholder from AddServiceUrl is swapped for the parsed data,
      ' but a tested placeholder or OAuth data stays.
      If overwrite OrElse Not _ServiceUrlCache.TryGetValue(serviceUrl, auth) OrElse auth Is Nothing OrElse (TypeOf auth Is AuthDataNone AndAlso Not CType(auth, AuthDataNone).Tested) Then
        auth = Serializer.ReadObject(authData)
        _ServiceUrlCache(serviceUrl) = auth
      End If
    End If
  End Sub

  Friend Shared Sub ClearServiceAuthData(ByVal serviceUrl As String)
    If String.IsNullOrEmpty(serviceUrl) Then
      Exit Sub
    End If
    serviceUrl = UrlUtils.GetServiceUrl(serviceUrl)
    _ServiceUrlCache.Remove(serviceUrl)
  End Sub

  Friend Shared Function GetAuthData(ByVal serviceUrl As String, ByRef authData As IAuthData) As Boolean
    ' Looks up the key exactly as given, without normalizing it; a stored Nothing counts as not
    ' found.
    If (Not String.IsNullOrEmpty(serviceUrl)) AndAlso _ServiceUrlCache.TryGetValue(serviceUrl, authData) AndAlso (authData IsNot Nothing) Then
      Return True
    End If
    Return False
  End Function

  Friend Shared Sub SetAuthData(ByVal serviceUrl As String, auth As IAuthData)
    ' Adds or replaces under the unnormalized key and accepts Nothing as the value.
    _ServiceUrlCache(serviceUrl) = auth
  End Sub

End Class
