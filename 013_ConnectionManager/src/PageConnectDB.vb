' Drives a wizard page where the user enters the server, authentication and database or file name
' for the connection held in ConnectionData.Connection, and decides whether the step is complete.
' Controls are data-bound both to the connection object and to computed properties of the page.
' The page raises PropertyChanged, so the Enabled and Checked states of those controls follow the
' connection. Edits arrive in Connection_PropertyChanged, which refreshes those bindings and calls
' UpdateConnectionStatus. That method consults the TestedConnectionStrings cache and otherwise
' runs a short live test through DbLoader. Reload must run before the page is used: it binds the
' controls on first use, fills the server and database lists, and builds the provider's connection
' string builder for the optional property grid.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.ComponentModel
Imports System.Data.Common
Imports System.Text
Imports System.Globalization

''' <summary>
''' Implements INotifyPropertyChanged so that its own computed properties can serve as binding
''' sources for the controls it hosts.
''' </summary>
Public Class PageConnectDB
    Implements INotifyPropertyChanged

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Server type for which the server list was last filled; Reload compares against it to decide
    ''' whether the list must be refilled.
    ''' </summary>
    Private LastServerType As DbServerType = DbServerType.NotInitialized

    ''' <summary>
    ''' Created on first access through DebugStringBuilder and shared by every instance; only
    ''' LogConnectionStringResults appends to it.
    ''' </summary>
    Private Shared _DebugStringBuilder As StringBuilder
    ''' <summary>
    ''' Switch read by LogConnectionStringResults; the default value "1" makes it enabled unless the
    ''' application configuration sets it otherwise.
    ''' </summary>
    Friend Shared DebugSwitch As New BooleanSwitch("DebugConnectDB", "Debug ConnectDB", "1")
    <CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Friend Shared ReadOnly Property DebugStringBuilder() As StringBuilder
        Get
            If _DebugStringBuilder Is Nothing Then
                _DebugStringBuilder = New StringBuilder()
            End If
            Return _DebugStringBuilder
        End Get
    End Property
    ''' <summary>
    ''' Because of the Conditional attribute, calls to this method are compiled only into DEBUG
    ''' builds; when the switch is on, it appends the message, the current connection string and
    ''' StepComplete as one line.
    ''' </summary>
    <Conditional("DEBUG"), CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Friend Sub LogConnectionStringResults(ByVal message As String _
                                          , ByVal connection As DbObjectConnection)
        If DebugSwitch.Enabled Then
            DebugStringBuilder.AppendLine(String.Format(CultureInfo.InvariantCulture, "{0} {1} {2}", message, connection.ExcelConnectionString, StepComplete))
        End If
    End Sub

    ''' <summary>
    ''' Database and FileName keep whichever value was hidden when the user switched between
    ''' database mode and file mode, so ChangeDatabaseFileName can restore it on switching back.
    ''' </summary>
    Private Database As String
    Private FileName As String
    ''' <summary>
    ''' Backing flag shared by IsDatabaseSelected and IsFileNameSelected, which always report
    ''' opposite values; SetFormControls assigns it directly to avoid the swap done by the property
    ''' setters.
    ''' </summary>
    Private _IsDatabaseSelected As Boolean

    ''' <summary>
    ''' Cache of test results keyed by the full connection string; TestConnection adds or overwrites
    ''' entries and nothing here removes them, so a cached failure stays until another
    ''' TestConnection call, for example from the Test button, overwrites it.
    ''' </summary>
    Private TestedConnectionStrings As New Dictionary(Of String, DbExecuteStatus)

    ''' <summary>
    ''' Lists bound as DataSource of the server and database combo boxes; they are cleared and
    ''' refilled in place so the bindings stay attached to the same objects.
    ''' </summary>
    Private _ServerList As New BindingList(Of String)
    Private _DatabaseList As New BindingList(Of String)
    ''' <summary>
    ''' Snapshot of the connection used for the last database list fill; FillDatabaseList and
    ''' FillInitialDatabaseList compare against it to skip reloading when nothing relevant changed.
    ''' </summary>
    Private LastFillDatabaseConnection As New DbObjectConnection

    ''' <summary>
    ''' Created by CreatePropertyEditor the first time the Properties button is clicked, and Nothing
    ''' until then.
    ''' </summary>
    Private PropertyEditor As PropertyGrid
    ''' <summary>
    ''' Provider-specific builder created in Reload; it is Nothing when no factory could be
    ''' obtained, and the Properties button is then disabled.
    ''' </summary>
    Private ConnectionStringBuilder As DbConnectionStringBuilder
    ''' <summary>
    ''' Connection string that the property grid showed at the last check;
    ''' PropertyGrid_SelectedGridItemChanged compares against it to notice that the user edited a
    ''' property.
    ''' </summary>
    Private LastConnectionStringBuilderValue As String = Nothing

#Region " Reset "
    Friend Overrides Sub AutoResize()
    End Sub

    ''' <summary>
    ''' While the property grid is active, its builder holds the user's edits, so they are written
    ''' to the connection before the status is recomputed; the returned StepComplete decides whether
    ''' the wizard may continue.
    ''' </summary>
    Friend Overrides Function Confirm() As Boolean
        If ButtonProperties.Checked Then
            ConnectionData.Connection.SetConnectionString(ConnectionData.Connection.Provider.ProviderName, Me.ConnectionStringBuilder.ConnectionString)
        End If
        UpdateConnectionStatus()
        Return StepComplete
    End Function

    ''' <summary>
    ''' Saves the current database and file name so a later mode switch can restore them, then
    ''' rebinds, refills and re-evaluates. The server list is refilled before SetFormControls reads
    ''' the provider flags. The property grid is closed on every reload, and a new builder is
    ''' created for the possibly different provider.
    ''' </summary>
    Friend Overrides Sub Reload()

        Database = ConnectionData.Connection.Database
        FileName = ConnectionData.Connection.FileName

        Dim serversReloaded As Boolean = False
        ' An empty DataBindings collection on the server combo box means BindControls has not run
        ' yet; it must run only once, because adding a second binding to the same control property
        ' throws.
        If ComboBoxServer.DataBindings.Count = 0 Then
            ' first run, bind controls to the data object
            BindControls()
            serversReloaded = True
        ElseIf LastServerType <> ConnectionData.Connection.Provider.Server.ServerType _
            OrElse ConnectionData.Connection.Provider.IsDsn Then
            ' DSN providers also refill on every reload, whatever their server type.
            serversReloaded = True
        End If
        If serversReloaded Then
            FillServerList()
            LastServerType = ConnectionData.Connection.Provider.Server.ServerType
        End If

        SetFormControls()
        UpdateConnectionStatus()

        ComboBoxServer.Text = ConnectionData.Connection.Server

        If ButtonProperties.Checked Then
            ButtonProperties.Checked = False
            ' ReSharper disable AssignNullToNotNullAttribute
            PropertyEditor.Visible = False
            PropertyEditor.SelectedObject = Nothing
            ' ReSharper restore AssignNullToNotNullAttribute
        End If

        ' Any failure to get a factory for the provider name leaves the builder Nothing instead of
        ' failing the reload.
        Try
            Dim factory As DbProviderFactory = DbProviderFactories.GetFactory(ConnectionData.Connection.Provider.ProviderName)
            ConnectionStringBuilder = factory.CreateConnectionStringBuilder()
        Catch ex As System.Exception
            ConnectionStringBuilder = Nothing
        End Try
        ButtonProperties.Enabled = ConnectionStringBuilder IsNot Nothing

        ' For IsText servers the wizard has no step after this page.
        Me.HasNextStep = Not ConnectionData.Connection.Provider.Server.IsText
    End Sub
#End Region

    ''' <summary>
    ''' Each time the page becomes visible, the parent form shrinks to its minimum size; focus goes
    ''' to the server box only when that box is enabled.
    ''' </summary>
    Private Sub PageConnectDB_VisibleChanged(ByVal sender As Object _
                                             , ByVal e As EventArgs) Handles Me.VisibleChanged
        If Visible Then
            ParentForm.Size = ParentForm.MinimumSize
        End If
        LinkLabelConnectionExamples.TabStop = False
        If ComboBoxServer.Enabled Then
            ComboBoxServer.Select()
        End If
    End Sub

#Region " BindControls "
    ''' <summary>
    ''' Two kinds of bindings are set up. Values such as Server, UserName and Database bind to
    ''' ConnectionData.Connection. Checked and Enabled states bind to computed properties of this
    ''' page with OnPropertyChanged, so a change is pushed to the source at once. Both radio pairs
    ''' bind to complementary properties that work on the same underlying state.
    ''' </summary>
    Private Sub BindControls()
        ComboBoxServer.DataSource = Me.ServerList
        ComboBoxServer.DataBindings.Add("Text", ConnectionData.Connection, "Server")

        RadioButtonWindowsAuth.DataBindings.Add("Checked", ConnectionData.Connection, "IntegratedSecurity", True, DataSourceUpdateMode.OnPropertyChanged)
        RadioButtonNativeAuth.DataBindings.Add("Checked", Me, "IsNativeSecurity", True, DataSourceUpdateMode.OnPropertyChanged)

        TextBoxUserName.DataBindings.Add("Text", ConnectionData.Connection, "UserName")
        TextBoxPassword.DataBindings.Add("Text", ConnectionData.Connection, "Password")
        TextBoxUserName.DataBindings.Add("Enabled", Me, "UserNameEnabled", True, DataSourceUpdateMode.OnPropertyChanged)
        TextBoxPassword.DataBindings.Add("Enabled", Me, "PasswordEnabled", True, DataSourceUpdateMode.OnPropertyChanged)

        RadioButtonDatabase.DataBindings.Add("Checked", Me, "IsDatabaseSelected", True, DataSourceUpdateMode.OnPropertyChanged)
        RadioButtonFileName.DataBindings.Add("Checked", Me, "IsFileNameSelected", True, DataSourceUpdateMode.OnPropertyChanged)

        ComboBoxDatabase.DataSource = Me.DatabaseList
        ComboBoxDatabase.DataBindings.Add("Text", ConnectionData.Connection, "Database")
        ComboBoxDatabase.DataBindings.Add("Enabled", Me, "DatabaseEnabled", True, DataSourceUpdateMode.OnPropertyChanged)
        TextBoxFileName.DataBindings.Add("Text", ConnectionData.Connection, "FileName")
        TextBoxFileName.DataBindings.Add("Enabled", Me, "FileNameEnabled", True, DataSourceUpdateMode.OnPropertyChanged)
    End Sub
#End Region

#Region " SetFormControls - change visibility and formatting of form controls"
    ''' <summary>
    ''' Removing the handler before adding it keeps exactly one subscription even though this runs
    ''' on every Reload; RemoveHandler on a handler that is not attached does nothing.
    ''' </summary>
    Private Sub SetFormControls()
        RemoveHandler ConnectionData.Connection.PropertyChanged, AddressOf Connection_PropertyChanged
        AddHandler ConnectionData.Connection.PropertyChanged, AddressOf Connection_PropertyChanged

        Dim server As DbServer = ConnectionData.Connection.Provider.Server

        ComboBoxServer.Enabled = Me.ServerEnabled
        ' The text is editable only when the server can be changed; otherwise the box shows list
        ' items only.
        ComboBoxServer.DropDownStyle = If(ComboBoxServer.Enabled, ComboBoxStyle.DropDown, ComboBoxStyle.DropDownList)

        RadioButtonWindowsAuth.Enabled = Me.IntegratedSecurityEnabled
        RadioButtonNativeAuth.Enabled = Me.NativeSecurityEnabled

        PanelDatabaseLabels.Visible = server.IsDatabaseSupported OrElse server.IsFileNameSupported
        RadioButtonFileName.Visible = server.IsFileNameSupported

        ' The database/file choice is offered only when the server supports both. For a DSN it is
        ' offered only when the DSN does not already name a database, and the file radio button
        ' follows the same rule.
        RadioButtonDatabase.Enabled = server.IsDatabaseSupported AndAlso server.IsFileNameSupported _
            AndAlso (Not ConnectionData.Connection.Provider.IsDsn OrElse String.IsNullOrEmpty(ConnectionData.Connection.Provider.DsnDatabase))
        RadioButtonFileName.Enabled = RadioButtonDatabase.Enabled

        ComboBoxDatabase.Enabled = server.IsDatabaseSupported
        ComboBoxDatabase.Visible = server.IsDatabaseSupported

        TextBoxFileName.Visible = server.IsFileNameSupported
        ButtonBrowse.Visible = server.IsFileNameSupported

        ' The mode flag is set directly rather than through IsDatabaseSelected, so the stored
        ' database and file name are not swapped here. Example: a server supporting both with
        ' FileName "a.sdf" starts in file mode; with an empty FileName it starts in database mode.
        If Not server.IsDatabaseSupported AndAlso Not server.IsFileNameSupported Then
            ' RadioButtons are not enabled
        ElseIf server.IsDatabaseSupported AndAlso server.IsFileNameSupported Then
            ' use IsDatabase only when the server supports both database and filename
            _IsDatabaseSelected = String.IsNullOrEmpty(ConnectionData.Connection.FileName)
        ElseIf server.IsFileNameSupported Then
            ' file name only
            _IsDatabaseSelected = False
        Else
            ' database only
            _IsDatabaseSelected = True
        End If

        ' Discoverable servers accept only names from the queried list; the others let the user
        ' type a database name.
        If server.IsDatabaseDiscoverable Then
            ' MSSQL_OLEDB
            ComboBoxDatabase.DropDownStyle = ComboBoxStyle.DropDownList
        Else
            ' MSSQL_Native
            ComboBoxDatabase.DropDownStyle = ComboBoxStyle.DropDown
        End If

        ' Only SqlServerCE servers can create a new database file from this page.
        ButtonCreateDatabase.Visible = server.ServerType = DbServerType.SqlServerCE

        ' Bindings are re-read last, so the radio buttons and Enabled states reflect the flags
        ' just set.
        UpdateBindedControls()
    End Sub

    ''' <summary>
    ''' Forces each binding whose source is this page or a DbServer to read its source property
    ''' again, because computed properties such as UserNameEnabled change without raising their own
    ''' notifications. Only direct child controls of the page are visited, and bindings to the
    ''' connection object are left alone.
    ''' </summary>
    Private Sub UpdateBindedControls()
        For Each childControl As Control In Controls
            For Each controlBinding As Binding In childControl.DataBindings
                If controlBinding.DataSource Is Nothing Then
                ElseIf controlBinding.DataSource Is Me Then
                    controlBinding.ReadValue()
                ElseIf TypeOf controlBinding.DataSource Is DbServer Then
                    controlBinding.ReadValue()
                End If
            Next
        Next
    End Sub

#End Region

#Region " property changed "
    ''' <summary>
    ''' Raised for IsDatabaseSelected, IsFileNameSelected and IsNativeSecurity; the other bound
    ''' properties of the page are refreshed through UpdateBindedControls instead.
    ''' </summary>
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    Protected Sub NotifyPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Reacts to property changes of the shared connection once SetFormControls has subscribed;
    ''' changes are ignored for IsOData and IsText servers, so no connection test runs for them.
    ''' </summary>
    Private Sub Connection_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        If ConnectionData.Connection.Provider.Server.IsOData Then
            Exit Sub
        End If
        If ConnectionData.Connection.Provider.Server.IsText Then
            Exit Sub
        End If
        Select Case e.PropertyName
            ' These properties affect which controls are enabled and whether the credentials are
            ' complete, so the bindings are refreshed before the status, which may run a live
            ' test, is recomputed.
            Case "Server", "Password", "FileName", "IntegratedSecurity"
                UpdateBindedControls()
                UpdateConnectionStatus()
            Case "UserName"
                With ConnectionData.Connection
                    ' A newly entered user name with no password lets the helper look up a saved
                    ' password for that connection.
                    If Not String.IsNullOrEmpty(.UserName) AndAlso String.IsNullOrEmpty(.Password) Then
                        ConnectionData.Helper.FindUserPassword(ConnectionData.Connection)
                    End If
                End With
                UpdateBindedControls()
                UpdateConnectionStatus()
            Case "Database"
                ' In list mode the database is committed through
                ' ComboBoxDatabase_SelectionChangeCommitted, which retests on its own, so the
                ' bound text change is ignored here; in typing mode every change retests.
                If ComboBoxDatabase.DropDownStyle = ComboBoxStyle.DropDownList Then
                Else
                    UpdateConnectionStatus()
                End If
            ' A whole connection string was applied. Its database is added to the list if missing,
            ' and the authentication radio is refreshed. The mode then follows whether a file name
            ' is present; this goes through the setter, so the stored values are swapped if the
            ' mode changes.
            Case "DatabaseConnectionString"
                If Not String.IsNullOrEmpty(ConnectionData.Connection.Database) Then
                    If _DatabaseList.IndexOf(ConnectionData.Connection.Database) < 0 Then
                        _DatabaseList.Add(ConnectionData.Connection.Database)
                    End If
                End If
                NotifyPropertyChanged("IsNativeSecurity")
                Me.IsDatabaseSelected = String.IsNullOrEmpty(ConnectionData.Connection.FileName)
                UpdateBindedControls()
                UpdateConnectionStatus()
        End Select
    End Sub
#End Region

    ''' <summary>
    ''' Editable only when the server type takes a server name and the DSN does not supply one.
    ''' </summary>
    Public ReadOnly Property ServerEnabled() As Boolean
        Get
            Dim provider As DbProvider = ConnectionData.Connection.Provider
            Return provider.Server.IsServerSupported AndAlso String.IsNullOrEmpty(provider.DsnServer)
        End Get
    End Property

    ''' <summary>
    ''' For a DSN, the authentication choice is open only when the DSN itself uses a user name and
    ''' password rather than integrated security; NativeSecurityEnabled applies the same DSN rule.
    ''' </summary>
    Public ReadOnly Property IntegratedSecurityEnabled() As Boolean
        Get
            Dim provider As DbProvider = ConnectionData.Connection.Provider
            Return provider.Server.IsIntegratedSecuritySupported _
                AndAlso (Not provider.IsDsn _
                         OrElse (Not provider.DsnIntegratedSecurity AndAlso Not String.IsNullOrEmpty(provider.DsnUserName) AndAlso Not String.IsNullOrEmpty(provider.DsnPassword)))
        End Get
    End Property

    Public ReadOnly Property NativeSecurityEnabled() As Boolean
        Get
            Dim provider As DbProvider = ConnectionData.Connection.Provider
            Return (provider.Server.IsUserNameSupported OrElse provider.Server.IsPasswordSupported) _
                       AndAlso (Not provider.IsDsn OrElse (Not provider.DsnIntegratedSecurity AndAlso Not String.IsNullOrEmpty(provider.DsnUserName) AndAlso Not String.IsNullOrEmpty(provider.DsnPassword)))
        End Get
    End Property

    ''' <summary>
    ''' Each credential box is disabled under integrated security, when the server does not use that
    ''' value, or when the DSN already supplies it.
    ''' </summary>
    Public ReadOnly Property UserNameEnabled() As Boolean
        Get
            Dim connection As DbObjectConnection = ConnectionData.Connection
            Return Not connection.IntegratedSecurity AndAlso connection.Provider.Server.IsUserNameSupported AndAlso String.IsNullOrEmpty(connection.Provider.DsnUserName)
        End Get
    End Property

    Public ReadOnly Property PasswordEnabled() As Boolean
        Get
            Dim connection As DbObjectConnection = ConnectionData.Connection
            Return Not connection.IntegratedSecurity AndAlso connection.Provider.Server.IsPasswordSupported AndAlso String.IsNullOrEmpty(connection.Provider.DsnPassword)
        End Get
    End Property

    ''' <summary>
    ''' The database box also requires IsServerCredentialsOk, so a list can be requested only once
    ''' server and credentials are filled in, and it stays disabled in file mode.
    ''' </summary>
    Public ReadOnly Property DatabaseEnabled() As Boolean
        Get
            Dim connection As DbObjectConnection = ConnectionData.Connection
            Return connection.Provider.Server.IsDatabaseSupported AndAlso String.IsNullOrEmpty(connection.Provider.DsnDatabase) AndAlso connection.IsServerCredentialsOk AndAlso IsDatabaseSelected
        End Get
    End Property
    Public ReadOnly Property FileNameEnabled() As Boolean
        Get
            Dim connection As DbObjectConnection = ConnectionData.Connection
            Return connection.Provider.Server.IsFileNameSupported AndAlso IsFileNameSelected
        End Get
    End Property

    ''' <summary>
    ''' Swaps the connection between the two modes and keeps the hidden value in a field. Example:
    ''' in database mode with Database "Sales", choosing file mode saves "Sales", clears the combo
    ''' selection and Database, and restores the earlier FileName. Switching back saves the file
    ''' name, restores "Sales" and clears FileName.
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
    ''' The guard makes an assignment of the current value do nothing; without it, a second swap in
    ''' the same mode would overwrite the stored value with the one just cleared.
    ''' </summary>
    Public Property IsDatabaseSelected() As Boolean
        Get
            Return _IsDatabaseSelected
        End Get
        Set(ByVal value As Boolean)
            If _IsDatabaseSelected = value Then
                Exit Property
            End If
            _IsDatabaseSelected = value
            ChangeDatabaseFileName()
            NotifyPropertyChanged("IsDatabaseSelected")
            UpdateTestedConnectionStatus()
        End Set
    End Property

    ''' <summary>
    ''' Mirror of IsDatabaseSelected on the same flag; the guard exits when the flag already equals
    ''' the negation of value.
    ''' </summary>
    Public Property IsFileNameSelected() As Boolean
        Get
            Return Not _IsDatabaseSelected
        End Get
        Set(ByVal value As Boolean)
            If _IsDatabaseSelected <> value Then
                Exit Property
            End If
            _IsDatabaseSelected = Not value
            ChangeDatabaseFileName()
            NotifyPropertyChanged("IsFileNameSelected")
            UpdateTestedConnectionStatus()
        End Set
    End Property

    ''' <summary>
    ''' Inverse view of IntegratedSecurity for the second radio button; the connection is changed,
    ''' and the notification raised, only when the value actually differs.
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

    Private Sub UpdateTestedConnectionStatus()
        UpdateTestedConnectionStatus(ConnectionData.Connection)
    End Sub
    ''' <summary>
    ''' Cache-only check that does not contact the server. StepComplete becomes True only when the
    ''' credentials are complete and this exact connection string was tested before with status Ok.
    ''' The TextChanged handlers pass a probe copy, so typing updates the flag without writing to
    ''' the connection.
    ''' </summary>
    Private Sub UpdateTestedConnectionStatus(ByVal connection As DbObjectConnection)
        Dim status As DbExecuteStatus = DbExecuteStatus.NotInitialized
        StepComplete = connection.IsDatabaseCredentialsOk AndAlso TestedConnectionStrings.TryGetValue(connection.ExcelConnectionString, status) AndAlso status = DbExecuteStatus.Ok
    End Sub

    ''' <summary>
    ''' Full status check used after committed edits. A cached failure returns False at once without
    ''' retesting, and incomplete credentials return False. Otherwise a live test with timeout 5
    ''' runs, and TestConnection caches its result.
    ''' </summary>
    Private Sub UpdateConnectionStatus()
        Dim status As DbExecuteStatus = DbExecuteStatus.NotInitialized

        ' An empty connection string sets False but does not return; if it gets past the
        ' credentials check, TestConnection answers BadConnectionString without contacting the
        ' server.
        If String.IsNullOrEmpty(ConnectionData.Connection.ExcelConnectionString) Then
            StepComplete = False
        ElseIf TestedConnectionStrings.TryGetValue(ConnectionData.Connection.ExcelConnectionString, status) _
            AndAlso status <> DbExecuteStatus.Ok Then
            StepComplete = False
            Exit Sub
        End If
        If Not ConnectionData.Connection.IsDatabaseCredentialsOk Then
            StepComplete = False
            Exit Sub
        End If

        status = TestConnection(False, 5)
        StepComplete = ConnectionData.Connection.IsDatabaseCredentialsOk AndAlso status = DbExecuteStatus.Ok

        ' A server that connected successfully is put at the top of the list, or added to an empty
        ' list, and selected.
        If StepComplete Then
            If Not String.IsNullOrEmpty(ConnectionData.Connection.Server) AndAlso ServerList.IndexOf(ConnectionData.Connection.Server) < 0 Then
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
    ''' Runs DbLoader.TestConnection with a wait cursor and stores the result under the connection
    ''' string. The cursor is reset in Finally even if the test throws, and an exception leaves no
    ''' cache entry. An empty string returns BadConnectionString without testing or caching.
    ''' </summary>
    Private Function TestConnection(ByVal force As Boolean _
                                    , ByVal connectionTimeout As Integer) As DbExecuteStatus
        If String.IsNullOrEmpty(ConnectionData.Connection.ExcelConnectionString) Then
            Return DbExecuteStatus.BadConnectionString
        End If
        Dim status As DbExecuteStatus = DbExecuteStatus.NotInitialized
        Cursor = Cursors.WaitCursor
        Try
            status = DbLoader.TestConnection(ConnectionData.Connection, force, connectionTimeout)
        Finally
            Cursor = Cursors.Default
        End Try
        TestedConnectionStrings(ConnectionData.Connection.ExcelConnectionString) = status
        Return status
    End Function

    ''' <summary>
    ''' Builds the message for the last DbLoader result: the loader's own message, plus a localized
    ''' hint for SysNotSupported, BracketsNotSupported, SqlError and GeneralError; any other status
    ''' gets the loader message only.
    ''' </summary>
    Friend Shared Function ConnectionStatusMessage() As String
        Dim msg As New StringBuilder
        msg.AppendLine(DbLoader.LastMessage)
        Select Case DbLoader.LastStatus
            Case DbExecuteStatus.SysNotSupported
                msg.AppendLine()
                msg.AppendLine(LocalizationManager.GetString("Microsoft Excel does not support connection as SYS with SYSDBA or SYSOPER.\r\nYou may connect as SYSTEM."))
            Case DbExecuteStatus.BracketsNotSupported
                msg.AppendLine()
                msg.AppendLine(LocalizationManager.GetString("Microsoft Excel has the brackets in the installation path:\r\n{0}\r\n\r\nThe Oracle Database provider does not work in this environment.\r\nSee the help to fix this issue.", DbLoader.ExecutablePath))
            Case DbExecuteStatus.SqlError
                msg.AppendLine()
                msg.AppendLine(LocalizationManager.GetString("Please contact SaveToDB developers about this issue."))
            Case DbExecuteStatus.GeneralError
                msg.AppendLine()
                msg.AppendLine(LocalizationManager.GetString("Please contact SaveToDB developers about this issue."))
        End Select
        Return msg.ToString
    End Function

    ''' <summary>
    ''' Shows the change-password dialog for the current provider and connection string. It returns
    ''' True only when the user confirms, and in that case the new password is stored on the
    ''' connection. The form is disposed whichever way the dialog ends.
    ''' </summary>
    Private Function RunFormChangePassword() As Boolean
        Dim form As FormChangePassword = Nothing
        Try
            form = New FormChangePassword
            form.ProviderName = ConnectionData.Connection.DatabaseProvider.ProviderName
            form.ConnectionString = ConnectionData.Connection.DatabaseConnectionString

            If form.ShowDialog = DialogResult.OK Then
                ConnectionData.Connection.Password = form.Password
                Return True
            Else
                Return False
            End If
        Finally
            If form IsNot Nothing Then
                form.Dispose()
            End If
        End Try
    End Function

    Private Sub ButtonBrowse_Click(ByVal sender As Object _
                                   , ByVal e As System.EventArgs) Handles ButtonBrowse.Click
        Dim file As String = TextBoxFileName.Text
        OpenFileDialog1.FileName = file

        ' An initial directory that is already set is kept. Otherwise an empty file name, one with
        ' invalid path characters or one without a directory part falls back to
        ' ConnectionData.InitialDirectory. Any other file name uses its own directory.
        If Not String.IsNullOrEmpty(OpenFileDialog1.InitialDirectory) Then
        ElseIf Not (Not String.IsNullOrEmpty(file) AndAlso file.IndexOfAny(IO.Path.GetInvalidPathChars()) < 0) _
            OrElse String.IsNullOrEmpty(IO.Path.GetDirectoryName(file)) Then
            ' MS Access can link multiple files, and the OpenFileDialog on Vista
            ' can insert the file links in the filename
            ' We cannot tell the initial directory from the invalid filename,
            ' so just use the InitialDirectory property of the workbook
            OpenFileDialog1.InitialDirectory = ConnectionData.InitialDirectory
        Else
            OpenFileDialog1.InitialDirectory = IO.Path.GetDirectoryName(file)
        End If

        OpenFileDialog1.Filter = LocalizationManager.GetString(ConnectionData.Connection.Provider.Server.FileNameFilter)
        ' Preselects the filter whose pattern matches the current file's extension; see
        ' GetFilterIndex.
        OpenFileDialog1.FilterIndex = GetFilterIndex(OpenFileDialog1.Filter, OpenFileDialog1.FileName)
        OpenFileDialog1.RestoreDirectory = False
        OpenFileDialog1.Multiselect = False
        OpenFileDialog1.CheckFileExists = True
        OpenFileDialog1.ValidateNames = False

        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            file = OpenFileDialog1.FileName
            ' Files inside ConnectionData.InitialDirectory are stored by name only, unless
            ' KeepDatabasePath is set. The second comparison covers a drive root: with
            ' InitialDirectory "C:" and file "C:\a.mdb", GetDirectoryName returns "C:\".
            If (IO.Path.GetDirectoryName(file) = ConnectionData.InitialDirectory _
                    OrElse IO.Path.GetDirectoryName(file) = ConnectionData.InitialDirectory & "\") _
                    AndAlso Not ConnectionData.KeepDatabasePath Then
                FileName = IO.Path.GetFileName(file)
            Else
                FileName = file
            End If
            TextBoxFileName.Text = FileName
            ' Switching to file mode first lets the swap run before the connection receives the
            ' new file name.
            IsFileNameSelected = True
            ConnectionData.Connection.FileName = FileName
        End If
    End Sub

    ''' <summary>
    ''' Returns the 1-based index of the filter whose pattern contains the file's extension, else
    ''' the first pattern containing "*.*", else 1. Entries alternate description and pattern, so
    ''' patterns sit at odd split indices and index i maps to (i + 1) \ 2. Example: "Data
    ''' (*.dat)|*.dat|All (*.*)|*.*" with "x.txt" finds no ".txt", then finds "*.*" at index 3 and
    ''' returns 2.
    ''' </summary>
    Friend Shared Function GetFilterIndex(ByVal filter As String _
                                          , ByVal fileName As String) As Integer
        If (Not String.IsNullOrEmpty(filter) AndAlso Not String.IsNullOrEmpty(fileName)) Then
            ' set Filter Index to match the file extension
            Dim split As String() = filter.Split(New String() {"|"}, StringSplitOptions.None)
            ' A file name without an extension gives an empty string, which IndexOf finds at
            ' position 0, so the first pattern is returned.
            Dim fileExtension As String = IO.Path.GetExtension(fileName)
            For i As Integer = 1 To split.Length - 1 Step 2
                If split(i).IndexOf(fileExtension, StringComparison.OrdinalIgnoreCase) >= 0 Then
                    Return (i + 1) \ 2
                End If
            Next
            fileExtension = "*.*"
            For i As Integer = 1 To split.Length - 1 Step 2
                If split(i).IndexOf(fileExtension, StringComparison.OrdinalIgnoreCase) >= 0 Then
                    Return (i + 1) \ 2
                End If
            Next
        End If
        Return 1
    End Function

    ''' <summary>
    ''' Lets the user create a SqlServerCE database file. On success, the new file name and password
    ''' go into the text boxes, file mode is selected and the connection gets the file name.
    ''' Argument, IO and other system exceptions are shown as warnings, and Finally disposes the
    ''' form, also after Cancel.
    ''' </summary>
    Private Sub ButtonCreateDatabase_Click(ByVal sender As Object _
                                           , ByVal e As EventArgs) Handles ButtonCreateDatabase.Click

        Dim form As New FormCreateSqlServerCeDatabase
        Try
            form.Provider = ConnectionData.Connection.Provider
            form.FileName = TextBoxFileName.Text
            form.InitialDirectory = ConnectionData.InitialDirectory
            If form.ShowDialog() = DialogResult.Cancel Then
                Exit Sub
            End If
            FileName = form.FileName
            TextBoxFileName.Text = FileName
            TextBoxPassword.Text = form.Password
            IsFileNameSelected = True
            ConnectionData.Connection.FileName = FileName
        Catch ex As ArgumentException
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        Catch ex As IO.IOException
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        Catch ex As SystemException
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        Finally
            form.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Explicit test: applies pending property-grid edits, then forces a test with the configured
    ''' timeout; StepComplete is set from the final status and the outcome is shown to the user.
    ''' </summary>
    Private Sub ButtonTestConnection_Click(ByVal sender As Object _
                                           , ByVal e As EventArgs) Handles ButtonTestConnection.Click
        If ButtonProperties.Checked Then
            ConnectionData.Connection.SetConnectionString(ConnectionData.Connection.Provider.ProviderName, Me.ConnectionStringBuilder.ConnectionString)
        End If

        Dim status As DbExecuteStatus = TestConnection(True, ConnectionData.ConnectionTimeout)

        ' An expired password opens the change dialog, and a confirmed change gets exactly one
        ' retest.
        If status = DbExecuteStatus.PasswordExpired Then
            If RunFormChangePassword() Then
                status = TestConnection(True, ConnectionData.ConnectionTimeout)
            End If
        End If

        StepComplete = ConnectionData.Connection.IsDatabaseCredentialsOk AndAlso status = DbExecuteStatus.Ok
        If status = DbExecuteStatus.Ok Then
            MsgBox(LocalizationManager.GetString("Test connection succeeded."), MsgBoxStyle.Information, ParentForm.Text)
        Else
            MsgBox(ConnectionStatusMessage, MsgBoxStyle.Exclamation, ParentForm.Text)
        End If
    End Sub

    Private Sub LinkLabelConnectionExamples_LinkClicked(ByVal sender As Object _
                                                        , ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabelConnectionExamples.LinkClicked
        ShowHelp.Invoke()
    End Sub

#Region " fill the list of servers "
    Friend ReadOnly Property ServerList() As BindingList(Of String)
        Get
            Return _ServerList
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the server list from the helper without duplicates and keeps the current server's
    ''' display name at the top; with no current server, the first listed entry is taken. Credential
    ''' completeness is read before the list can change the server. Only when it was incomplete does
    ''' the helper look up a saved connection string. Default authentication is applied next, and
    ''' then the database list is refreshed.
    ''' </summary>
    Friend Sub FillServerList()
        Dim searchServerConnection As Boolean = Not ConnectionData.Connection.IsDatabaseCredentialsOk

        ServerList.Clear()
        For Each value As String In ConnectionData.Helper.GetServerList(ConnectionData.Connection.Provider.Server)
            If ServerList.IndexOf(value) < 0 Then
                ServerList.Add(value)
            End If
        Next
        If Not String.IsNullOrEmpty(ConnectionData.Connection.Server) Then
            If ServerList.Count = 0 Then
                ServerList.Add(ConnectionData.Connection.ServerDisplayName)
            ElseIf ServerList.IndexOf(ConnectionData.Connection.ServerDisplayName) < 0 Then
                ServerList.Insert(0, ConnectionData.Connection.ServerDisplayName)
            End If
        Else
            If ServerList.Count > 0 Then
                ConnectionData.Connection.Server = ServerList(0)
            End If
        End If

        If searchServerConnection Then
            ConnectionData.Helper.FindServerConnectionString(ConnectionData.Connection)
        End If

        ' IsSqlAzure connections always get native authentication; other servers switch to
        ' integrated security only when they support it, default to it and no user name is set.
        If ConnectionData.Connection.IsSqlAzure Then
            ConnectionData.Connection.IntegratedSecurity = False
        ElseIf ConnectionData.Connection.Provider.Server.IsIntegratedSecuritySupported _
            AndAlso ConnectionData.Connection.Provider.Server.IsIntegratedSecurityByDefault _
            AndAlso String.IsNullOrEmpty(ConnectionData.Connection.UserName) Then
            ConnectionData.Connection.IntegratedSecurity = True
        End If

        If Not ConnectionData.Connection.Provider.Server.IsDatabaseDiscoverable _
                AndAlso ConnectionData.Connection.IsServerCredentialsOk Then
            ' MySql
            FillDatabaseList()
        Else
            FillInitialDatabaseList()
        End If
    End Sub
#End Region

#Region " fill the list of databases "
    Friend ReadOnly Property DatabaseList() As BindingList(Of String)
        Get
            Return _DatabaseList
        End Get
    End Property

    ''' <summary>
    ''' Cheap refill that queries nothing: the list holds at most the current database. Copying
    ''' Database into the snapshot first makes the comparison ignore the database name, so the list
    ''' is rebuilt only when another part of the connection changed. Clearing the snapshot's
    ''' connection string afterwards makes the next FillDatabaseList reload instead of skipping.
    ''' </summary>
    Private Sub FillInitialDatabaseList()
        LastFillDatabaseConnection.Database = ConnectionData.Connection.Database
        If DbObjectConnection.ConnectionEquals(LastFillDatabaseConnection, ConnectionData.Connection) Then
            Exit Sub
        End If
        ' Clearing the bound list can reset the combo box and, through its Text binding, the
        ' connection's database, so the value is saved and put back.
        Dim savedDatabase As String = ConnectionData.Connection.Database
        DatabaseList.Clear()
        ConnectionData.Connection.Database = savedDatabase
        If Not String.IsNullOrEmpty(ConnectionData.Connection.Database) Then
            DatabaseList.Add(ConnectionData.Connection.Database)
        End If
        LastFillDatabaseConnection.ExcelConnectionString = Nothing
    End Sub

    ''' <summary>
    ''' Returns False when the list already matches the connection, ignoring the database name, and
    ''' True after a refill. The list comes from a DSN's fixed database, stays empty when databases
    ''' are not supported, takes the helper's stored names plus the current one for non-discoverable
    ''' servers, or comes from a live query. The snapshot then records the directory and connection
    ''' string for the next comparison.
    ''' </summary>
    Friend Function FillDatabaseList() As Boolean

        LastFillDatabaseConnection.Database = ConnectionData.Connection.Database
        If DbObjectConnection.ConnectionEquals(LastFillDatabaseConnection, ConnectionData.Connection) Then
            Return False
        End If
        Dim savedDatabase As String = ConnectionData.Connection.Database
        DatabaseList.Clear()
        ConnectionData.Connection.Database = savedDatabase
        With ConnectionData.Connection.Provider
            If .IsDsn AndAlso Not String.IsNullOrEmpty(.DsnDatabase) Then
                ' no need to fill database
                DatabaseList.Add(.DsnDatabase)
            ElseIf Not .Server.IsDatabaseSupported Then
            ElseIf Not .Server.IsDatabaseDiscoverable Then
                'ms-access data  existing in the workbook should be loaded
                FillDatabaseListFromWorkbook()
                If Not String.IsNullOrEmpty(ConnectionData.Connection.Database) Then
                    DatabaseList.Add(ConnectionData.Connection.Database)
                End If
            Else
                Cursor = Cursors.WaitCursor
                Try
                    FillDatabaseListFromQuery()
                Finally
                    Cursor = Cursors.Default
                End Try
            End If
        End With
        LastFillDatabaseConnection.CurrentDirectory = ConnectionData.Connection.CurrentDirectory
        LastFillDatabaseConnection.ExcelConnectionString = ConnectionData.Connection.ExcelConnectionString
        Return True
    End Function

    Private Sub FillDatabaseListFromWorkbook()
        For Each value As String In ConnectionData.Helper.GetDatabaseList(ConnectionData.Connection)
            If DatabaseList.IndexOf(value) < 0 Then
                DatabaseList.Add(value)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Queries the server for database names. If the first test fails with a database set, the test
    ''' is retried with an empty database, and IsSqlAzure connections continue even when that retry
    ''' fails. The query itself runs with an empty database, and Finally restores the original
    ''' value.
    ''' </summary>
    Private Sub FillDatabaseListFromQuery()
        If TestConnection(False, -1) <> DbExecuteStatus.Ok Then
            If String.IsNullOrEmpty(ConnectionData.Connection.Database) AndAlso Not ConnectionData.Connection.IsSqlAzure Then
                Exit Sub
            End If
            ConnectionData.Connection.Database = ""
            If TestConnection(False, -1) <> DbExecuteStatus.Ok AndAlso Not ConnectionData.Connection.IsSqlAzure Then
                Exit Sub
            End If
        End If

        Dim savedDatabase As String = ConnectionData.Connection.Database
        Try
            ConnectionData.Connection.Database = ""
            DbLoader.LoadDatabases(ConnectionData.Connection, DatabaseList)

            ' For IsSqlAzure, the queried names are merged with the helper's stored names and the
            ' saved database, and each is then verified below.
            If ConnectionData.Connection.IsSqlAzure Then
                ' Azure Database does not list all databases, so we fetch the ones that were already used
                FillDatabaseListFromWorkbook()
                If Not String.IsNullOrEmpty(savedDatabase) _
                        AndAlso DatabaseList.IndexOf(savedDatabase) < 0 Then
                    DatabaseList.Add(savedDatabase)
                End If
                ' ReSharper disable ForCanBeConvertedToForEach
                For i As Integer = DatabaseList.Count - 1 To 0 Step -1
                    ' Names are probed from last to first, so removing an entry does not shift
                    ' entries not yet visited; a name is dropped when its test reports
                    ' DatabaseNotFound.
                    ConnectionData.Connection.Database = DatabaseList.Item(i)
                    If TestConnection(False, -1) = DbExecuteStatus.DatabaseNotFound Then
                        DatabaseList.Remove(DatabaseList.Item(i))
                    End If
                Next
                ' ReSharper restore ForCanBeConvertedToForEach
            End If
        Finally
            ConnectionData.Connection.Database = savedDatabase
        End Try
    End Sub
#End Region

    Private Sub ComboBoxServer_SelectionChangeCommitted(ByVal sender As Object _
                                                        , ByVal e As EventArgs) Handles ComboBoxServer.SelectionChangeCommitted
        ConnectionData.Connection.Server = ComboBoxServer.SelectedItem.ToString
        ServerChanged()
    End Sub

    ''' <summary>
    ''' Leaving the box commits the typed text; an unchanged value, compared ordinally, skips the
    ''' lookup and retest.
    ''' </summary>
    Private Sub ComboBoxServer_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxServer.Leave
        If String.Equals(ConnectionData.Connection.Server, ComboBoxServer.Text, StringComparison.Ordinal) Then
            Exit Sub
        End If
        ConnectionData.Connection.Server = ComboBoxServer.Text
        ServerChanged()
    End Sub

    ''' <summary>
    ''' Common follow-up after the server changes: looks up a saved connection string for the new
    ''' server, applies authentication defaults, loads databases at once for non-discoverable
    ''' servers and sets the database box style before retesting.
    ''' </summary>
    Friend Sub ServerChanged()
        ConnectionData.Helper.FindServerConnectionString(ConnectionData.Connection)

        ' Same authentication defaults as in FillServerList, applied after the helper may have
        ' changed the connection.
        If ConnectionData.Connection.IsSqlAzure Then
            ConnectionData.Connection.IntegratedSecurity = False
        ElseIf ConnectionData.Connection.Provider.Server.IsIntegratedSecuritySupported _
            AndAlso ConnectionData.Connection.Provider.Server.IsIntegratedSecurityByDefault _
            AndAlso String.IsNullOrEmpty(ConnectionData.Connection.UserName) Then
            ConnectionData.Connection.IntegratedSecurity = True
        End If

        If Not ConnectionData.Connection.Provider.Server.IsDatabaseDiscoverable Then
            ' MySql
            FillDatabaseList()
        End If

        If ConnectionData.Connection.IsSqlAzure Then
            ' SQL Azure Database does not list all databases
            ComboBoxDatabase.DropDownStyle = ComboBoxStyle.DropDown
        ElseIf ConnectionData.Connection.Provider.Server.IsDatabaseDiscoverable Then
            ComboBoxDatabase.DropDownStyle = ComboBoxStyle.DropDownList
        End If

        UpdateConnectionStatus()
        ' When the step is still incomplete, a database selected from a fixed list is deselected.
        If Not StepComplete _
                AndAlso ComboBoxDatabase.DropDownStyle = ComboBoxStyle.DropDownList _
                AndAlso ComboBoxDatabase.SelectedIndex >= 0 Then
            ComboBoxDatabase.SelectedIndex = -1
        End If
    End Sub

    ''' <summary>
    ''' Commits a list choice to the connection and retests; an empty selection sets Database to
    ''' Nothing.
    ''' </summary>
    Private Sub ComboBoxDatabase_SelectionChangeCommitted(ByVal sender As Object _
                                                          , ByVal e As EventArgs) Handles ComboBoxDatabase.SelectionChangeCommitted
        ConnectionData.Connection.Database = If(ComboBoxDatabase.SelectedItem Is Nothing, Nothing, ComboBoxDatabase.SelectedItem.ToString)
        UpdateConnectionStatus()
    End Sub

    ''' <summary>
    ''' For discoverable servers, the list is filled when the user opens it, and only when the
    ''' connection differs from the last fill. An empty result with a failed loader status is
    ''' reported through BeginInvoke, so the error handling runs after the drop-down event has
    ''' finished.
    ''' </summary>
    Private Sub ComboBoxDatabase_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) _
       Handles ComboBoxDatabase.DropDown
        If Not ConnectionData.Connection.Provider.Server.IsDatabaseDiscoverable Then
            Exit Sub
        End If
        FillDatabaseList()
        If ComboBoxDatabase.Items.Count = 0 AndAlso DbLoader.LastStatus <> DbExecuteStatus.Ok Then
            ComboBoxDatabase.BeginInvoke(New InvokeDelegate(AddressOf DatabaseError))
        End If
    End Sub

    Private Delegate Sub InvokeDelegate()
    ''' <summary>
    ''' A successful password change ends here. Otherwise, after an error message or a cancelled
    ''' change, focus moves in list mode to the password box under native authentication, or else to
    ''' the server box if it is enabled.
    ''' </summary>
    Private Sub DatabaseError()
        If DbLoader.LastStatus = DbExecuteStatus.PasswordExpired Then
            If RunFormChangePassword() Then
                Exit Sub
            End If
        Else
            MsgBox(ConnectionStatusMessage, MsgBoxStyle.Exclamation, ParentForm.Text)
        End If
        If ComboBoxDatabase.DropDownStyle <> ComboBoxStyle.DropDown Then
            If RadioButtonNativeAuth.Checked Then
                TextBoxPassword.Select()
            ElseIf ComboBoxServer.Enabled Then
                ComboBoxServer.Select()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Probe copy built from the current connection's directory and connection string; handlers
    ''' change one field on it to read the cached status the edit would give, without touching
    ''' ConnectionData.Connection.
    ''' </summary>
    Private Function GetTestConnection() As DbObjectConnection
        Dim newConnection As New DbObjectConnection(ConnectionData.Connection.CurrentDirectory)
        newConnection.ExcelConnectionString = ConnectionData.Connection.ExcelConnectionString
        Return newConnection
    End Function

    Private Sub ComboBoxServer_KeyPress(ByVal sender As Object _
                                        , ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ComboBoxServer.KeyPress
        ' For DbServerType.Oracle servers, a typed backslash is replaced with a forward slash.
        If e.KeyChar = "\"c _
                AndAlso ConnectionData.Connection.Provider.Server.ServerType = DbServerType.Oracle Then
            e.KeyChar = "/"c
        End If
    End Sub

    Private Sub ComboBoxServer_TextChanged(ByVal sender As Object _
                                           , ByVal e As EventArgs) Handles ComboBoxServer.TextChanged
        ' These TextChanged handlers do nothing while the page is hidden, so text changes made
        ' before the page is shown do not recompute StepComplete.
        If Not Visible Then
            Exit Sub
        End If
        Dim checkedConnection As DbObjectConnection = GetTestConnection()

        checkedConnection.Server = ComboBoxServer.Text
        UpdateTestedConnectionStatus(checkedConnection)
    End Sub

    Private Sub TextBoxUserName_TextChanged(ByVal sender As Object _
                                            , ByVal e As EventArgs) Handles TextBoxUserName.TextChanged
        If Not Visible Then
            Exit Sub
        End If
        Dim checkedConnection As DbObjectConnection = GetTestConnection()
        checkedConnection.UserName = TextBoxUserName.Text
        UpdateTestedConnectionStatus(checkedConnection)
    End Sub

    Private Sub TextBoxPassword_TextChanged(ByVal sender As Object _
                                            , ByVal e As EventArgs) Handles TextBoxPassword.TextChanged
        If Not Visible Then
            Exit Sub
        End If
        Dim checkedConnection As DbObjectConnection = GetTestConnection()
        checkedConnection.Password = TextBoxPassword.Text
        UpdateTestedConnectionStatus(checkedConnection)

        ' The database box follows the same rule as DatabaseEnabled but is evaluated on the probe,
        ' so it becomes usable as soon as the typed password completes the server credentials.
        With checkedConnection
            ComboBoxDatabase.Enabled = .Provider.Server.IsDatabaseSupported _
                AndAlso String.IsNullOrEmpty(.Provider.DsnDatabase) _
                AndAlso .IsServerCredentialsOk AndAlso IsDatabaseSelected
        End With
    End Sub

    Private Sub ComboBoxDatabase_TextChanged(ByVal sender As Object _
                                             , ByVal e As EventArgs) Handles ComboBoxDatabase.TextChanged
        If Not Visible Then
            Exit Sub
        End If
        Dim checkedConnection As DbObjectConnection = GetTestConnection()
        checkedConnection.Database = ComboBoxDatabase.Text
        UpdateTestedConnectionStatus(checkedConnection)
    End Sub

    Private Sub TextBoxFileName_TextChanged(ByVal sender As Object _
                                            , ByVal e As EventArgs) Handles TextBoxFileName.TextChanged
        If Not Visible Then
            Exit Sub
        End If
        Dim checkedConnection As DbObjectConnection = GetTestConnection()
        checkedConnection.FileName = TextBoxFileName.Text
        UpdateTestedConnectionStatus(checkedConnection)
    End Sub

#Region " properties "
    ''' <summary>
    ''' Toggles between the regular controls and a property grid over the provider's connection
    ''' string builder. Turning it on loads the current connection string and hides the builder's
    ''' raw ConnectionString property. The MySqlConnectionStringBuilder type is wrapped in a
    ''' DynamicTypeDescriptor with that property removed, and other builders use
    ''' BrowsableConnectionString. Turning it off writes the edited string back to the connection.
    ''' </summary>
    Private Sub ButtonProperties_Click(ByVal sender As System.Object _
                                       , ByVal e As System.EventArgs) Handles ButtonProperties.Click
        CreatePropertyEditor()
        If ButtonProperties.Checked Then
            ConnectionStringBuilder.ConnectionString = ConnectionData.Connection.DatabaseConnectionString
            LastConnectionStringBuilderValue = ConnectionStringBuilder.ConnectionString
            If String.Equals(ConnectionStringBuilder.GetType.ToString, "MySql.Data.MySqlClient.MySqlConnectionStringBuilder") Then
                Dim descriptor As New DynamicTypeDescriptor(ConnectionStringBuilder.GetType())
                Dim instance As DynamicTypeDescriptor = descriptor.FromComponent(ConnectionStringBuilder)
                instance.RemoveProperty("ConnectionString")
                PropertyEditor.SelectedObject = instance
            Else
                ConnectionStringBuilder.BrowsableConnectionString = False
                PropertyEditor.SelectedObject = ConnectionStringBuilder
            End If
            PropertyEditor.Visible = True
        Else
            ConnectionData.Connection.SetConnectionString(ConnectionData.Connection.Provider.ProviderName _
                                                          , ConnectionStringBuilder.ConnectionString)
            PropertyEditor.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Creates the grid once, docked over PanelTop and brought to the front so it covers the
    ''' regular controls while visible.
    ''' </summary>
    Private Sub CreatePropertyEditor()
        If PropertyEditor IsNot Nothing Then
            Exit Sub
        End If
        PropertyEditor = New PropertyGrid
        PropertyEditor.Dock = System.Windows.Forms.DockStyle.Fill
        PropertyEditor.Location = New System.Drawing.Point(0, 0)
        PropertyEditor.Name = "PropertyEditor"
        PropertyEditor.ToolbarVisible = False
        PanelTop.Controls.Add(PropertyEditor)
        PropertyEditor.BringToFront()

        ' ReSharper disable AssignNullToNotNullAttribute
        AddHandler PropertyEditor.SelectedGridItemChanged, AddressOf PropertyGrid_SelectedGridItemChanged
        ' ReSharper restore AssignNullToNotNullAttribute
    End Sub

    ''' <summary>
    ''' Selection changes in the grid are where edits get noticed. When the builder's string differs
    ''' from the last value seen, a probe receives it, and the cached status and database box state
    ''' are updated without writing to the connection.
    ''' </summary>
    Private Sub PropertyGrid_SelectedGridItemChanged(ByVal sender As Object _
                                                     , ByVal e As SelectedGridItemChangedEventArgs)
        If Not PropertyEditor.Visible Then
            Exit Sub
        End If
        If String.Equals(LastConnectionStringBuilderValue, ConnectionStringBuilder.ConnectionString, StringComparison.Ordinal) Then
            Exit Sub
        End If
        LastConnectionStringBuilderValue = ConnectionStringBuilder.ConnectionString
        Dim checkedConnection As DbObjectConnection = GetTestConnection()

        checkedConnection.SetConnectionString(ConnectionData.Connection.Provider.ProviderName, ConnectionStringBuilder.ConnectionString)
        UpdateTestedConnectionStatus(checkedConnection)

        With checkedConnection
            ComboBoxDatabase.Enabled = .Provider.Server.IsDatabaseSupported _
                AndAlso String.IsNullOrEmpty(.Provider.DsnDatabase) _
                AndAlso .IsServerCredentialsOk AndAlso IsDatabaseSelected
        End With
    End Sub
#End Region

End Class
