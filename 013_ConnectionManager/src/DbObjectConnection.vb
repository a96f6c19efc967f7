' Holds the settings of one database or OData connection as bindable properties and converts them
' to connection strings and back. SetConnectionString parses a string into the properties. It
' picks a provider, then either copies OData or text settings, or reads database keys through the
' provider factory's DbConnectionStringBuilder, with DbConnectionStrings helpers as a fallback.
' ExcelConnectionString and DatabaseConnectionString are built lazily from the properties and
' cached; outside a parse, any property setter that reports a change through NotifyPropertyChanged
' clears both caches. While a parse runs, the ConnectionStringChanging flag makes
' NotifyPropertyChanged queue events, and the queue is flushed when ExcelConnectionString is
' reported.
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Globalization
Imports System.IO
Namespace Galtario.Data

''' <summary>
''' Every reporting setter goes through the Protected NotifyPropertyChanged, so derived classes that
''' report through it get the same queuing and cache rules.
''' </summary>
Public Class DbObjectConnection
    Implements INotifyPropertyChanged

#Region "N o t i f y   P r o p e r t y   C h a n g e d"

    ' INotifyPropertyChanged: occurs when a property value changes. 
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Names reported while ConnectionStringChanging is set, kept in report order; only
    ''' NotifyPropertyChanged fills and empties it.
    ''' </summary>
    Private delayedEvents As New List(Of String)

    ''' <summary>
    ''' Batches change events. While a connection string is being parsed, every name is queued and
    ''' raised only just before the ExcelConnectionString event. Any other name except
    ''' DatabaseConnectionString clears both cached strings and is followed by
    ''' ExcelConnectionString. Every path that gets past the early
    ''' returns ends with DatabaseConnectionString.
    ''' </summary>
    Protected Sub NotifyPropertyChanged(ByVal propertyName As String)

        ' PropertyChangedEvent is the event's backing field and is Nothing while nobody
        ' subscribes; then nothing is raised or queued, but caches are still cleared for ordinary
        ' names. Reports made during a parse, and reports for the two connection string names,
        ' leave the caches alone.
        If PropertyChangedEvent Is Nothing Then
            ' No subscribers -> reset cached connection string
            If Not ConnectionStringChanging AndAlso Not String.Equals(propertyName, "ExcelConnectionString", StringComparison.Ordinal) AndAlso Not String.Equals(propertyName, "DatabaseConnectionString", StringComparison.Ordinal) Then ResetConnectionString()
            Return
        End If
        ' During a parse the name is only queued; no event is raised and the caches are kept.
        If ConnectionStringChanging Then
            ' Postpone notification until the connection string has been redefined -> event: PropertyChanged(ExcelConnectionString)
            delayedEvents.Add(propertyName)
            Return
        ElseIf String.Equals(propertyName, "ExcelConnectionString", StringComparison.Ordinal) Then
            ' Publish pending property change events 
            For Each name In delayedEvents
                ' Queued names are raised in report order, duplicates included, and then cleared,
                ' all before ExcelConnectionString itself.
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
            Next
            delayedEvents.Clear()
            ' This branch falls through to the final DatabaseConnectionString event, so each of
            ' SetConnectionString's two reports ends with that event.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ExcelConnectionString"))
        ElseIf String.Equals(propertyName, "DatabaseConnectionString", StringComparison.Ordinal) Then
            ' Keep cached connection strings; the event is raised below
        Else
            ' Reset cached connection string
            ResetConnectionString()
            ' Raise Property changed event
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            ' Raise event for ConnectionString
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ExcelConnectionString"))
        End If

        ' Finally, publish events for DatabaseConnectionString
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("DatabaseConnectionString"))

    End Sub

#End Region

    ''' <summary>
    ''' Combines ServerKey and DatabaseKey with the invariant culture; for example ServerKey "srv"
    ''' and an empty DatabaseKey give "DbObjectConnection(srv, )".
    ''' </summary>
    Public Function DebugName() As String
        Return String.Format(CultureInfo.InvariantCulture,
             "DbObjectConnection({0}, {1})", ServerKey, DatabaseKey)
    End Function

#Region "Prerequisites"

    ''' <summary>
    ''' Base folder for FullFileName: a file name with no directory part and no '|' is joined to it
    ''' when database strings are built.
    ''' </summary>
    Public Property CurrentDirectory As String

    ''' <summary>
    ''' Sets fields directly rather than going through the Provider setter, so construction raises
    ''' no events and does not clear Specific; _Provider gets a starting value because most getters
    ''' read _Provider.Server.
    ''' </summary>
    Public Sub New()
        AllowChangeSqlOleDbToNet = True
        _Provider = DbProviders.NotInitializedProvider
    End Sub

    ''' <summary>
    ''' Same start as the parameterless constructor, plus the folder used to root relative file
    ''' names.
    ''' </summary>
    Public Sub New(currentDirectory As String)
        AllowChangeSqlOleDbToNet = True
        _Provider = DbProviders.NotInitializedProvider
        Me.CurrentDirectory = currentDirectory
    End Sub

#End Region

#Region "Connection Strings"

    ''' <summary>
    ''' Cached results of ExcelConnectionString and DatabaseConnectionString; Nothing or empty means
    ''' the getter rebuilds on the next read.
    ''' </summary>
    Private _ExcelConnectionString As String
    Private _DatabaseConnectionString As String
    Private Sub ResetConnectionString()
        _ExcelConnectionString = Nothing
        _DatabaseConnectionString = Nothing
    End Sub

    ''' <summary>
    ''' Returns every parsed setting to its empty state through the setters, so each change is
    ''' reported, or queued during a parse. The UserName and Password setters also recompute
    ''' IntegratedSecurity, which is set to True explicitly between them.
    ''' </summary>
    Private Sub ResetConnectionProperties()

        Server = Nothing
        Database = Nothing
        FileName = Nothing
        UserName = Nothing
        IntegratedSecurity = True
        Password = Nothing
        Encrypt = False
        Trust = False
        CodePage = Nothing
        Specific = Nothing
        ServiceUrl = Nothing
        HasMetadata = False
        AuthProvider = Nothing
        Scope = Nothing
        Accept = Nothing

    End Sub

    ''' <summary>
    ''' Built on the first read after the cache was cleared. OData providers get a URI-style string
    ''' from the OData properties; all other providers get a string from the database properties,
    ''' including Extended and Specific.
    ''' </summary>
    Public Property ExcelConnectionString As String
        Get
            If Not String.IsNullOrEmpty(_ExcelConnectionString) Then Return _ExcelConnectionString
            If _Provider.Server.IsOData Then
                ' Create Uri Connection String
                _ExcelConnectionString = ODataConnectionStrings.ConnectionString(_Provider, ServiceUrl, HasMetadata, AuthProvider, Scope, Accept)
            Else
                ' Create Database Connection String
                _ExcelConnectionString = DbConnectionStrings.ExcelConnectionString(_Provider, Server, Database, FileName,
                                                UserName, Password, Extended, Specific, Encrypt, Trust)
            End If
            Return _ExcelConnectionString
        End Get
        Set(value As String)
            ' Passing no provider name leaves the choice of provider to DbProviders.GetProvider
            ' and the string itself, so assigning here re-parses every property.
            SetConnectionString(Nothing, value)
        End Set
    End Property

    ''' <summary>
    ''' Not cached: built on each read for the selected Provider, and Specific is included because
    ''' the provider is the same object as _Provider.
    ''' </summary>
    Public ReadOnly Property ConnectionString As String
        Get
            Return MakeConnectionString(Provider)
        End Get
    End Property

    ''' <summary>
    ''' Cached like ExcelConnectionString, but built for DatabaseProvider, which can be a .NET
    ''' provider substituted for the selected one; for OData it equals ExcelConnectionString.
    ''' </summary>
    Public ReadOnly Property DatabaseConnectionString As String
        Get
            If Not String.IsNullOrEmpty(_DatabaseConnectionString) Then Return _DatabaseConnectionString
            _DatabaseConnectionString = MakeConnectionString(DatabaseProvider)
            Return _DatabaseConnectionString
        End Get
    End Property

    ''' <summary>
    ''' Shared by ConnectionString and DatabaseConnectionString. The parameter is the provider the
    ''' string is written for, while _Provider is the selected one.
    ''' </summary>
    Private Function MakeConnectionString(provider As DbProvider) As String
        If provider.Server.IsOData Then Return ExcelConnectionString
        ' The NuoDB DSN test looks at the selected provider, not the parameter. Server and
        ' database come from the DSN, and user name and password fall back to the DSN values when
        ' empty. UserName and Password read as Nothing while IntegratedSecurity is on, so the DSN
        ' values are used then as well.
        If _Provider.ProviderType = DbProviderType.NuoDbOdbc AndAlso _Provider.ProviderClassType = DbProviderClassType.Dsn Then
            ' Nuo DB DSN
            Dim dsnServer As String = _Provider.DsnServer
            Dim dsnDatabase As String = _Provider.DsnDatabase
            Dim userValue As String = If(String.IsNullOrEmpty(UserName), _Provider.DsnUserName, UserName)
            Dim passwordValue As String = If(String.IsNullOrEmpty(Password), _Provider.DsnPassword, Password)
            Return DbConnectionStrings.DatabaseConnectionString(provider, dsnServer, dsnDatabase, FullFileName, userValue, passwordValue, Extended, Specific, Encrypt, Trust)
        Else
            ' Reference comparison: only the selected provider receives Specific, and any
            ' substituted provider gets Nothing in its place.
            If provider Is _Provider Then
                Return DbConnectionStrings.DatabaseConnectionString(provider, Server, Database, FullFileName, UserName, Password, Extended, Specific, Encrypt, Trust)
            Else
                Return DbConnectionStrings.DatabaseConnectionString(provider, Server, Database, FullFileName, UserName, Password, Extended, Nothing, Encrypt, Trust)
            End If
        End If
    End Function

#End Region

#Region "Parse Connection Strings"

    ''' <summary>
    ''' True only inside SetConnectionString's Try block; while it is set, NotifyPropertyChanged
    ''' queues names and keeps the caches.
    ''' </summary>
    Private ConnectionStringChanging As Boolean = False

    ''' <summary>
    ''' Order matters here. Caches are cleared and the flag is set before any setter runs, so every
    ''' change report from resetting and parsing is queued and none of them clears the caches.
    ''' </summary>
    Public Sub SetConnectionString(providerName As String, connectionString As String)

        ' Parse Connection String
        ResetConnectionString()
        ConnectionStringChanging = True
        ResetConnectionProperties()
        ' Replacing the provider also clears Specific through its setter; the branch below is
        ' chosen by the new provider's server flags.
        Try

            ' Change Provider
            Provider = DbProviders.GetProvider(providerName, connectionString)

            ' Nothing is parsed when the string is empty or equals the provider name, so the
            ' properties stay as ResetConnectionProperties left them.
            If String.IsNullOrEmpty(connectionString) OrElse String.Equals(Provider.ProviderName, connectionString, StringComparison.Ordinal) Then
                ' Provider is initialized
            ElseIf _Provider.Server.IsOData Then
                ' Parse OData Connection
                IntegratedSecurity = _Provider.Server.IsIntegratedSecurityByDefault
                ' OData strings are split into parts by ODataConnectionStrings, and the original
                ' text is kept verbatim as both cached strings.
                ServiceUrl = ODataConnectionStrings.ServiceUrl(connectionString)
                HasMetadata = ODataConnectionStrings.HasMetadata(connectionString)
                AuthProvider = ODataConnectionStrings.AuthProvider(connectionString)
                Scope = ODataConnectionStrings.Scope(connectionString)
                Accept = ODataConnectionStrings.Accept(connectionString)
                _ExcelConnectionString = connectionString
                _DatabaseConnectionString = connectionString
            ElseIf _Provider.Server.IsText Then
                ' Parse Text Connection
                FileName = DbConnectionStrings.Server(connectionString)
                ' For text sources the server part of the string becomes FileName. As with OData,
                ' the input is cached unchanged, so reading either string returns exactly what was
                ' set.
                CodePage = DbConnectionStrings.CodePage(connectionString)
                _ExcelConnectionString = connectionString
                _DatabaseConnectionString = connectionString
            Else
                ' Parse Database Connection
                ParseDbConnectionString(Provider.ProviderName, connectionString)
            End If

        Finally
            ' Runs even if parsing throws; in that case the two reports below do not run, and the
            ' queued names stay in delayedEvents until the next ExcelConnectionString report.
            ConnectionStringChanging = False
        End Try
        ' Report ConnectionString changed
        NotifyPropertyChanged("ExcelConnectionString")
        ' Neither report clears the caches; the ExcelConnectionString report just above has
        ' already flushed the queued names.
        NotifyPropertyChanged("DatabaseConnectionString")

    End Sub

    ''' <summary>
    ''' Fills the database properties from connectionString. The builder comes from the selected
    ''' Provider's factory, and providerName is used only to strip a leading prefix. If the factory
    ''' or the builder fails, the DbConnectionStrings helpers parse the raw string instead.
    ''' Unrecognised keys whose values differ from a fresh builder's are collected into Specific.
    ''' </summary>
    Friend Sub ParseDbConnectionString(providerName As String, connectionString As String)

        ' Additional, unknown key-value combinations
        Dim connectionStringBuilder As DbConnectionStringBuilder = Nothing
        ' Snapshot of a fresh builder's keys and values, used in Case Else to drop unknown keys
        ' that still carry those starting values.
        Dim values As Dictionary(Of String, Object) = New Dictionary(Of String, Object)()

        Try
            Dim factory = DbProviderFactories.GetFactory(Provider.ProviderName)
            connectionStringBuilder = factory.CreateConnectionStringBuilder()
            For Each key As String In connectionStringBuilder.Keys
                values(key) = connectionStringBuilder(key)
            Next
            ' The prefix is matched ignoring case; for example "ODBC;DSN=x" is handed to the
            ' builder as "DSN=x".
            If connectionString.StartsWith("OLEDB;", StringComparison.OrdinalIgnoreCase) Then
                connectionStringBuilder.ConnectionString = connectionString.Substring(6) ' Trim "OLEDB;" parameter
            ElseIf connectionString.StartsWith("ODBC;", StringComparison.OrdinalIgnoreCase) Then
                connectionStringBuilder.ConnectionString = connectionString.Substring(5) ' Trim "ODBC;" parameter
            ElseIf connectionString.StartsWith(providerName & ";", StringComparison.OrdinalIgnoreCase) Then
                ' For example, with providerName "Foo", the string "Foo;Server=a" becomes
                ' "Server=a".
                connectionStringBuilder.ConnectionString = connectionString.Substring(providerName.Length + 1) ' Trim "ProviderName;" parameter
            Else
                connectionStringBuilder.ConnectionString = connectionString
            End If
        Catch ex As Exception
            ' Any failure, such as a provider with no registered factory or a string the builder
            ' rejects, drops the builder and switches to the fallback parsing below.
            connectionStringBuilder = Nothing
        End Try
        ' Data Source and port are held back and applied after the loop; hasIntegratedSecurity
        ' records whether the string set integrated security explicitly.
        Dim serverValue As String = Nothing
        Dim portValue As String = Nothing
        Dim hasIntegratedSecurity As Boolean = False

        If connectionStringBuilder IsNot Nothing Then
            Dim specificValues As New System.Text.StringBuilder

            Dim sourceValue As Object = Nothing
            Dim targetValue As Object = Nothing
            For Each key As String In connectionStringBuilder.Keys
                ' A key listed by the builder may not resolve under its own name, so its spelling
                ' without spaces is tried before the key is skipped.
                If Not connectionStringBuilder.TryGetValue(key, sourceValue) AndAlso Not connectionStringBuilder.TryGetValue(key.Replace(" ", ""), sourceValue) Then Continue For

                ' Keys are lower-cased with the invariant culture, so any casing the builder
                ' reports maps to the same case.
                Select Case key.ToLowerInvariant()
                    Case "data source"
                        ' Data Source is not stored yet; it becomes Server after the loop only
                        ' when no explicit server key was found and a database is set.
                        serverValue = CStr(sourceValue)
                    Case "server", "hostname", "dbq", "location", "host"
                        Server = CStr(sourceValue)
                    Case "port"
                        portValue = CStr(sourceValue)
                    Case "database", "initial catalog"
                        Database = CStr(sourceValue)
                    Case "initial file name", "attachdbfilename" 'SQL Server File
                        FileName = CStr(sourceValue)
                    Case "integrated security", "trusted_connection"
                        IntegratedSecurity = DbConnectionStrings.GetBooleanValue(CStr(sourceValue))
                        hasIntegratedSecurity = True
                    Case "uid", "user id", "userid", "user", "uic", "username"
                        ' The UserName and Password setters recompute IntegratedSecurity, so key
                        ' order counts: a user id that comes after an integrated security key
                        ' switches it off again.
                        UserName = CStr(sourceValue)
                    Case "pwd", "password"
                        Password = CStr(sourceValue)
                    Case "codepage"
                        CodePage = CStr(sourceValue)
                    Case "encrypt"
                        Encrypt = DbConnectionStrings.GetBooleanValue(CStr(sourceValue))
                    Case "trustservercertificate"
                        Trust = DbConnectionStrings.GetBooleanValue(CStr(sourceValue))
                    ' These keys are matched only so that Case Else does not copy them into
                    ' Specific; their values are not stored.
                    Case "service_name"
                    Case "provider", "driver", "dsn"
                    Case Else
                        ' Unknown keys are kept only when their value differs from the fresh
                        ' builder's, compared as text, with Nothing equal only to Nothing; a key
                        ' the fresh builder lacks is always kept. Kept pairs are joined as
                        ' key=value, separated by ';'.
                        If values.TryGetValue(key, targetValue) AndAlso If(sourceValue Is Nothing, targetValue Is Nothing, targetValue IsNot Nothing AndAlso sourceValue.ToString() = targetValue.ToString()) Then Continue For
                        If specificValues.Length > 0 Then specificValues.Append(";"c)
                        specificValues.AppendFormat(CultureInfo.InvariantCulture, "{0}={1}", key, sourceValue)
                End Select
            Next
            ' Specific stays Nothing, as reset earlier, when no extra keys were found.
            If specificValues.Length > 0 Then Me.Specific = specificValues.ToString()

        Else

            ' parse error -> keep selected providerName
            UserName = DbConnectionStrings.UserName(connectionString)
            Password = DbConnectionStrings.Password(connectionString)
            CodePage = DbConnectionStrings.CodePage(connectionString)
            Encrypt = DbConnectionStrings.Encrypt(connectionString)
            Trust = DbConnectionStrings.Trust(connectionString)
            portValue = DbConnectionStrings.Port(connectionString)

        End If

        ' Data Source wins only together with a database: "Data Source=srv;Initial Catalog=db"
        ' gives Server "srv". Without one, the helper's server value is used. Database reads as
        ' Nothing for providers without database support, so those providers take the second
        ' branch.
        If String.IsNullOrEmpty(Me.Server) AndAlso Not String.IsNullOrEmpty(serverValue) AndAlso Not String.IsNullOrEmpty(Me.Database) Then
            Me.Server = serverValue
        ElseIf String.IsNullOrEmpty(Me.Server) Then
            Me.Server = DbConnectionStrings.Server(connectionString)
        End If

        ' Read through the getters, so a value the provider does not support counts as empty here.
        If String.IsNullOrEmpty(Me.Database) AndAlso String.IsNullOrEmpty(Me.FileName) Then
            Database = DbConnectionStrings.Database(connectionString)
            FileName = DbConnectionStrings.FileName(connectionString)
        End If

        ' Applies only when the string had no explicit key. Integrated security is on only if the
        ' provider supports it and either the string asks for it, or the provider defaults to it
        ' and no user name or password was found. The fields are read because the getters return
        ' Nothing while integrated security is on.
        If Not hasIntegratedSecurity Then IntegratedSecurity = _
            _Provider.Server.IsIntegratedSecuritySupported AndAlso _
            (DbConnectionStrings.IntergatedSecurity(connectionString) OrElse
            (_Provider.Server.IsIntegratedSecurityByDefault AndAlso String.IsNullOrEmpty(_UserName) AndAlso String.IsNullOrEmpty(_Password)))

        If Not String.IsNullOrEmpty(portValue) Then
            ' Written to the field, so merging the port raises no Server event;
            ' DbConnectionStrings.AddPort joins the two with the provider's PortDelimiter.
            _Server = DbConnectionStrings.AddPort(_Server, portValue, _Provider.Server.PortDelimiter)
        End If

        ' A database connection carries no OData settings, so any left from an earlier string are
        ' cleared.
        ServiceUrl = Nothing
        HasMetadata = False
        AuthProvider = Nothing
        Scope = Nothing
        Accept = Nothing

        ' SQLite, Access, FoxPro, Other Databases
        If _Provider.Server.IsFileNameSupported AndAlso Not _Provider.Server.IsServerSupported AndAlso String.IsNullOrEmpty(_FileName) AndAlso Not String.IsNullOrEmpty(_Server) Then
            ' For providers with file names but no server, a server value taken from the string is
            ' treated as the file: it moves to FileName, and Server is emptied through the field,
            ' raising no event.
            FileName = _Server
            _Server = Nothing
        End If
        If _Provider.Server.IsFileNameSupported AndAlso Not _Provider.Server.IsDatabaseSupported AndAlso String.IsNullOrEmpty(_FileName) AndAlso Not String.IsNullOrEmpty(_Database) Then
            ' Likewise, for providers with file names but no database, a database value moves to
            ' FileName.
            FileName = _Database
            _Database = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Process-wide switch: DatabaseProvider substitutes a .NET provider only when this and the
    ''' instance's AllowChangeSqlOleDbToNet are both True, and its default of False turns
    ''' substitution off everywhere.
    ''' </summary>
    Public Shared Property DefaultChangeSqlOleDbToNet As Boolean = False

    ''' <summary>
    ''' Both constructors set this to True, so by default the shared switch alone decides.
    ''' </summary>
    Public Property AllowChangeSqlOleDbToNet As Boolean

    ''' <summary>
    ''' Read by DatabaseConnectionString. With substitution on, a ProviderID containing the SQLOLEDB
    ''' provider clause maps to SqlServerNetProvider, and a NuoDB ODBC provider maps to
    ''' NuoDbNetProvider when one is available; anything else keeps the selected provider.
    ''' </summary>
    Public ReadOnly Property DatabaseProvider As DbProvider
        Get
            If Not AllowChangeSqlOleDbToNet OrElse Not DefaultChangeSqlOleDbToNet Then Return _Provider
            If Provider.ProviderID.IndexOf("Provider=SQLOLEDB", StringComparison.OrdinalIgnoreCase) >= 0 Then
                Return DbProviders.SqlServerNetProvider
            End If
            If Provider.ProviderType = DbProviderType.NuoDbOdbc AndAlso DbProviders.NuoDbNetProvider IsNot Nothing Then
                Return DbProviders.NuoDbNetProvider
            End If
            Return _Provider
        End Get
    End Property

    Private _Provider As DbProvider
    Public Property Provider As DbProvider
        Get
            Return _Provider
        End Get
        Set(value As DbProvider)
            If Not DbProvider.Equals(_Provider, value) Then
                ' Nothing is replaced by what DbProviders.GetProvider returns for no name. Every
                ' real change reports Provider and then clears Specific.
                _Provider = If(value, DbProviders.GetProvider(CStr(Nothing)))
                NotifyPropertyChanged("Provider")
                Specific = Nothing
            End If
        End Set
    End Property

    Private _Server As String ' Default-value: Nothing
    Public Property Server As String
        Get
            Return _Server
        End Get
        Set(value As String)
            ' VB's <> treats Nothing and an empty string as equal, so switching between them
            ' reports no change; setters that use String.Equals, such as Database, tell the two
            ' apart.
            If _Server <> value Then
                _Server = value
                NotifyPropertyChanged("Server")
            End If
        End Set
    End Property

    Private _Database As String
    Public Property Database As String
        Get
            ' The field keeps its value and is only hidden while the provider lacks database
            ' support, so it shows again after switching to a provider that has it.
            Return If(_Provider.Server.IsDatabaseSupported, _Database, Nothing)
        End Get
        Set(value As String)
            If Not String.Equals(_Database, value, StringComparison.Ordinal) Then
                _Database = value
                NotifyPropertyChanged("Database")
            End If
        End Set
    End Property

    Private _FileName As String
    Public Property FileName As String
        Get
            ' Hidden the same way as Database while the provider lacks file name support.
            Return If(_Provider.Server.IsFileNameSupported, _FileName, Nothing)
        End Get
        Set(value As String)
            If Not String.Equals(_FileName, value, StringComparison.Ordinal) Then
                _FileName = value
                NotifyPropertyChanged("FileName")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts True; a True stored through the setter always comes masked by the provider's
    ''' integrated security support.
    ''' </summary>
    Private _IntegratedSecurity As Boolean = True
    Public Property IntegratedSecurity As Boolean
        Get
            Return _IntegratedSecurity
        End Get
        Set(value As Boolean)
            ' The early return compares the requested value, before masking, with the stored one.
            If _IntegratedSecurity = value Then Return
            _IntegratedSecurity = value AndAlso _Provider.Server.IsIntegratedSecuritySupported
            NotifyPropertyChanged("IntegratedSecurity")
        End Set
    End Property

    Private _UserName As String
    Public Property UserName As String
        Get
            ' Hidden while integrated security is on, although the field keeps the value.
            Return If(_IntegratedSecurity, Nothing, _UserName)
        End Get
        Set(value As String)
            If String.Equals(_UserName, value, StringComparison.Ordinal) Then Return
            _UserName = value
            NotifyPropertyChanged("UserName")
            ' Any non-empty user name or password turns integrated security off; clearing both
            ' turns it back on where the provider supports it.
            IntegratedSecurity = String.IsNullOrEmpty(_UserName) AndAlso String.IsNullOrEmpty(_Password)
        End Set
    End Property

    Private _Password As String
    Public Property Password As String
        Get
            ' Hidden the same way as UserName while integrated security is on.
            Return If(_IntegratedSecurity, Nothing, _Password)
        End Get
        Set(value As String)
            If String.Equals(_Password, value, StringComparison.Ordinal) Then Return
            _Password = value
            NotifyPropertyChanged("Password")
            IntegratedSecurity = String.IsNullOrEmpty(_UserName) AndAlso String.IsNullOrEmpty(_Password)
        End Set
    End Property

    Private _Encrypt As Boolean
    Public Property Encrypt As Boolean
        Get
            Return _Encrypt
        End Get
        Set(value As Boolean)
            If _Encrypt = value Then Return
            _Encrypt = value
            NotifyPropertyChanged("Encrypt")
        End Set
    End Property

    Private _Trust As Boolean
    Public Property Trust As Boolean
        Get
            Return _Trust
        End Get
        Set(value As Boolean)
            If _Trust = value Then Return
            _Trust = value
            NotifyPropertyChanged("Trust")
        End Set
    End Property

    Private _CodePage As String
    Public Property CodePage As String
        Get
            Return _CodePage
        End Get
        Set(value As String)
            If Not String.Equals(_CodePage, value, StringComparison.Ordinal) Then
                _CodePage = value
                NotifyPropertyChanged("CodePage")
            End If
        End Set
    End Property

    Private _Specific As String = Nothing
    Public Property Specific As String
        Get
            Return _Specific
        End Get
        Set(value As String)
            ' As in Server and ServiceUrl, the VB comparison counts Nothing and an empty string as
            ' equal.
            If _Specific = value Then Return
            _Specific = value
            NotifyPropertyChanged("Specific")
        End Set
    End Property

    Private _ServiceUrl As String
    Public Property ServiceUrl As String
        Get
            Return _ServiceUrl
        End Get
        Set(value As String)
            If _ServiceUrl = value Then Return
            _ServiceUrl = value
            NotifyPropertyChanged("ServiceUrl")
        End Set
    End Property

    Private _HasMetadata As Boolean
    Public Property HasMetadata As Boolean
        Get
            Return _HasMetadata
        End Get
        Set(value As Boolean)
            If _HasMetadata = value Then Return
            _HasMetadata = value
            NotifyPropertyChanged("HasMetadata")
        End Set
    End Property

    Private _AuthProvider As String
    Public Property AuthProvider As String
        Get
            Return _AuthProvider
        End Get
        Set(value As String)
            If Not String.Equals(_AuthProvider, value, StringComparison.Ordinal) Then
                _AuthProvider = value
                NotifyPropertyChanged("AuthProvider")
            End If
        End Set
    End Property

    Private _Scope As String
    Public Property Scope As String
        Get
            Return _Scope
        End Get
        Set(value As String)
            If Not String.Equals(_Scope, value, StringComparison.Ordinal) Then
                _Scope = value
                NotifyPropertyChanged("Scope")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Auto-property without a report, so changing it neither clears the caches nor raises
    ''' PropertyChanged.
    ''' </summary>
    Public Property AuthData As String

    ' Default-value: Nothing
    Private _Accept As String
    Public Property Accept As String
        Get
            Return _Accept
        End Get
        Set(value As String)
            If Not String.Equals(_Accept, value, StringComparison.Ordinal) Then
                _Accept = value
                NotifyPropertyChanged("Accept")
            End If
        End Set
    End Property

    Private _UserAgent As String
    ''' <summary>
    ''' UserAgent, Timeout, Pages and RootPath are not used when building either connection string
    ''' here, yet their setters still report, which clears both caches and raises the connection
    ''' string events.
    ''' </summary>
    Public Property UserAgent As String
        Get
            Return _UserAgent
        End Get
        Set(value As String)
            If Not String.Equals(_UserAgent, value, StringComparison.Ordinal) Then
                _UserAgent = value
                NotifyPropertyChanged("UserAgent")
            End If
        End Set
    End Property

    Private _Timeout As Integer
    Public Property Timeout As Integer
        Get
            Return _Timeout
        End Get
        Set(value As Integer)
            If _Timeout = value Then Return
            _Timeout = value
            NotifyPropertyChanged("Timeout")
        End Set
    End Property

    Private _Pages As Integer
    Public Property Pages As Integer
        Get
            Return _Pages
        End Get
        Set(value As Integer)
            If _Pages = value Then Return
            _Pages = value
            NotifyPropertyChanged("Pages")
        End Set
    End Property

    Private _RootPath As String
    Public Property RootPath As String
        Get
            Return _RootPath
        End Get
        Set(value As String)
            If Not String.Equals(_RootPath, value, StringComparison.Ordinal) Then
                _RootPath = value
                NotifyPropertyChanged("RootPath")
            End If
        End Set
    End Property

#End Region

#Region "DbFormat"

    ''' <summary>
    ''' Plain auto-properties: they take no part in change reports or connection strings.
    ''' </summary>
    Public Property DbFormatLoadQuery As String

    Public Property DbFormatSaveQuery As String

#End Region

#Region "Credentials"

    ''' <summary>
    ''' Checked in order. The provider must allow saving to a database, and a server must be set
    ''' unless the provider accepts an empty one. Supported integrated security then suffices;
    ''' otherwise a user name is needed where supported, and a password only where the provider both
    ''' supports and requires one.
    ''' </summary>
    Public ReadOnly Property IsServerCredentialsOk As Boolean
        Get

            Dim dbServer = Provider.Server
            If Not dbServer.IsSaveToDB Then
                Return False
            End If

            If dbServer.IsServerSupported AndAlso String.IsNullOrEmpty(Server) AndAlso Not dbServer.IsServerEmptySupported Then
                Return False
            End If

            ' Integrated Security
            If dbServer.IsIntegratedSecuritySupported AndAlso IntegratedSecurity Then
                Return True
            End If

            ' Check User Name
            If dbServer.IsUserNameSupported AndAlso (String.IsNullOrEmpty(UserName) OrElse dbServer.IsPasswordSupported AndAlso dbServer.IsPasswordRequired AndAlso String.IsNullOrEmpty(Password)) Then Return False

            Return True
        End Get
    End Property

    ''' <summary>
    ''' Adds the database part to IsServerCredentialsOk. With both database and file name supported,
    ''' either one suffices; with one supported, that one is needed; with neither, nothing more is
    ''' checked.
    ''' </summary>
    Public ReadOnly Property IsDatabaseCredentialsOk As Boolean
        Get

            If Not IsServerCredentialsOk Then Return False
            If Not _Provider.Server.IsDatabaseSupported AndAlso Not _Provider.Server.IsFileNameSupported Then Return True
            If _Provider.Server.IsDatabaseSupported AndAlso _Provider.Server.IsFileNameSupported Then Return Not String.IsNullOrEmpty(Database) OrElse Not String.IsNullOrEmpty(FileName)
            If _Provider.Server.IsDatabaseSupported Then Return Not String.IsNullOrEmpty(Database)
            If _Provider.Server.IsFileNameSupported Then Return Not String.IsNullOrEmpty(FileName)

            Return True
        End Get
    End Property

    ''' <summary>
    ''' IndexOf must be above zero, so the suffix counts only after a host name:
    ''' "srv.database.windows.net" matches in any casing, while a server that starts with the suffix
    ''' does not.
    ''' </summary>
    Public ReadOnly Property IsSqlAzure As Boolean
        Get
            If String.IsNullOrEmpty(Me.Server) Then Return False
            Return Server.IndexOf(".DATABASE.WINDOWS.NET", StringComparison.OrdinalIgnoreCase) > 0
        End Get
    End Property

    Friend Shared Function IsLocalhostUrl(url As String) As Boolean
        ' winhttp
        ' Microsoft ODBC for Office Datasouce Names
        ' http://localhost/
        ' http://localhost/NuoDB/SystemDomain/
        ' http://localhost/NuoDB/test/
        ' http://msdn.microsoft.com/en-us/library/ms775131(v=VS.85).aspx
        ' o http://localhost/.../ 
        ' o http://127.0.0.1/... 
        ' o http://[::1]/... (IPv6, not implemented)
        If String.IsNullOrEmpty(url) Then Return False
        If url.StartsWith("http://localhost/", StringComparison.Ordinal) OrElse _
            url.StartsWith("http://127.0.0.1/", StringComparison.Ordinal) Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Each local name must stand alone or be followed by a separator, so "localhost:1433" and
    ''' ".\SQLEXPRESS" match while "localhostx" and "..\x" do not. Only the (localdb) prefix ignores
    ''' case, so "LOCALHOST" does not match.
    ''' </summary>
    Friend Shared Function IsLocalhostServer(server As String) As Boolean
        ' SQL Server (Express) -> Database in local data directory
        ' o .
        ' o .\SQLEXPRESS\...
        ' o localhost: Db server running on local machine
        ' o localhost; 
        ' o localhost\SQLEXPRESS\...
        ' o 127.0.0.1:
        ' o 127.0.0.1; 
        ' o 127.0.0.1\SQLEXPRESS\...
        ' o np:\\.\pipe\... -> Named pipe
        ' o (localdb)\...

        If String.IsNullOrEmpty(server) Then Return False

        If server.StartsWith(".", StringComparison.Ordinal) AndAlso (server.Equals(".", StringComparison.Ordinal) OrElse server.StartsWith(".\", StringComparison.Ordinal)) Then
            ' ".\", "NAME:\"
            Return True
        ElseIf server.StartsWith("localhost", StringComparison.Ordinal) AndAlso
            (server.Equals("localhost", StringComparison.Ordinal) OrElse server.StartsWith("localhost\", StringComparison.Ordinal) OrElse
            server.StartsWith("localhost;", StringComparison.Ordinal) OrElse server.StartsWith("localhost:", StringComparison.Ordinal)) Then
            ' "localhost", "localhost\", "localhost;"
            Return True
        ElseIf server.StartsWith("127.0.0.1", StringComparison.Ordinal) AndAlso
            (server.Equals("127.0.0.1", StringComparison.Ordinal) OrElse server.StartsWith("127.0.0.1\", StringComparison.Ordinal) OrElse
            server.StartsWith("127.0.0.1;", StringComparison.Ordinal) OrElse server.StartsWith("127.0.0.1:", StringComparison.Ordinal)) Then
            ' "127.0.0.1", "127.0.0.1\", "127.0.0.1;"
            Return True
        ElseIf server.StartsWith("np:\\.\pipe\", StringComparison.Ordinal) OrElse server.StartsWith("(localdb)\", StringComparison.OrdinalIgnoreCase) Then
            ' "np:\\.\pipe\" -> np:\\.\pipe\LOCALDB#0D870534\tsql\query
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Two Nothing values are equal and one Nothing is not; otherwise the providers' DbServer and
    ''' the Server text, ignoring case, must both match.
    ''' </summary>
    Public Shared Function ServerEquals(objA As DbObjectConnection, objB As DbObjectConnection) As Boolean
        If objA Is Nothing AndAlso objB Is Nothing Then Return True
        If objA Is Nothing OrElse objB Is Nothing Then Return False
        Return DbServer.Equals(objA.Provider.Server, objB.Provider.Server) AndAlso
               String.Equals(objA.Server, objB.Server, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Same as ServerEquals, plus the database name ignoring case, checked only when objA's
    ''' provider supports databases.
    ''' </summary>
    Public Shared Function DatabaseEquals(objA As DbObjectConnection, objB As DbObjectConnection) As Boolean
        If objA Is Nothing AndAlso objB Is Nothing Then Return True
        If objA Is Nothing OrElse objB Is Nothing Then Return False
        Return DbServer.Equals(objA.Provider.Server, objB.Provider.Server) AndAlso
               String.Equals(objA.Server, objB.Server, StringComparison.OrdinalIgnoreCase) AndAlso
               (Not objA.Provider.Server.IsDatabaseSupported OrElse String.Equals(objA.Database, objB.Database, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Compares the ExcelConnectionString of both, ignoring case; reading them builds and caches
    ''' the strings where they are not cached yet.
    ''' </summary>
    Public Shared Function ConnectionEquals(objA As DbObjectConnection, objB As DbObjectConnection) As Boolean
        If objA Is Nothing AndAlso objB Is Nothing Then Return True
        If objA Is Nothing OrElse objB Is Nothing Then Return False
        Return String.Equals(objA.ExcelConnectionString, objB.ExcelConnectionString, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' A set Server decides alone; ServiceUrl is checked only when there is no server.
    ''' </summary>
    Public ReadOnly Property IsLocalhost As Boolean
        Get
            If Not String.IsNullOrEmpty(Server) Then Return IsLocalhostServer(Server)
            If Not String.IsNullOrEmpty(ServiceUrl) Then Return IsLocalhostUrl(ServiceUrl)
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Falls back step by step: an Azure server lower-cased, then the server as typed, then only
    ''' the host of the service URL, then the DSN server. The last line returns _Server, which is
    ''' Nothing or empty by that point.
    ''' </summary>
    Public ReadOnly Property ServerDisplayName As String
        Get
            If IsSqlAzure Then Return LCase(_Server)
            If Not String.IsNullOrEmpty(_Server) Then Return _Server
            If Not String.IsNullOrEmpty(_ServiceUrl) Then
                ' Remove everything but Host
                Try
                    ' A relative or malformed URL throws UriFormatException, and the raw text is
                    ' shown instead.
                    Dim serviceUri As System.Uri = New Uri(_ServiceUrl)
                    Return serviceUri.Host
                Catch ex As UriFormatException
                    Return _ServiceUrl
                End Try
            End If
            If Provider.ProviderClassType = DbProviderClassType.Dsn Then Return Provider.DsnServer
            Return _Server
        End Get
    End Property

    ''' <summary>
    ''' Database comes first, then FileName, both masked by provider support, then the DSN database.
    ''' </summary>
    Public ReadOnly Property DatabaseOrFileName As String
        Get
            If Not String.IsNullOrEmpty(Database) Then Return Database
            If Not String.IsNullOrEmpty(FileName) Then Return FileName
            If Provider.ProviderClassType = DbProviderClassType.Dsn Then Return Provider.DsnDatabase
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Relative names are rooted in CurrentDirectory: "C:\data" and "a.db" give "C:\data\a.db". The
    ''' name is returned as it is when CurrentDirectory is empty, when the name contains a '|', or
    ''' when it already has a directory part.
    ''' </summary>
    Public ReadOnly Property FullFileName As String
        Get
            If Not _Provider.Server.IsFileNameSupported OrElse String.IsNullOrEmpty(_FileName) Then Return Nothing
            If Not (Not String.IsNullOrEmpty(CurrentDirectory) AndAlso _FileName.IndexOf("|"c) < 0) OrElse Not String.IsNullOrEmpty(Path.GetDirectoryName(_FileName)) Then Return _FileName
            ' A backslash is appended to CurrentDirectory before combining when it does not
            ' already end with one.
            If CurrentDirectory.EndsWith("\", StringComparison.Ordinal) Then Return Path.Combine(CurrentDirectory, _FileName)
            Return Path.Combine(CurrentDirectory & "\", _FileName)
        End Get
    End Property

    ''' <summary>
    ''' Only CodePage feeds it: CodePage "1252" gives "CodePage=1252", and an empty CodePage gives
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property Extended As String
        Get
            Dim extendedValue As String = Nothing
            If Not String.IsNullOrEmpty(CodePage) Then extendedValue = "CodePage=" & CodePage
            Return extendedValue
        End Get
    End Property

#End Region

#Region "Keys"

    ''' <summary>
    ''' For SQL Server with a server set, the key is the server text up to the first ';', with no
    ''' type prefix, so "srv;x" gives "srv". A DSN without a server gives the server type and
    ''' ProviderID joined by a dot. All others give the server type name, a dot and the server text
    ''' up to the first ';', or just the type name and the dot when Server is empty.
    ''' </summary>
    Public ReadOnly Property ServerKey As String
        Get
            ' Microsoft SQL Server
            If _Provider.Server.ServerType = DbServerType.SqlServer AndAlso Not String.IsNullOrEmpty(_Server) Then Return If(Server.IndexOf(";"c) < 0, Server, Server.Substring(0, Server.IndexOf(";"c)))
            ' DSN
            If _Provider.IsDsn AndAlso String.IsNullOrEmpty(_Server) Then Return String.Format(CultureInfo.InvariantCulture, "{0}.{1}", _Provider.Server.ServerType, _Provider.ProviderID)
            Return String.Format(CultureInfo.InvariantCulture, "{0}.{1}", _Provider.Server.ServerType, If(Not String.IsNullOrEmpty(Server) AndAlso Server.IndexOf(";"c) >= 0, Server.Substring(0, Server.IndexOf(";"c)), Server))
        End Get
    End Property

    ''' <summary>
    ''' Joined with a dot even when DatabaseKey is empty, so a server-only connection keys as
    ''' "srv.".
    ''' </summary>
    Public ReadOnly Property ServerDatabaseKey As String
        Get
            Return (ServerKey & "." & DatabaseKey)
        End Get
    End Property

    ''' <summary>
    ''' Database names, or for file-based providers the file part of FileName, are wrapped in double
    ''' quotes when they contain a dot: "a.db" is quoted, "master" stays bare. An empty string is
    ''' returned when neither applies.
    ''' </summary>
    Public ReadOnly Property DatabaseKey As String
        Get
            ' SQL Server, Firebird
            If Not String.IsNullOrEmpty(_Database) AndAlso _Provider.Server.IsDatabaseSupported Then Return If(_Database.IndexOf("."c) >= 0, Chr(34) & _Database & Chr(34), _Database)
            ' SQLite, Access, FoxPro
            If Not String.IsNullOrEmpty(_FileName) AndAlso _Provider.Server.IsFileNameSupported Then
                Dim dbName As String
                Try
                    dbName = Path.GetFileName(_FileName)
                Catch ex As ArgumentException
                    dbName = _FileName
                End Try
                Return If(dbName.IndexOf("."c) >= 0, Chr(34) & dbName & Chr(34), dbName)
            End If
            ' no DatabaseKey
            Return String.Empty
        End Get
    End Property

#End Region

End Class
End Namespace
