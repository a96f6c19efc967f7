' Lets the user pick an HTTP or OData URL, discover the service behind it, choose an OAuth
' provider and scope, test the connection, and write the outcome into ConnectionData. Reload binds
' the controls once and seeds Url. A visible Url change starts discovery into a TestedUrlData,
' either on a BackgroundWorker or inline. Results are cached in TestedUrls and applied through
' UpdateFormByTestedData, which also recomputes StepComplete and HasNextStep. The test button
' overwrites the cache entry with tested values, edits to the combo boxes are checked against that
' cache, and Confirm finally copies the auth data into the connection.
Option Strict On
Option Explicit On

Imports Galtario.Data
Imports Galtario.Data.WebAuth

Public Class PageConnectWeb
    Inherits PageBase
    Implements System.ComponentModel.INotifyPropertyChanged


    Public Sub New()


        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Friend Overrides Sub AutoResize()
        'Do nothing
    End Sub
    ''' <summary>
    ''' Always returns True. It fetches the auth data stored for the current service URL. When the
    ''' service has no metadata, the target is described as a plain HTTP object whose code is the
    ''' raw URL, with the fixed "(Default)" query list and the locked flag set.
    ''' </summary>
    Friend Overrides Function Confirm() As Boolean
        With ConnectionData
            .EnableAddIn = True
            .Connection.AuthData = WebAuthClient.GetServiceAuthData(.Connection.ServiceUrl)
            If Not .Connection.HasMetadata Then
                .ObjectInfo.ObjectSchema = Nothing
                .ObjectInfo.ObjectName = Nothing
                .ObjectInfo.ObjectCode = Url
                .ObjectInfo.ObjectType.TypeName = "HTTP"
                .QueryList = "(Default)"
                .QueryLocked = True
            End If
        End With
        Return True
    End Function

    Friend Overrides Sub Reload()
        ' An empty binding collection on the URL combo marks the first load, so URLs, providers
        ' and bindings are added only once. Adding a second binding to the same control property
        ' raises an ArgumentException in WinForms.
        If ComboBoxUrl.DataBindings.Count = 0 Then
            LoadUrls()
            LoadProviders()
            BindControls()
            With ConnectionData
                ' HTTP objects keep their URL in ObjectCode, while OData objects keep the service
                ' URL. Setting Url here starts discovery only if the page is already visible;
                ' otherwise the DiscoverOnUrlChange call below does it.
                If .ObjectInfo.ObjectType.IsHttp Then
                    Url = .ObjectInfo.ObjectCode
                ElseIf .ObjectInfo.ObjectType.IsOData Then
                    Url = .Connection.ServiceUrl
                End If
            End With
        End If
        ' The label is hidden first, and the async discovery path shows it again while a worker
        ' runs.
        LabelDiscovering.Visible = False
        DiscoverOnUrlChange()
        UpdateStepComplete()
    End Sub


    Private Sub PageConnectDB_VisibleChanged(sender As Object, e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            ' Each time the page is shown, the parent form shrinks back to its minimum size.
            Me.ParentForm.Size = Me.ParentForm.MinimumSize
        End If
    End Sub
    ''' <summary>
    ''' The URL combo is bound two-way to this page's Url property. Controls bound to the
    ''' OAuthProviders list follow that list's current item, which the provider combo moves because
    ''' it uses the same list as its DataSource. So the client id, secret and redirect controls
    ''' always show the selected provider.
    ''' </summary>
    Private Sub BindControls()
        ComboBoxUrl.DataBindings.Add("Text", Me, "Url")
        ComboBoxOAuthProvider.DataSource = OAuthProviders
        ComboBoxOAuthProvider.DisplayMember = "FriendlyName"
        ComboBoxOAuthProvider.ValueMember = "ProviderName"
        ComboBoxOAuthProvider.DataBindings.Add("SelectedValue", ConnectionData.Connection, "AuthProvider")
        ComboBoxServiceUrl.DataBindings.Add("Text", ConnectionData.Connection, "ServiceUrl")
        ComboBoxScope.DataSource = Scopes
        ComboBoxScope.DataBindings.Add("Text", ConnectionData.Connection, "Scope")
        ComboBoxScope.DataBindings.Add("Enabled", OAuthProviders, "IsScopeSupported")
        ' This binding is refreshed through the PropertyChanged event, which the Url setter raises
        ' for TestConnectionEnabled.
        ButtonTestWebConnection.DataBindings.Add("Enabled", Me, "TestConnectionEnabled", True, Windows.Forms.DataSourceUpdateMode.OnPropertyChanged)
        LabelClientId.DataBindings.Add("Text", OAuthProviders, "ClientIdText")
        LabelClientSecret.DataBindings.Add("Text", OAuthProviders, "ClientSecretText")
        LabelClientId.DataBindings.Add("Visible", OAuthProviders, "IsOAuthProviderConfigurable")
        LabelClientSecret.DataBindings.Add("Visible", OAuthProviders, "IsOAuthProviderConfigurable")
        LabelRedirectUrl.DataBindings.Add("Visible", OAuthProviders, "IsRedirectUrlRequired")
        TextBoxClientId.DataBindings.Add("Visible", OAuthProviders, "IsOAuthProviderConfigurable")
        TextBoxClientSecret.DataBindings.Add("Visible", OAuthProviders, "IsOAuthProviderConfigurable")
        TextBoxRedirectUrl.DataBindings.Add("Visible", OAuthProviders, "IsRedirectUrlRequired")
        TextBoxClientId.DataBindings.Add("Text", OAuthProviders, "ClientId")
        TextBoxClientSecret.DataBindings.Add("Text", OAuthProviders, "ClientSecret")
        TextBoxRedirectUrl.DataBindings.Add("Text", OAuthProviders, "RedirectUrl")
    End Sub

    ''' <summary>
    ''' Loading is skipped if the combo already has items or the helper returns Nothing. An
    ''' ArgumentException from AddRange is ignored.
    ''' </summary>
    Private Sub LoadUrls()
        If ComboBoxUrl.Items.Count > 0 Then Exit Sub
        Dim urlList As String() = ConnectionData.Helper.GetUrlList()
        If urlList Is Nothing Then Exit Sub
        Try
            ComboBoxUrl.Items.AddRange(urlList)
        Catch ex As ArgumentException
        End Try
    End Sub

    Private Sub LoadProviders()
        ' The first entry has no Provider, so its ProviderName is empty and all of its flags are
        ' False.
        OAuthProviders.Add(New OAuthProviderInfo())
        For Each provider As OAuthProvider In WebAuthClient.GetOAuthProviders
            OAuthProviders.Add(New OAuthProviderInfo With {.Provider = provider})
        Next
    End Sub

    ''' <summary>
    ''' Only a valid URL whose last status was 200 completes the step. For example, with status 200
    ''' in LogonHttpQuery mode, StepComplete is True and HasNextStep is False. With status 404,
    ''' StepComplete is False and HasNextStep keeps its previous value.
    ''' </summary>
    Private Sub UpdateStepComplete()
        If Not IsUrlValid(Url) Then
            StepComplete = False
        ElseIf StatusCode <> 200 Then
            StepComplete = False
        Else
            StepComplete = True
            If ConnectionData.DialogMode = ConnectDialogMode.LogonHttpQuery Then
                HasNextStep = False
            ElseIf ConnectionData.Connection.HasMetadata Then
                HasNextStep = True
            Else
                HasNextStep = False
            End If
        End If
    End Sub

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raised for Url and TestConnectionEnabled, which drives the bindings added in BindControls.
    ''' </summary>
    Protected Sub NotifyPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub

    Private _Url As String
    Public Property Url As String
        Get
            Return _Url
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and "" as equal, so switching between them
            ' raises no notifications. TestConnectionEnabled is derived from _Url, so it is
            ' notified as well. Discovery runs only while visible, so values set during a hidden
            ' Reload cause no network calls.
            If _Url <> value Then
                _Url = value
                Me.NotifyPropertyChanged("Url")
                Me.NotifyPropertyChanged("TestConnectionEnabled")
                If Me.Visible Then
                    DiscoverOnUrlChange()
                End If
            End If
        End Set
    End Property


    Public ReadOnly Property TestConnectionEnabled() As Boolean
        Get
            Return IsUrlValid(_Url)
        End Get
    End Property

    Private _StatusCode As Integer
    ''' <summary>
    ''' Holds an HTTP status from discovery or a test, a WebExceptionStatus value when a test
    ''' throws, or 400 for an invalid URL.
    ''' </summary>
    Private Property StatusCode As Integer
        Get
            Return _StatusCode
        End Get
        Set(value As Integer)
            _StatusCode = value
        End Set
    End Property

    ''' <summary>
    ''' Serves as the DataSource of the provider combo and the binding source of the
    ''' provider-dependent labels and text boxes.
    ''' </summary>
    Friend Property OAuthProviders As New System.ComponentModel.BindingList(Of OAuthProviderInfo)
    ''' <summary>
    ''' Wraps one OAuthProvider, or none, as bindable properties. Every getter copes with a missing
    ''' Provider, and every setter writes through to the provider only when one exists.
    ''' </summary>
    Friend Class OAuthProviderInfo
        Friend Property Provider As OAuthProvider
        Public ReadOnly Property ProviderName As String
            Get
                If Provider IsNot Nothing Then
                    Return Provider.ProviderName
                End If
                Return String.Empty
            End Get
        End Property

        Public ReadOnly Property FriendlyName As String
            Get
                If Provider IsNot Nothing Then
                    ' The provider name serves as the localization key for the displayed text.
                    Return Galtario.Globalization.LocalizationManager.GetString(Provider.ProviderName)
                End If
                Return String.Empty
            End Get
        End Property

        Public ReadOnly Property IsScopeSupported As Boolean
            Get
                If Provider Is Nothing OrElse Not Provider.IsScopeSupported Then Return False
                Return True
            End Get
        End Property

        Public ReadOnly Property IsOAuthProviderConfigurable As Boolean
            Get
                If Provider Is Nothing OrElse Not Provider.IsUserKey Then Return False
                Return True
            End Get
        End Property


        Public ReadOnly Property IsRedirectUrlRequired As Boolean
            Get
                If Not IsOAuthProviderConfigurable Then Return False
                ' A configurable authorization-code provider with an empty AuthorizationUrl needs
                ' no redirect URL; any other configurable provider does. An unconfigurable
                ' provider never shows the field.
                If String.IsNullOrEmpty(Provider.AuthorizationUrl) AndAlso Provider.ProviderType = OAuthProviderType.AuthorizationCode Then Return False
                Return True
            End Get
        End Property

        Public ReadOnly Property ClientIdText As String
            Get
                ' Any version other than OAuth2, or no provider, uses consumer-key wording.
                If Provider Is Nothing OrElse Provider.Version <> OAuthVersion.OAuth2 Then
                    Return "Consumer Key:"
                End If
                Return "Client Id:"
            End Get
        End Property

        Public ReadOnly Property ClientSecretText As String
            Get
                If Provider Is Nothing OrElse Provider.Version <> OAuthVersion.OAuth2 Then
                    Return "Consumer Secret:"
                End If
                Return "Client Secret:"
            End Get
        End Property

        Public Property ClientId As String
            Get
                Return If(Provider Is Nothing, Nothing, Provider.ClientId)
            End Get
            Set(value As String)
                If Provider IsNot Nothing Then
                    Provider.ClientId = value
                End If
            End Set
        End Property

        Public Property ClientSecret As String
            Get
                ' Binds the text box to the provider's decrypted user secret, in both directions.
                Return If(Provider Is Nothing, Nothing, Provider.UserClientSecretDecrypted)
            End Get
            Set(value As String)
                If Provider IsNot Nothing Then
                    Provider.UserClientSecretDecrypted = value
                End If
            End Set
        End Property

        Public Property RedirectUrl As String
            Get
                Return If(Provider Is Nothing, Nothing, Provider.RedirectUrl)
            End Get
            Set(value As String)
                If Provider IsNot Nothing Then
                    Provider.RedirectUrl = value
                End If
            End Set
        End Property

    End Class


    ''' <summary>
    ''' Data source of the scope combo. It is refilled by UpdateFormByTestedData and by
    ''' DiscoverOnProviderChange.
    ''' </summary>
    Friend Property Scopes As New System.ComponentModel.BindingList(Of String)

    ''' <summary>
    ''' Snapshot of what discovery or a connection test found for one URL. It is the value type of
    ''' the TestedUrls cache.
    ''' </summary>
    Private Class TestedUrlData
        Friend Sub New(url As String)
            Me.Url = url
        End Sub
        Friend Url As String
        Friend StatusCode As Integer

        Friend ServiceUrl As String
        Friend HasMetadata As Boolean
        Friend AuthProvider As String
        Friend AuthProviders As String()
        Friend Scope As String
        Friend Scopes As String()
        Friend ScopeRequired As Boolean


        ''' <summary>
        ''' Can run on a worker thread, so it writes only its own fields and calls WebAuthClient and
        ''' HttpParser. Exceptions are not caught here: in async mode they reach RunWorkerCompleted
        ''' as e.Error, and inline they propagate to the caller.
        ''' </summary>
        Friend Sub DiscoverUrlData()
            Dim wcfUrl As String = Nothing
            Dim expandedUrl As String = HttpParser.ExpandHttpQuery(Me.Url, Nothing)
            Me.StatusCode = WebAuthClient.GetUrlResponseText(expandedUrl, wcfUrl, False)
            Me.ServiceUrl = WebAuthClient.DiscoverServiceUrl(expandedUrl)
            Me.HasMetadata = WebAuthClient.DiscoverHasMetadata(Me.ServiceUrl, False)
            Me.AuthProviders = WebAuthClient.DiscoverOAuthProviders(Me.ServiceUrl)
            ' A provider is chosen automatically only when exactly one is discovered. For example,
            ' two discovered providers leave AuthProvider as Nothing, so DiscoverScopes clears the
            ' scope fields.
            If Me.AuthProviders IsNot Nothing AndAlso Me.AuthProviders.Length = 1 Then
                Me.AuthProvider = Me.AuthProviders(0)
            Else
                Me.AuthProvider = Nothing
            End If
            Me.DiscoverScopes()
        End Sub

        Friend Sub DiscoverScopes()
            ' Without a provider all scope data is cleared. If the discovered scope list is empty,
            ' Scope keeps its prior value, which is Nothing for a fresh instance.
            If String.IsNullOrEmpty(Me.AuthProvider) Then
                Me.Scope = Nothing
                Me.Scopes = Nothing
                Me.ScopeRequired = False
            Else
                Me.Scopes = WebAuthClient.DiscoverScopes(Me.ServiceUrl, Me.AuthProvider, Me.ScopeRequired)
                If Me.Scopes IsNot Nothing AndAlso Me.Scopes.Count > 0 Then
                    Me.Scope = Me.Scopes(0)
                End If
            End If
        End Sub

    End Class
    ''' <summary>
    ''' Keys ignore case. A background discovery adds its entry only when it completes, unless a test
    ''' has cached the URL first, so the form never reads an entry that a worker still fills.
    ''' </summary>
    Private TestedUrls As New Dictionary(Of String, TestedUrlData)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Selects background discovery (True) or inline discovery. The inline path caches the entry
    ''' before filling it.
    ''' </summary>
    Private IsDiscoverAsync As Boolean = True
    ''' <summary>
    ''' An invalid URL does nothing. A cached URL is applied immediately. Otherwise a new entry is
    ''' discovered, and on the async path it reaches the cache only when the worker completes.
    ''' </summary>
    Private Sub DiscoverOnUrlChange()
        If Not IsUrlValid(Me.Url) Then Exit Sub
        Dim td As PageConnectWeb.TestedUrlData = Nothing
        If Not TestedUrls.TryGetValue(Me.Url, td) Then
            td = New TestedUrlData(Me.Url)
            If IsDiscoverAsync Then
                DiscoverUrlDataAsync(td)
            Else
                TestedUrls.Add(Me.Url, td)
                DiscoverUrlData(td)
            End If
        Else
            UpdateFormByTestedData(td)
        End If
    End Sub

    ''' <summary>
    ''' Runs synchronously on the UI thread against the current service URL. It refills Scopes and
    ''' preselects the first scope; an empty provider only clears the scope text.
    ''' </summary>
    Private Sub DiscoverOnProviderChange()
        Dim provider As String = If(ComboBoxOAuthProvider.SelectedValue Is Nothing, Nothing, ComboBoxOAuthProvider.SelectedValue.ToString())
        If String.IsNullOrEmpty(provider) Then
            ComboBoxScope.Text = Nothing
            Exit Sub
        End If
        Dim scopeRequired As Boolean
        Dim discoveredScopes() As String = WebAuthClient.DiscoverScopes(ConnectionData.Connection.ServiceUrl, provider, scopeRequired)
        Me.Scopes.Clear()
        If discoveredScopes IsNot Nothing AndAlso discoveredScopes.Count > 0 Then
            For Each scope In discoveredScopes
                Me.Scopes.Add(scope)
            Next
            ComboBoxScope.Text = Me.Scopes(0)
        Else
            ComboBoxScope.Text = Nothing
        End If
    End Sub

    Private Sub UpdateFormByTestedData(t As TestedUrlData)
        ' Results are dropped when the combo text no longer matches, for example when a worker
        ' finishes after the user typed another URL. This comparison is case-sensitive, while the
        ' cache keys ignore case.
        If Not String.Equals(t.Url, ComboBoxUrl.Text) Then Exit Sub
        Me.Scopes.Clear()
        If t.Scopes IsNot Nothing AndAlso t.Scopes.Count > 0 Then
            For Each scope In t.Scopes
                Me.Scopes.Add(scope)
            Next
        End If
        With ConnectionData
            .Connection.ServiceUrl = t.ServiceUrl
            .Connection.HasMetadata = t.HasMetadata
            .Connection.AuthProvider = t.AuthProvider
            .Connection.Scope = t.Scope
        End With
        Me.StatusCode = t.StatusCode
        UpdateStepComplete()
    End Sub
    Private Sub DiscoverUrlData(t As TestedUrlData)
        t.DiscoverUrlData()
        UpdateFormByTestedData(t)
    End Sub

    ''' <summary>
    ''' Set only while a worker is being started. The running workers are tracked in
    ''' BackgroundWorkerList.
    ''' </summary>
    Private bw As System.ComponentModel.BackgroundWorker = Nothing
    ''' <summary>
    ''' Each call starts its own worker. The discovering label stays visible until the last worker
    ''' in the list completes.
    ''' </summary>
    Private Sub DiscoverUrlDataAsync(t As TestedUrlData)
        bw = New System.ComponentModel.BackgroundWorker
        AddHandler bw.DoWork, AddressOf Me.BackgroundWorkerDiscoverer_DoWork
        AddHandler bw.RunWorkerCompleted, AddressOf Me.BackgroundWorkerDiscoverer_RunWorkerCompleted
        BackgroundWorkerList.Add(bw)
        LabelDiscovering.Visible = True
        bw.RunWorkerAsync(t)
        bw = Nothing
    End Sub

    Private BackgroundWorkerList As New List(Of System.ComponentModel.BackgroundWorker)
    ''' <summary>
    ''' Runs off the UI thread and hands back the same TestedUrlData as the result.
    ''' </summary>
    Private Sub BackgroundWorkerDiscoverer_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim t As TestedUrlData = DirectCast(e.Argument, TestedUrlData)
        t.DiscoverUrlData()
        e.Result = t
    End Sub
    Private Sub BackgroundWorkerDiscoverer_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' After a failure or cancellation the form stays unchanged and nothing is cached.
        If e.Error Is Nothing AndAlso Not e.Cancelled Then
            Dim t As TestedUrlData = DirectCast(e.Result, TestedUrlData)
            ' If a test or an earlier worker already cached this URL, the new result is discarded
            ' so the existing entry stays in force.
            If Not TestedUrls.ContainsKey(t.Url) Then
                TestedUrls.Add(t.Url, t)
                UpdateFormByTestedData(t)
            End If
        End If
        ' Every completed worker is removed from the list and disposed, even after an error.
        Dim bw As System.ComponentModel.BackgroundWorker = DirectCast(sender, System.ComponentModel.BackgroundWorker)
        If bw IsNot Nothing Then
            If BackgroundWorkerList IsNot Nothing Then
                BackgroundWorkerList.Remove(bw)
            End If
            bw.Dispose()
        End If
        If BackgroundWorkerList IsNot Nothing AndAlso BackgroundWorkerList.Count = 0 Then
            LabelDiscovering.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' HttpStatusCode names are tried first, then WebExceptionStatus names, and the plain number is
    ''' the fallback. For example, 404 gives "NotFound", 1 gives "NameResolutionFailure", and 999
    ''' gives "999".
    ''' </summary>
    Private Shared Function GetHttpErrorMessage(statusCode As Integer) As String
        If [Enum].IsDefined(GetType(System.Net.HttpStatusCode), statusCode) Then
            Return (CType(statusCode, System.Net.HttpStatusCode)).ToString()
        End If
        If [Enum].IsDefined(GetType(System.Net.WebExceptionStatus), statusCode) Then
            Return (CType(statusCode, System.Net.WebExceptionStatus)).ToString()
        End If
        Return statusCode.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Sub ButtonODataConnection_Click(sender As System.Object, e As System.EventArgs) Handles ButtonTestWebConnection.Click
        ' The test sets StatusCode, and UpdateStepComplete must run before it is read so the step
        ' state matches the message shown.
        TestUrlConnect()
        UpdateStepComplete()
        If StatusCode = Net.HttpStatusCode.OK Then
            MsgBox(Galtario.Globalization.LocalizationManager.GetString("The connection is successful"), MsgBoxStyle.Information, Me.ParentForm.Text)
        Else
            MsgBox(GetHttpErrorMessage(StatusCode), MsgBoxStyle.Critical, Me.ParentForm.Text)
        End If
    End Sub
    ''' <summary>
    ''' An invalid URL yields 400 without any network call. The current service URL, provider and
    ''' scope go to WebAuthClient.AddServiceUrl before the request. A WebException is mapped to its
    ''' Status value, which is a small number that GetHttpErrorMessage names. On 200 the metadata
    ''' flag, scope and auth data are refreshed; otherwise the stored auth data for the service URL
    ''' is cleared.
    ''' </summary>
    Private Sub TestUrlConnect()
        If Not IsUrlValid(Me.Url) Then
            StatusCode = 400
            Exit Sub
        End If
        WebAuthClient.AddServiceUrl(ConnectionData.Connection.ServiceUrl, ConnectionData.Connection.AuthProvider, ConnectionData.Connection.Scope)
        Dim expandedUrl As String = HttpParser.ExpandHttpQuery(Me.Url, Nothing)
        Dim wcfUrl As String = Nothing
        Try
            StatusCode = WebAuthClient.GetUrlResponseText(expandedUrl, wcfUrl, True)
        Catch ex As Net.WebException
            StatusCode = ex.Status
        End Try
        If StatusCode = 200 Then
            With ConnectionData.Connection
                Try
                    .HasMetadata = WebAuthClient.DiscoverHasMetadata(.ServiceUrl, True)
                Catch ex As Net.WebException
                    .HasMetadata = False
                End Try
                .Scope = WebAuthClient.GetServiceAuthScope(.ServiceUrl)
                .AuthData = WebAuthClient.GetServiceAuthData(.ServiceUrl)
            End With
        Else
            WebAuthClient.ClearServiceAuthData(ConnectionData.Connection.ServiceUrl)
        End If
        ' The tested values overwrite the cache entry, creating it if needed. Later edits are
        ' compared against them, and async results for this URL are then ignored.
        Dim td As PageConnectWeb.TestedUrlData = Nothing
        If Not TestedUrls.TryGetValue(Me.Url, td) Then
            td = New TestedUrlData(Me.Url)
            TestedUrls.Add(Me.Url, td)
        End If
        With ConnectionData
            td.ServiceUrl = .Connection.ServiceUrl
            td.HasMetadata = .Connection.HasMetadata
            td.AuthProvider = .Connection.AuthProvider
            td.Scope = .Connection.Scope
            td.StatusCode = Me.StatusCode
        End With
    End Sub


    Private Shared Function IsUrlValid(url As String) As Boolean
        If String.IsNullOrEmpty(url) OrElse
                Not (url.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse
                    url.StartsWith("https://", StringComparison.OrdinalIgnoreCase)) Then Return False
        Try
            'The following line will test explicitly for any schema issue
            If (New Uri(url)) Is Nothing Then Return False
            Return True
        Catch ex As ArgumentNullException
        Catch ex As UriFormatException
        End Try
        Return False

    End Function

    Private Sub ComboBoxUrl_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles ComboBoxUrl.SelectionChangeCommitted
        ' By default a Text binding pushes to Url only on validation. Setting Url here starts
        ' discovery as soon as an item is picked.
        Me.Url = ComboBoxUrl.SelectedItem.ToString()
    End Sub

    Private Sub ComboBoxUrl_TextChanged(sender As Object, e As EventArgs) Handles ComboBoxUrl.TextChanged
        ' Each edit handler re-checks the cache using the current connection values, with the
        ' edited field replaced by the control's new text.
        With ConnectionData.Connection
            UpdateTestedConnection(ComboBoxUrl.Text, .ServiceUrl, .AuthProvider, .Scope)
        End With
    End Sub
    Private Sub ComboBoxServiceUrl_TextChanged(sender As Object, e As EventArgs) Handles ComboBoxServiceUrl.TextChanged
        With ConnectionData.Connection
            UpdateTestedConnection(Me.Url, ComboBoxServiceUrl.Text, .AuthProvider, .Scope)
        End With
    End Sub
    Private Sub ComboBoxOAuthProvider_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles ComboBoxOAuthProvider.SelectionChangeCommitted
        With ConnectionData.Connection
            Dim provider As String = If(ComboBoxOAuthProvider.SelectedValue Is Nothing, Nothing, ComboBoxOAuthProvider.SelectedValue.ToString())
            UpdateTestedConnection(Me.Url, .ServiceUrl, provider, .Scope)
        End With
        ' Scope discovery follows the provider choice, and it fills the scope combo and its bound
        ' connection scope.
        DiscoverOnProviderChange()
    End Sub
    Private Sub ComboBoxScope_TextChanged(sender As Object, e As EventArgs) Handles ComboBoxScope.TextChanged
        With ConnectionData.Connection
            UpdateTestedConnection(Me.Url, .ServiceUrl, .AuthProvider, ComboBoxScope.Text)
        End With
    End Sub

    ''' <summary>
    ''' Ignored while hidden. An invalid URL disables the test button directly. A URL missing from
    ''' the cache needs a test, so the step stays incomplete.
    ''' </summary>
    Private Sub UpdateTestedConnection(url As String, serviceUrl As String, provider As String, scope As String)
        If Not Me.Visible Then Exit Sub
        If Not IsUrlValid(url) Then
            ButtonTestWebConnection.Enabled = False
            StepComplete = False
        Else
            ButtonTestWebConnection.Enabled = True
            Dim t As TestedUrlData = Nothing
            If Me.TestedUrls.TryGetValue(url, t) Then
                With ConnectionData
                    ' Complete only if the service URL matches ignoring case, the provider matches
                    ' exactly, the scope matches, and the cached status is 200; Nothing and ""
                    ' count as equal for provider and scope. For example, an edited scope "read"
                    ' against a cached "write" makes the step incomplete until the next test.
                    StepComplete = (String.Equals(t.ServiceUrl, serviceUrl, StringComparison.OrdinalIgnoreCase) AndAlso
                                        (String.Equals(t.AuthProvider, provider, StringComparison.Ordinal) OrElse
                                            (String.IsNullOrEmpty(t.AuthProvider) AndAlso String.IsNullOrEmpty(provider))) AndAlso
                                        (String.Equals(t.Scope, scope) OrElse
                                            (String.IsNullOrEmpty(t.Scope) AndAlso String.IsNullOrEmpty(scope))) AndAlso
                                        t.StatusCode = Net.HttpStatusCode.OK)
                    ' Whether a next step exists comes from the cached metadata flag, except that a
                    ' logon HTTP query always finishes on this page.
                    HasNextStep = t.HasMetadata AndAlso .DialogMode <> ConnectDialogMode.LogonHttpQuery
                End With
            Else
                StepComplete = False
            End If

        End If
    End Sub
End Class
