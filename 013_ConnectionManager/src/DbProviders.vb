' Works out which kind of data provider and database server a provider name or connection string
' refers to, and hands back a shared DbProvider for it. GetProvider sends the input through
' ParseConnectionString to the OLE DB, ODBC, DSN or .NET parser, and each of these fills ByRef
' outputs including a providerID. That ID keys a case-insensitive dictionary, so inputs that give
' the same ID get the same DbProvider instance. In front of the dictionary sit a one-entry memo of
' the last name and string, and lazily filled shared properties. ProviderList rebuilds the
' dictionary once from the installed-provider list; later calls return its current contents.
Imports System.Globalization
Namespace Galtario.Data

''' <summary>
''' Se extraen patrones de cadenas de conexión para proveedores de datos .NET o de ADO
''' para extraer la información de la cadena de conexión
''' </summary>
Public NotInheritable Class DbProviders
    ''' <summary>
    ''' The provider-name constants are matched two ways by ParseNetString: as the exact provider
    ''' name, or as a substring anywhere in the connection string.
    ''' </summary>
    Private Const WebDataProviderName As String = "Galtario.Data.Web"
    Private Const TextDataProviderName As String = "Galtario.Data.Text"
    Private Const OracleNetProviderName As String = "Oracle.DataAccess.Client"
    Private Const MySqlProviderName As String = "MySql.Data.MySqlClient"
    ''' <summary>
    ''' Only the "System.Data.SqlServerCe" prefix is tested, so this versioned name takes
    ''' ParseNetString's substring branch and stays whole as the ID.
    ''' </summary>
    Private Const SqlServerCeProviderName As String = "System.Data.SqlServerCe.4.0"
    Private Const NuoDbNetProviderName As String = "NuoDb.Data.Client"
    Private Const PostgreSqlNetProviderName As String = "Npgsql"
    ''' <summary>
    ''' Caches behind the shared properties, filled on first read; the first ProviderList call sets
    ''' them back to Nothing so they are looked up again in the rebuilt dictionary.
    ''' </summary>
    Private Shared _SqlServerOleDbProvider As DbProvider
    Private Shared _SqlServerNetProvider As DbProvider
    Private Shared _SqlServerCeNetProvider As DbProvider
    Private Shared _NuoDbNetProvider As DbProvider
    Private Shared _PostgreSqlNetProvider As DbProvider
    Private Shared _WebProvider As DbProvider
    Private Shared _TextProvider As DbProvider
    ''' <summary>
    ''' Not reset by ProviderList, because this provider is never stored in _ProviderInfoList.
    ''' </summary>
    Private Shared _NotInitializedProvider As DbProvider
    ''' <summary>
    ''' One-entry memo for GetProvider; a call whose name and string equal these ordinally returns
    ''' LastProvider without a dictionary lookup.
    ''' </summary>
    Private Shared LastProviderName As String = Nothing
    Private Shared LastConnectionString As String = Nothing
    Private Shared LastProvider As DbProvider = Nothing
    ''' <summary>
    ''' Keyed by providerID, but GetProvider also looks up the raw connection string here, so a
    ''' string that is itself an ID (e.g. "Provider=SQLOLEDB") is found without parsing.
    ''' </summary>
    Private Shared _ProviderInfoList As New Dictionary(Of String, DbProvider)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Set by the first ProviderList call, after which the dictionary is no longer rebuilt.
    ''' </summary>
    Private Shared _ProvidersLoaded As Boolean = False
    ''' <summary>
    ''' Private constructor: the class is used only through its Shared members.
    ''' </summary>
    Private Sub New()
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Shared Function GetTerm(s As String, name As String) As String
        ' The key is found as a plain case-insensitive substring, and the first occurrence wins,
        ' e.g. GetTerm("Provider=SQLOLEDB.1;Data Source=x", "Provider=") gives "SQLOLEDB.1".
        Dim pos As Integer = s.IndexOf(name, StringComparison.OrdinalIgnoreCase)
        If pos < 0 Then Return String.Empty
        ' Everything after the key, trimmed; a key at the very end leaves an empty value.
        s = s.Substring(pos + name.Length).Trim()
        If String.IsNullOrEmpty(s) Then Return String.Empty
        ' A quoted value runs to the next quote, e.g. "Driver=\"SQL Server\";..." gives SQL
        ' Server; a missing closing quote gives an empty result, not the rest of the string.
        If s.Substring(0, 1) = """" Then
            If s.Length = 1 OrElse s.IndexOf(""""c, 1) < 0 Then
                Return String.Empty
            Else
                s = s.Substring(1, s.IndexOf(""""c, 1) - 1).Trim()
            End If
        ElseIf s.Substring(0, 1) = "{" Then
            ' Braced values work the same way, so "Driver={SQL Server};Server=x" gives "SQL
            ' Server".
            If s.Length = 1 OrElse s.IndexOf("}"c, 1) < 0 Then
                Return String.Empty
            Else
                s = s.Substring(1, s.IndexOf("}"c, 1) - 1).Trim()
            End If
        Else
            ' With no semicolon the whole rest of the string is the value.
            If s.IndexOf(";"c) < 0 Then
            Else
                s = s.Substring(0, s.IndexOf(";"c)).Trim()
            End If
        End If

        ' Removes a stray trailing quote left on an unquoted value.
        If s.EndsWith("""", StringComparison.Ordinal) Then s = s.Substring(0, s.Length - 1).Trim()
        Return s
    End Function
    ''' <summary>
    ''' Determina el tipo de proveedor y de servidor a partir de la cadena de conexión OleDB
    ''' </summary>
    Private Shared Sub ParseOleDbString(ByRef providerName As String, _
                                 connectionString As String, _
                                 ByRef providerID As String, _
                                 ByRef providerClassType As DbProviderClassType, _
                                 ByRef providerType As DbProviderType, _
                                 ByRef serverType As DbServerType)
        '//[Provider=|ODBC;]Xxxx;
        providerName = "System.Data.OleDb"
        ' providerName is always overwritten, whatever the caller passed; the ID starts as the raw
        ' Provider= value, version suffix included.
        providerID = GetTerm(connectionString, "Provider=")
        providerClassType = DbProviderClassType.OleDb
        ' An empty value falls through to the last line and becomes "Provider=", the same ID as
        ' the unrecognised case.
        If String.IsNullOrEmpty(providerID) Then
            serverType = DbServerType.Unknown
            providerType = DbProviderType.Unknown
        ElseIf providerID.StartsWith("SQLOLEDB", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.SqlServer
            providerType = DbProviderType.SqlServerOleDb
        ElseIf providerID.StartsWith("SQLNCLI10", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.SqlServer
            providerType = DbProviderType.SqlServerOleDb10
        ElseIf providerID.StartsWith("SQLNCLI", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.SqlServer
            providerType = DbProviderType.SqlServerOleDb11
        ElseIf providerID.StartsWith("ORAOLEDB", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.Oracle
            providerType = DbProviderType.OracleOleDb
        ElseIf providerID.StartsWith("MSDAORA", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.Oracle
            providerType = DbProviderType.OracleOleDbMS
        ElseIf providerID.StartsWith("IBMDADB2", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.DB2
            providerType = DbProviderType.DB2OleDb
        ElseIf providerID.StartsWith("DB2OLEDB", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.DB2
            providerType = DbProviderType.DB2OleDbMS
        ElseIf providerID.StartsWith("MICROSOFT.SQLSERVER.CE.OLEDB", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.SqlServerCE
            providerType = DbProviderType.SqlServerCeOleDb
        Else
            ' All unrecognised OLE DB providers share the ID "Provider=" and therefore one cached
            ' DbProvider, apart from other kinds.
            providerID = "Provider="
            serverType = DbServerType.Unknown
            providerType = DbProviderType.Unknown
            Return
        End If
        ' Recognised IDs keep their version suffix, e.g. "Provider=SQLOLEDB.1"; ProviderList later
        ' links such IDs to the suffix-free one.
        providerID = "Provider=" + providerID
    End Sub
    ''' <summary>
    ''' Determina el tipo de proveedor y de servidor a partir de la cadena de conexión Odbc
    ''' </summary>
    Private Shared Sub ParseOdbcString(ByRef providerName As String, _
                                 connectionString As String, _
                     ByRef providerID As String, _
                     ByRef providerClassType As DbProviderClassType, _
                     ByRef providerType As DbProviderType, _
                     ByRef serverType As DbServerType)
        '//[Driver=|ODBC;]Xxxx;
        providerName = "System.Data.Odbc"
        ' Same scheme as ParseOleDbString, but keyed on the Driver= value, and providerName is
        ' always set to System.Data.Odbc.
        providerID = GetTerm(connectionString, "Driver=")
        providerClassType = DbProviderClassType.Odbc

        ' An empty driver falls through to the last line, giving the ID "Driver=".
        If String.IsNullOrEmpty(providerID) Then
            serverType = DbServerType.Unknown
            providerType = DbProviderType.Unknown
        ElseIf providerID.StartsWith("SQL SERVER NATIVE CLIENT 10", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.SqlServer
            providerType = DbProviderType.SqlServerOdbc10
        ElseIf providerID.StartsWith("SQL SERVER NATIVE CLIENT", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.SqlServer
            providerType = DbProviderType.SqlServerOdbc11
        ElseIf providerID.StartsWith("SQL SERVER", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.SqlServer
            providerType = DbProviderType.SqlServerOdbc
        ElseIf providerID.StartsWith("MICROSOFT ODBC FOR ORACLE", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.Oracle
            providerType = DbProviderType.OracleOdbcMS
        ElseIf providerID.StartsWith("IBM DB2 ODBC DRIVER", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.DB2
            providerType = DbProviderType.DB2Odbc
        ElseIf providerID.StartsWith("MySQL ODBC", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.MySql
            providerType = DbProviderType.MySqlOdbc
        ElseIf providerID.StartsWith("MariaDB ODBC", StringComparison.OrdinalIgnoreCase) Then
            ' This driver stays Unknown but, unlike the final Else, keeps its full driver name in
            ' the ID, so it gets its own cached provider.
            serverType = DbServerType.Unknown
            providerType = DbProviderType.Unknown
        ElseIf providerID.StartsWith("NuoDB ODBC", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.NuoDB
            providerType = DbProviderType.NuoDbOdbc
        ElseIf providerID.StartsWith("PostgreSQL ", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.PostgreSQL
            providerType = DbProviderType.PostgreSqlOdbc
        Else
            serverType = DbServerType.Unknown
            providerType = DbProviderType.Unknown

            ' Drivers not known by name are identified by their DLL file. Only SQORA32.DLL is
            ' mapped, to Oracle, and every other case keeps only the "Driver=" prefix as the ID.
            Dim dllName As String = OdbcTools.OdbcDriverFile(providerID)
            If String.IsNullOrEmpty(dllName) Then
                providerID = "Driver="
                Return
            End If
            If dllName.ToUpper(CultureInfo.InvariantCulture).Contains("SQORA32.DLL") Then
                serverType = DbServerType.Oracle
                providerType = DbProviderType.OracleOdbc
            Else
                providerID = "Driver="
                Return
            End If
        End If
        ' For example, "Driver={SQL Server};Server=x" gives the ID "Driver=SQL Server".
        providerID = "Driver=" + providerID
    End Sub
    ''' <summary>
    ''' Determina el tipo de proveedor y de servidor a partir de la cadena de conexión Dsn
    ''' </summary>
    Private Shared Sub ParseDsnString(ByRef providerName As String, _
                                         connectionString As String, _
                                         ByRef providerID As String, _
                                         ByRef providerClassType As DbProviderClassType, _
                                         ByRef providerType As DbProviderType, _
                                         ByRef serverType As DbServerType)
        '//[DSN=|ODBC;]Xxxx;
        Dim dsnName As String = GetTerm(connectionString, "DSN=")
        ' The DSN is resolved to its driver name, so server and provider types come from the
        ' driver, by way of ParseOdbcString on a built "Driver=" string.
        Dim driverName As String = OdbcTools.DsnDriver(dsnName)
        ' When no driver is found, providerID and providerClassType are left alone here, because
        ' both are overwritten below.
        If String.IsNullOrEmpty(driverName) Then
            providerName = "System.Data.Odbc"
            providerType = DbProviderType.Unknown
            serverType = DbServerType.Unknown
        Else
            ParseOdbcString(providerName, "Driver=" + driverName, providerID, providerClassType, providerType, serverType)
        End If
        ' Every DSN gets its own ID, and so its own cached provider, e.g. "DSN=Sales;UID=u" gives
        ' "DSN=Sales", replacing the driver-based ID that ParseOdbcString set.
        providerID = "DSN=" + dsnName

        ' Replaces the Odbc class type that ParseOdbcString set, so DSN connections can be told
        ' apart.
        providerClassType = DbProviderClassType.Dsn
    End Sub
    ''' <summary>
    ''' Determina el tipo de proveedor y de servidor a partir de la cadena de conexión .Net
    ''' </summary>
    Private Shared Sub ParseNetString(ByRef providerName As String, _
                                        connectionString As String, _
                                        ByRef providerID As String, _
                                     ByRef providerClassType As DbProviderClassType, _
                                     ByRef providerType As DbProviderType, _
                                     ByRef serverType As DbServerType)
        '//Xxxx;
        If String.IsNullOrEmpty(providerName) Then providerName = ""
        If String.IsNullOrEmpty(connectionString) Then connectionString = ""
        ' Branches are tried in order and the first match wins; a name can match exactly, or its
        ' text can appear anywhere in the connection string.
        If String.Equals(providerName, "System.Data.SqlClient", StringComparison.OrdinalIgnoreCase) _
                OrElse connectionString.IndexOf("System.Data.SqlClient", StringComparison.OrdinalIgnoreCase) >= 0 Then
            providerName = "System.Data.SqlClient"
            providerClassType = DbProviderClassType.Net
            providerType = DbProviderType.SqlServerNet
            serverType = DbServerType.SqlServer
        ElseIf String.Equals(providerName, MySqlProviderName, StringComparison.OrdinalIgnoreCase) _
                OrElse connectionString.IndexOf(MySqlProviderName, StringComparison.OrdinalIgnoreCase) >= 0 Then
            providerName = MySqlProviderName
            providerClassType = DbProviderClassType.Net
            providerType = DbProviderType.MySqlNet
            serverType = DbServerType.MySql
        ElseIf String.Equals(providerName, OracleNetProviderName, StringComparison.OrdinalIgnoreCase) _
                OrElse connectionString.IndexOf(OracleNetProviderName, StringComparison.OrdinalIgnoreCase) >= 0 Then
            providerName = OracleNetProviderName
            providerClassType = DbProviderClassType.Net
            providerType = DbProviderType.OracleNet
            serverType = DbServerType.Oracle
        ElseIf providerName.StartsWith("IBM.Data.DB2", StringComparison.OrdinalIgnoreCase) Then
            providerName = providerName
            providerClassType = DbProviderClassType.Net
            providerType = DbProviderType.DB2Net
            serverType = DbServerType.DB2
        ElseIf connectionString.IndexOf("IBM.Data.DB2", StringComparison.OrdinalIgnoreCase) >= 0 Then
            ' When found only in the connection string, the name is the text from the match to the
            ' end; the semicolon cut below trims it, e.g. "x;System.Data.SqlServerCe.4.0;y" gives
            ' "System.Data.SqlServerCe.4.0".
            providerName = connectionString.Substring(connectionString.IndexOf("IBM.Data.DB2", StringComparison.OrdinalIgnoreCase))
            providerClassType = DbProviderClassType.Net
            providerType = DbProviderType.DB2Net
            serverType = DbServerType.DB2
        ElseIf providerName.StartsWith("System.Data.SqlServerCe", StringComparison.OrdinalIgnoreCase) Then
            providerName = providerName
            providerClassType = DbProviderClassType.Net
            providerType = DbProviderType.SqlServerCeNet
            serverType = DbServerType.SqlServerCE
        ElseIf connectionString.IndexOf("System.Data.SqlServerCe", StringComparison.OrdinalIgnoreCase) >= 0 Then
            providerName = connectionString.Substring(connectionString.IndexOf("System.Data.SqlServerCe", StringComparison.OrdinalIgnoreCase))
            providerClassType = DbProviderClassType.Net
            providerType = DbProviderType.SqlServerCeNet
            serverType = DbServerType.SqlServerCE
        ElseIf String.Equals(providerName, WebDataProviderName, StringComparison.OrdinalIgnoreCase) _
                OrElse connectionString.IndexOf(WebDataProviderName, StringComparison.OrdinalIgnoreCase) >= 0 _
                    OrElse String.Equals(providerName, "Galtario.Data.OData", StringComparison.OrdinalIgnoreCase) _
                    OrElse connectionString.IndexOf("Galtario.Data.OData", StringComparison.OrdinalIgnoreCase) >= 0 Then
            providerName = WebDataProviderName
            providerClassType = DbProviderClassType.Web
            providerType = DbProviderType.GaltarioWeb
            serverType = DbServerType.OData
        ElseIf String.Equals(providerName, TextDataProviderName, StringComparison.OrdinalIgnoreCase) _
                OrElse connectionString.IndexOf(TextDataProviderName, StringComparison.OrdinalIgnoreCase) >= 0 Then
            providerName = TextDataProviderName
            providerClassType = DbProviderClassType.Text
            providerType = DbProviderType.GaltarioText
            serverType = DbServerType.Text
        ElseIf String.Equals(providerName, NuoDbNetProviderName, StringComparison.OrdinalIgnoreCase) _
                OrElse connectionString.IndexOf(NuoDbNetProviderName, StringComparison.OrdinalIgnoreCase) >= 0 Then
            providerName = NuoDbNetProviderName
            providerClassType = DbProviderClassType.Net
            providerType = DbProviderType.NuoDbNet
            serverType = DbServerType.NuoDB
        ElseIf String.Equals(providerName, PostgreSqlNetProviderName, StringComparison.OrdinalIgnoreCase) _
                OrElse connectionString.IndexOf(PostgreSqlNetProviderName, StringComparison.OrdinalIgnoreCase) >= 0 Then
            providerName = PostgreSqlNetProviderName
            providerClassType = DbProviderClassType.Net
            providerType = DbProviderType.PostgreSqlNet
            serverType = DbServerType.PostgreSQL
        ElseIf String.Equals(providerName, "System.Data.SQLite", StringComparison.OrdinalIgnoreCase) _
                OrElse connectionString.IndexOf("System.Data.SQLite", StringComparison.OrdinalIgnoreCase) >= 0 Then
            providerName = "System.Data.SQLite"
            providerClassType = DbProviderClassType.Net
            providerType = DbProviderType.SQLiteNet
            serverType = DbServerType.SQLite
        Else
            ' Unknown .NET strings get an empty name and ID.
            providerName = ""
            providerClassType = DbProviderClassType.Net
            providerType = DbProviderType.Unknown
            serverType = DbServerType.Unknown
        End If
        ' The cut only applies when the semicolon is past position 0; a name from an exact match
        ' has no semicolon and is left as it is.
        If providerName.IndexOf(";"c) > 0 Then providerName = providerName.Substring(0, providerName.IndexOf(";"c))
        ' The ID is the normalised name, so every string for one .NET provider shares one
        ' DbProvider, and all unknown ones share the empty ID.
        providerID = providerName
    End Sub
    ''' <summary>
    ''' Chooses a parser from the text. OLE DB is checked before DSN, and DSN before Driver=, so
    ''' "Provider=MSDASQL;DSN=x" is treated as OLE DB and "DSN=x;Driver=y" as DSN.
    ''' </summary>
    Private Shared Sub ParseConnectionString(ByRef providerName As String, _
                                 connectionString As String, _
                                 ByRef providerID As String, _
                                 ByRef providerClassType As DbProviderClassType, _
                                 ByRef providerType As DbProviderType, _
                                 ByRef serverType As DbServerType)
        ' With no connection string, only the provider name can classify the input, and only the
        ' .NET parser uses it that way.
        If String.IsNullOrEmpty(connectionString) Then
            ParseNetString(providerName, connectionString, providerID, providerClassType, providerType, serverType)
            Return
        End If
        If String.Equals(providerName, "System.Data.OleDb", StringComparison.OrdinalIgnoreCase) _
            OrElse connectionString.IndexOf(";Provider=", StringComparison.OrdinalIgnoreCase) >= 0 _
                OrElse connectionString.StartsWith("Provider=", StringComparison.OrdinalIgnoreCase) _
                    OrElse connectionString.StartsWith("OLEDB;", StringComparison.OrdinalIgnoreCase) Then
            ParseOleDbString(providerName, connectionString, providerID, providerClassType, providerType, serverType)
        ElseIf connectionString.IndexOf("DSN=", StringComparison.OrdinalIgnoreCase) >= 0 Then
            ParseDsnString(providerName, connectionString, providerID, providerClassType, providerType, serverType)
        ElseIf String.Equals(providerName, "System.Data.Odbc", StringComparison.OrdinalIgnoreCase) _
                OrElse connectionString.IndexOf("Driver=", StringComparison.OrdinalIgnoreCase) >= 0 _
                    OrElse connectionString.StartsWith("ODBC;", StringComparison.OrdinalIgnoreCase) Then
            ParseOdbcString(providerName, connectionString, providerID, providerClassType, providerType, serverType)
        Else
            ParseNetString(providerName, connectionString, providerID, providerClassType, providerType, serverType)
        End If
    End Sub
    Public Shared Function GetProvider(connectionString As String) As DbProvider
        ' Passes Nothing as the name, so the result depends on the string alone.
        Return GetProvider(Nothing, connectionString)
    End Function
    Public Shared Function GetProvider(providerName As String, connectionString As String) As DbProvider
        ' With neither input, the uncached NotInitializedProvider is returned and the memo is left
        ' unchanged.
        If String.IsNullOrEmpty(connectionString) AndAlso String.IsNullOrEmpty(providerName) Then
            If DbServerFactory.TraceProvider.Enabled Then
            End If
            Return NotInitializedProvider
        End If

        ' The memo uses ordinal, case-sensitive equality, so the same string with different
        ' casing, or "" against Nothing, misses here but can still hit the dictionary.
        If LastProvider IsNot Nothing _
                AndAlso String.Equals(LastConnectionString, connectionString, StringComparison.Ordinal) _
                AndAlso String.Equals(LastProviderName, providerName, StringComparison.Ordinal) Then
            Return LastProvider
        End If
        ' The memo keys are updated before parsing, and LastProvider is assigned on every path
        ' below.
        LastProviderName = providerName
        LastConnectionString = connectionString
        ' TryGetValue sets LastProvider to Nothing on a miss; the parse path below then assigns it
        ' again.
        If (Not String.IsNullOrEmpty(connectionString)) AndAlso _ProviderInfoList.TryGetValue(connectionString, LastProvider) Then
            Return LastProvider
        End If
        Dim providerID As String = Nothing, providerClassType As DbProviderClassType, providerType As DbProviderType, serverType As DbServerType
        ' The parsers may rewrite providerName, and the DbProvider is created with that normalised
        ' name.
        ParseConnectionString(providerName, connectionString, providerID, providerClassType, providerType, serverType)
        ' An existing entry for the ID is reused, so the first input to produce an ID sets the
        ' name and types stored for it.
        If Not _ProviderInfoList.TryGetValue(providerID, LastProvider) Then
            LastProvider = New DbProvider(providerName, providerID, providerClassType, providerType, serverType)
            _ProviderInfoList.Add(providerID, LastProvider)
        End If
        Return LastProvider
    End Function
    ''' <summary>
    ''' The first call rebuilds the dictionary from the installed providers; later calls return a
    ''' new list of its current values, including entries added since by GetProvider.
    ''' </summary>
    Public Shared Function ProviderList() As IList(Of DbProvider)

        If _ProvidersLoaded Then
            Return _ProviderInfoList.Values.ToList
        End If
        _ProvidersLoaded = True
        ' Clearing drops entries added by earlier GetProvider calls, so the first list holds
        ' only recognised installed providers plus the two Galtario ones.
        _ProviderInfoList.Clear()
        ' The memo and the cached shared providers are reset too, so they are fetched again
        ' from the rebuilt list.
        LastProvider = Nothing
        LastProviderName = Nothing
        LastConnectionString = Nothing
        _SqlServerOleDbProvider = Nothing
        _SqlServerNetProvider = Nothing
        _SqlServerCeNetProvider = Nothing
        _NuoDbNetProvider = Nothing
        _PostgreSqlNetProvider = Nothing
        _WebProvider = Nothing
        _TextProvider = Nothing
        ' Each pair is a provider name and a description, which is copied to
        ' DbProvider.Description below.
        Dim infoList As IList(Of KeyValuePair(Of String, String)) = DbProviderList.GetProviders()
        Dim webFound As Boolean = False
        Dim textFound As Boolean = False
        ' This first pass only records whether the two WebDataProviderName and
        ' TextDataProviderName providers are present.
        For Each info As KeyValuePair(Of String, String) In infoList
            ' StartsWith accepts versioned registrations of the Galtario names. Those entries
            ' are only noted here and are still parsed in the loop below.
            If Not webFound AndAlso info.Key.StartsWith(WebDataProviderName, StringComparison.OrdinalIgnoreCase) Then
                webFound = True
                Continue For
            End If
            If Not textFound AndAlso info.Key.StartsWith(TextDataProviderName, StringComparison.OrdinalIgnoreCase) Then
                textFound = True
                Continue For
            End If
        Next
        ' The Galtario providers are added even when not registered, so they always appear in
        ' the list.
        If Not webFound Then infoList.Add(New KeyValuePair(Of String, String)(WebDataProviderName, "Galtario Web Data Provider"))
        If Not textFound Then infoList.Add(New KeyValuePair(Of String, String)(TextDataProviderName, "Galtario Text Data Provider"))
        Dim providerName As String = Nothing
        Dim providerID As String = Nothing
        Dim providerClassType As DbProviderClassType
        Dim providerType As DbProviderType
        Dim serverType As DbServerType
        Dim installedProvider As DbProvider = Nothing
        Dim dictionary As New Dictionary(Of DbProviderType, DbProvider)
        ' Each installed name is classified by its text alone, through ParseConnectionString with
        ' a Nothing name.
        For Each info As KeyValuePair(Of String, String) In infoList
            ' A name already present as an ID reuses its entry and is not parsed again.
            If Not _ProviderInfoList.TryGetValue(info.Key, installedProvider) Then
                providerName = Nothing
                ParseConnectionString(providerName, info.Key, providerID, providerClassType, providerType, serverType)
                ' Names that do not resolve to a known server type are left out of the dictionary.
                If serverType = DbServerType.Unknown Then Continue For
                installedProvider = New DbProvider(providerName, providerID, providerClassType, providerType, serverType)
                ' The indexer is used rather than Add, because different names can parse to the
                ' same ID; the later one then replaces the entry.
                _ProviderInfoList(providerID) = installedProvider
            End If
            ' One provider per DbProviderType, kept for the Oracle checks below; if two share a
            ' type, the last one wins.
            dictionary(installedProvider.ProviderType) = installedProvider
            installedProvider.Description = info.Value
            installedProvider.Installed = True
        Next
        ' When OracleOleDbMS was found but OracleOleDb was not, the OracleOleDbMS entry is marked
        ' not installed; the ODBC pair below follows the same rule.
        If Not dictionary.ContainsKey(DbProviderType.OracleOleDb) AndAlso dictionary.TryGetValue(DbProviderType.OracleOleDbMS, installedProvider) Then
            installedProvider.Installed = False
        End If
        If Not dictionary.ContainsKey(DbProviderType.OracleOdbc) AndAlso dictionary.TryGetValue(DbProviderType.OracleOdbcMS, installedProvider) Then
            installedProvider.Installed = False
        End If
        ' Versioned OLE DB IDs are linked to their base ID, e.g. "Provider=SQLOLEDB.1" gets
        ' ProviderGenericID "Provider=SQLOLEDB" and is hidden from the wizard, but only when that
        ' base ID exists.
        For Each provider As DbProvider In _ProviderInfoList.Values
            If provider.ProviderClassType = DbProviderClassType.OleDb _
                    AndAlso (provider.ProviderID.EndsWith(".1", StringComparison.Ordinal) OrElse provider.ProviderID.EndsWith(".2", StringComparison.Ordinal)) Then
                Dim genericID As String = provider.ProviderID.Substring(0, provider.ProviderID.Length - 2)
                If _ProviderInfoList.ContainsKey(genericID) Then
                    provider.ProviderGenericID = genericID
                    provider.ShowInConnectionWizard = False
                End If
            End If
        Next
        Return _ProviderInfoList.Values.ToList
    End Function
    ''' <summary>
    ''' Conexión OleDB con SqlSvrOleDB
    ''' </summary>
    Public Shared ReadOnly Property SqlServerOleDbProvider() As DbProvider
        Get
            If _SqlServerOleDbProvider Is Nothing Then
                ' "Provider=SQLOLEDB" is parsed as OLE DB, giving the ID "Provider=SQLOLEDB"; the
                ' call also updates GetProvider's memo.
                _SqlServerOleDbProvider = GetProvider("Provider=SQLOLEDB")
            End If
            Return _SqlServerOleDbProvider
        End Get
    End Property
    ''' <summary>
    ''' Conexión con SqlClient
    ''' </summary>
    Public Shared ReadOnly Property SqlServerNetProvider() As DbProvider
        Get
            If _SqlServerNetProvider Is Nothing Then
                ' The name is passed as the connection string; it has no Provider=, DSN= or
                ' Driver=, so ParseNetString matches it as a substring.
                _SqlServerNetProvider = GetProvider("System.Data.SqlClient")
            End If
            Return _SqlServerNetProvider
        End Get
    End Property
    ''' <summary>
    ''' Conexión con SqlServerCe
    ''' </summary>
    Public Shared ReadOnly Property SqlServerCeNetProvider() As DbProvider
        Get
            If _SqlServerCeNetProvider Is Nothing Then
                _SqlServerCeNetProvider = GetProvider(SqlServerCeProviderName)
            End If
            Return _SqlServerCeNetProvider
        End Get
    End Property
    ''' <summary>
    ''' Conexión con NuoDb
    ''' </summary>
    Public Shared ReadOnly Property NuoDbNetProvider() As DbProvider
        Get
            If _NuoDbNetProvider Is Nothing Then
                _NuoDbNetProvider = GetProvider(NuoDbNetProviderName)
            End If
            Return _NuoDbNetProvider
        End Get
    End Property
    Public Shared ReadOnly Property PostgreSqlNetProvider() As DbProvider
        Get
            If _PostgreSqlNetProvider Is Nothing Then
                _PostgreSqlNetProvider = GetProvider(PostgreSqlNetProviderName)
            End If
            Return _PostgreSqlNetProvider
        End Get
    End Property
    ''' <summary>
    ''' Conexión con Galtario Web DataProvider
    ''' </summary>
    Public Shared ReadOnly Property WebProvider() As DbProvider
        Get
            If _WebProvider Is Nothing Then
                _WebProvider = GetProvider(WebDataProviderName)
            End If
            Return _WebProvider
        End Get
    End Property
    ''' <summary>
    ''' Conexión con Galtario Text DataProvider
    ''' </summary>
    Public Shared ReadOnly Property TextProvider() As DbProvider
        Get
            If _TextProvider Is Nothing Then
                _TextProvider = GetProvider(TextDataProviderName)
            End If
            Return _TextProvider
        End Get
    End Property
    Public Shared ReadOnly Property NotInitializedProvider() As DbProvider
        Get
            If _NotInitializedProvider Is Nothing Then
                ' Built directly, with empty name and ID and NotInitialized types, and never added
                ' to the dictionary, so ProviderList never lists it.
                _NotInitializedProvider = New DbProvider(String.Empty, String.Empty, DbProviderClassType.NotInitialized, DbProviderType.NotInitialized, DbServerType.NotInitialized)
            End If
            Return _NotInitializedProvider
        End Get
    End Property
End Class
End Namespace
