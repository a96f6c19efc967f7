Imports System.Net
Imports System.Runtime.Serialization
Imports System.Security

#Region " Structures "

''' <summary>
''' This is used to float the user data out of the AuthClient during the sign in process.
''' If it is not implemented for the client, the AuthClient will create an IAuthData based
''' object for them to hold the username and password.
''' Implemened data MUST be marked with these attributes:
''' http://msdn.microsoft.com/library/System.Runtime.Serialization.datacontractattribute.aspx
''' http://msdn.microsoft.com/library/System.Runtime.Serialization.datamemberattribute.aspx
''' </summary>
''' <remarks>
''' If this is defined (probably encrypted), but not set to anything, a user name 
''' and password is needed.
''' </remarks>
Friend Interface IAuthData
    ''' <summary>
    ''' Checks to see if version 1 style auth is set
    ''' </summary>
    ''' <param name="url"></param>
    ''' <returns>True or false if auth is setup.</returns>
    ''' <remarks>If anonymous access is used, the url is never touched and this returns true.</remarks>
    Function SetUrlAuth(ByRef url As String) As Boolean
    ''' <summary>
    ''' Checks to see if the HttpWebRequest has authentication setup.
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns>True or false if auth is setup.</returns>
    ''' <remarks>If anonymous access is used, the request is never touched and this returns true.</remarks>
    Function SetRequestAuth(request As HttpWebRequest) As Boolean
End Interface

''' <summary>
''' Utilizes DataContractSerialization
''' </summary>
<DataContract()> _
Friend Class AuthDataWindows
    Implements IAuthData

    <DataMember()> _
    Friend Property UserName As String

    <DataMember()> _
    Friend Property PasswordEncrypted As String
        Get
            ' Only this protected form is a data member, so DataContract serialization writes the
            ' password in protected text and never as plain text.
            Return WebAuthSecurity.Protect(Me._PasswordEncrypted)
        End Get
        Set(value As String)
            ' Reading a serialized value unprotects it straight into the SecureString field.
            WebAuthSecurity.Unprotect(value, Me._PasswordEncrypted)
        End Set
    End Property
    Private _PasswordEncrypted As SecureString
    ''' <summary>
    ''' Private and not a DataMember, so the plain-text password is never serialized.
    ''' </summary>
    Private Property Password As String
        Get
            Return WebAuthSecurity.SecureStringToString(Me._PasswordEncrypted)
        End Get
        Set(value As String)
            Me._PasswordEncrypted = WebAuthSecurity.StringToSecureString(value)
        End Set
    End Property

    ''' <summary>
    ''' Not sure if I need this at this time.
    ''' </summary>
    ''' <remarks>
    ''' I don't think is is ever serialized.
    ''' </remarks>
    Private Credential As Net.NetworkCredential

    ''' <summary>
    ''' Private, so code outside this class gets an instance only through GetAuthData.
    ''' DataContractSerializer creates objects without calling constructors.
    ''' </summary>
    Private Sub New()
    End Sub

    Friend Function SetUrlAuth(ByRef url As String) As Boolean Implements IAuthData.SetUrlAuth
        ' Not utilized by this implementation of IAuthData.
        Return True
    End Function

    Friend Function SetRequestAuth(request As Net.HttpWebRequest) As Boolean Implements IAuthData.SetRequestAuth
        If (Me.Credential Is Nothing) Then
            ' Built once and cached, so later changes to UserName or Password do not reach
            ' requests made with this object.
            Me.Credential = New Net.NetworkCredential(Me.UserName, Me.Password, Nothing)
        End If

        request.Credentials = Net.CredentialCache.DefaultCredentials
        request.Credentials = Me.Credential
        Return True
    End Function

    Friend Shared Function GetAuthData(url As String, ByRef authData As IAuthData) As Boolean
        ' Validate the user credentials by trying the url again with this authData.
        ' Loop 3 times.

        Dim userName As String = String.Empty
        Dim password As String = String.Empty

        Dim uri As New Uri(url)
        ' Shown in the prompt as scheme and server plus a slash, then a line break, then the path.
        Dim auth As String = String.Format("{0}/{1}{2}",
                                           uri.GetComponents(UriComponents.SchemeAndServer, UriFormat.Unescaped),
                                           vbCrLf,
                                           uri.GetComponents(UriComponents.Path, UriFormat.Unescaped))

        ' Prompts at most three times. After the third rejected entry it returns False and leaves
        ' authData unchanged.
        For i As Integer = 3 To 1 Step -1
            ' Cancel ends the loop at once, with no further prompts.
            If Galtario.WebAuthBrowser.CredentialsUI.PromptForPassword(auth, userName, password) = MsgBoxResult.Cancel Then
                Return False
            End If

            ' A WebException other than a protocol error is thrown out of this call and ends the
            ' prompting.
            If TestCredentials(url, userName, password) Then
                authData = New AuthDataWindows() With {.UserName = userName,
                                                       .Password = password}
                Return True
            End If
        Next

        Return False
    End Function

    Private Shared Function TestCredentials(url As String,
                                            userName As String,
                                            password As String) As Boolean
        Return TestCredentials(url, userName, password, "HEAD")
    End Function

    Private Shared Function TestCredentials(url As String,
                                            userName As String,
                                            password As String,
                                            method As String) As Boolean
        Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
        request.Method = method
        ' Redirects are not followed, so a 302 is judged here instead of at its target.
        request.AllowAutoRedirect = False
        request.Credentials = Net.CredentialCache.DefaultCredentials
        request.Credentials = New NetworkCredential(userName, password, Nothing)

        Dim response As HttpWebResponse
        Try
            response = CType(request.GetResponse(), HttpWebResponse)
        Catch ex As WebException
            ' Protocol errors still carry the server's response, so their status code can be
            ' checked like any other.
            If ex.Status = WebExceptionStatus.ProtocolError Then
                response = CType(ex.Response, HttpWebResponse)
            Else
                Throw
            End If
        End Try

        Dim statusCode As HttpStatusCode = response.StatusCode
        response.Close()

        Select Case statusCode
            ' Any of these means the server answered without asking for credentials again, so the
            ' sign-in counts as accepted.
            Case HttpStatusCode.OK, HttpStatusCode.Found, HttpStatusCode.MethodNotAllowed, HttpStatusCode.NotImplemented ' 200, 302, 405, 501
                Return True
            Case HttpStatusCode.Unauthorized ' 401
                Return False
            Case HttpStatusCode.NotFound ' 404
                ' A HEAD that gets 404 is retried once as GET. The GET call cannot recurse again
                ' because its method is not HEAD.
                If method IsNot Nothing AndAlso method.Equals("HEAD", StringComparison.Ordinal) Then
                    ' GET will always work for an existing resource, even if HEAD won't.
                    Return TestCredentials(url, userName, password, "GET")
                Else
                    Return False
                End If
            ' Every other status, such as 403 or 500, counts as a failed sign-in.
            Case Else
                Return False
        End Select
    End Function

End Class

#End Region

#Region " Enums "

''' <summary>
''' Defines the different OAuth versions.
''' </summary>
Public Enum OAuthVersion
    ''' <summary>
    ''' None is the default value of an unset OAuthVersion.
    ''' </summary>
    None = 0
    ''' <summary>
    ''' OAuth Version 1.0 as defined by OAuth.net. Not utilized here.
    ''' </summary>
    ''' <remarks>
    ''' I used a Google found poorly worded document to define the implementation.
    ''' http://oauth.net/core/1.0/
    ''' http://oauth.net/core/1.0/#anchor14
    ''' </remarks>
    V1 = 1

    ''' <summary>
    ''' OAuth Version 2.0 as defined by OAuth.net.
    ''' http://oauth.net/2/
    ''' http://tools.ietf.org/html/draft-ietf-oauth-v2
    ''' </summary>
    V2 = 2
End Enum

''' <summary>
''' Preliminary support for only V2 since V1 has been deprecated by the providers.
''' </summary>
Public Enum OAuthResponseType
    None = 0 ' Not sure that this is an actual implicit flow.
    ''' <summary>
    ''' Temporary code exchanged for a refresh and access token. Raised after user logs into the provider.
    ''' </summary>
    Code = 1
    ''' <summary>
    ''' Duration of access token.
    ''' </summary>
    Token = 2
End Enum

''' <summary>
''' OAuth providers requiring special treatment.
''' </summary>
''' <remarks>
''' Tested providers:
''' Facebook
''' https://www.facebook.com/appcenter/my
''' https://developers.facebook.com/apps
''' https://developers.facebook.com/docs/authentication/server-side/
''' 
''' Google ( Might actually be OpenID Connect )
''' https://accounts.google.com/o/oauth2/
''' https://cloud.google.com/console#/project
''' 
''' Twitter
''' https://dev.twitter.com/pages/auth
''' https://dev.twitter.com/apps
''' 
''' Untested providers:
''' Yahoo
''' https://developer.apps.yahoo.com/projects
''' 
''' LinkedIn
''' https://www.linkedin.com/secure/developer
''' 
''' Windows Live
''' https://manage.dev.live.com/Applications/Index
''' 
''' </remarks>
Public Enum OAuthProviderType
    ''' <summary>
    ''' Unknown is the default value of an unset provider.
    ''' </summary>
    Unknown = 0
    Google = 1
    WindowsLive = 2
    WindowsAzureMarketplace = 3
    Facebook = 4
    LinkedIn = 5
    Twitter = 6
    Yahoo = 7
End Enum

#End Region
