' Drives the web-connection wizard page: the user enters a URL, and the page uses WebAuthClient to
' discover the service URL, metadata, OAuth providers and scopes behind it, then decides whether
' the step is complete and whether a further step follows. Results from discovery and from Test
' Connection are cached per URL in TestedUrls, so a URL seen before refills the form from the
' cache without going back to the network. Discovery normally runs on BackgroundWorker threads,
' and their completion handlers apply the results on the UI thread; Test Connection runs
' synchronously. Controls are data-bound to Url, to ConnectionData.Connection and to the
' OAuthProviders list, and the first Reload sets up these bindings and lists once.
Imports Galtario.Core
Imports Galtario.Data
Imports Galtario.WebAuth
Imports System.ComponentModel
Imports System.Net
Imports System.Reflection
Imports System.Windows.Forms

Partial Public Class PageConnectWeb
    Inherits PageBase
    Implements INotifyPropertyChanged

    Friend Overrides Sub AutoResize()
        ' Do nothing
    End Sub

    ''' <summary>
    ''' Copies the auth data held for the current service URL into the connection and stores the
    ''' page's Url. It always returns True, so this method never blocks leaving the page.
    ''' </summary>
    Friend Overrides Function Confirm() As Boolean
        With ConnectionData
            .Connection.AuthData = WebAuthClient.GetServiceAuthData(.Connection.ServiceUrl)
            .SetURL(Url)
        End With
        Return True
    End Function

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The URL combo's bindings act as a first-run flag: URLs, providers and bindings are set up
    ''' only while ComboBoxUrl has none. Later calls only resync the Accept selector, rediscover and
    ''' recompute the step state.
    ''' </summary>
    Friend Overrides Sub Reload()
        If Me.ComboBoxUrl.DataBindings.Count = 0 Then
            LoadUrls()
            LoadProviders()
            BindControls()
            ' Assigned after binding so that the Url setter's PropertyChanged pushes the stored
            ' URL into ComboBoxUrl.
            Me.Url = ConnectionData.Url
        End If
        LabelDiscovering.Visible = False
        ' Derives the Accept preset from the bound Accept text; for example, "application/xml"
        ' selects "XML".
        ComboBoxAccept.SelectedItem = GetAcceptNameByText(ComboBoxAcceptText.Text)
        ' Refills the form from the cache when the URL was seen before, and otherwise starts
        ' discovery.
        DiscoverOnUrlChange()
        UpdateStepComplete()
    End Sub

    ''' <summary>
    ''' Each time the page becomes visible, the wizard form shrinks back to its minimum size.
    ''' </summary>
    Private Sub PageConnectDB_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            Me.ParentForm.Size = Me.ParentForm.MinimumSize
        End If

    End Sub

    ''' <summary>
    ''' The OAuth provider combo box and the client id, secret and redirect controls all use the
    ''' OAuthProviders list as their source, so they share one current item. Picking a provider
    ''' moves that position, and the detail controls then show and edit that provider's values.
    ''' </summary>
    Private Sub BindControls()
        Me.ComboBoxUrl.DataBindings.Add("Text", Me, "Url")
        Me.ComboBoxOAuthProvider.DataSource = Me.OAuthProviders
        Me.ComboBoxOAuthProvider.DisplayMember = "FriendlyName"
        Me.ComboBoxOAuthProvider.ValueMember = "ProviderName"
        ' SelectedValue is the ProviderName, which is the empty string for the blank first entry.
        Me.ComboBoxOAuthProvider.DataBindings.Add("SelectedValue", ConnectionData.Connection, "AuthProvider")
        Me.ComboBoxServiceUrl.DataBindings.Add("Text", ConnectionData.Connection, "ServiceUrl")
        Me.ComboBoxScope.DataBindings.Add("Text", ConnectionData.Connection, "Scope")
        Me.ComboBoxAcceptText.DataBindings.Add("Text", ConnectionData.Connection, "Accept")
        ' Enabled is refreshed whenever PropertyChanged announces TestConnectionEnabled, which the
        ' Url setter does on every change.
        Me.ButtonTestWebConnection.DataBindings.Add("Enabled", Me, "TestConnectionEnabled", True, DataSourceUpdateMode.OnPropertyChanged)

        Me.LabelClientId.DataBindings.Add("Text", Me.OAuthProviders, "ClientIdText")
        Me.LabelClientSecret.DataBindings.Add("Text", Me.OAuthProviders, "ClientSecretText")
        ' Both the labels and the text boxes are hidden for the blank entry and for providers
        ' whose IsUserKey is False.
        Me.LabelClientId.DataBindings.Add("Visible", Me.OAuthProviders, "IsOAuthProviderConfigurable")
        Me.LabelClientSecret.DataBindings.Add("Visible", Me.OAuthProviders, "IsOAuthProviderConfigurable")
        Me.LabelRedirectUrl.DataBindings.Add("Visible", Me.OAuthProviders, "IsRedirectUrlRequired")
        Me.TextBoxClientId.DataBindings.Add("Visible", Me.OAuthProviders, "IsOAuthProviderConfigurable")
        Me.TextBoxClientSecret.DataBindings.Add("Visible", Me.OAuthProviders, "IsOAuthProviderConfigurable")
        Me.TextBoxRedirectUrl.DataBindings.Add("Visible", Me.OAuthProviders, "IsRedirectUrlRequired")
        Me.TextBoxClientId.DataBindings.Add("Text", Me.OAuthProviders, "ClientId")
        Me.TextBoxClientSecret.DataBindings.Add("Text", Me.OAuthProviders, "ClientSecret")
        Me.TextBoxRedirectUrl.DataBindings.Add("Text", Me.OAuthProviders, "RedirectUrl")
    End Sub

    ''' <summary>
    ''' Fills the URL drop-down from the helper's list only while the drop-down is still empty; a
    ''' Nothing list adds nothing.
    ''' </summary>
    Private Sub LoadUrls()
        If ComboBoxUrl.Items.Count <= 0 Then
            Dim urls As String() = ConnectionData.Helper.GetUrlList()
            If urls IsNot Nothing Then
                ' An ArgumentException from AddRange is caught so that Reload carries on with the
                ' binding steps.
                Try
                    Me.ComboBoxUrl.Items.AddRange(urls)
                Catch ex As ArgumentException
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' The first entry wraps no provider and stands for no authentication; each later entry wraps
    ''' one provider returned by WebAuthClient. Only the first Reload calls this.
    ''' </summary>
    Private Sub LoadProviders()
        Me.OAuthProviders.Add(New OAuthProviderInfo())
        For Each p In WebAuthClient.GetOAuthProviders()
            Me.OAuthProviders.Add(New OAuthProviderInfo With {.Provider = p})
        Next
    End Sub

    ''' <summary>
    ''' When True, HasNextStep is forced to False even after a successful test.
    ''' </summary>
    Friend Property NextStepDisabled As Boolean

    ''' <summary>
    ''' The step is complete only for a valid URL whose last status was 200. HasNextStep changes
    ''' only when the step is complete, and it becomes True only with metadata and a URL that is not
    ''' a data-node address. For example, with metadata and a url of ".../svc/Orders(1)/Items", it
    ''' is False.
    ''' </summary>
    Private Sub UpdateStepComplete()
        Dim stepIsComplete As Boolean
        If Not IsUrlValid(Me.Url) Then
            stepIsComplete = False
        ElseIf Me.StatusCode <> 200 Then
            stepIsComplete = False
        Else
            stepIsComplete = True
        End If

        Me.StepComplete = stepIsComplete
        If stepIsComplete Then
            If Me.NextStepDisabled Then
                Me.HasNextStep = False
                Return
            End If
            If Me.ConnectionData.Connection.HasMetadata Then
                Me.HasNextStep = Not PageConnectWeb.IsODataCommand(Me.ConnectionData.Connection.ServiceUrl, Me.Url)
            Else
                Me.HasNextStep = False
            End If
        End If
    End Sub

    Public Shared Function IsODataCommand(serviceUrl As String, url As String) As Boolean
        If String.IsNullOrEmpty(serviceUrl) OrElse String.IsNullOrEmpty(url) Then
            Return False
        End If

        ' Take away the service segment and check if the remaining contains "data nodes"
        If url.Length > serviceUrl.Length AndAlso url.Substring(serviceUrl.Length).IndexOf(")/", StringComparison.Ordinal) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' PropertyChangedEvent is the event's implicit backing delegate; it is Nothing while no
    ''' binding or handler listens.
    ''' </summary>
    Protected Sub NotifyPropertyChanged(propertyName As String)
        If Me.PropertyChangedEvent IsNot Nothing Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub

    Private _Url As String
    Public Property Url As String
        Get
            Return Me._Url
        End Get
        Set(value As String)
            ' Visual Basic string comparison treats Nothing and "" as equal, so switching between
            ' them raises no notification.
            If Me._Url <> value Then
                Me._Url = value
                NotifyPropertyChanged("Url")
                ' TestConnectionEnabled is computed from Url, so the button's binding must be
                ' notified as well.
                NotifyPropertyChanged("TestConnectionEnabled")
                ' While the page is hidden, the new Url is only stored; Reload runs discovery when
                ' the page is shown.
                If Me.Visible Then
                    DiscoverOnUrlChange()
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property TestConnectionEnabled As Boolean
        Get
            Return IsUrlValid(Me._Url)
        End Get
    End Property

    ''' <summary>
    ''' Holds an HTTP status code, or a WebExceptionStatus value after a network failure, or 400 for
    ''' an invalid URL.
    ''' </summary>
    Private Property StatusCode As Integer

    Friend Property OAuthProviders As New BindingList(Of OAuthProviderInfo)

    Friend Property Scopes As New BindingList(Of String)

    Private TestedUrls As New Dictionary(Of String, TestedUrlData)(StringComparer.OrdinalIgnoreCase)

    Private Sub DiscoverOnUrlChange()
        ' Does nothing for an invalid URL. A cached entry refills the form at once; otherwise a
        ' new entry built from the prepared test URL is discovered.
        If PageConnectWeb.IsUrlValid(Me.Url) Then
            Dim testedData As TestedUrlData = Nothing
            ' A background discovery caches its entry only when it completes, unless a test has
            ' cached the URL first. After a successful discovery only Test Connection refreshes
            ' the entry.
            If Not Me.TestedUrls.TryGetValue(Me.Url, testedData) Then
                testedData = New TestedUrlData(Me.Url, GetUrlForTest(Me.Url))
                If Me.IsDiscoverAsync Then
                    DiscoverUrlDataAsync(testedData)
                Else
                    ' The synchronous path caches the entry first, so the discovery results land
                    ' in the entry already in the dictionary.
                    Me.TestedUrls.Add(Me.Url, testedData)
                    DiscoverUrlData(testedData)
                End If
            Else
                UpdateFormByTestedData(testedData)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reruns scope discovery for the newly selected provider against the connection's service URL;
    ''' a blank provider clears the scope text.
    ''' </summary>
    Private Sub DiscoverOnProviderChange()
        Dim provider As String = If(Me.ComboBoxOAuthProvider.SelectedValue Is Nothing, Nothing, Me.ComboBoxOAuthProvider.SelectedValue.ToString())
        If String.IsNullOrEmpty(provider) Then
            ComboBoxScope.Text = Nothing
            Return
        End If

        Dim scopeIsRequired As Boolean
        Dim discoveredScopes() As String = WebAuthClient.DiscoverScopes(ConnectionData.Connection.ServiceUrl, provider, scopeIsRequired)
        ' Scopes keeps every discovered entry, including empty ones, while the drop-down shows
        ' only non-empty ones. The first discovered scope becomes the text even if it is empty.
        Scopes.Clear()
        ComboBoxScope.Items.Clear()

        If discoveredScopes IsNot Nothing AndAlso discoveredScopes.Length > 0 Then
            For Each scope As String In discoveredScopes
                Scopes.Add(scope)
                If Not String.IsNullOrEmpty(scope) Then
                    ComboBoxScope.Items.Add(scope)
                End If
            Next

            ComboBoxScope.Text = Scopes(0)
        Else
            ComboBoxScope.Text = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Applies only while the entry's URL still matches the text in ComboBoxUrl exactly, with case
    ''' counted. This way, a discovery that finishes after the user moved to another URL does not
    ''' overwrite the form.
    ''' </summary>
    Private Sub UpdateFormByTestedData(t As TestedUrlData)
        If String.Equals(t.Url, ComboBoxUrl.Text) Then
            Scopes.Clear()
            Me.ComboBoxScope.Items.Clear()
            If t.Scopes IsNot Nothing AndAlso t.Scopes.Length > 0 Then
                For Each scope As String In t.Scopes
                    Scopes.Add(scope)
                    If Not String.IsNullOrEmpty(scope) Then
                        ' Skips duplicates so that a repeated scope appears only once in the
                        ' drop-down.
                        If Me.ComboBoxScope.Items.IndexOf(scope) < 0 Then
                            Me.ComboBoxScope.Items.Add(scope)
                        End If
                    End If
                Next
            End If

            ' Copies the cached service URL, metadata flag, provider, scope and Accept into the
            ' connection, then recomputes the step from the cached status.
            With Me.ConnectionData
                .Connection.ServiceUrl = t.ServiceUrl
                .Connection.HasMetadata = t.HasMetadata
                .Connection.AuthProvider = t.AuthProvider
                .Connection.Scope = t.Scope
                .Connection.Accept = t.Accept
                Me.StatusCode = t.StatusCode
                Me.UpdateStepComplete()
            End With
        End If
    End Sub

    ''' <summary>
    ''' Synchronous discovery: the network calls block the UI thread, and the result is applied
    ''' afterwards.
    ''' </summary>
    Private Sub DiscoverUrlData(t As TestedUrlData)
        t.DiscoverUrlData()
        UpdateFormByTestedData(t)
    End Sub

    Private IsDiscoverAsync As Boolean = True
    Private bw As BackgroundWorker = Nothing

    Private BackgroundWorkerList As New List(Of BackgroundWorker)

    ''' <summary>
    ''' Each discovery gets its own worker, tracked in BackgroundWorkerList, so discoveries for
    ''' different URLs can overlap. The discovering label stays visible until the list is empty.
    ''' </summary>
    Private Sub DiscoverUrlDataAsync(t As TestedUrlData)
        bw = New BackgroundWorker
        AddHandler bw.DoWork, AddressOf BackgroundWorkerDiscoverer_DoWork
        AddHandler bw.RunWorkerCompleted, AddressOf BackgroundWorkerDiscoverer_RunWorkerCompleted
        BackgroundWorkerList.Add(bw)
        Me.LabelDiscovering.Visible = True
        bw.RunWorkerAsync(t)
        ' The list keeps the reference that the completion handler uses to find and dispose the
        ' worker.
        bw = Nothing
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread. It touches only the TestedUrlData passed in and WebAuthClient,
    ''' and hands the same object back as the result.
    ''' </summary>
    Private Sub BackgroundWorkerDiscoverer_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        Dim t As TestedUrlData = CType(e.Argument, TestedUrlData)
        t.DiscoverUrlData()
        e.Result = t
    End Sub

    Private Sub BackgroundWorkerDiscoverer_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        ' Runs on the UI thread, where the worker was started. On error or cancel the form is left
        ' as is and nothing is cached.
        If e.Error Is Nothing AndAlso e.Cancelled = False Then
            Dim t As TestedUrlData = CType(e.Result, TestedUrlData)
            If Not Me.TestedUrls.ContainsKey(t.Url) Then
                Me.TestedUrls.Add(t.Url, t)
                ' UpdateFormByTestedData still checks that this URL is the one on screen before
                ' changing anything.
                UpdateFormByTestedData(t)
            End If
        End If

        ' Remove the background worker from the list.
        Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
        If worker IsNot Nothing Then
            If Me.BackgroundWorkerList IsNot Nothing Then
                Me.BackgroundWorkerList.Remove(worker)
            End If
            worker.Dispose()
        End If

        ' Hide the label when all discovering processes are completed.
        If Me.BackgroundWorkerList IsNot Nothing AndAlso Me.BackgroundWorkerList.Count = 0 Then
            Me.LabelDiscovering.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Looks up the code as an HttpStatusCode first and then as a WebExceptionStatus, whose small
    ''' values do not overlap HTTP codes. For example, 404 gives "NotFound", 14 (from a timed-out
    ''' WebException) gives "Timeout", and 999 gives "999".
    ''' </summary>
    Private Shared Function GetHttpErrorMessage(statusCode As Integer) As String
        ' if the status code is a HttpStatusCode, then translate it into its name (like "OK")
        If [Enum].IsDefined(GetType(HttpStatusCode), statusCode) Then
            Return CType(statusCode, System.Net.HttpStatusCode).ToString()
        ElseIf [Enum].IsDefined(GetType(WebExceptionStatus), statusCode) Then
            Return CType(statusCode, System.Net.WebExceptionStatus).ToString()
        Else
            Return statusCode.ToString(System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function

    ''' <summary>
    ''' TestUrlConnect sets StatusCode, so the step state is recomputed before the result message
    ''' appears.
    ''' </summary>
    Private Sub ButtonTestWebConnection_Click(sender As Object, e As EventArgs) Handles ButtonTestWebConnection.Click
        TestUrlConnect()
        Me.UpdateStepComplete()
        If Me.StatusCode = 200 Then
            ' Test succeeded.
            MsgBox(LocalizationManager.GetString("Test connection succeeded."),
                   MsgBoxStyle.Information,
                   Me.ParentForm.Text)
        Else
            ' Test failed. Show an error message.
            MsgBox(GetHttpErrorMessage(Me.StatusCode),
                   MsgBoxStyle.Critical,
                   Me.ParentForm.Text)
        End If
    End Sub

    ''' <summary>
    ''' Lets the host rewrite a URL before it is requested; GetUrlForTest always passes Nothing as
    ''' the values dictionary.
    ''' </summary>
    Friend Delegate Function UrlPreparer(url As String, values As IDictionary(Of String, Object)) As String
    Friend Property Preparer As UrlPreparer

    Friend Function GetUrlForTest(url As String) As String
        ' Without a preparer, the URL is requested exactly as typed.
        If Me._Preparer Is Nothing Then
            Return url
        End If

        Return Me.Preparer(url, Nothing)
    End Function

    Private Sub TestUrlConnect()
        ' Test the connection and set StatusCode.
        If Not PageConnectWeb.IsUrlValid(Me.Url) Then
            ' An invalid URL gets 400 without any request being made, and the error message shows
            ' it as "BadRequest".
            Me.StatusCode = 400
            Return
        End If

        Dim statusText As String = Nothing
        Dim preparedUrl As String = GetUrlForTest(Me.Url)

        ' Registers the service URL with its provider and scope in WebAuthClient before the
        ' request is made.
        WebAuthClient.AddServiceUrl(Me.ConnectionData.Connection.ServiceUrl,
                                    Me.ConnectionData.Connection.AuthProvider,
                                    Me.ConnectionData.Connection.Scope)

        Try
            Me.StatusCode = WebAuthClient.GetUrlResponseText(preparedUrl,
                                                                 ConnectionData.Connection.Accept,
                                                                 ConnectionData.Connection.UserAgent,
                                                                 ConnectionData.Connection.Timeout,
                                                                 statusText,
                                                                 True)
        Catch ex As WebException
            ' The WebExceptionStatus value becomes StatusCode, and GetHttpErrorMessage turns it
            ' back into its name.
            Me.StatusCode = CInt(ex.Status)
        End Try

        If Me.StatusCode = 200 Then
            ' Successfully verified the Url

            With ConnectionData.Connection
                ' Check if the url contains metadata.
                Try
                    .HasMetadata = WebAuthClient.DiscoverHasMetadata(ConnectionData.Connection.ServiceUrl, True)
                Catch ex As WebException
                    .HasMetadata = False
                End Try

                ' Retrieve scopes in detailed form.
                .Scope = WebAuthClient.GetServiceAuthScope(ConnectionData.Connection.ServiceUrl)

                ' Persist the auth data to the session storage with the service base url.
                .AuthData = WebAuthClient.GetServiceAuthData(ConnectionData.Connection.ServiceUrl)
            End With
        Else
            ' Any non-200 outcome drops the auth data held for the service URL.
            WebAuthClient.ClearServiceAuthData(Me.ConnectionData.Connection.ServiceUrl)
        End If

        ' update the cache for tested urls.
        Dim t As TestedUrlData = Nothing
        ' The cache entry is created or overwritten whatever the outcome, so later visits to this
        ' URL reuse the tested values instead of rediscovering. The entry's Scopes array is not
        ' touched here.
        If Not Me.TestedUrls.TryGetValue(Me.Url, t) Then
            t = New TestedUrlData(Me.Url, GetUrlForTest(Me.Url))
            Me.TestedUrls.Add(Me.Url, t)
        End If
        With ConnectionData
            t.ServiceUrl = .Connection.ServiceUrl
            t.HasMetadata = .Connection.HasMetadata
            t.AuthProvider = .Connection.AuthProvider
            t.Scope = .Connection.Scope
            t.StatusCode = Me.StatusCode
            t.Accept = .Connection.Accept
        End With
    End Sub

    Private Shared Function IsUrlValid(url As String) As Boolean
        If String.IsNullOrEmpty(url) Then
            Return False
        End If

        If (url.StartsWith("http://", StringComparison.OrdinalIgnoreCase) = False) AndAlso (url.StartsWith("https://", StringComparison.OrdinalIgnoreCase) = False) Then
            Return False
        End If

        Try
            Dim parsedUri As New Uri(url)
            If parsedUri Is Nothing Then
                Return False
            End If
            Return True
        Catch ex As ArgumentNullException
        Catch ex As UriFormatException
        End Try
        Return False
    End Function

    Private Sub ComboBoxUrl_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles ComboBoxUrl.SelectionChangeCommitted
        ' Sets Url at once instead of waiting for the Text binding to write the value back.
        Me.Url = Me.ComboBoxUrl.SelectedItem.ToString()
    End Sub

    Private Sub ComboBoxUrl_TextChanged(sender As Object, e As EventArgs) Handles ComboBoxUrl.TextChanged
        With Me.ConnectionData.Connection
            ' Passes the combo text because Url may not yet hold what the user is typing.
            UpdateTestedConnection(Me.ComboBoxUrl.Text, .ServiceUrl, .AuthProvider, .Scope)
        End With
    End Sub

    Private Sub ComboBoxServiceUrl_TextChanged(sender As Object, e As EventArgs) Handles ComboBoxServiceUrl.TextChanged
        With Me.ConnectionData.Connection
            UpdateTestedConnection(Me.Url, Me.ComboBoxServiceUrl.Text, .AuthProvider, .Scope)
        End With
    End Sub

    Private Sub ComboBoxOAuthProvider_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles ComboBoxOAuthProvider.SelectionChangeCommitted
        ' Set the scope.
        With Me.ConnectionData.Connection
            Dim authProvider As String
            ' The bound AuthProvider may not yet hold the new choice, so the selected value is
            ' read directly.
            authProvider = If(Me.ComboBoxOAuthProvider.SelectedValue Is Nothing, Nothing, Me.ComboBoxOAuthProvider.SelectedValue.ToString())
            UpdateTestedConnection(Me.Url, .ServiceUrl, authProvider, .Scope)
        End With

        DiscoverOnProviderChange()
    End Sub

    Private Sub ComboBoxScope_TextChanged(sender As Object, e As EventArgs) Handles ComboBoxScope.TextChanged
        With Me.ConnectionData.Connection
            UpdateTestedConnection(Me.Url, .ServiceUrl, .AuthProvider, Me.ComboBoxScope.Text)
        End With
    End Sub

    Private Sub ComboBoxAccept_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles ComboBoxAccept.SelectionChangeCommitted
        ' Choosing Custom keeps the typed Accept text; any other preset replaces it, and Auto
        ' writes Nothing.
        If Not String.Equals(Me.ComboBoxAccept.Text, "CUSTOM", StringComparison.OrdinalIgnoreCase) Then
            Me.ComboBoxAcceptText.Text = GetAcceptTextByName(Me.ComboBoxAccept.Text)
        End If
    End Sub

    Private Sub ComboBoxAcceptText_TextChanged(sender As Object, e As EventArgs) Handles ComboBoxAcceptText.TextChanged
        ' Keeps the preset in step with the text. For example, typing "application/json" selects
        ' "JSON", and unknown text selects "Custom".
        Me.ComboBoxAccept.SelectedItem = GetAcceptNameByText(Me.ComboBoxAcceptText.Text)
    End Sub

    ''' <summary>
    ''' Recomputes the step from the cache, with no network call, when the user edits a field. The
    ''' step is complete only if a cached entry for url has status 200 and matches the service URL
    ''' (ignoring case), the provider and the scope, with Nothing and empty treated as equal.
    ''' Nothing happens while the page is hidden, so binding updates during setup leave the state
    ''' alone.
    ''' </summary>
    Private Sub UpdateTestedConnection(url As String, serviceUrl As String, provider As String, scope As String)
        If Not Me.Visible Then
            Return
        End If

        If Not PageConnectWeb.IsUrlValid(url) Then
            Me.ButtonTestWebConnection.Enabled = False
            Me.StepComplete = False
            Return
        End If

        Me.ButtonTestWebConnection.Enabled = True
        Dim t As TestedUrlData = Nothing
        If Me.TestedUrls.TryGetValue(url, t) Then
            Me.StepComplete = (String.Equals(t.ServiceUrl, serviceUrl, StringComparison.OrdinalIgnoreCase) AndAlso
                 (String.Equals(t.AuthProvider, provider, StringComparison.Ordinal) OrElse
                  (String.IsNullOrEmpty(t.AuthProvider) AndAlso String.IsNullOrEmpty(provider))) AndAlso
                 (String.Equals(t.Scope, scope) OrElse
                  (String.IsNullOrEmpty(t.Scope) AndAlso String.IsNullOrEmpty(scope))) AndAlso
                 (t.StatusCode = 200))
            ' Applies the same next-step rule as UpdateStepComplete, using the cached metadata
            ' flag.
            If Me.StepComplete Then Me.HasNextStep = t.HasMetadata AndAlso Not Me.NextStepDisabled AndAlso Not PageConnectWeb.IsODataCommand(serviceUrl, url)
        Else
            Me.StepComplete = False
        End If
    End Sub

    ''' <summary>
    ''' Maps a preset name, in any letter case, to Accept header text. Auto, Custom and unknown
    ''' names give Nothing, which leaves Accept empty.
    ''' </summary>
    Private Shared Function GetAcceptTextByName(name As String) As String
        If String.IsNullOrEmpty(name) Then
            Return Nothing
        End If
        Select Case name.ToUpperInvariant()
            Case "AUTO"
                Return Nothing
            Case "ODATA"
                Return "application/json,application/json;odata=verbose,application/atom+xml"
            Case "ATOM"
                Return "application/atom+xml"
            Case "JSON"
                Return "application/json,application/json;odata=verbose"
            Case "XML"
                Return "application/xml"
            Case "HTML"
                Return "text/html"
            Case "CSV"
                Return "text/plain"
            Case "CUSTOM"
                Return Nothing
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Inverse of GetAcceptTextByName, compared in lower case. Several JSON variants fold into
    ''' "JSON", and empty text gives "Auto".
    ''' </summary>
    Private Shared Function GetAcceptNameByText(text As String) As String
        If String.IsNullOrEmpty(text) Then
            Return "Auto"
        End If
        Select Case text.ToLowerInvariant()
            Case "application/json,application/json;odata=verbose,application/atom+xml", "application/json;odata=verbose,application/atom+xml"
                Return "OData"
            Case "application/atom+xml"
                Return "ATOM"
            Case "application/json,application/json;odata=verbose", "application/json", "application/json;odata=verbose"
                Return "JSON"
            Case "application/xml"
                Return "XML"
            Case "text/html"
                Return "HTML"
            Case "text/plain"
                Return "CSV"
            Case Else
                Return "Custom"
        End Select
    End Function

    ''' <summary>
    ''' Wraps an OAuthProvider for data binding. With Provider set to Nothing, it is the blank
    ''' no-authentication entry, whose names are empty and whose flags are False.
    ''' </summary>
    Friend Class OAuthProviderInfo
        Friend Property Provider As OAuthProvider

        Public ReadOnly Property ProviderName As String
            Get
                If Me.Provider IsNot Nothing Then
                    Return Me.Provider.ProviderName
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        Public ReadOnly Property FriendlyName As String
            Get
                If Me.Provider IsNot Nothing Then
                    Return LocalizationManager.GetString(Me.Provider.ProviderName)
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        Public ReadOnly Property IsScopeSupported As Boolean
            Get
                Return (Me.Provider IsNot Nothing) AndAlso (Me.Provider.Version <> OAuthVersion.V1)
            End Get
        End Property

        Public ReadOnly Property IsOAuthProviderConfigurable As Boolean
            Get
                Return (Me.Provider IsNot Nothing) AndAlso (Me.Provider.IsUserKey)
            End Get
        End Property

        Public ReadOnly Property IsRedirectUrlRequired As Boolean
            Get
                ' True only for a configurable provider that has an authorization URL or a known
                ' provider type.
                Return Me.IsOAuthProviderConfigurable AndAlso ((Not String.IsNullOrEmpty(Me.Provider.AuthorizationUrl)) OrElse (Me.Provider.ProviderType <> OAuthProviderType.Unknown))
            End Get
        End Property

        Public ReadOnly Property ClientIdText As String
            Get
                ' V2 providers get client wording; V1 providers and the blank entry get consumer
                ' wording.
                If Me.Provider IsNot Nothing AndAlso Me.Provider.Version = OAuthVersion.V2 Then
                    Return "Client Id:"
                Else
                    Return "Consumer Key:"
                End If
            End Get
        End Property

        Public ReadOnly Property ClientSecretText As String
            Get
                If Me.Provider IsNot Nothing AndAlso Me.Provider.Version = OAuthVersion.V2 Then
                    Return "Client Secret:"
                Else
                    Return "Consumer Secret:"
                End If
            End Get
        End Property

        Public Property ClientId As String
            Get
                ' Like the other setters, this ignores the value on the blank entry.
                Return If(Me.Provider Is Nothing, Nothing, Me.Provider.ClientId)
            End Get
            Set(value As String)
                If Me.Provider IsNot Nothing Then
                    Me.Provider.ClientId = value
                End If
            End Set
        End Property

        Public Property ClientSecret As String
            Get
                ' Reads and writes the provider's decrypted user client secret.
                Return If(Me.Provider Is Nothing, Nothing, Me.Provider.UserClientSecretDecrypted)
            End Get
            Set(value As String)
                If Me.Provider IsNot Nothing Then
                    Me.Provider.UserClientSecretDecrypted = value
                End If
            End Set
        End Property

        Public Property RedirectUrl As String
            Get
                Return If(Me.Provider Is Nothing, Nothing, Me.Provider.RedirectUrl)
            End Get
            Set(value As String)
                If Me.Provider IsNot Nothing Then
                    Me.Provider.RedirectUrl = value
                End If
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Cache entry for one typed URL. Url is the dictionary key and the text matched against the
    ''' form, ReadyUrl is the prepared form used for requests, and the other fields hold the
    ''' discovered or tested results.
    ''' </summary>
    Private Class TestedUrlData
        Friend Url As String
        Friend ReadyUrl As String
        Friend StatusCode As Integer
        Friend ServiceUrl As String
        Friend HasMetadata As Boolean
        Friend AuthProvider As String
        Friend AuthProviders As String()
        Friend Scope As String
        Friend Scopes As String()
        Friend ScopeRequired As Boolean
        Friend Accept As String

        Friend Sub New(url As String, readyUrl As String)
            Me.Url = url
            Me.ReadyUrl = readyUrl
        End Sub

        Friend Sub DiscoverUrlData()
            ' Fetch the data at the specified URL and grab the X-DATASERVICEPATH header
            Dim statusText As String = Nothing
            ' The constructor does not set Accept, so a fresh entry is requested with no Accept
            ' value, no user agent and a timeout of 0.
            Me.StatusCode = WebAuthClient.GetUrlResponseText(Me.ReadyUrl, Me.Accept, Nothing, 0, statusText, False)
            Me.ServiceUrl = WebAuthClient.DiscoverServiceUrl(Me.ReadyUrl)
            Me.HasMetadata = WebAuthClient.DiscoverHasMetadata(Me.ServiceUrl, False)
            Me.AuthProviders = WebAuthClient.DiscoverOAuthProviders(Me.ServiceUrl)
            ' A provider is preselected only when exactly one is discovered. With none or several,
            ' for example two, it stays Nothing for the user to pick.
            If Me.AuthProviders IsNot Nothing AndAlso Me.AuthProviders.Length = 1 Then
                Me.AuthProvider = Me.AuthProviders(0)
            Else
                Me.AuthProvider = Nothing
            End If
            DiscoverScopes()
        End Sub

        Friend Sub DiscoverScopes()
            ' Without a provider, all scope data is cleared. Otherwise the first discovered scope
            ' becomes Scope, and an empty result keeps the earlier Scope.
            If String.IsNullOrEmpty(Me.AuthProvider) Then
                Me.Scope = Nothing
                Me.Scopes = Nothing
                Me.ScopeRequired = False
            Else
                Me.Scopes = WebAuthClient.DiscoverScopes(Me.ServiceUrl, Me.AuthProvider, Me.ScopeRequired)
                If (Me.Scopes IsNot Nothing) AndAlso (Me.Scopes.Length > 0) Then
                    Me.Scope = Me.Scopes(0)
                End If
            End If
        End Sub
    End Class
End Class
