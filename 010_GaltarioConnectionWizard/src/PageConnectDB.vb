Imports System.Globalization
Imports System.Text
Imports System.ComponentModel
Imports System.Data.Common
Imports Galtario.Data
Imports Galtario.Core


Partial Public Class PageConnectDB
    Inherits PageBase
    Implements INotifyPropertyChanged

    Private LastServerType As DbServerType = Nothing

    ''' <summary>
    ''' Gets the static instance of StringBuilder for debug calls
    ''' </summary>
    Friend Shared ReadOnly Property DebugStringBuilder() As System.Text.StringBuilder
        Get
            ' Created on first use and shared by all pages.
            If _DebugStringBuilder Is Nothing Then
                _DebugStringBuilder = New System.Text.StringBuilder()
            End If
            Return _DebugStringBuilder
        End Get
    End Property
    Private Shared _DebugStringBuilder As StringBuilder

    ''' <summary>
    ''' Prints a message into the global DebugStringBuilder when DebugConnectDb switch is on
    ''' </summary>
    <System.Diagnostics.Conditional("DEBUG")> _
    Friend Sub LogConnectionStringResults(ByVal message As String, ByVal connection As DbObjectConnection)
        ' Calls are removed from non-DEBUG builds by the Conditional attribute. The switch
        ' defaults to enabled through "1".
        If DebugSwitch.Enabled Then
            DebugStringBuilder.AppendLine(String.Format(CultureInfo.InvariantCulture, "{0} {1} {2}", _
                                                        message, _
                                                        connection.ExcelConnectionString, _
                                                        StepComplete))
        End If

    End Sub

    ''' <summary>
    ''' Fired when the property is changed
    ''' </summary>
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Boolean switch to turn on debug; Visual Studio Immediate window command:
    ''' System.Diagnostics.BooleanSwitch.SetSwitch("DebugConnectDB", True)
    ''' </summary>
    Friend Shared ReadOnly DebugSwitch As BooleanSwitch = New BooleanSwitch("DebugConnectDB", "Debug ConnectDB", "1")

    ''' <summary>
    ''' Provides the server list
    ''' </summary>
    Friend ReadOnly Property ServerList() As BindingList(Of String)
        Get
            Return _ServerList
        End Get
    End Property
    Private _ServerList As New BindingList(Of String)()

    ''' <summary>
    ''' Provides the database list
    ''' </summary>
    Friend ReadOnly Property DatabaseList() As BindingList(Of String)
        Get
            Return _DatabaseList
        End Get
    End Property
    Private _DatabaseList As New BindingList(Of String)()

    ''' <summary>
    ''' Connection object to see when the database list has to be refreshed
    ''' </summary>
    Private LastFillDatabaseConnection As New DbObjectConnection()

    ''' <summary>
    ''' Property grid for connection strings which are not supported by ConnectDB
    ''' </summary>
    Private PropertyEditor As PropertyGrid

    ''' <summary>
    ''' DbConnectionStringBuilder for the current connection string
    ''' </summary>
    Private ConnectionStringBuilder As DbConnectionStringBuilder

    ''' <summary>
    ''' Last ConnectionStringBuilder value to avoid unnecessary property changes
    ''' </summary>
    Private LastConnectionStringBuilderValue As String = Nothing

    ''' <summary>
    ''' These fields hold the value of the inactive mode, so switching between database and file
    ''' restores what was entered before.
    ''' </summary>
    Private Database As String
    Private FileName As String

    ''' <summary>
    ''' Contains the Type of Dialog Window to be displayed.
    ''' </summary>
    ''' <remarks>
    ''' If true show Database Window Otherwise, File Window.
    ''' </remarks>
    Private _IsDatabaseSelected As Boolean

    ''' <summary>
    ''' Caches tested results for ConnectionString values.
    ''' Uses ConnectionString as unique key.  ConnectionString
    ''' completely specifies a connection.
    ''' Values of DbExecuteStatus specify connection status.
    ''' </summary>
    Private TestedConnectionStrings As New Dictionary(Of String, DbExecuteStatus)

    Public Sub New()
        InitializeComponent()
    End Sub

    Friend Overrides Sub AutoResize()
        'do nothing
    End Sub

    ''' <summary>
    ''' Transfers dialog data to DbConnection
    ''' </summary>
    Friend Overrides Function Confirm() As Boolean
        'Successful test connection should be enough
        'to store ConnectionStringBuilder value to the connection
        If Me.ButtonProperties.Checked Then
            ' While the editor is open, its string is committed before the final status check.
            ConnectionData.Connection.SetConnectionString(ConnectionData.Connection.Provider.ProviderName, _
                                                          ConnectionStringBuilder.ConnectionString)
        End If

        UpdateConnectionStatus()
        Return StepComplete
    End Function

    ''' <summary>
    ''' Transfers DbConnection data to 'Control'
    ''' </summary>
    Friend Overloads Overrides Sub Reload()
        'Save Connection
        Database = ConnectionData.Connection.Database
        FileName = ConnectionData.Connection.FileName

        '   Force refresh of server list if server type is changed.
        '   This is used for proper handling of odbc connections.
        Dim refreshList As Boolean = False
        ' No bindings yet means this is the first Reload. Controls are bound only once.
        If ComboBoxServer.DataBindings.Count = 0 Then
            BindControls()
            refreshList = True
        ElseIf LastServerType <> ConnectionData.Connection.Provider.Server.ServerType OrElse _
               ConnectionData.Connection.Provider.IsDsn Then

            refreshList = True

        End If
        If refreshList Then
            FillServerList()
            LastServerType = ConnectionData.Connection.Provider.Server.ServerType
        End If

        SetFormControls()
        UpdateConnectionStatus()

        ' Set after FillServerList, because refilling the bound DataSource can change the combo
        ' text.
        ComboBoxServer.Text = ConnectionData.Connection.Server

        ' Reload closes the editor without writing its string back.
        If Me.ButtonProperties.Checked Then
            ButtonProperties.Checked = False
            PropertyEditor.Visible = False
            PropertyEditor.SelectedObject = Nothing
        End If

        'Create new or update ConnectionStringBuilder
        Try
            ' GetFactory throws for a provider that is not registered. The builder is then Nothing
            ' and Properties is disabled.
            Dim provider As System.Data.Common.DbProviderFactory = DbProviderFactories.GetFactory(ConnectionData.Connection.Provider.ProviderName)
            ConnectionStringBuilder = provider.CreateConnectionStringBuilder()
        Catch ex As Exception
            ConnectionStringBuilder = Nothing
        End Try
        ButtonProperties.Enabled = (ConnectionStringBuilder IsNot Nothing)

        'The connection steps are not the final steps
        HasNextStep = Not ConnectionData.Connection.Provider.Server.IsText

    End Sub

    ''' <summary>
    ''' Initiates focus and form size
    ''' </summary>
    Private Sub PageConnectDB_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            ' Each time the page is shown, the wizard shrinks to its minimum size.
            Me.ParentForm.Size = Me.ParentForm.MinimumSize
        End If
        Me.LinkLabelConnectionExamples.TabStop = False
        If ComboBoxServer.Enabled Then
            ComboBoxServer.Select()
        End If
    End Sub

    ''' <summary>
    ''' Everything that is bindable
    ''' </summary>
    Private Sub BindControls()
        ComboBoxServer.DataSource = ServerList
        ComboBoxServer.DataBindings.Add("Text", _
                                        ConnectionData.Connection, _
                                        "Server")

        RadioButtonWindowsAuth.DataBindings.Add("Checked", _
                                                ConnectionData.Connection, _
                                                "IntegratedSecurity", _
                                                True, _
                                                DataSourceUpdateMode.OnPropertyChanged)
        RadioButtonNativeAuth.DataBindings.Add("Checked", _
                                               Me, _
                                               "IsNativeSecurity", _
                                               True, _
                                               DataSourceUpdateMode.OnPropertyChanged)
        TextBoxUserName.DataBindings.Add("Text", _
                                         ConnectionData.Connection, _
                                         "UserName")
        TextBoxPassword.DataBindings.Add("Text", _
                                         ConnectionData.Connection, _
                                         "Password")
        TextBoxUserName.DataBindings.Add("Enabled", _
                                         Me, _
                                         "UserNameEnabled", _
                                         True, _
                                         DataSourceUpdateMode.OnPropertyChanged)
        TextBoxPassword.DataBindings.Add("Enabled", _
                                         Me, _
                                         "PasswordEnabled", _
                                         True, _
                                         DataSourceUpdateMode.OnPropertyChanged)

        RadioButtonDatabase.DataBindings.Add("Checked", _
                                             Me, _
                                             "IsDatabaseSelected", _
                                             True, _
                                             DataSourceUpdateMode.OnPropertyChanged)
        RadioButtonFileName.DataBindings.Add("Checked", _
                                             Me, _
                                             "IsFileNameSelected", _
                                             True, _
                                             DataSourceUpdateMode.OnPropertyChanged)

        ComboBoxDatabase.DataSource = DatabaseList
        ComboBoxDatabase.DataBindings.Add("Text", _
                                          ConnectionData.Connection, _
                                          "Database")
        ComboBoxDatabase.DataBindings.Add("Enabled", _
                                          Me, _
                                          "DatabaseEnabled", _
                                          True, _
                                          DataSourceUpdateMode.OnPropertyChanged)

        TextBoxFileName.DataBindings.Add("Text", _
                                         ConnectionData.Connection, _
                                         "FileName")
        TextBoxFileName.DataBindings.Add("Enabled", _
                                         Me, _
                                         "FileNameEnabled", _
                                         True, _
                                         DataSourceUpdateMode.OnPropertyChanged)
    End Sub

    ''' <summary>
    ''' Called from Reload to set up the controls for the current server type
    ''' </summary>
    Private Sub SetFormControls()
        'Handle on PropertyChanged to update bound controls for server type aware controls
        RemoveHandler ConnectionData.Connection.PropertyChanged, AddressOf Connection_PropertyChanged
        AddHandler ConnectionData.Connection.PropertyChanged, AddressOf Connection_PropertyChanged

        Dim server As DbServer = ConnectionData.Connection.Provider.Server

        ComboBoxServer.Enabled = ServerEnabled
        ComboBoxServer.DropDownStyle = If(ComboBoxServer.Enabled, ComboBoxStyle.DropDown, ComboBoxStyle.Simple)
        RadioButtonWindowsAuth.Enabled = IntegratedSecurityEnabled
        RadioButtonNativeAuth.Enabled = NativeSecurityEnabled

        PanelDatabaseLabels.Visible = server.IsDatabaseSupported OrElse server.IsFileNameSupported
        RadioButtonFileName.Visible = server.IsFileNameSupported
        ' The mode choice is offered only when both database and file are supported and a DSN does
        ' not fix the database. Otherwise the mode is set below and cannot be changed.
        RadioButtonDatabase.Enabled = server.IsDatabaseSupported AndAlso _
                                      server.IsFileNameSupported AndAlso _
                                      (Not ConnectionData.Connection.Provider.IsDsn OrElse _
                                       String.IsNullOrEmpty(ConnectionData.Connection.Provider.DsnDatabase))
        RadioButtonFileName.Enabled = RadioButtonDatabase.Enabled

        ComboBoxDatabase.Enabled = server.IsDatabaseSupported
        ComboBoxDatabase.Visible = server.IsDatabaseSupported
        TextBoxFileName.Visible = server.IsFileNameSupported
        ButtonBrowse.Visible = server.IsFileNameSupported

        'Update _IsDatabaseSelected for the server type
        If server.IsDatabaseSupported OrElse server.IsFileNameSupported Then
            If server.IsDatabaseSupported AndAlso server.IsFileNameSupported Then
                ' When both modes are supported, a non-empty FileName selects file mode.
                _IsDatabaseSelected = String.IsNullOrEmpty(ConnectionData.Connection.FileName)
            ElseIf server.IsFileNameSupported Then
                _IsDatabaseSelected = False
            Else
                _IsDatabaseSelected = True
            End If
        End If

        ' Discoverable servers allow only names from the queried list.
        If server.IsDatabaseDiscoverable Then
            ComboBoxDatabase.DropDownStyle = ComboBoxStyle.DropDownList
        Else
            ComboBoxDatabase.DropDownStyle = ComboBoxStyle.DropDown
        End If

        ButtonCreateDatabase.Visible = (server.ServerType = DbServerType.SqlServerCe)

        UpdateBindedControls()
    End Sub

    ''' <summary>
    ''' Update all the bound controls to the current properties
    ''' </summary>
    Private Sub UpdateBindedControls(Optional ByVal parent As Control = Nothing)
        ' Re-reads the bindings whose source is this page, a DbServer or the connection (Mono's
        ' bindings do not follow its PropertyChanged), in the panels too.
        For Each ctrl As Control In If(parent, Me).Controls
            UpdateBindedControls(ctrl)
            For Each controlBinding As Binding In ctrl.DataBindings
                If controlBinding.DataSource IsNot Nothing Then
                    If controlBinding.DataSource Is Me Then
                        controlBinding.ReadValue()
                    ElseIf TypeOf controlBinding.DataSource Is DbServer OrElse controlBinding.DataSource Is ConnectionData.Connection Then
                        controlBinding.ReadValue()
                    End If
                End If
            Next
        Next
    End Sub

    Protected Sub NotifyPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Provides server and dababase type change notification
    ''' </summary>
    Private Sub Connection_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)

        ' OData and text servers do not use these fields, so no status is updated for them.
        If ConnectionData.Connection.Provider.Server.IsOData OrElse _
           ConnectionData.Connection.Provider.Server.IsText Then

            Return

        End If

        Select Case e.PropertyName

            Case "Server", _
                 "Password", _
                 "IntegratedSecurity", _
                 "FileName"

                UpdateBindedControls()
                UpdateConnectionStatus()

            Case "UserName"

                With ConnectionData.Connection
                    ' A stored password is looked up only when a user name is given and no
                    ' password is set.
                    If Not String.IsNullOrEmpty(.UserName) AndAlso String.IsNullOrEmpty(.Password) Then
                        ConnectionData.Helper.FindUserPassword(ConnectionData.Connection)
                    End If
                    UpdateBindedControls()
                    UpdateConnectionStatus()
                End With

            Case "DatabaseConnectionString"

                ' A database set through the connection string is added to the list so the combo
                ' can show it.
                If Not String.IsNullOrEmpty(ConnectionData.Connection.Database) AndAlso _
                   _DatabaseList.IndexOf(ConnectionData.Connection.Database) < 0 Then

                    _DatabaseList.Add(ConnectionData.Connection.Database)

                End If

                IsNativeSecurity = Not ConnectionData.Connection.IntegratedSecurity

                ' FileName takes precedence over Database when both are set.
                If Not String.IsNullOrEmpty(ConnectionData.Connection.FileName) Then

                    IsDatabaseSelected = False

                ElseIf Not String.IsNullOrEmpty(ConnectionData.Connection.Database) Then

                    IsDatabaseSelected = True

                End If

                UpdateBindedControls()
                UpdateConnectionStatus()

            Case "Database"
                'A database selected from the list does not require a status update
                If ComboBoxDatabase.DropDownStyle <> ComboBoxStyle.DropDownList Then
                    UpdateConnectionStatus()
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Indicates if the Server is enabled. The Server is disabled when the server
    ''' is not supported or when the ODBC DSN specifies the server.
    ''' </summary>
    Public ReadOnly Property ServerEnabled() As Boolean
        Get
            Return ConnectionData.Connection.Provider.Server.IsServerSupported AndAlso _
                   String.IsNullOrEmpty(ConnectionData.Connection.Provider.DsnServer)
        End Get
    End Property

    ''' <summary>
    ''' IntegratedSecurityEnabled indicates that
    ''' The underlying Server Type is configured to support integrated security.
    ''' It is Not a DSN (Data Source Name) based connection
    ''' Or It is a DSN based connection But..
    ''' It is Not a  Dsn Integrated Security based connection
    ''' AND the Dsn specifies both the user name and the password
    ''' </summary>
    Public ReadOnly Property IntegratedSecurityEnabled() As Boolean
        Get
            Return ConnectionData.Connection.Provider.Server.IsIntegratedSecuritySupported AndAlso _
                   (Not ConnectionData.Connection.Provider.IsDsn OrElse _
                    (Not ConnectionData.Connection.Provider.DsnIntegratedSecurity AndAlso _
                     Not String.IsNullOrEmpty(ConnectionData.Connection.Provider.DsnUserName) AndAlso _
                     Not String.IsNullOrEmpty(ConnectionData.Connection.Provider.DsnPassword)))
        End Get
    End Property

    ''' <summary>
    ''' NativeSecurityEnabled indicates that
    ''' the user name or the password is supported
    ''' And either It is Not a DSN based connection Or the Dsn specifies the native credentials
    ''' </summary>
    Public ReadOnly Property NativeSecurityEnabled() As Boolean
        Get
            Dim provider As DbProvider = ConnectionData.Connection.Provider

            Return (provider.Server.IsUserNameSupported OrElse provider.Server.IsPasswordSupported) AndAlso _
                   (Not provider.IsDsn OrElse _
                    (Not provider.DsnIntegratedSecurity AndAlso _
                     Not String.IsNullOrEmpty(provider.DsnUserName) AndAlso _
                     Not String.IsNullOrEmpty(provider.DsnPassword)))
        End Get
    End Property

    ''' <summary>
    ''' UserNameEnabled indicates that
    ''' It is Not Integrated Security
    ''' The username is supported in the the underlying provider
    ''' And the DSN does Not specify the DSN_UID
    ''' </summary>
    Public ReadOnly Property UserNameEnabled() As Boolean
        Get
            Return Not ConnectionData.Connection.IntegratedSecurity AndAlso _
                   (ConnectionData.Connection.Provider.Server.IsUserNameSupported AndAlso _
                    String.IsNullOrEmpty(ConnectionData.Connection.Provider.DsnUserName))
        End Get
    End Property

    ''' <summary>
    ''' PasswordEnabled indicates that
    ''' It is Not Integrated Security
    ''' The password is supported in the the underlying provider
    ''' And the DSN does Not specify the DSN_PWD
    ''' </summary>
    Public ReadOnly Property PasswordEnabled() As Boolean
        Get
            Return Not ConnectionData.Connection.IntegratedSecurity _
                AndAlso (ConnectionData.Connection.Provider.Server.IsPasswordSupported _
                AndAlso String.IsNullOrEmpty(ConnectionData.Connection.Provider.DsnPassword))
        End Get
    End Property

    ''' <summary>
    ''' DatabaseEnabled indicates that
    ''' The Server Type supports databases.
    ''' The Database is not Specified by ODBC
    ''' The server credentials ok (username and password)
    ''' That database is selected (that fileName is not selected)
    ''' </summary>
    Public ReadOnly Property DatabaseEnabled() As Boolean
        Get
            Return ConnectionData.Connection.Provider.Server.IsDatabaseSupported AndAlso _
                   String.IsNullOrEmpty(ConnectionData.Connection.Provider.DsnDatabase) AndAlso _
                   ConnectionData.Connection.IsServerCredentialsOk AndAlso _
                   IsDatabaseSelected
        End Get
    End Property

    ''' <summary>
    ''' FileNameEnabled indicates that
    ''' ServerType supports a file and
    ''' the file name is selected
    ''' </summary>
    Public ReadOnly Property FileNameEnabled() As Boolean
        Get
            Return ConnectionData.Connection.Provider.Server.IsFileNameSupported _
                AndAlso IsFileNameSelected
        End Get
    End Property

    ''' <summary>
    ''' Switches between FileName and Database when the selection changes.
    ''' </summary>
    Private Sub ChangeDatabaseFileName()
        ' The value of the mode being left is kept in a field and the other value is restored.
        ' Only one of Database and FileName is set on the connection at a time.
        If _IsDatabaseSelected Then
            'Storing FileName to the local variable
            FileName = ConnectionData.Connection.FileName
            ConnectionData.Connection.Database = Database
            ConnectionData.Connection.FileName = Nothing
        Else
            'Storing Database name to the local variable
            Database = ConnectionData.Connection.Database
            'Reset the selected database; the list is kept
            ComboBoxDatabase.SelectedIndex = -1
            ConnectionData.Connection.Database = Nothing
            ConnectionData.Connection.FileName = FileName
        End If

    End Sub

    ''' <summary>
    ''' Indicates that the database is selected rather than the database file.
    ''' It is bound to RadioButtonDatabase.Checked.
    ''' </summary>
    Public Property IsDatabaseSelected() As Boolean
        Get
            Return _IsDatabaseSelected
        End Get
        Set(ByVal value As Boolean)
            ' The field is assigned before ChangeDatabaseFileName, which reads it to decide which
            ' side to store.
            If _IsDatabaseSelected <> value Then

                _IsDatabaseSelected = value

                ChangeDatabaseFileName()

                NotifyPropertyChanged("IsDatabaseSelected")

                UpdateTestedConnectionStatus()

            End If
        End Set
    End Property

    ''' <summary>
    ''' Indicates that the database file is selected rather than the database.
    ''' It is bound to RadioButtonFileName.Checked.
    ''' </summary>
    ''' <remarks>
    ''' IsFileNameSelected returns Not IsDatabaseSelected
    ''' </remarks>
    Public Property IsFileNameSelected() As Boolean
        Get
            Return Not _IsDatabaseSelected
        End Get
        Set(ByVal value As Boolean)
            ' IsFileNameSelected is the negation of the field, so equal values mean the selection
            ' really changes.
            If _IsDatabaseSelected = value Then

                _IsDatabaseSelected = Not value

                ChangeDatabaseFileName()

                NotifyPropertyChanged("IsFileNameSelected")

                UpdateTestedConnectionStatus()

            End If
        End Set
    End Property

    ''' <summary>
    ''' Native Security is the opposite of Integrated Security.
    ''' It is bound to RadioButtonNativeAuth.Checked.
    ''' </summary>
    Public Property IsNativeSecurity() As Boolean
        Get
            Return Not ConnectionData.Connection.IntegratedSecurity
        End Get
        Set(ByVal value As Boolean)
            If ConnectionData.Connection.IntegratedSecurity = value Then

                ConnectionData.Connection.IntegratedSecurity = Not value

                NotifyPropertyChanged("IsNativeSecurity")

            End If
        End Set
    End Property

    ''' <summary>
    ''' Looks for the last test connection result for the provided connection.
    ''' StepComplete is set if the connection string has been tested successfully.
    ''' </summary>
    Private Sub UpdateTestedConnectionStatus()
        UpdateTestedConnectionStatus(ConnectionData.Connection)
    End Sub
    Private Sub UpdateTestedConnectionStatus(ByVal connection As DbObjectConnection)
        Dim testStatus As DbExecuteStatus = DbExecuteStatus.NotInitialized

        ' Only a cache lookup, with no live test. StepComplete is True only for credentials that
        ' are complete and a string cached as Complete.
        StepComplete = connection.IsDatabaseCredentialsOk _
                       AndAlso Me.TestedConnectionStrings.TryGetValue(connection.ExcelConnectionString, testStatus) _
                       AndAlso (testStatus = DbExecuteStatus.Ok)
    End Sub

    ''' <summary>
    ''' Updates the connection status at the bottom of the dialog
    ''' </summary>
    Private Sub UpdateConnectionStatus()
        ' The cache is checked first. A cached result other than Complete makes StepComplete False
        ' with no new test. An empty connection string also makes it False but falls through to
        ' the credentials check.
        Dim testStatus As DbExecuteStatus = DbExecuteStatus.NotInitialized

        If String.IsNullOrEmpty(ConnectionData.Connection.ExcelConnectionString) Then
            StepComplete = False
        ElseIf TestedConnectionStrings.TryGetValue(ConnectionData.Connection.ExcelConnectionString, _
                                                   testStatus) AndAlso testStatus <> DbExecuteStatus.Ok Then
            StepComplete = False
            Return
        End If
        If Not ConnectionData.Connection.IsDatabaseCredentialsOk Then
            'Nothing is going to be tested
            StepComplete = False
            Return
        End If
        ' A live test with force False and a minimum timeout of 5. Its result is cached in
        ' TestedConnectionStrings by TestConnection.
        testStatus = TestConnection(False, 5)

        StepComplete = ConnectionData.Connection.IsDatabaseCredentialsOk AndAlso testStatus = DbExecuteStatus.Ok

        'Add server name to ComboBoxServer if it is abset there 
        If StepComplete AndAlso Not String.IsNullOrEmpty(ConnectionData.Connection.Server) Then
            If ServerList.IndexOf(ConnectionData.Connection.Server) < 0 Then
                If ServerList.Count = 0 Then
                    ServerList.Add(ConnectionData.Connection.Server)
                Else
                    ServerList.Insert(0, ConnectionData.Connection.Server)
                End If
                ComboBoxServer.SelectedItem = ConnectionData.Connection.Server
            End If
        End If
    End Sub

    ''' <summary>
    ''' Tests Excel.ConnectionString values for success and failure, using status codes.
    ''' </summary>
    ''' <param name="force">When true, do not use previous state for conection.</param>
    ''' <param name="connectionTimeout">Minimum connection timeout for the connection string</param>
    ''' <returns>
    ''' ConnectionError when the connection string is empty;
    ''' otherwise the status of the test, Complete when the test was successful
    ''' </returns>
    Private Function TestConnection(ByVal force As Boolean, ByVal connectionTimeout As Integer) As DbExecuteStatus
        ' An empty connection string returns ConnectionError without a test, a cursor change or a
        ' cache entry.
        If String.IsNullOrEmpty(ConnectionData.Connection.ExcelConnectionString) Then
            Return DbExecuteStatus.BadConnectionString
        End If
        Dim testStatus As DbExecuteStatus = DbExecuteStatus.NotInitialized
        ' The cursor is restored in Finally even if the test throws. In that case no result is
        ' cached.
        Me.Cursor = Cursors.WaitCursor

        Try
            testStatus = DbLoader.TestConnection(ConnectionData.Connection, force, connectionTimeout)
        Finally
            Me.Cursor = Cursors.Default
        End Try
        ' The result is stored under the connection string and replaces any earlier result for it.
        ' Later lookups in UpdateTestedConnectionStatus then need no live test.
        TestedConnectionStrings.Item(ConnectionData.Connection.ExcelConnectionString) = testStatus
        Return testStatus
    End Function

    ''' <summary>
    ''' Dispalys connection status message to the user
    ''' </summary>
    ''' <returns>Test connection status</returns>
    Friend Shared Function ConnectionStatusMessage() As String
        ' Reads DbLoader's last message and status, so it describes the most recent test or load.
        Dim statusMessage As StringBuilder
        statusMessage = New StringBuilder()
        statusMessage.AppendLine(DbLoader.LastMessage())
        Select Case DbLoader.LastStatus()
            Case DbExecuteStatus.SysNotSupported
                statusMessage.AppendLine()
                statusMessage.AppendLine(LocalizationManager.GetString("Microsoft Excel does not support connection as SYS with SYSDBA or SYSOPER.\r\nYou may connect as SYSTEM."))
            Case DbExecuteStatus.BracketsNotSupported
                statusMessage.AppendLine()
                statusMessage.AppendLine(LocalizationManager.GetString("Microsoft Excel has the brackets in the installation path:\r\n{0}\r\n\r\nThe Oracle Database provider does not work in this environment.\r\nSee the help to fix this issue.", DbLoader.ExecutablePath))
            Case DbExecuteStatus.SqlError
                statusMessage.AppendLine()
                statusMessage.AppendLine(LocalizationManager.GetString("Please contact SaveToDB developers about this issue."))
            Case DbExecuteStatus.GeneralError
                statusMessage.AppendLine()
                statusMessage.AppendLine(LocalizationManager.GetString("Please contact SaveToDB developers about this issue."))
        End Select
        Return statusMessage.ToString()
    End Function

    ''' <summary>
    ''' Changes the expired password.
    ''' </summary>
    ''' <returns>
    ''' True when the password is changed; otherwise false
    ''' </returns>
    Private Function RunFormChangePassword() As Boolean
        Dim changePasswordForm As FormChangePassword = Nothing
        Try
            changePasswordForm = New FormChangePassword()
            changePasswordForm.ProviderName = ConnectionData.Connection.DatabaseProvider.ProviderName()
            changePasswordForm.ConnectionString = ConnectionData.Connection.DatabaseConnectionString
            ' The form is disposed in Finally on every path. Only OK stores the new password.
            If changePasswordForm.ShowDialog() = DialogResult.OK Then
                ConnectionData.Connection.Password = changePasswordForm.Password()
                Return True
            Else
                Return False
            End If
        Finally
            If changePasswordForm IsNot Nothing Then
                changePasswordForm.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Requests a filename for the database.
    ''' </summary>
    Private Sub ButtonBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowse.Click
        Dim selectedFileName As String = TextBoxFileName.Text
        OpenFileDialog1.FileName = selectedFileName
        ' The start directory is chosen only on the first use. After that the dialog keeps its own
        ' InitialDirectory.
        If String.IsNullOrEmpty(OpenFileDialog1.InitialDirectory) Then
            ' The invalid path characters check comes before Path.GetDirectoryName, which throws
            ' ArgumentException for them. A name with such a character or with no directory falls
            ' back to ConnectionData.InitialDirectory.
            If String.IsNullOrEmpty(selectedFileName) OrElse _
               selectedFileName.IndexOfAny(IO.Path.GetInvalidPathChars()) >= 0 OrElse _
               String.IsNullOrEmpty(IO.Path.GetDirectoryName(selectedFileName)) Then

                OpenFileDialog1.InitialDirectory = ConnectionData.InitialDirectory
            Else
                OpenFileDialog1.InitialDirectory = IO.Path.GetDirectoryName(selectedFileName)
            End If
        End If
        OpenFileDialog1.Filter = LocalizationManager.GetString(ConnectionData.Connection.Provider.Server.FileNameFilter)
        OpenFileDialog1.FilterIndex = GetFilterIndex(OpenFileDialog1.Filter, OpenFileDialog1.FileName)
        OpenFileDialog1.RestoreDirectory = False
        OpenFileDialog1.Multiselect = False
        OpenFileDialog1.CheckFileExists = True
        OpenFileDialog1.ValidateNames = False
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            selectedFileName = OpenFileDialog1.FileName
            ' A file directly in InitialDirectory is stored as its bare name unless
            ' KeepDatabasePath is set. The directory is compared both with and without a trailing
            ' backslash. For example, "dir\a.sdf" becomes "a.sdf" when InitialDirectory is "dir".
            If (IO.Path.GetDirectoryName(selectedFileName) = ConnectionData.InitialDirectory OrElse _
                IO.Path.GetDirectoryName(selectedFileName) = ConnectionData.InitialDirectory + "\") AndAlso _
               Not ConnectionData.KeepDatabasePath Then

                FileName = IO.Path.GetFileName(selectedFileName)
            Else
                FileName = selectedFileName
            End If
            TextBoxFileName.Text = FileName
            ConnectionData.Connection.FileName = FileName
            ' The FileName field is set first. If this switches the mode, ChangeDatabaseFileName
            ' then writes the new name back, not an older one.
            IsFileNameSelected = True
        End If
    End Sub

    ''' <summary>
    ''' Gets the appropriate index for the file filter
    ''' </summary>
    ''' <param name="filter">The filter string</param>
    ''' <param name="fileName">Current file name</param>
    ''' <returns>Filter index</returns>
    ''' <remarks>
    ''' The filter format is:
    ''' Description|filter|Description|filter|...
    ''' </remarks>
    Friend Shared Function GetFilterIndex(ByVal filter As String, ByVal fileName As String) As Integer
        ' Empty filter or file name selects the first filter.
        If String.IsNullOrEmpty(filter) OrElse String.IsNullOrEmpty(fileName) Then
            Return 1
        End If
        Dim splitted() As String = filter.Split(New String() {"|"}, StringSplitOptions.None)

        ' Try to find specific extension - *.ext
        Dim extension As String = IO.Path.GetExtension(fileName)
        ' Patterns are at the odd indices of the split filter, and FilterIndex is 1-based, so
        ' index i maps to (i + 1) \ 2. For "Db|*.sdf|All|*.*" and "x.sdf", i = 1 gives 1. For
        ' "x.txt", the second loop finds "*.*" at i = 3, which gives 2.
        For i As Integer = 1 To splitted.Length - 1 Step 2
            If splitted(i).IndexOf(extension, StringComparison.OrdinalIgnoreCase) >= 0 Then
                Return (i + 1) \ 2
            End If
        Next

        ' Try to find any extension - *.*
        extension = "*.*"
        For i As Integer = 1 To splitted.Length - 1 Step 2
            If splitted(i).IndexOf(extension, StringComparison.OrdinalIgnoreCase) >= 0 Then
                Return (i + 1) \ 2
            End If
        Next

        Return 1
    End Function

    ''' <summary>
    ''' Default behavior wizard for creating a database.
    ''' </summary>
    Private Sub ButtonCreateDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCreateDatabase.Click
        Dim formCreateDatabase As FormCreateSqlServerCeDatabase
        formCreateDatabase = New FormCreateSqlServerCeDatabase()
        Try
            formCreateDatabase.Provider = ConnectionData.Connection.Provider
            formCreateDatabase.FileName = TextBoxFileName.Text
            formCreateDatabase.InitialDirectory = ConnectionData.InitialDirectory

            If formCreateDatabase.ShowDialog() = DialogResult.Cancel Then
                Return
            End If

            FileName = formCreateDatabase.FileName
            TextBoxFileName.Text = FileName
            TextBoxPassword.Text = formCreateDatabase.Password()
            ' The FileName field is already set, so the mode switch keeps the new file instead of
            ' restoring an older one.
            IsFileNameSelected = True
            ConnectionData.Connection.FileName = FileName
        Catch ex As ArgumentException
            MsgBox(ex.Message(), MsgBoxStyle.Exclamation)
            Return
        Catch ex As IO.IOException
            MsgBox(ex.Message(), MsgBoxStyle.Exclamation)
            Return
        Catch ex As SystemException
            MsgBox(ex.Message(), MsgBoxStyle.Exclamation)
            Return
        Finally
            formCreateDatabase.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Updates the connection string and tests it
    ''' </summary>
    Private Sub ButtonTestConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonTestConnection.Click
        'Save Connection String from current value of ConnectionStringBuilder
        If ButtonProperties.Checked Then
            ConnectionData.Connection.SetConnectionString(ConnectionData.Connection.Provider.ProviderName, _
                                                          ConnectionStringBuilder.ConnectionString)
        End If
        Dim testStatus As DbExecuteStatus = TestConnection(True, ConnectionData.ConnectionTimeout)
        ' After an expired password is changed, the test is repeated once, forced.
        If testStatus = DbExecuteStatus.PasswordExpired AndAlso RunFormChangePassword() Then
            testStatus = TestConnection(True, ConnectionData.ConnectionTimeout)
        End If
        ' The button result also needs complete credentials, as in the cached check.
        StepComplete = ConnectionData.Connection.IsDatabaseCredentialsOk _
            AndAlso testStatus = DbExecuteStatus.Ok

        If testStatus = DbExecuteStatus.Ok Then
            MsgBox(LocalizationManager.GetString("Test connection succeeded."), _
                   MsgBoxStyle.Information, _
                   Me.ParentForm.Text)
        Else
            MsgBox(ConnectionStatusMessage(), MsgBoxStyle.Exclamation, Me.ParentForm.Text)
        End If

    End Sub

    Private Sub LinkLabelConnectionExamples_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabelConnectionExamples.LinkClicked
        ShowHelp.Invoke()
    End Sub

    ''' <summary>
    ''' Creates the Server List from the linked workbooks
    ''' </summary>
    Friend Sub FillServerList()
        ' Holds the negation of IsDatabaseCredentialsOk, taken before Server may be assigned
        ' below. When it is true, the helper looks up a stored connection string for the server.
        Dim isDatabaseCredentialsOk As Boolean = Not ConnectionData.Connection.IsDatabaseCredentialsOk

        ServerList.Clear()

        ' Duplicate names from the helper are skipped.
        For Each server As String In ConnectionData.Helper.GetServerList(ConnectionData.Connection.Provider.Server)
            If ServerList.IndexOf(server) < 0 Then
                ServerList.Add(server)
            End If
        Next

        ' The current server is kept at the top of the list. With no server set, the first listed
        ' server becomes the server.
        If Not String.IsNullOrEmpty(ConnectionData.Connection.Server) Then
            If ServerList.Count = 0 Then
                ServerList.Add(ConnectionData.Connection.ServerDisplayName)
            ElseIf ServerList.IndexOf(ConnectionData.Connection.ServerDisplayName) < 0 Then
                ServerList.Insert(0, ConnectionData.Connection.ServerDisplayName)
            End If
        ElseIf ServerList.Count > 0 Then
            ConnectionData.Connection.Server = ServerList.Item(0)
        End If

        If isDatabaseCredentialsOk Then
            ConnectionData.Helper.FindServerConnectionString(ConnectionData.Connection)
        End If

        ' SQL Azure always starts with native security. Other servers switch to integrated
        ' security only when it is supported, is the default and no user name is set.
        If ConnectionData.Connection.IsSqlAzure Then
            'Default to false for SQL Azure
            ConnectionData.Connection.IntegratedSecurity = False
        ElseIf ConnectionData.Connection.Provider.Server.IsIntegratedSecuritySupported AndAlso _
            ConnectionData.Connection.Provider.Server.IsIntegratedSecurityByDefault AndAlso _
            String.IsNullOrEmpty(ConnectionData.Connection.UserName) Then

            ConnectionData.Connection.IntegratedSecurity = True
        End If

        ' Non-discoverable servers are filled from the workbook now. Discoverable servers are
        ' queried later, when the drop-down opens.
        If Not ConnectionData.Connection.Provider.Server.IsDatabaseDiscoverable AndAlso _
                ConnectionData.Connection.IsServerCredentialsOk Then
            FillDatabaseList()
        Else
            FillInitialDatabaseList()
        End If
    End Sub

    ''' <summary>
    ''' Creates a database list according to database-file list in the Workbook without querying the database
    ''' </summary>
    Private Sub FillInitialDatabaseList()
        LastFillDatabaseConnection.Database = ConnectionData.Connection.Database

        ' The Database field of LastFillDatabaseConnection was just copied from the connection, so
        ' this comparison ignores the database name. The list is rebuilt only when the server side
        ' of the connection differs.
        If Not DbObjectConnection.ConnectionEquals(LastFillDatabaseConnection, ConnectionData.Connection) Then
            Dim currentDatabase As String = ConnectionData.Connection.Database
            ' Clearing the bound DataSource can reset the combo text and, through the Text
            ' binding, Connection.Database, so the saved name is written back.
            DatabaseList.Clear()
            ConnectionData.Connection.Database = currentDatabase
            If Not String.IsNullOrEmpty(ConnectionData.Connection.Database) Then
                DatabaseList.Add(ConnectionData.Connection.Database)
            End If
            'Request query only for ConnectionString change
            LastFillDatabaseConnection.ExcelConnectionString = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Fills database list
    ''' </summary>
    ''' <returns>True, if the list has been filled; otherwise False</returns>
    Friend Function FillDatabaseList() As Boolean
        LastFillDatabaseConnection.Database = ConnectionData.Connection.Database

        ' A False return means nothing was reloaded, because the connection apart from Database
        ' matches the last fill.
        If DbObjectConnection.ConnectionEquals(LastFillDatabaseConnection, ConnectionData.Connection) Then
            Return False
        End If

        Dim currentDatabase As String = ConnectionData.Connection.Database
        ' Clearing the bound list can overwrite Connection.Database through the Text binding, so
        ' the saved name is restored on the next line.
        DatabaseList.Clear()
        ConnectionData.Connection.Database = currentDatabase

        With ConnectionData.Connection.Provider
            If .IsDsn AndAlso Not String.IsNullOrEmpty(.DsnDatabase) Then
                DatabaseList.Add(.DsnDatabase)
            ElseIf .Server.IsDatabaseSupported Then
                If Not .Server.IsDatabaseDiscoverable Then
                    FillDatabaseListFromWorkbook()
                    If Not String.IsNullOrEmpty(ConnectionData.Connection.Database) Then
                        'Add the current database to the list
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
        ' The connection is recorded only after a fill, so FillDatabaseList skips a repeat fill
        ' for the same server settings.
        LastFillDatabaseConnection.CurrentDirectory = ConnectionData.Connection.CurrentDirectory
        LastFillDatabaseConnection.ExcelConnectionString = ConnectionData.Connection.ExcelConnectionString
        Return True
    End Function

    ''' <summary>
    ''' Fills database list using the database-file list available in the workbook
    ''' </summary>
    Private Sub FillDatabaseListFromWorkbook()
        For Each databaseName As String In ConnectionData.Helper.GetDatabaseList(ConnectionData.Connection)
            If DatabaseList.IndexOf(databaseName) < 0 Then
                DatabaseList.Add(databaseName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills database list using database query
    ''' </summary>
    Private Sub FillDatabaseListFromQuery()
        ' A timeout of -1 is passed on every test in this method. A failed test with a database
        ' name is retried once with an empty name. SQL Azure goes on to the query even when both
        ' tests fail.
        If TestConnection(False, -1) <> DbExecuteStatus.Ok Then
            'It means server error or no appropriate SQL user or database is incorrect
            If String.IsNullOrEmpty(ConnectionData.Connection.Database) AndAlso _
                Not ConnectionData.Connection.IsSqlAzure Then

                Return
            End If

            'Retry with the empty database name
            ConnectionData.Connection.Database = ""
            If TestConnection(False, -1) <> DbExecuteStatus.Ok AndAlso _
                Not ConnectionData.Connection.IsSqlAzure Then
                'If the test is failed then nothing is going to be done
                Return
            End If
        End If

        Dim chosenDatabase As String
        chosenDatabase = ConnectionData.Connection.Database
        Try
            ' The query runs with an empty database. Finally always puts back the name the user
            ' had chosen, even if loading throws.
            ConnectionData.Connection.Database = ""
            DbLoader.LoadDatabases(ConnectionData.Connection, DatabaseList)
            If Not ConnectionData.Connection.IsSqlAzure Then
                Return
            End If
            FillDatabaseListFromWorkbook()
            If Not String.IsNullOrEmpty(chosenDatabase) AndAlso _
                DatabaseList.IndexOf(chosenDatabase) < 0 Then

                DatabaseList.Add(chosenDatabase)
            End If
            'Remove the databases that are not available for the SQL Azure user
            For i As Integer = DatabaseList.Count - 1 To 0 Step -1

                ConnectionData.Connection.Database = DatabaseList.Item(i)
                If TestConnection(False, -1) = DbExecuteStatus.DatabaseNotFound Then
                    DatabaseList.Remove(DatabaseList.Item(i))

                End If
            Next i
        Finally
            ConnectionData.Connection.Database = chosenDatabase
        End Try


    End Sub

    Private Sub ComboBoxServer_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxServer.SelectionChangeCommitted
        ConnectionData.Connection.Server = ComboBoxServer.SelectedItem.ToString()
        ServerChanged()
    End Sub

    Private Sub ComboBoxServer_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxServer.Leave
        ' The ordinal comparison avoids running ServerChanged, and its test, when the text did not
        ' change.
        If Not String.Equals(ConnectionData.Connection.Server, ComboBoxServer.Text, StringComparison.Ordinal) Then
            ConnectionData.Connection.Server = ComboBoxServer.Text
            ServerChanged()
        End If

    End Sub

    ''' <summary>
    ''' Occurs when the server is changed by user action
    ''' </summary>
    Friend Sub ServerChanged()
        ConnectionData.Helper.FindServerConnectionString(ConnectionData.Connection)

        If ConnectionData.Connection.IsSqlAzure Then
            'Default to false for SQL Azure
            ConnectionData.Connection.IntegratedSecurity = False
        ElseIf ConnectionData.Connection.Provider.Server.IsIntegratedSecuritySupported AndAlso _
            ConnectionData.Connection.Provider.Server.IsIntegratedSecurityByDefault AndAlso _
            String.IsNullOrEmpty(ConnectionData.Connection.UserName) Then

            ConnectionData.Connection.IntegratedSecurity = True
        End If

        ' Discoverable servers are queried only when the drop-down opens.
        If Not ConnectionData.Connection.Provider.Server.IsDatabaseDiscoverable Then
            FillDatabaseList()
        End If

        ' SQL Azure allows typing a name, because the list is reduced to the databases this user
        ' can open.
        If ConnectionData.Connection.IsSqlAzure Then
            ComboBoxDatabase.DropDownStyle = ComboBoxStyle.DropDown
        ElseIf ConnectionData.Connection.Provider.Server.IsDatabaseDiscoverable Then
            'All the databases of discoverable server types are selectable
            ComboBoxDatabase.DropDownStyle = ComboBoxStyle.DropDownList
        End If

        UpdateConnectionStatus()
        ' A stale selection from a discoverable list is cleared when the new server does not test
        ' as complete.
        If Not StepComplete _
                AndAlso ComboBoxDatabase.DropDownStyle = ComboBoxStyle.DropDownList _
                AndAlso ComboBoxDatabase.SelectedIndex >= 0 Then
            'Remove database selection if the connection is not StepComplete
            ComboBoxDatabase.SelectedIndex = -1
        End If
    End Sub

    Private Sub ComboBoxDatabase_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxDatabase.SelectionChangeCommitted
        ' An empty selection clears the database.
        ConnectionData.Connection.Database = If(ComboBoxDatabase.SelectedItem Is Nothing, Nothing, ComboBoxDatabase.SelectedItem.ToString())
        UpdateConnectionStatus()
    End Sub

    Private Sub ComboBoxDatabase_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxDatabase.DropDown
        If ConnectionData.Connection.Provider.Server.IsDatabaseDiscoverable Then
            FillDatabaseList()
            If ComboBoxDatabase.Items.Count = 0 AndAlso _
                DbLoader.LastStatus() <> DbExecuteStatus.Ok Then
                ' Posted with BeginInvoke so the message appears after the DropDown event has
                ' returned, not from inside it.
                ComboBoxDatabase.BeginInvoke(New InvokeDelegate(AddressOf DatabaseError))
            End If
        End If
    End Sub

    Private Sub DatabaseError()
        If DbLoader.LastStatus() = DbExecuteStatus.PasswordExpired Then
            ' After a successful password change, no message is shown and focus is not moved.
            If RunFormChangePassword() Then
                Return
            End If
        Else
            MsgBox(ConnectionStatusMessage(), MsgBoxStyle.Exclamation, Me.ParentForm.Text)
        End If
        ' An editable combo lets the user type a name, so focus stays there.
        If ComboBoxDatabase.DropDownStyle = ComboBoxStyle.DropDown Then
            Return
        End If
        If RadioButtonNativeAuth.Checked Then
            TextBoxPassword.Select()
        ElseIf ComboBoxServer.Enabled Then
            ComboBoxServer.Select()
        End If

    End Sub

    ''' <summary>
    ''' Returns test connection with current server data
    ''' </summary>
    Private Function GetTestConnection() As DbObjectConnection
        ' A separate connection with the same directory and connection string. The TextChanged
        ' handlers edit this copy, so typing never changes ConnectionData.Connection or starts a
        ' test.
        Return New DbObjectConnection(ConnectionData.Connection.CurrentDirectory) With {
            .ExcelConnectionString = ConnectionData.Connection.ExcelConnectionString
        }
    End Function

    Private Sub ComboBoxServer_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ComboBoxServer.KeyPress
        ' For Oracle, a typed backslash is entered as a slash.
        If e.KeyChar = "\"c AndAlso ConnectionData.Connection.Provider.Server.ServerType = DbServerType.Oracle Then
            e.KeyChar = "/"c
        End If
    End Sub

    Private Sub ComboBoxServer_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxServer.TextChanged
        ' Skipped while the page is hidden. While it is visible, each keystroke only looks up the
        ' cached status of the edited copy.
        If Not Me.Visible Then
            Return
        End If
        Dim connection As DbObjectConnection = GetTestConnection()
        connection.Server = ComboBoxServer.Text
        UpdateTestedConnectionStatus(connection)
    End Sub

    Private Sub TextBoxUserName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxUserName.TextChanged
        If Not Me.Visible Then
            Return
        End If
        Dim connection As DbObjectConnection = GetTestConnection()
        connection.UserName = TextBoxUserName.Text
        UpdateTestedConnectionStatus(connection)
    End Sub

    Private Sub TextBoxPassword_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxPassword.TextChanged
        If Not Me.Visible Then
            Return
        End If
        Dim connection As DbObjectConnection = GetTestConnection()
        connection.Password = TextBoxPassword.Text
        UpdateTestedConnectionStatus(connection)
        With connection
            ' The same rule as DatabaseEnabled, but taken from the copy with the typed password.
            ' The Text binding writes the password to the connection only on validation.
            ComboBoxDatabase.Enabled = .Provider.Server.IsDatabaseSupported AndAlso _
                                       String.IsNullOrEmpty(.Provider.DsnDatabase) AndAlso _
                                       .IsServerCredentialsOk AndAlso _
                                       IsDatabaseSelected
        End With
    End Sub

    Private Sub ComboBoxDatabase_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxDatabase.TextChanged
        If Not Me.Visible Then
            Return
        End If
        Dim connection As DbObjectConnection = GetTestConnection()
        connection.Database = ComboBoxDatabase.Text
        UpdateTestedConnectionStatus(connection)
    End Sub

    Private Sub TextBoxFileName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxFileName.TextChanged
        If Not Me.Visible Then
            Return
        End If
        Dim connection As DbObjectConnection = GetTestConnection()
        connection.FileName = TextBoxFileName.Text
        UpdateTestedConnectionStatus(connection)
    End Sub

    Private Sub RadioButtonDatabase_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonDatabase.CheckedChanged

    End Sub

    Private Sub RadioButtonFileName_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonFileName.CheckedChanged

    End Sub

    ''' <summary>
    ''' Invokes the Connection properties editor
    ''' </summary>
    Private Sub ButtonProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonProperties.Click
        CreatePropertyEditor()

        ' A CheckBox with Button appearance has already toggled Checked when Click runs.
        If ButtonProperties.Checked Then
            Try
                ConnectionStringBuilder.ConnectionString = ConnectionData.Connection.DatabaseConnectionString
            Catch ex As SystemException
                ' A key the provider refuses (Npgsql: integrated security on Mono) ends in a message.
                ButtonProperties.Checked = False
                PropertyEditor.Visible = False
                MsgBox(ex.Message(), MsgBoxStyle.Exclamation, Me.ParentForm.Text)
                Return
            End Try
            ' This is the starting point for the edit check in
            ' PropertyGrid_SelectedGridItemChanged.
            LastConnectionStringBuilderValue = ConnectionStringBuilder.ConnectionString

            'MySQL ConnectionStringBuilder adds ConnectionString property into the drop down list
            If String.Equals(ConnectionStringBuilder.[GetType]().ToString(), "MySql.Data.MySqlClient.MySqlConnectionStringBuilder") Then
                Dim changedTypeDescriptor As DynamicTypeDescriptor = New DynamicTypeDescriptor(ConnectionStringBuilder.[GetType]())
                Dim instanceTypeDescriptor As DynamicTypeDescriptor = changedTypeDescriptor.FromComponent(ConnectionStringBuilder)
                instanceTypeDescriptor.RemoveProperty("ConnectionString")
                PropertyEditor.SelectedObject = instanceTypeDescriptor
            Else
                ' Hides the ConnectionString property so that only the separate keys are edited in
                ' the grid.
                ConnectionStringBuilder.BrowsableConnectionString = False
                PropertyEditor.SelectedObject = ConnectionStringBuilder
            End If

            PropertyEditor.Visible = True
        Else
            ' Unchecking writes the edited string back to the real connection.
            ConnectionData.Connection.SetConnectionString(ConnectionData.Connection.Provider.ProviderName, _
                                                          ConnectionStringBuilder.ConnectionString)

            PropertyEditor.Visible = False

        End If
    End Sub

    ''' <summary>
    ''' Lazy property editor creator
    ''' </summary>
    Private Sub CreatePropertyEditor()
        If PropertyEditor Is Nothing Then
            PropertyEditor = New PropertyGrid()
            PropertyEditor.Dock = DockStyle.Fill
            PropertyEditor.Location = New System.Drawing.Point(0, 0)
            PropertyEditor.Name = "PropertyEditor"
            PropertyEditor.ToolbarVisible = False

            ' Docked Fill and brought to the front, so it covers the fields while visible. It is
            ' created once and then shown or hidden.
            PanelTop.Controls.Add(PropertyEditor)
            PropertyEditor.BringToFront()

            AddHandler PropertyEditor.SelectedGridItemChanged, AddressOf PropertyGrid_SelectedGridItemChanged
        End If
    End Sub

    ''' <summary>
    ''' Updates the connection status when the property is changed by PropertyEditor
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub PropertyGrid_SelectedGridItemChanged(ByVal sender As System.Object, _
                                                     ByVal e As System.Windows.Forms.SelectedGridItemChangedEventArgs)


        ' The grid has no value-changed hook here, so a change of the selected item is used to
        ' notice edits. The ordinal comparison skips work when the string is unchanged.
        If Not PropertyEditor.Visible Then
            Return
        End If

        If Not String.Equals(LastConnectionStringBuilderValue, _
                             ConnectionStringBuilder.ConnectionString, _
                             StringComparison.Ordinal) Then

            LastConnectionStringBuilderValue = ConnectionStringBuilder.ConnectionString

            ' The edit is tested on a copy only. The real connection receives the builder string
            ' on Test Connection, Confirm or unchecking Properties.
            Dim connection As DbObjectConnection = GetTestConnection()
            connection.SetConnectionString(ConnectionData.Connection.Provider.ProviderName, _
                                           ConnectionStringBuilder.ConnectionString)
            UpdateTestedConnectionStatus(connection)

            With connection
                ' The same rule as DatabaseEnabled, applied to the connection string edited in the
                ' grid.
                ComboBoxDatabase.Enabled = .Provider.Server.IsDatabaseSupported AndAlso _
                                                      String.IsNullOrEmpty(.Provider.DsnDatabase) AndAlso _
                                                      .IsServerCredentialsOk AndAlso _
                                                      IsDatabaseSelected
            End With

        End If

    End Sub

    ''' <summary>
    ''' Used with BeginInvoke to post DatabaseError.
    ''' </summary>
    Private Delegate Sub InvokeDelegate()

End Class
