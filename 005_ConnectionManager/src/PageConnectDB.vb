' Implements the wizard page where the user picks a server, the authentication and either a
' database name or a file, and it decides whether the wizard may move on through StepComplete.
' Controls are bound both to the shared ConnectionData.Connection and to computed properties of
' the page; change notifications from the connection come back through Connection_PropertyChanged,
' which refreshes the page-bound controls and re-evaluates the status. Each test result from
' DbLoader is cached by ExcelConnectionString, so typing into a field can update StepComplete from
' the cache on a throwaway copy without reconnecting. Reload prepares the page before it is shown,
' and Confirm commits any edits made in the optional property grid.
Imports System.Data.Common
Imports System.Text
Imports System.ComponentModel

''' <summary>
''' Implements INotifyPropertyChanged so that the bindings using the page itself as their data
''' source re-read their values when NotifyPropertyChanged raises the event.
''' </summary>
Public Class PageConnectDB
    Inherits PageBase
    Implements INotifyPropertyChanged

#Region " Private variables "

    ''' <summary>
    ''' The default value "1" turns the switch on unless application configuration overrides it; the
    ''' switch only gates LogConnectionStringResults.
    ''' </summary>
    Friend Shared DebugSwitch As New BooleanSwitch("DebugConnectDB", "Debug ConnectDB", "1")

    ''' <summary>
    ''' Holds the server type at the last server list fill. Reload compares it with the current
    ''' provider so the list is refilled only when the server type changes, or always for a DSN
    ''' provider.
    ''' </summary>
    Private LastServerType As DbServerType = DbServerType.NotInitialized
    ''' <summary>
    ''' Shared by every instance and created lazily by DebugStringBuilder, so log lines from all
    ''' pages end up in one buffer.
    ''' </summary>
    Private Shared _DebugStringBuilder As StringBuilder
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Database and FileName park whichever value the database/file choice hides.
    ''' ChangeDatabaseFileName stores the inactive one here and restores it when the user switches
    ''' back. Reload seeds both from the connection.
    ''' </summary>
    Private Database As String
    Private FileName As String

    ''' <summary>
    ''' Backing field for IsDatabaseSelected and IsFileNameSelected, which are exact opposites.
    ''' SetFormControls writes it directly so the swap in ChangeDatabaseFileName does not run.
    ''' </summary>
    Private _IsDatabaseSelected As Boolean
    ''' <summary>
    ''' Maps each tested ExcelConnectionString to its last DbExecuteStatus. It lets failed strings
    ''' skip automatic retests, and lets the TextChanged handlers judge a string without connecting.
    ''' </summary>
    Private TestedConnectionStrings As New Dictionary(Of String, DbExecuteStatus)

    ''' <summary>
    ''' These BindingLists are the combo boxes' DataSource, so adding, inserting or clearing items
    ''' shows up in the drop-down without rebinding.
    ''' </summary>
    Private _ServerList As New BindingList(Of String)
    Private _DatabaseList As New BindingList(Of String)

    ''' <summary>
    ''' Snapshot of the connection at the last database list fill. FillDatabaseList compares it with
    ''' the live connection to skip refills when nothing but the database name has changed.
    ''' </summary>
    Private LastFillDatabaseConnection As New DbObjectConnection

    ' Dynamic property editor
    Private PropertyEditor As PropertyGrid
    ''' <summary>
    ''' Provider-specific builder behind the property grid. It stays Nothing when the provider
    ''' factory cannot be obtained, and in that case Reload disables ButtonProperties.
    ''' </summary>
    Private ConnectionStringBuilder As DbConnectionStringBuilder
    ''' <summary>
    ''' Connection string the builder held when last checked, so grid selection changes re-evaluate
    ''' the status only after a real edit.
    ''' </summary>
    Private LastConnectionStringBuilderValue As String = Nothing

#End Region

#Region " Page standard functions "

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Friend Overrides Sub AutoResize()
    End Sub

    ''' <summary>
    ''' When the property grid is open, its builder string is pushed into the connection first.
    ''' UpdateConnectionStatus then recomputes StepComplete, so the returned value reflects the
    ''' final settings, including any grid edits.
    ''' </summary>
    Friend Overrides Function Confirm() As Boolean
        If ButtonProperties.Checked Then
            ConnectionData.Connection.SetConnectionString(ConnectionData.Connection.Provider.ProviderName, Me.ConnectionStringBuilder.ConnectionString)
        End If
        UpdateConnectionStatus()
        Return StepComplete
    End Function

    ''' <summary>
    ''' Refreshes the page for the current connection: it stashes Database and FileName, binds once,
    ''' refills the server list when needed, sets the enabled and visible states, evaluates the
    ''' status, collapses the property grid, and builds a new connection string builder for the
    ''' current provider.
    ''' </summary>
    Friend Overrides Sub Reload()
        Database = ConnectionData.Connection.Database
        FileName = ConnectionData.Connection.FileName

        Dim fillServers As Boolean = False
        ' With no bindings on the server combo box, this is the first Reload. Binding happens once
        ' only, because adding the same bindings again would throw on duplicate property bindings.
        If ComboBoxServer.DataBindings.Count = 0 Then
            BindControls()
            fillServers = True
        ElseIf LastServerType <> ConnectionData.Connection.Provider.Server.ServerType OrElse _
            ConnectionData.Connection.Provider.IsDsn Then
            fillServers = True
        End If

        ' Refilling also applies default credentials and fills the database list, and must happen
        ' before SetFormControls reads the provider capabilities and the credentials state.
        If fillServers Then
            FillServerList()
            LastServerType = ConnectionData.Connection.Provider.Server.ServerType
        End If

        SetFormControls()
        UpdateConnectionStatus()

        ' Set after the list refill, because replacing the DataSource items can change the combo
        ' box text.
        ComboBoxServer.Text = ConnectionData.Connection.Server

        ' Each Reload starts with the grid hidden and detached, since the new connection may
        ' belong to a different provider whose builder is created below.
        If ButtonProperties.Checked Then
            ButtonProperties.Checked = False
            PropertyEditor.Visible = False
            PropertyEditor.SelectedObject = Nothing
        End If

        ' GetFactory throws for an unregistered provider name. That case is swallowed, and the
        ' Nothing builder turns the Properties button off.
        Try
            Dim factory As DbProviderFactory = DbProviderFactories.GetFactory(ConnectionData.Connection.Provider.ProviderName)
            ConnectionStringBuilder = factory.CreateConnectionStringBuilder()
        Catch ex As Exception
            ConnectionStringBuilder = Nothing
        End Try

        ButtonProperties.Enabled = ConnectionStringBuilder IsNot Nothing
        ' A text server type has no further wizard step after this page.
        HasNextStep = Not ConnectionData.Connection.Provider.Server.IsText
    End Sub

    ''' <summary>
    ''' Each time the page becomes visible, the parent form shrinks back to its minimum size and
    ''' focus goes to the server box when that box is editable.
    ''' </summary>
    Private Sub PageConnectDB_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            ' Set the initial window size.
            Me.ParentForm.Size = Me.ParentForm.MinimumSize
        End If

        ' Workaround: avoid tabbing through links.
        LinkLabelConnectionExamples.TabStop = False

        If ComboBoxServer.Enabled Then
            ComboBoxServer.Select()
        End If
    End Sub

#End Region

#Region " Log connection string test results "

    ''' <summary>
    ''' Lazily creates the shared buffer on first access; later calls return the same instance.
    ''' </summary>
    Friend Shared ReadOnly Property DebugStringBuilder() As StringBuilder
        Get
            If _DebugStringBuilder Is Nothing Then
                _DebugStringBuilder = New StringBuilder
            End If
            Return _DebugStringBuilder
        End Get
    End Property

    ''' <summary>
    ''' Because of the Conditional attribute, calls to this method are dropped from builds without
    ''' the DEBUG symbol, and DebugSwitch gates it further at run time. Each line holds the message,
    ''' the connection string and the current StepComplete.
    ''' </summary>
    <System.Diagnostics.Conditional("DEBUG")> _
    Friend Sub LogConnectionStringResults(ByVal message As String, ByVal connection As DbObjectConnection)
        If PageConnectDB.DebugSwitch.Enabled Then
            DebugStringBuilder.AppendLine(String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0} {1} {2}", _
             message, connection.ExcelConnectionString, Me.StepComplete))
        End If
    End Sub

#End Region

#Region " Bind data to the controls "

    ''' <summary>
    ''' Text values bind two-way to ConnectionData.Connection, while Enabled states and radio
    ''' choices bind to properties of the page. OnPropertyChanged mode pushes a radio button change
    ''' to its source at once instead of on validation.
    ''' </summary>
    Private Sub BindControls()
        ComboBoxServer.DataSource = ServerList
        ComboBoxServer.DataBindings.Add("Text", ConnectionData.Connection, "Server")
        RadioButtonWindowsAuth.DataBindings.Add("Checked", ConnectionData.Connection, "IntegratedSecurity", True, DataSourceUpdateMode.OnPropertyChanged)
        ' The native radio binds to IsNativeSecurity, the inverse of IntegratedSecurity, so
        ' checking either radio flips the same connection flag.
        RadioButtonNativeAuth.DataBindings.Add("Checked", Me, "IsNativeSecurity", True, DataSourceUpdateMode.OnPropertyChanged)
        TextBoxUserName.DataBindings.Add("Text", ConnectionData.Connection, "UserName")
        TextBoxPassword.DataBindings.Add("Text", ConnectionData.Connection, "Password")
        TextBoxUserName.DataBindings.Add("Enabled", Me, "UserNameEnabled", True, DataSourceUpdateMode.OnPropertyChanged)
        TextBoxPassword.DataBindings.Add("Enabled", Me, "PasswordEnabled", True, DataSourceUpdateMode.OnPropertyChanged)

        ' Both radios bind to complementary page properties over one field, so selecting one
        ' raises a change that updates the other and the Enabled bindings.
        RadioButtonDatabase.DataBindings.Add("Checked", Me, "IsDatabaseSelected", True, DataSourceUpdateMode.OnPropertyChanged)
        RadioButtonFileName.DataBindings.Add("Checked", Me, "IsFileNameSelected", True, DataSourceUpdateMode.OnPropertyChanged)
        ComboBoxDatabase.DataSource = DatabaseList
        ComboBoxDatabase.DataBindings.Add("Text", ConnectionData.Connection, "Database")
        ComboBoxDatabase.DataBindings.Add("Enabled", Me, "DatabaseEnabled", True, DataSourceUpdateMode.OnPropertyChanged)
        TextBoxFileName.DataBindings.Add("Text", ConnectionData.Connection, "FileName")
        TextBoxFileName.DataBindings.Add("Enabled", Me, "FileNameEnabled", True, DataSourceUpdateMode.OnPropertyChanged)
    End Sub

    ''' <summary>
    ''' Applies the provider's capabilities to the controls and chooses the initial database/file
    ''' mode. It ends with UpdateBindedControls so the page-bound bindings pick up the new states.
    ''' </summary>
    Private Sub SetFormControls()
        ' Add handler for PropertyChange
        RemoveHandler ConnectionData.Connection.PropertyChanged, AddressOf Connection_PropertyChanged
        ' Removing the handler before adding it keeps exactly one subscription however many times
        ' Reload runs; RemoveHandler on a handler that is not attached does nothing.
        AddHandler ConnectionData.Connection.PropertyChanged, AddressOf Connection_PropertyChanged

        ' Enable/Disable controls according to provider capabilities

        Dim server As DbServer = ConnectionData.Connection.Provider.Server

        ComboBoxServer.Enabled = Me.ServerEnabled

        ' A disabled server box becomes Simple so it shows the fixed server name without a
        ' drop-down arrow.
        ComboBoxServer.DropDownStyle = If(ComboBoxServer.Enabled, ComboBoxStyle.DropDown, ComboBoxStyle.Simple)

        RadioButtonWindowsAuth.Enabled = IntegratedSecurityEnabled

        RadioButtonNativeAuth.Enabled = NativeSecurityEnabled

        PanelDatabaseLabels.Visible = server.IsDatabaseSupported OrElse server.IsFileNameSupported
        RadioButtonFileName.Visible = server.IsFileNameSupported
        ' The user may choose between database and file only when the server supports both, and,
        ' for DSN providers, only when the DSN does not fix the database.
        RadioButtonDatabase.Enabled = server.IsDatabaseSupported AndAlso server.IsFileNameSupported AndAlso _
            If(ConnectionData.Connection.Provider.IsDsn, String.IsNullOrEmpty(ConnectionData.Connection.Provider.DsnDatabase), True)

        RadioButtonFileName.Enabled = RadioButtonDatabase.Enabled

        ComboBoxDatabase.Enabled = server.IsDatabaseSupported
        ComboBoxDatabase.Visible = server.IsDatabaseSupported
        TextBoxFileName.Visible = server.IsFileNameSupported
        ButtonBrowse.Visible = server.IsFileNameSupported

        ' When both are supported, database mode is chosen when the connection has no file name.
        ' Example: FileName "a.sdf" selects file mode. With only one kind supported, that kind is
        ' forced.
        If server.IsDatabaseSupported OrElse server.IsFileNameSupported Then
            If server.IsDatabaseSupported AndAlso server.IsFileNameSupported Then
                _IsDatabaseSelected = String.IsNullOrEmpty(ConnectionData.Connection.FileName)
            ElseIf server.IsFileNameSupported Then
                _IsDatabaseSelected = False
            Else
                _IsDatabaseSelected = True
            End If
        End If

        ' Discoverable servers restrict the combo box to listed names; the others allow free
        ' typing.
        If server.IsDatabaseDiscoverable Then
            ComboBoxDatabase.DropDownStyle = ComboBoxStyle.DropDownList
        Else
            ComboBoxDatabase.DropDownStyle = ComboBoxStyle.DropDown
        End If

        ButtonCreateDatabase.Visible = server.ServerType = DbServerType.SqlServerCE

        UpdateBindedControls()
    End Sub

    ''' <summary>
    ''' Forces a re-read of every binding whose source is the page or a DbServer, because the
    ''' computed page properties change without raising their own notifications. Only direct child
    ''' controls of the page are visited, and bindings to the connection are skipped.
    ''' </summary>
    Private Sub UpdateBindedControls()
        For Each ctrl As Control In Me.Controls
            For Each binding As Binding In ctrl.DataBindings
                If binding.DataSource IsNot Nothing Then
                    If binding.DataSource Is Me Then
                        binding.ReadValue()
                    ElseIf TypeOf binding.DataSource Is DbServer Then
                        binding.ReadValue()
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Bindings whose source is the page subscribe to this event, so raising it with a property
    ''' name makes them re-read that property.
    ''' </summary>
    Protected Sub NotifyPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Reacts to changes on the shared connection, whichever control or page made them. OData and
    ''' text server types return early, so their edits never trigger tests here.
    ''' </summary>
    Private Sub Connection_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        If ConnectionData.Connection.Provider.Server.IsOData OrElse ConnectionData.Connection.Provider.Server.IsText Then
            Return
        End If

        Dim strPropertyName As String

        strPropertyName = e.PropertyName
        Select Case strPropertyName
            ' Any of these changes can alter which controls are enabled and the connection string
            ' itself, so the bindings are refreshed before the status is re-evaluated, since that
            ' may run a test.
            Case "Server", "IntegratedSecurity", "Password", "FileName"

                UpdateBindedControls()
                UpdateConnectionStatus()

            Case "UserName"
                With ConnectionData.Connection
                    ' When a user name is entered with no password, the helper is asked to look up
                    ' a stored password before the status is evaluated.
                    If Not String.IsNullOrEmpty(.UserName) AndAlso String.IsNullOrEmpty(.Password) Then
                        ConnectionData.Helper.FindUserPassword(ConnectionData.Connection)
                    End If
                End With
                UpdateBindedControls()
                UpdateConnectionStatus()

            Case "Database"
                ' With a list-only combo box, the database comes from a discovered list and
                ' SelectionChangeCommitted already updates the status, so the change is not
                ' evaluated twice.
                If ComboBoxDatabase.DropDownStyle = ComboBoxStyle.DropDownList Then
                    Return
                End If
                UpdateConnectionStatus()

            Case "DatabaseConnectionString"
                ' The whole connection string was replaced, for example from the property grid. A
                ' database name it brings is added to the list so the combo box can show it, and
                ' the authentication and database/file choice are re-read.
                If Not String.IsNullOrEmpty(ConnectionData.Connection.Database) AndAlso DatabaseList.IndexOf(ConnectionData.Connection.Database) < 0 Then
                    DatabaseList.Add(ConnectionData.Connection.Database)
                End If

                NotifyPropertyChanged("IsNativeSecurity")

                ' Going through the property setter here, unlike the direct field write in
                ' SetFormControls, runs the swap and the notification.
                IsDatabaseSelected = String.IsNullOrEmpty(ConnectionData.Connection.FileName)

                UpdateBindedControls()
                UpdateConnectionStatus()

        End Select
    End Sub

#End Region

#Region " Readonly properties for UI "

    ''' <summary>
    ''' The server box is editable only when the server type has a server name and a DSN does not
    ''' already supply one.
    ''' </summary>
    Public ReadOnly Property ServerEnabled() As Boolean
        Get
            Dim provider As DbProvider = ConnectionData.Connection.Provider

            Return provider.Server.IsServerSupported AndAlso _
                String.IsNullOrEmpty(provider.DsnServer)
        End Get
    End Property

    Public ReadOnly Property IntegratedSecurityEnabled() As Boolean
        Get
            Dim provider As DbProvider = ConnectionData.Connection.Provider

            ' AndAlso binds tighter than OrElse: for a DSN provider the radio is enabled only when
            ' the DSN is not integrated and supplies both a user name and a password. Non-DSN
            ' providers depend only on server support.
            Return provider.Server.IsIntegratedSecuritySupported AndAlso _
                (Not provider.IsDsn OrElse Not provider.DsnIntegratedSecurity AndAlso _
                 Not String.IsNullOrEmpty(provider.DsnUserName) AndAlso _
                 Not String.IsNullOrEmpty(provider.DsnPassword))
        End Get
    End Property

    Public ReadOnly Property NativeSecurityEnabled() As Boolean
        Get
            Dim provider As DbProvider = ConnectionData.Connection.Provider

            ' Uses the same DSN rule as IntegratedSecurityEnabled, but requires user name or
            ' password support from the server type instead of integrated security support.
            Return (provider.Server.IsUserNameSupported OrElse provider.Server.IsPasswordSupported) AndAlso _
                (Not provider.IsDsn OrElse Not provider.DsnIntegratedSecurity AndAlso _
                 Not String.IsNullOrEmpty(provider.DsnUserName) AndAlso _
                 Not String.IsNullOrEmpty(provider.DsnPassword))
        End Get
    End Property

    ''' <summary>
    ''' Disabled under integrated security, when the server type has no user name, or when the DSN
    ''' fixes the user name.
    ''' </summary>
    Public ReadOnly Property UserNameEnabled() As Boolean
        Get
            Dim connection As DbObjectConnection = ConnectionData.Connection
            Return Not connection.IntegratedSecurity AndAlso _
                connection.Provider.Server.IsUserNameSupported AndAlso _
                String.IsNullOrEmpty(connection.Provider.DsnUserName)
        End Get
    End Property

    Public ReadOnly Property PasswordEnabled() As Boolean
        Get
            Dim connection As DbObjectConnection = ConnectionData.Connection
            Return Not connection.IntegratedSecurity AndAlso _
                connection.Provider.Server.IsPasswordSupported AndAlso _
                String.IsNullOrEmpty(connection.Provider.DsnPassword)
        End Get
    End Property

    ''' <summary>
    ''' The database box also needs IsServerCredentialsOk, so it stays disabled until enough
    ''' credentials exist to reach the server, and in file mode.
    ''' </summary>
    Public ReadOnly Property DatabaseEnabled() As Boolean
        Get
            Dim connection As DbObjectConnection = ConnectionData.Connection
            Return connection.Provider.Server.IsDatabaseSupported AndAlso _
                String.IsNullOrEmpty(connection.Provider.DsnDatabase) AndAlso _
                connection.IsServerCredentialsOk AndAlso _
                Me.IsDatabaseSelected
        End Get
    End Property

    Public ReadOnly Property FileNameEnabled() As Boolean
        Get
            Return ConnectionData.Connection.Provider.Server.IsFileNameSupported AndAlso Me.IsFileNameSelected
        End Get
    End Property

#End Region

#Region " Select Database or file name radio buttons "

    ''' <summary>
    ''' Runs after _IsDatabaseSelected has flipped. Entering database mode parks the file name and
    ''' restores the stashed database; entering file mode does the reverse and clears the combo
    ''' selection so no stale item stays selected.
    ''' </summary>
    Private Sub ChangeDatabaseFileName()
        If _IsDatabaseSelected Then
            FileName = ConnectionData.Connection.FileName
            ConnectionData.Connection.Database = Database
            ConnectionData.Connection.FileName = Nothing
        Else
            Database = ConnectionData.Connection.Database
            ComboBoxDatabase.SelectedIndex = -1
            ConnectionData.Connection.Database = Nothing
            ConnectionData.Connection.FileName = FileName
        End If
    End Sub

    ''' <summary>
    ''' The setter acts only on a real change, which stops the two radio bindings from looping
    ''' through each other's notifications. The field is set before the swap because
    ''' ChangeDatabaseFileName reads it.
    ''' </summary>
    Public Property IsDatabaseSelected() As Boolean
        Get
            Return _IsDatabaseSelected
        End Get
        Set(ByVal value As Boolean)
            ' After the swap, the status is taken from the cache only; switching modes alone never
            ' starts a connection test.
            If _IsDatabaseSelected <> value Then
                _IsDatabaseSelected = value

                ChangeDatabaseFileName()

                ' Update the controls enabled on the form
                NotifyPropertyChanged("IsDatabaseSelected")
                UpdateTestedConnectionStatus()
            End If
        End Set
    End Property

    Public Property IsFileNameSelected() As Boolean
        Get
            Return Not _IsDatabaseSelected
        End Get
        Set(ByVal value As Boolean)
            ' Same flow as IsDatabaseSelected with inverted logic: setting True when the field is
            ' already False is a no-op.
            If _IsDatabaseSelected = value Then
                _IsDatabaseSelected = Not value

                ChangeDatabaseFileName()

                ' Update the controls enabled on the form
                NotifyPropertyChanged("IsFileNameSelected")
                UpdateTestedConnectionStatus()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Exposes the inverse of the connection's IntegratedSecurity for the native radio. The setter
    ''' writes only when the flag actually has to flip.
    ''' </summary>
    Public Property IsNativeSecurity() As Boolean
        Get
            Return Not ConnectionData.Connection.IntegratedSecurity
        End Get
        Set(ByVal value As Boolean)
            If ConnectionData.Connection.IntegratedSecurity = value Then
                ConnectionData.Connection.IntegratedSecurity = Not value

                ' Update the controls enabled on the form
                NotifyPropertyChanged("IsNativeSecurity")
            End If
        End Set
    End Property

#End Region

#Region " Connection testing "

    Private Sub UpdateTestedConnectionStatus()
        UpdateTestedConnectionStatus(ConnectionData.Connection)
    End Sub

    ''' <summary>
    ''' Computes StepComplete without connecting. It is True only when the credentials are complete
    ''' and the exact string was tested before with result Ok; an untested string gives False.
    ''' </summary>
    Private Sub UpdateTestedConnectionStatus(ByVal connection As DbObjectConnection)
        Dim status As DbExecuteStatus = DbExecuteStatus.NotInitialized
        StepComplete = connection.IsDatabaseCredentialsOk AndAlso _
            TestedConnectionStrings.TryGetValue(connection.ExcelConnectionString, status) AndAlso _
            (status = DbExecuteStatus.Ok)
    End Sub

    ''' <summary>
    ''' Decides StepComplete, testing the live connection when needed. Strings that failed before
    ''' are not retested automatically; the Test Connection button, which passes force True, is the
    ''' way to try them again.
    ''' </summary>
    Private Sub UpdateConnectionStatus()
        ' Sets StepComplete depending on the connection status 
        '   the next step should be enabled
        '   the Finished button should be enabled

        ' If the connection string is changed through another Page
        Dim status As DbExecuteStatus = DbExecuteStatus.NotInitialized

        ' An empty string sets False here but does not return. If the checks below pass,
        ' TestConnection returns BadConnectionString, so StepComplete stays False.
        If String.IsNullOrEmpty(ConnectionData.Connection.ExcelConnectionString) Then
            StepComplete = False
        ElseIf TestedConnectionStrings.TryGetValue(ConnectionData.Connection.ExcelConnectionString, status) AndAlso _
            status <> DbExecuteStatus.Ok Then
            ' The connection string is changed to the value that failed before.
            ' Disable the next steps and enable the Test Connection button
            StepComplete = False

            Return
        End If

        ' Incomplete credentials are rejected before any network attempt.
        If Not ConnectionData.Connection.IsDatabaseCredentialsOk Then
            StepComplete = False

            Return
        End If

        status = TestConnection(False, 5) 'Short timeout to avoid the user to  click Next too early.

        StepComplete = ConnectionData.Connection.IsDatabaseCredentialsOk AndAlso
            status = DbExecuteStatus.Ok

        ' A server that just connected and is missing from the list is put first and selected, so
        ' it is offered next time the list is shown.
        If StepComplete AndAlso Not String.IsNullOrEmpty(ConnectionData.Connection.Server) AndAlso ServerList.IndexOf(ConnectionData.Connection.Server) < 0 Then
            ' Add the new server name
            If ServerList.Count = 0 Then
                ServerList.Add(ConnectionData.Connection.Server)
            Else
                ServerList.Insert(0, ConnectionData.Connection.Server)
            End If
            ComboBoxServer.SelectedItem = ConnectionData.Connection.Server
        End If
    End Sub

    ''' <summary>
    ''' Runs DbLoader.TestConnection on the live connection with a wait cursor, which is reset in
    ''' Finally even if the test throws. The status is cached under the string the connection has
    ''' after the test; a thrown exception skips the caching.
    ''' </summary>
    Private Function TestConnection(ByVal force As Boolean, ByVal connectionTimeout As Integer) As DbExecuteStatus
        If String.IsNullOrEmpty(ConnectionData.Connection.ExcelConnectionString) Then
            Return DbExecuteStatus.BadConnectionString
        End If

        Dim status As DbExecuteStatus = DbExecuteStatus.NotInitialized
        Me.Cursor = Cursors.WaitCursor
        Try
            status = DbLoader.TestConnection(ConnectionData.Connection, force, connectionTimeout)
        Finally
            Me.Cursor = Cursors.Default
        End Try

        TestedConnectionStrings(ConnectionData.Connection.ExcelConnectionString) = status

        Return status
    End Function

    ''' <summary>
    ''' Builds the message box text from DbLoader.LastMessage and, for the three status groups
    ''' handled, adds a blank line and a localized hint. The second hint has DbLoader.ExecutablePath
    ''' formatted into its placeholder.
    ''' </summary>
    Friend Shared Function ConnectionStatusMessage() As String
        Dim message As New StringBuilder

        message.AppendLine(DbLoader.LastMessage())

        Select Case DbLoader.LastStatus()
            Case DbExecuteStatus.SysNotSupported
                message.AppendLine()
                message.AppendLine(LocalizationManager.GetString("Microsoft Excel does not support connection as SYS with SYSDBA or SYSOPER.\r\nYou may connect as SYSTEM."))
            Case DbExecuteStatus.BracketsNotSupported
                message.AppendLine()
                message.AppendLine(LocalizationManager.GetString("Microsoft Excel has the brackets in the installation path:\r\n{0}\r\n\r\nThe Oracle Database provider does not work in this environment.\r\nSee the help to fix this issue.", DbLoader.ExecutablePath))
            Case DbExecuteStatus.SqlError, DbExecuteStatus.GeneralError
                message.AppendLine()
                message.AppendLine(LocalizationManager.GetString("Please contact SaveToDB developers about this issue."))
        End Select

        Return message.ToString()
    End Function

    ''' <summary>
    ''' Opens the change-password dialog for the current provider and connection string. On OK the
    ''' new password is written to the connection and True is returned so callers can retest; Cancel
    ''' or any other result returns False.
    ''' </summary>
    Private Function RunFormChangePassword() As Boolean
        Using form As New FormChangePassword()
            With form
                .ProviderName = ConnectionData.Connection.DatabaseProvider.ProviderName
                .ConnectionString = ConnectionData.Connection.DatabaseConnectionString
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    ConnectionData.Connection.Password = .Password
                    Return True
                Else
                    Return False
                End If
            End With
        End Using
    End Function
#End Region

#Region " Select file "

    ''' <summary>
    ''' Lets the user pick a file for file-based server types, with filters from the server type.
    ''' The chosen path is stored in the stash, the text box and the connection, and file mode is
    ''' selected.
    ''' </summary>
    Private Sub ButtonBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowse.Click
        Dim filePath As String = TextBoxFileName.Text

        OpenFileDialog1.FileName = filePath 'Init the Filter control
        ' InitialDirectory is set only while empty, so later browses keep the first directory.
        ' Empty paths, paths with characters not valid in a path and paths with no directory part
        ' fall back to ConnectionData.InitialDirectory.
        If String.IsNullOrEmpty(OpenFileDialog1.InitialDirectory) Then
            ' Avoid an error in OpenFileDialog routine
            If String.IsNullOrEmpty(filePath) OrElse filePath.IndexOfAny(IO.Path.GetInvalidPathChars()) >= 0 _
                OrElse String.IsNullOrEmpty(IO.Path.GetDirectoryName(filePath)) Then
                OpenFileDialog1.InitialDirectory = ConnectionData.InitialDirectory
            Else
                OpenFileDialog1.InitialDirectory = IO.Path.GetDirectoryName(filePath)
            End If
        End If

        OpenFileDialog1.Filter = LocalizationManager.GetString(ConnectionData.Connection.Provider.Server.FileNameFilter)
        OpenFileDialog1.FilterIndex = GetFilterIndex(OpenFileDialog1.Filter, OpenFileDialog1.FileName)
        OpenFileDialog1.RestoreDirectory = False
        OpenFileDialog1.Multiselect = False
        OpenFileDialog1.CheckFileExists = True
        OpenFileDialog1.ValidateNames = False 'Important to accept a file path instead of a folder path.

        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            filePath = OpenFileDialog1.FileName
            ' A file inside ConnectionData.InitialDirectory, with or without a trailing backslash,
            ' is stored as the bare file name unless KeepDatabasePath is set. Example: directory
            ' C:\Data and pick C:\Data\a.sdf give "a.sdf". Other files keep the full path.
            If IO.Path.GetDirectoryName(filePath) = ConnectionData.InitialDirectory OrElse _
                IO.Path.GetDirectoryName(filePath) = ConnectionData.InitialDirectory & "\" Then
                If Not ConnectionData.KeepDatabasePath Then
                    FileName = IO.Path.GetFileName(filePath)
                Else
                    FileName = filePath
                End If
            Else
                FileName = filePath
            End If
            TextBoxFileName.Text = FileName
            ' FileName is assigned before this line, so if the mode swap runs it restores the new
            ' path rather than an older one.
            IsFileNameSelected = True
            ConnectionData.Connection.FileName = FileName
        End If

    End Sub

    ''' <summary>
    ''' Maps a file name to the 1-based filter index of a "label|pattern|label|pattern" filter. The
    ''' first pattern whose text contains the extension wins, otherwise the first pattern containing
    ''' "*.*", otherwise 1.
    ''' </summary>
    Friend Shared Function GetFilterIndex(ByVal filter As String, ByVal fileName As String) As Integer
        If String.IsNullOrEmpty(filter) OrElse String.IsNullOrEmpty(fileName) Then
            Return 1
        End If

        ' The split keeps empty entries so labels stay at even positions and patterns at odd
        ' positions.
        Dim token() As String = filter.Split(New String() {"|"}, StringSplitOptions.None)
        Dim testExtension As String = IO.Path.GetExtension(fileName)

        ' Example: filter "Db (*.sdf)|*.sdf|All (*.*)|*.*" and "x.sdf": index 1 matches and gives
        ' (1+1)\2 = 1; for "x.txt" the second loop matches index 3 and gives 2. A name with no
        ' extension matches index 1, because IndexOf("") returns 0.
        For index As Integer = 1 To token.Length - 1 Step 2
            If token(index).IndexOf(testExtension, StringComparison.OrdinalIgnoreCase) >= 0 Then
                Return ((index + 1) \ 2)
            End If

        Next

        testExtension = "*.*"
        For index As Integer = 1 To token.Length - 1 Step 2
            If token(index).IndexOf(testExtension, StringComparison.OrdinalIgnoreCase) >= 0 Then
                Return ((index + 1) \ 2)
            End If
        Next

        Return 1
    End Function
#End Region

    ''' <summary>
    ''' Shown only for the SqlServerCE server type. The dialog creates the database file, and its
    ''' file name and password are then applied in the same order as in ButtonBrowse_Click.
    ''' </summary>
    Private Sub ButtonCreateDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCreateDatabase.Click
        With New FormCreateSqlServerCeDatabase
            Try
                .Provider = ConnectionData.Connection.Provider
                .FileName = TextBoxFileName.Text
                .InitialDirectory = ConnectionData.InitialDirectory
                ' Returning inside the Try still runs the Finally, so the dialog is disposed on
                ' cancel as well.
                If .ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                    Return
                End If

                FileName = .FileName
                TextBoxFileName.Text = FileName
                TextBoxPassword.Text = .Password
                IsFileNameSelected = True
                ConnectionData.Connection.FileName = FileName
            Catch ex As ArgumentException
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            Catch ex As IO.IOException
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            Catch ex As SystemException
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            Finally
                .Dispose()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' A manual test with the configured timeout and force set, unlike the 5-second automatic check
    ''' in UpdateConnectionStatus. Grid edits are committed first so the test uses them.
    ''' </summary>
    Private Sub ButtonTestConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonTestConnection.Click
        If ButtonProperties.Checked Then
            ConnectionData.Connection.SetConnectionString(ConnectionData.Connection.Provider.ProviderName, Me.ConnectionStringBuilder.ConnectionString)
        End If

        Dim status As DbExecuteStatus = TestConnection(True, ConnectionData.ConnectionTimeout)
        ' An expired password offers the change dialog; if the user accepts it, the test runs once
        ' more with the new password.
        If status = DbExecuteStatus.PasswordExpired AndAlso Me.RunFormChangePassword() Then
            status = TestConnection(True, ConnectionData.ConnectionTimeout)
        End If

        Me.StepComplete = ConnectionData.Connection.IsDatabaseCredentialsOk AndAlso _
            status = DbExecuteStatus.Ok
        If status = DbExecuteStatus.Ok Then
            MsgBox(LocalizationManager.GetString("Test connection succeeded."), MsgBoxStyle.Information, Me.ParentForm.Text)
        Else
            MsgBox(ConnectionStatusMessage(), MsgBoxStyle.Exclamation, Me.ParentForm.Text)
        End If
    End Sub

    Private Sub LinkLabelConnectionExamples_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabelConnectionExamples.LinkClicked
        ShowHelp.Invoke()
    End Sub

#Region " Server combo box "

    Friend ReadOnly Property ServerList() As BindingList(Of String)
        Get
            Return _ServerList
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the server list from the helper without duplicates and makes sure the connection's
    ''' server appears first. It then fills in stored credentials and the integrated security
    ''' default, and prepares the database list.
    ''' </summary>
    Friend Sub FillServerList()
        ' Captured before the list is filled because the server may be set below, and the stored
        ' connection string lookup applies only when credentials were incomplete at the start.
        Dim testCredential As Boolean = Not ConnectionData.Connection.IsDatabaseCredentialsOk

        ServerList.Clear()
        For Each S As String In ConnectionData.Helper.GetServerList(ConnectionData.Connection.Provider.Server)
            If ServerList.IndexOf(S) < 0 Then
                ServerList.Add(S)
            End If
        Next
        ' The display name rather than the raw server value is what appears in the list. An empty
        ' server takes the first list entry.
        If Not String.IsNullOrEmpty(ConnectionData.Connection.Server) Then
            If ServerList.Count = 0 Then
                ServerList.Add(ConnectionData.Connection.ServerDisplayName)
            ElseIf ServerList.IndexOf(ConnectionData.Connection.ServerDisplayName) < 0 Then
                ServerList.Insert(0, ConnectionData.Connection.ServerDisplayName)
            End If
        ElseIf ServerList.Count > 0 Then
            ConnectionData.Connection.Server = ServerList(0)
        End If
        If testCredential Then
            ConnectionData.Helper.FindServerConnectionString(ConnectionData.Connection)
        End If

        ' SQL Azure can not use IntegratedSecurity
        If ConnectionData.Connection.IsSqlAzure Then
            ' The integrated security default is applied only when the server type supports it,
            ' prefers it, and no user name is set.
            ConnectionData.Connection.IntegratedSecurity = False
        ElseIf ConnectionData.Connection.Provider.Server.IsIntegratedSecuritySupported AndAlso _
               ConnectionData.Connection.Provider.Server.IsIntegratedSecurityByDefault AndAlso _
               String.IsNullOrEmpty(ConnectionData.Connection.UserName) Then
            ConnectionData.Connection.IntegratedSecurity = True
        End If

        ' Non-discoverable servers get their list from the workbook now. Discoverable servers, or
        ' incomplete credentials, only show the current database, and the full query waits for the
        ' drop-down.
        If Not ConnectionData.Connection.Provider.Server.IsDatabaseDiscoverable AndAlso _
            ConnectionData.Connection.IsServerCredentialsOk Then
            FillDatabaseList()
        Else
            FillInitialDatabaseList()
        End If
    End Sub

#End Region

#Region " Database combo box "

    Friend ReadOnly Property DatabaseList() As BindingList(Of String)
        Get
            Return _DatabaseList
        End Get
    End Property

    ''' <summary>
    ''' Resets the database list to the current database when the connection differs from the last
    ''' fill snapshot. The snapshot's Database is copied first so the name itself is ignored in the
    ''' comparison.
    ''' </summary>
    Private Sub FillInitialDatabaseList()
        LastFillDatabaseConnection.Database = ConnectionData.Connection.Database

        If Not DbObjectConnection.ConnectionEquals(LastFillDatabaseConnection, ConnectionData.Connection) Then
            Dim db As String = ConnectionData.Connection.Database

            DatabaseList.Clear()
            ' The database name is saved and written back around Clear so the connection keeps it
            ' even if emptying the bound list altered the combo box text.
            ConnectionData.Connection.Database = db

            If Not String.IsNullOrEmpty(ConnectionData.Connection.Database) Then
                DatabaseList.Add(ConnectionData.Connection.Database)
            End If

            ' Clearing the snapshot's connection string guarantees the next FillDatabaseList sees
            ' a difference and performs a real fill.
            LastFillDatabaseConnection.ExcelConnectionString = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Fills the database list from the DSN, the workbook or a server query. It returns False
    ''' without work when the connection matches the snapshot from the last fill, and True after a
    ''' refill, with the snapshot updated.
    ''' </summary>
    Friend Function FillDatabaseList() As Boolean
        LastFillDatabaseConnection.Database = ConnectionData.Connection.Database

        If DbObjectConnection.ConnectionEquals(LastFillDatabaseConnection, ConnectionData.Connection) Then
            Return False
        End If

        Dim db As String = ConnectionData.Connection.Database

        DatabaseList.Clear()
        ConnectionData.Connection.Database = db

        With ConnectionData.Connection.Provider()
            ' A DSN that fixes the database offers that one name only.
            If .IsDsn AndAlso Not String.IsNullOrEmpty(.DsnDatabase) Then
                DatabaseList.Add(.DsnDatabase)
            ElseIf .Server.IsDatabaseSupported Then
                If Not .Server.IsDatabaseDiscoverable Then
                    FillDatabaseListFromWorkbook()

                    If Not String.IsNullOrEmpty(ConnectionData.Connection.Database) Then
                        DatabaseList.Add(ConnectionData.Connection.Database)
                    End If
                Else
                    Me.Cursor = Cursors.WaitCursor
                    Try
                        FillDatabaseListFromQuery()
                    Finally
                        Me.Cursor = Cursors.Default
                    End Try
                End If
            End If
        End With

        ' Recorded after the fill so the next call can skip while neither the connection string
        ' nor the current directory has changed.
        LastFillDatabaseConnection.CurrentDirectory = ConnectionData.Connection.CurrentDirectory
        LastFillDatabaseConnection.ExcelConnectionString = ConnectionData.Connection.ExcelConnectionString

        Return True
    End Function

    Private Sub FillDatabaseListFromWorkbook()
        For Each D As String In ConnectionData.Helper.GetDatabaseList(ConnectionData.Connection)
            If DatabaseList.IndexOf(D) < 0 Then
                DatabaseList.Add(D)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Queries the server for database names. If the current connection fails, it retries with an
    ''' empty database, then gives up unless the connection is IsSqlAzure. An empty database with a
    ''' failed first test and no IsSqlAzure connection returns at once.
    ''' </summary>
    Private Sub FillDatabaseListFromQuery()
        If TestConnection(False, -1) <> DbExecuteStatus.Ok Then
            If String.IsNullOrEmpty(ConnectionData.Connection.Database) AndAlso Not ConnectionData.Connection.IsSqlAzure Then
                Return
            End If
            ConnectionData.Connection.Database = ""
            If TestConnection(False, -1) <> DbExecuteStatus.Ok Then
                If Not ConnectionData.Connection.IsSqlAzure Then
                    Return
                End If
            End If
        End If

        ' The database name at this point is restored in Finally, whatever path the method takes
        ' out of the Try, including the early Return below.
        Dim db As String = ConnectionData.Connection.Database
        Try
            ' The list is loaded with the database cleared, so the query runs against the server
            ' rather than a specific database.
            ConnectionData.Connection.Database = ""
            DbLoader.LoadDatabases(ConnectionData.Connection, DatabaseList)

            ' Only the IsSqlAzure path continues. There, the list is completed from the workbook
            ' and the saved name, then validated entry by entry.
            If Not ConnectionData.Connection.IsSqlAzure Then
                'SQL Azure does not support "use [database]"
                Return
            End If

            FillDatabaseListFromWorkbook()
            If Not String.IsNullOrEmpty(db) AndAlso DatabaseList.IndexOf(db) < 0 Then
                DatabaseList.Add(db)
            End If
            ' Iterates backwards so removing an entry does not shift entries still to be tested.
            ' Each name is tried as the connection's database, and only DatabaseNotFound results
            ' are dropped.
            For Idx As Integer = DatabaseList.Count - 1 To 0 Step -1
                ConnectionData.Connection.Database = DatabaseList.Item(Idx)
                If TestConnection(False, -1) = DbExecuteStatus.DatabaseNotFound Then
                    DatabaseList.Remove(DatabaseList.Item(Idx))
                End If
            Next
        Finally
            ConnectionData.Connection.Database = db
        End Try
    End Sub

#End Region

#Region " Server combobox events "

    ''' <summary>
    ''' Assumes a committed selection always has an item; the chosen name goes to the connection
    ''' before ServerChanged reacts to it.
    ''' </summary>
    Private Sub ComboBoxServer_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxServer.SelectionChangeCommitted
        ConnectionData.Connection.Server = ComboBoxServer.SelectedItem.ToString
        ServerChanged()
    End Sub

    ''' <summary>
    ''' Typing into the server box updates the connection only when focus leaves and the ordinal
    ''' text differs, which avoids re-running ServerChanged and its tests on every keystroke.
    ''' </summary>
    Private Sub ComboBoxServer_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxServer.Leave
        If String.Equals(ConnectionData.Connection.Server, ComboBoxServer.Text, StringComparison.Ordinal) Then
            ' The Server name was not changed
            Return
        End If

        ConnectionData.Connection.Server = ComboBoxServer.Text
        ServerChanged()
    End Sub

    ''' <summary>
    ''' Re-applies stored credentials and the integrated security default for the new server,
    ''' refreshes the database list and its style, and re-evaluates the status.
    ''' </summary>
    Friend Sub ServerChanged()
        ConnectionData.Helper.FindServerConnectionString(ConnectionData.Connection)

        ' SQL Azure can not use IntegratedSecurity
        If ConnectionData.Connection.IsSqlAzure Then
            ConnectionData.Connection.IntegratedSecurity = False
        ElseIf ConnectionData.Connection.Provider.Server.IsIntegratedSecuritySupported AndAlso _
               ConnectionData.Connection.Provider.Server.IsIntegratedSecurityByDefault AndAlso _
               String.IsNullOrEmpty(ConnectionData.Connection.UserName) Then
            ConnectionData.Connection.IntegratedSecurity = True
        End If

        ' Discoverable servers are not queried here; their list is filled when the drop-down
        ' opens.
        If Not ConnectionData.Connection.Provider.Server.IsDatabaseDiscoverable Then
            FillDatabaseList()
        End If

        ' An IsSqlAzure connection keeps the database box editable even on a discoverable server
        ' type.
        If ConnectionData.Connection.IsSqlAzure Then
            ComboBoxDatabase.DropDownStyle = ComboBoxStyle.DropDown
        ElseIf ConnectionData.Connection.Provider.Server.IsDatabaseDiscoverable Then
            ComboBoxDatabase.DropDownStyle = ComboBoxStyle.DropDownList
        End If
        UpdateConnectionStatus()

        ' If the new server did not connect, a selection from the previous server's list is
        ' cleared so it is not kept by mistake.
        If Not StepComplete AndAlso ComboBoxDatabase.DropDownStyle = ComboBoxStyle.DropDownList AndAlso ComboBoxDatabase.SelectedIndex >= 0 Then
            ComboBoxDatabase.SelectedIndex = -1
        End If
    End Sub

#End Region

#Region " Database combobox events "

    Private Sub ComboBoxDatabase_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxDatabase.SelectionChangeCommitted
        ' A cleared selection sets the database to Nothing rather than an empty string.
        ConnectionData.Connection.Database = If(ComboBoxDatabase.SelectedItem Is Nothing, Nothing, ComboBoxDatabase.SelectedItem.ToString())
        UpdateConnectionStatus()
    End Sub

    ''' <summary>
    ''' Discoverable servers are queried when the list opens. FillDatabaseList skips the query if
    ''' nothing relevant has changed since the last fill.
    ''' </summary>
    Private Sub ComboBoxDatabase_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxDatabase.DropDown
        If ConnectionData.Connection.Provider.Server.IsDatabaseDiscoverable() Then
            FillDatabaseList()
            ' An empty list with a failed last status means the query failed. The error is posted
            ' with BeginInvoke so the dialog appears after the drop-down handling finishes.
            If ComboBoxDatabase.Items.Count = 0 AndAlso Not DbLoader.LastStatus() = DbExecuteStatus.Ok Then
                ' SqlClient asynchronous error message.
                ComboBoxDatabase.BeginInvoke(New InvokeDelegate(AddressOf DatabaseError))
            End If
        End If
    End Sub

    Private Delegate Sub InvokeDelegate()

    ''' <summary>
    ''' Handles a failed database query. An expired password opens the change dialog and stops there
    ''' on success; other failures show the status message. Focus then moves to the field most
    ''' likely to fix the problem.
    ''' </summary>
    Private Sub DatabaseError()
        If DbLoader.LastStatus = DbExecuteStatus.PasswordExpired Then
            If Me.RunFormChangePassword() Then
                Return
            End If
        Else
            MsgBox(ConnectionStatusMessage(), MsgBoxStyle.Exclamation, Me.ParentForm.Text)
        End If

        ' For a list-only database box, focus goes to the password when native authentication is
        ' chosen, otherwise to the server box if it is editable.
        If ComboBoxDatabase.DropDownStyle <> ComboBoxStyle.DropDown Then
            If RadioButtonNativeAuth.Checked Then
                TextBoxPassword.Select()
            ElseIf ComboBoxServer.Enabled Then
                ComboBoxServer.Select()
            End If
        End If
    End Sub

#End Region

    Private Function GetTestConnection() As DbObjectConnection
        ' Create a temp DbObjectConnection to test the connections.
        ' Otherwise the actual connection is messed with test values.
        Return New DbObjectConnection(ConnectionData.Connection.CurrentDirectory) With _
            {.ExcelConnectionString = ConnectionData.Connection.ExcelConnectionString}
    End Function


    ''' <summary>
    ''' For the Oracle server type, a typed backslash is replaced by a forward slash before it
    ''' reaches the text.
    ''' </summary>
    Private Sub ComboBoxServer_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ComboBoxServer.KeyPress
        If e.KeyChar = "\"c AndAlso ConnectionData.Connection.Provider.Server.ServerType = DbServerType.Oracle Then
            e.KeyChar = "/"c
        End If
    End Sub

    ''' <summary>
    ''' Skipped while the page is hidden, so binding updates during Reload do not run it. A copy of
    ''' the connection with the typed server gets StepComplete from the cache, with no test and no
    ''' change to the connection.
    ''' </summary>
    Private Sub ComboBoxServer_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxServer.TextChanged
        If Not Me.Visible Then
            Return
        End If

        Dim testconnection As DbObjectConnection = Me.GetTestConnection()

        testconnection.Server = ComboBoxServer.Text

        UpdateTestedConnectionStatus(testconnection)
    End Sub

    ''' <summary>
    ''' Same cache-only check as for the server box, applied to the typed user name.
    ''' </summary>
    Private Sub TextBoxUserName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxUserName.TextChanged
        If Not Me.Visible Then
            Return
        End If

        Dim testconnection As DbObjectConnection = Me.GetTestConnection()

        testconnection.UserName = TextBoxUserName.Text

        UpdateTestedConnectionStatus(testconnection)
    End Sub

    ''' <summary>
    ''' Besides the cache check, this enables the database box with the same rule as
    ''' DatabaseEnabled, but judged on the copy carrying the typed password. The box therefore
    ''' reacts before the binding writes the password back.
    ''' </summary>
    Private Sub TextBoxPassword_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxPassword.TextChanged
        If Not Me.Visible Then
            Return
        End If

        Dim testconnection As DbObjectConnection = Me.GetTestConnection()

        testconnection.Password = TextBoxPassword.Text

        UpdateTestedConnectionStatus(testconnection)

        With testconnection
            ComboBoxDatabase.Enabled = .Provider.Server.IsDatabaseSupported AndAlso _
                String.IsNullOrEmpty(.Provider.DsnDatabase) AndAlso _
                .IsServerCredentialsOk AndAlso _
                IsDatabaseSelected
        End With
    End Sub

    ''' <summary>
    ''' Cache-only status check for a typed database name on a copy of the connection.
    ''' </summary>
    Private Sub ComboBoxDatabase_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxDatabase.TextChanged
        If Not Me.Visible Then
            Return
        End If

        Dim testconnection As DbObjectConnection = Me.GetTestConnection()

        testconnection.Database = ComboBoxDatabase.Text

        UpdateTestedConnectionStatus(testconnection)
    End Sub

    ''' <summary>
    ''' Cache-only status check for a typed file name on a copy of the connection.
    ''' </summary>
    Private Sub TextBoxFileName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxFileName.TextChanged
        If Not Me.Visible Then
            Return
        End If

        Dim testconnection As DbObjectConnection = Me.GetTestConnection()

        testconnection.FileName = TextBoxFileName.Text

        UpdateTestedConnectionStatus(testconnection)
    End Sub

#Region " PropertyEditor "

    ''' <summary>
    ''' Toggles the property grid. Checking loads the builder from the connection's database
    ''' connection string and shows it; unchecking writes the builder's string back to the
    ''' connection and hides the grid.
    ''' </summary>
    Private Sub ButtonProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonProperties.Click
        CreatePropertyEditor()

        If ButtonProperties.Checked Then
            Me.ConnectionStringBuilder.ConnectionString = ConnectionData.Connection.DatabaseConnectionString
            ' Remembering the loaded string lets PropertyGrid_SelectedGridItemChanged ignore
            ' selection changes until a value really changes.
            Me.LastConnectionStringBuilderValue = Me.ConnectionStringBuilder.ConnectionString
            ' PostgreSQL does not support passwordToLog like the other builders. The error message can show the passwords
            ' Do not set the BrowsableConnectionString property to false because we do not want this property to be shown.
            If System.String.Equals(ConnectionStringBuilder.GetType().ToString(), "MySql.Data.MySqlClient.MySqlConnectionStringBuilder") Then
                ' Remove the ConnectionString property from the property grid.
                Dim dynamicPropertyType As DynamicTypeDescriptor = New DynamicTypeDescriptor(ConnectionStringBuilder.GetType())
                ' For the builder type whose full name is compared above, a dynamic descriptor
                ' copy of the builder is shown with its ConnectionString property removed, so the
                ' grid cannot display that property.
                Dim dynamicConnectionStringBuilder As DynamicTypeDescriptor = dynamicPropertyType.FromComponent(Me.ConnectionStringBuilder)
                dynamicConnectionStringBuilder.RemoveProperty("ConnectionString")
                PropertyEditor.SelectedObject = dynamicConnectionStringBuilder
            Else
                ' Other builders hide their ConnectionString from the grid through
                ' BrowsableConnectionString.
                ConnectionStringBuilder.BrowsableConnectionString = False
                PropertyEditor.SelectedObject = ConnectionStringBuilder
            End If
            PropertyEditor.Visible = True
        Else
            ConnectionData.Connection.SetConnectionString(ConnectionData.Connection.Provider.ProviderName, Me.ConnectionStringBuilder.ConnectionString)
            PropertyEditor.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Creates the grid once, docked over PanelTop and brought to front so it covers the standard
    ''' controls while visible. Later calls reuse the same grid and its single handler.
    ''' </summary>
    Private Sub CreatePropertyEditor()
        If PropertyEditor Is Nothing Then
            PropertyEditor = New PropertyGrid
            PropertyEditor.Dock = DockStyle.Fill
            PropertyEditor.Location = New System.Drawing.Point(0, 0)
            PropertyEditor.Name = "PropertyEditor"
            PropertyEditor.ToolbarVisible = False
            PanelTop.Controls.Add(PropertyEditor)
            PropertyEditor.BringToFront()
            AddHandler PropertyEditor.SelectedGridItemChanged, AddressOf PropertyGrid_SelectedGridItemChanged
        End If
    End Sub

    ''' <summary>
    ''' Selection changes in the grid are the point where edits are noticed. If the builder string
    ''' changed since the last check, a copy of the connection with the new string gets StepComplete
    ''' from the cache and recomputes the database box's Enabled state. The live connection changes
    ''' only on commit.
    ''' </summary>
    Private Sub PropertyGrid_SelectedGridItemChanged(ByVal sender As Object, ByVal e As SelectedGridItemChangedEventArgs)
        If Not PropertyEditor.Visible OrElse _
            String.Equals(Me.LastConnectionStringBuilderValue, Me.ConnectionStringBuilder.ConnectionString, StringComparison.Ordinal) Then
            Return
        End If

        Me.LastConnectionStringBuilderValue = Me.ConnectionStringBuilder.ConnectionString
        Dim testconnection As DbObjectConnection = Me.GetTestConnection()

        testconnection.SetConnectionString(ConnectionData.Connection.Provider.ProviderName, Me.ConnectionStringBuilder.ConnectionString)

        UpdateTestedConnectionStatus(testconnection)

        With testconnection
            ComboBoxDatabase.Enabled = .Provider.Server.IsDatabaseSupported AndAlso _
                String.IsNullOrEmpty(.Provider.DsnDatabase) AndAlso _
                .IsServerCredentialsOk AndAlso _
                IsDatabaseSelected
        End With
    End Sub

#End Region

End Class
