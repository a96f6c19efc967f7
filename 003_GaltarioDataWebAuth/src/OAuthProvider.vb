' Holds one OAuth client registration as a data contract: its endpoints, client id, client secret
' and the domains it serves. The secret is kept in memory as a SecureString and is persisted only
' through its encrypted string forms. Setting either form runs the other through WebAuthSecurity,
' using Encrypt/Decrypt for app keys and Protect/Unprotect for user keys, with IsUserKey choosing
' the pair. Assigning the authorization, request or access URL infers ProviderType from well-known
' URL prefixes. Several setters raise HasChanges so callers can tell when the provider needs
' saving.
Imports System.Runtime.Serialization
Imports System.Security

<DataContract()> _
Public Class OAuthProvider

  ''' <summary>
  ''' Leaves every field at its default, with HasChanges False.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(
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
    MyBase.New()
    ' IsUserKey is assigned first because the ClientSecret setter below reads it to choose between
    ' the app and user secret fields and the matching encryption routine.
    Me.IsUserKey = isUserKey
    Me.ProviderName = providerName
    Me.Version = version
    Me.AppName = appName
    Me.ClientId = clientId
    ' Assigning the secret also encrypts it into ClientSecretEncrypted or
    ' UserClientSecretEncrypted, and that property's setter decrypts it back into the backing
    ' SecureString.
    Me.ClientSecret = clientSecret
    Me.RedirectUrl = redirectUrl
    Me.RequestUrl = requestUrl
    ' AuthorizationUrl always sets ProviderType, so a type inferred from RequestUrl just above is
    ' replaced here. AccessUrl, assigned next, can still set it when this line left Unknown.
    Me.AuthorizationUrl = authorizationUrl
    Me.AccessUrl = accessUrl
    Me.ResponseType = responseType
    Me.Domains = domains
    ' Reset last, because the setters above raise HasChanges while a freshly built provider has
    ' nothing unsaved.
    Me.HasChanges = False
  End Sub

  '' <summary>Indicates whether this object has changes since it was read in or was last saved, or not.</summary>
  Public Property HasChanges As Boolean = False

  <DataMember()> _
  Public Property ProviderName As String
    Get
      Return _ProviderName
    End Get
    Private Set(value As String)
      _ProviderName = value
    End Set
  End Property
  Private _ProviderName As String

  <DataMember()> _
  Public Property Version As OAuthVersion
    Get
      Return _Version
    End Get
    Private Set(value As OAuthVersion)
      _Version = value
    End Set
  End Property
  Private _Version As OAuthVersion

  <DataMember()> _
  Public Property AppName As String
    Get
      Return _AppName
    End Get
    Private Set(value As String)
      _AppName = value
      ' Raised on every assignment, even when the value is unchanged, unlike ClientId below.
      HasChanges = True
    End Set
  End Property
  Private _AppName As String

  <DataMember()> _
  Public Property ClientId As String
    Get
      Return _ClientId
    End Get
    Set(value As String)
      If Not String.Equals(_ClientId, value) Then
        _ClientId = value
        HasChanges = True
      End If
    End Set
  End Property
  Private _ClientId As String

  <DataMember()> _
  Public Property ClientSecretEncrypted As String
    Get
      Return _ClientSecretEncrypted
    End Get
    Set(value As String)
      ' Only a changed value is processed. Decryption is done by DecryptClientSecret, which picks
      ' the user or app pair from IsUserKey. If decryption fails, the stored text is reset to
      ' Nothing, but HasChanges is still raised.
      If Not String.Equals(_ClientSecretEncrypted, value) Then
        _ClientSecretEncrypted = value
        '' move from encrypted to decrypted
        If Not DecryptClientSecret() Then
          _ClientSecretEncrypted = Nothing
        End If
        HasChanges = True
      End If
    End Set
  End Property
  Private _ClientSecretEncrypted As String

  <DataMember()> _
  Public Property UserClientSecretEncrypted As String
    Get
      Return _UserClientSecretEncrypted
    End Get
    Set(value As String)
      If Not String.Equals(_UserClientSecretEncrypted, value) Then
        _UserClientSecretEncrypted = value
        '' move from encrypted to decrypted
        If Not DecryptClientSecret() Then
          _UserClientSecretEncrypted = Nothing
        End If
        HasChanges = True
      End If
    End Set
  End Property
  Private _UserClientSecretEncrypted As String

  ''' <summary>
  ''' The getter returns the user secret when IsUserKey is True and the app secret otherwise. The
  ''' private setter writes the same way, then re-encrypts, which feeds back through the encrypted
  ''' property's setter.
  ''' </summary>
  Friend Property ClientSecret As SecureString
    Get
      If (IsUserKey) Then
        Return _UserClientSecret
      End If
      Return _ClientSecret
    End Get
    Private Set(value As SecureString)
      If (IsUserKey) Then
        _UserClientSecret = value
      Else
        _ClientSecret = value
      End If
      EncryptClientSecret()
      HasChanges = True
    End Set
  End Property
  Private _ClientSecret As SecureString
  Private _UserClientSecret As SecureString

  ''' <summary>
  ''' Plain-text access to the user secret only. Setting it switches IsUserKey to True before
  ''' assigning ClientSecret, so the value lands in the user field and is protected into
  ''' UserClientSecretEncrypted.
  ''' </summary>
  Public Property UserClientSecretDecrypted As String
    Get
      Return WebAuthSecurity.SecureStringToString(_UserClientSecret)
    End Get
    Set(value As String)
      IsUserKey = True
      ClientSecret = WebAuthSecurity.StringToSecureString(value)
      HasChanges = True
    End Set
  End Property

  <DataMember()> _
  Public Property RedirectUrl As String
    Get
      Return _RedirectUrl
    End Get
    Set(ByVal value As String)
      _RedirectUrl = value
      HasChanges = True
    End Set
  End Property
  Private _RedirectUrl As String

  <DataMember()> _
  Public Property RequestUrl As String
    Get
      Return _RequestUrl
    End Get
    Private Set(value As String)
      _RequestUrl = value
      ' Fills ProviderType only while it is still Unknown, so an earlier inference is kept. The
      ' one recognized prefix maps to Yahoo, and an empty value changes nothing.
      If (ProviderType = OAuthProviderType.Unknown) Then
        If String.IsNullOrEmpty(value) Then
        ElseIf value.StartsWith("https://api.login.yahoo.com/oauth/v2/get_token", StringComparison.OrdinalIgnoreCase) Then
          ProviderType = OAuthProviderType.Yahoo
        End If
      End If
    End Set
  End Property
  Private _RequestUrl As String

  <DataMember()> _
  Public Property AuthorizationUrl As String
    Get
      Return _AuthorizationUrl
    End Get
    Private Set(value As String)
      _AuthorizationUrl = value
      If String.IsNullOrEmpty(value) Then
        ProviderType = OAuthProviderType.Unknown
      ElseIf value.StartsWith("https://accounts.google.com/o/oauth2/auth", StringComparison.OrdinalIgnoreCase) Then
        ProviderType = OAuthProviderType.Google
      ElseIf value.StartsWith("https://login.live.com/oauth20_authorize.srf", StringComparison.OrdinalIgnoreCase) Then
        ProviderType = OAuthProviderType.WindowsLive
      ElseIf value.StartsWith("https://datamarket.azure.com/embedded/consent", StringComparison.OrdinalIgnoreCase) Then
        ProviderType = OAuthProviderType.WindowsAzureMarketplace
      ElseIf value.StartsWith("http://www.facebook.com/dialog/oauth", StringComparison.OrdinalIgnoreCase) Then
        ProviderType = OAuthProviderType.Facebook
      ElseIf value.StartsWith("https://www.linkedin.com/uas/oauth/authorize", StringComparison.OrdinalIgnoreCase) Then
        ProviderType = OAuthProviderType.LinkedIn
      ElseIf value.StartsWith("https://api.twitter.com/oauth/authorize", StringComparison.OrdinalIgnoreCase) Then
        ProviderType = OAuthProviderType.Twitter
      ElseIf value.StartsWith("https://api.login.yahoo.com/oauth/v2/request_auth", StringComparison.OrdinalIgnoreCase) Then
        ProviderType = OAuthProviderType.Yahoo
      Else
        ProviderType = OAuthProviderType.Unknown
      End If
    End Set
  End Property
  Private _AuthorizationUrl As String

  <DataMember()> _
  Public Property AccessUrl As String
    Get
      Return _AccessUrl
    End Get
    Private Set(value As String)
      _AccessUrl = value
      ' Consulted only while ProviderType is still Unknown. The single recognized token endpoint
      ' prefix maps to WindowsAzureMarketplace.
      If (ProviderType = OAuthProviderType.Unknown) Then
        If String.IsNullOrEmpty(value) Then
        ElseIf value.StartsWith("https://datamarket.accesscontrol.windows.net/v2/OAuth2-13", StringComparison.OrdinalIgnoreCase) Then
          ProviderType = OAuthProviderType.WindowsAzureMarketplace
        End If
      End If
    End Set
  End Property
  Private _AccessUrl As String

  <DataMember()> _
  Public Property ResponseType As OAuthResponseType
    Get
      Return _ResponseType
    End Get
    Private Set(value As OAuthResponseType)
      _ResponseType = value
    End Set
  End Property
  Private _ResponseType As OAuthResponseType

  ''' <summary>
  ''' Not a data member; its value comes only from the URL setters above.
  ''' </summary>
  Public Property ProviderType As OAuthProviderType
    Get
      Return _ProviderType
    End Get
    Private Set(value As OAuthProviderType)
      _ProviderType = value
    End Set
  End Property
  Private _ProviderType As OAuthProviderType

  Public ReadOnly Property IsScopeSupported As Boolean
    Get
      ' Scopes apply only to OAuth 2.0 providers, so V1 or any other version gives False.
      Return (Version = OAuthVersion.V2)
    End Get
  End Property

  <DataMember()> _
  Public Property Domains As String()
    Get
      Return _Domains
    End Get
    Set(value As String())
      _Domains = value
    End Set
  End Property
  Private _Domains As String()

  <DataMember()> _
  Public Property IsUserKey As Boolean = False

  ''' <summary>
  ''' App secrets go through Encrypt and user secrets through Protect. The result is assigned via
  ''' the public encrypted property, whose setter decrypts it straight back into the backing
  ''' SecureString.
  ''' </summary>
  Private Sub EncryptClientSecret()
    If (IsUserKey) Then
      UserClientSecretEncrypted = WebAuthSecurity.Protect(_UserClientSecret)
    Else
      ClientSecretEncrypted = WebAuthSecurity.Encrypt(_ClientSecret)
    End If
  End Sub

  ''' <summary>
  ''' Returns the WebAuthSecurity call's success flag, with the decrypted value written into the
  ''' backing field passed to it.
  ''' </summary>
  Private Function DecryptClientSecret() As Boolean
    If (IsUserKey) Then
      Return WebAuthSecurity.Unprotect(UserClientSecretEncrypted, _UserClientSecret)
    Else
      Return WebAuthSecurity.Decrypt(ClientSecretEncrypted, _ClientSecret)
    End If
  End Function

End Class
