' Keeps the process-wide set of known OAuth providers in one shared dictionary keyed by provider
' name, compared case-insensitively and kept sorted in that order. Providers are added either
' ready-made or built from their fields, and a later entry under the same name replaces the
' earlier one. Lookups return the registered instance itself, so changes made to it are seen by
' every caller.
Imports System.Collections.Generic
Imports System.Security

Friend NotInheritable Class OAuthProviderCache
  Private Shared AuthProviderCache As New SortedDictionary(Of String, OAuthProvider)(StringComparer.OrdinalIgnoreCase)

  Private Sub New()
    MyBase.New()
  End Sub

  Friend Shared Sub AddOAuthProvider(provider As OAuthProvider)
    ' Indexer assignment adds or replaces, so registering a name again overwrites the earlier
    ' entry. A Nothing ProviderName makes the SortedDictionary throw.
    AuthProviderCache(provider.ProviderName) = provider
  End Sub

  Friend Shared Sub AddOAuthProvider(
                                      ByVal providerName As String,
                                      ByVal version As OAuthVersion,
                                      ByVal isUserKey As Boolean,
                                      ByVal appName As String,
                                      ByVal clientId As String,
                                      ByVal clientSecret As SecureString,
                                      ByVal redirectUrl As String,
                                      ByVal requestUrl As String,
                                      ByVal authorizationUrl As String,
                                      ByVal accessUrl As String,
                                      ByVal responseType As OAuthResponseType,
                                      ByVal domains As String()
                                    )
    ' Empty or Nothing names are ignored here instead of reaching the dictionary.
    If String.IsNullOrEmpty(providerName) Then
      Exit Sub
    End If
    AddOAuthProvider(
                      New OAuthProvider(
                                      providerName,
                                      version,
                                      isUserKey,
                                      appName,
                                      clientId,
                                      clientSecret,
                                      redirectUrl,
                                      requestUrl,
                                      authorizationUrl,
                                      accessUrl,
                                      responseType,
                                      domains
                                    )
                    )
  End Sub

  Friend Shared Function GetOAuthProviders() As IEnumerable(Of OAuthProvider)
    ' Returns the dictionary's live value view in name order, not a copy.
    Return AuthProviderCache.Values
  End Function

  Friend Shared Function GetOAuthProviderNames() As String()
    ' Returns a snapshot array of names in case-insensitive sort order; for example, Google comes
    ' before twitter, which comes before Yahoo.
    Return AuthProviderCache.Keys.ToArray()
  End Function

  Friend Shared Function GetAuthProvider(providerName As String) As OAuthProvider
    Dim provider As OAuthProvider = Nothing

    ' Nothing and empty names return Nothing before the lookup, since SortedDictionary rejects a
    ' Nothing key.
    If String.IsNullOrEmpty(providerName) Then
      Return Nothing '. bad arg, return null
    End If

    If AuthProviderCache.TryGetValue(providerName, provider) Then
      Return provider
    End If

    Return Nothing '. not found, return null
  End Function

End Class
