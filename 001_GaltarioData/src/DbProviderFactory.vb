' Classifies database connection strings into shared DbProvider descriptors and caches them.
' GetProvider sends a string through ParseConnectionString to an OLE DB, ODBC, DSN or .NET parser.
' Each parser fills the same five ByRef outputs: provider name, cache key, class type, provider
' type and server type. The cache key groups many connection strings onto one DbProvider per
' driver, DSN or .NET name, held in a case-insensitive dictionary that a one-entry memo of the
' last string sits in front of. ProviderList enriches that dictionary with installed providers,
' descriptions and generic-ID links, and the shared properties lazily fetch well-known providers
' through GetProvider.
Namespace Galtario.Data
Public NotInheritable Class DbProviderFactory

	Private Sub New()
		'no instance
	End Sub
    ''' <summary>
    ''' Invariant names used both to recognise these providers inside connection strings and to
    ''' append them in ProviderList when the platform list lacks them.
    ''' </summary>
    Private Const WebDataProviderName As String = "Galtario.Data.Web"
    Private Const MySqlProviderName As String = "MySql.Data.MySqlClient"
    Private Const SqlServerCeProviderName As String = "System.Data.SqlServerCe.4.0"
    ''' <summary>
    ''' Lazily filled by the matching properties below; each holds the instance GetProvider also
    ''' stored in the dictionary, except the not-initialized one.
    ''' </summary>
    Private Shared _SqlServerOleDbProvider As DbProvider
    Private Shared _SqlServerNetProvider As DbProvider
    Private Shared _SqlServerCeNetProvider As DbProvider
    Private Shared _ODataProvider As DbProvider
    Private Shared _NotInitializedProvider As DbProvider
    ''' <summary>
    ''' Cache of providers keyed by the parser's provider key, for example Provider=SQLOLEDB.1,
    ''' Driver=SQL Server, DSN=name or a .NET invariant name; the case-insensitive comparer lets
    ''' differently cased strings share one entry.
    ''' </summary>
    Private Shared _ProviderInfoList As New Dictionary(Of String, DbProvider)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' One-entry memo of the most recent GetProvider input and its result, compared ordinally and
    ''' checked before the dictionary.
    ''' </summary>
    Private Shared LastConnectionString As String = Nothing
    Private Shared LastProvider As DbProvider = Nothing

    ''' <summary>
    ''' Set at the start of the first ProviderList call, before the merge runs, so the merge happens
    ''' at most once.
    ''' </summary>
    Private Shared providersLoaded As Boolean = False

    ''' <summary>
    ''' Returns the value after the first case-insensitive occurrence of name, or an empty string
    ''' when name is absent or nothing follows it. A value opening with a double quote or a brace
    ''' runs to the closing character, and an unclosed one gives empty; otherwise it ends at the
    ''' first semicolon or the string's end. For example, Driver= in "Driver={SQL Server};Server=x"
    ''' yields SQL Server, and Provider= in "Provider=SQLOLEDB.1;Data Source=y" yields SQLOLEDB.1.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Shared Function GetTerm(ByVal s As String, ByVal name As String) As String
        Dim pos = s.IndexOf(name, StringComparison.OrdinalIgnoreCase)
        If pos < 0 Then Return String.Empty
        s = s.Substring(pos + name.Length).Trim
        If String.IsNullOrEmpty(s) Then Return String.Empty
        If s.Substring(0, 1) = """" Then
            If s.Length = 1 OrElse s.IndexOf(""""c, 1) < 0 Then
                Return String.Empty
            End If
            s = s.Substring(1, s.IndexOf(""""c, 1) - 1).Trim
        ElseIf s.Substring(0, 1) = "{" Then
            If s.Length = 1 OrElse s.IndexOf("}"c, 1) < 0 Then
                Return String.Empty
            End If
            s = s.Substring(1, s.IndexOf("}"c, 1) - 1).Trim
        ElseIf s.IndexOf(";"c) >= 0 Then
            s = s.Substring(0, s.IndexOf(";"c)).Trim
        End If
        ' Drops a trailing quote left on an unquoted value that ends the string with one.
        If s.EndsWith("""", StringComparison.Ordinal) Then
            s = s.Substring(0, s.Length - 1).Trim
        End If
        Return s
    End Function

    ''' <summary>
    ''' Classifies an OLE DB string by the prefix of its Provider value and builds the cache key as
    ''' Provider= plus that full value, version suffix included, so SQLOLEDB.1 and SQLOLEDB get
    ''' separate entries. Overlapping prefixes are tested longest first: SQLNCLI10 must precede
    ''' SQLNCLI, or native client 10 would be taken as the 11 type.
    ''' </summary>
    Private Shared Sub ParseOleDbString(ByVal s As String,
                                        ByRef providerName As String,
                                        ByRef provider As String,
                                        ByRef providerClassType As DbProviderClassType,
                                        ByRef providerType As DbProviderType,
                                        ByRef serverType As DbServerType)
        providerName = "System.Data.OleDb"
        provider = GetTerm(s, "Provider=")
        providerClassType = DbProviderClassType.OleDb
        ' An empty Provider value falls through to the final concatenation, so it ends with the
        ' same bare Provider= key as an unrecognised provider.
        If String.IsNullOrEmpty(provider) Then
            serverType = DbServerType.Unknown
            providerType = DbProviderType.Unknown
        ElseIf provider.StartsWith("SQLOLEDB", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.SqlServer
            providerType = DbProviderType.SqlServerOleDb
        ElseIf provider.StartsWith("SQLNCLI10", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.SqlServer
            providerType = DbProviderType.SqlServerOleDb10
        ElseIf provider.StartsWith("SQLNCLI", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.SqlServer
            providerType = DbProviderType.SqlServerOleDb11
        ElseIf provider.StartsWith("ORAOLEDB", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.Oracle
            providerType = DbProviderType.OracleOleDb
        ElseIf provider.StartsWith("MSDAORA", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.Oracle
            providerType = DbProviderType.OracleOleDbMS
        ElseIf provider.StartsWith("IBMDADB2", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.DB2
            providerType = DbProviderType.DB2OleDb
        ElseIf provider.StartsWith("DB2OLEDB", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.DB2
            providerType = DbProviderType.DB2OleDbMS
        ElseIf provider.StartsWith("MICROSOFT.SQLSERVER.CE.OLEDB", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.SqlServerCE
            providerType = DbProviderType.SqlServerCeOleDb
        Else
            ' Unrecognised providers share the "Provider=" cache entry, apart from other kinds.
            provider = "Provider="
            serverType = DbServerType.Unknown
            providerType = DbProviderType.Unknown
            ' Leaving here skips the concatenation below so the key stays bare.
            Exit Sub
        End If
        provider = "Provider=" & provider
    End Sub

    ''' <summary>
    ''' Classifies an ODBC string by the prefix of its Driver value, keyed as Driver= plus that
    ''' value. SQL Server names are tested from most to least specific: native client 10, then any
    ''' native client, then SQL SERVER as the catch-all. An empty Driver value falls through to a
    ''' bare Driver= key.
    ''' </summary>
    Private Shared Sub ParseOdbcString(ByVal s As String,
                                       ByRef providerName As String,
                                       ByRef provider As String,
                                       ByRef providerClassType As DbProviderClassType,
                                       ByRef providerType As DbProviderType,
                                       ByRef serverType As DbServerType)
        providerName = "System.Data.Odbc"
        provider = GetTerm(s, "Driver=")
        providerClassType = DbProviderClassType.Odbc
        If String.IsNullOrEmpty(provider) Then
            serverType = DbServerType.Unknown
            providerType = DbProviderType.Unknown
        ElseIf provider.StartsWith("SQL SERVER NATIVE CLIENT 10", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.SqlServer
            providerType = DbProviderType.SqlServerOdbc10
        ElseIf provider.StartsWith("SQL SERVER NATIVE CLIENT", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.SqlServer
            providerType = DbProviderType.SqlServerOdbc11
        ElseIf provider.StartsWith("SQL SERVER", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.SqlServer
            providerType = DbProviderType.SqlServerOdbc
        ElseIf provider.StartsWith("MICROSOFT ODBC FOR ORACLE", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.Oracle
            providerType = DbProviderType.OracleOdbcMS
        ElseIf provider.StartsWith("IBM DB2 ODBC DRIVER", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.DB2
            providerType = DbProviderType.DB2Odbc
        ElseIf provider.StartsWith("MySQL ODBC", StringComparison.OrdinalIgnoreCase) Then
            serverType = DbServerType.MySql
            providerType = DbProviderType.MySqlOdbc
        Else
            ' unknown odbc driver
            serverType = DbServerType.Unknown
            providerType = DbProviderType.Unknown
            ' For a driver name not matched above, the registered driver file decides: a file name
            ' containing SQORA32.DLL is classified as Oracle and keeps its own Driver= key; any
            ' other file, or no file, shares the bare Driver= key.
            Dim fileName As String = OdbcTools.OdbcDriverFile(provider)
            If String.IsNullOrEmpty(fileName) Then

                ' driver does not exist
                provider = "Driver="
                Exit Sub
            Else
                ' Invariant upper-casing keeps this comparison independent of the current culture.
                If fileName.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Contains("SQORA32.DLL") Then
                    ' real oracle driver
                    serverType = DbServerType.Oracle
                    providerType = DbProviderType.OracleOdbc
                Else
                    ' unknown odbc driver
                    provider = "Driver="
                    Exit Sub
                End If
            End If
        End If
        provider = "Driver=" & provider
    End Sub

    ''' <summary>
    ''' Resolves the DSN to its driver and classifies that driver as an ODBC string would be, then
    ''' overrides the key and class type. Server and provider types thus come from the driver, while
    ''' each DSN name gets its own DSN= cache entry.
    ''' </summary>
    Private Shared Sub ParseDsnString(ByVal s As String,
                                      ByRef providerName As String,
                                      ByRef provider As String,
                                      ByRef providerClassType As DbProviderClassType,
                                      ByRef providerType As DbProviderType,
                                      ByRef serverType As DbServerType)
        Dim dsn As String = GetTerm(s, "DSN=")
        Dim driver As String = OdbcTools.DsnDriver(dsn)
        ' An unknown DSN leaves provider type and server type Unknown but is still keyed on its
        ' name below.
        If String.IsNullOrEmpty(driver) Then
            ' dsn does not exist
            providerName = "System.Data.Odbc"
            providerType = DbProviderType.Unknown
            serverType = DbServerType.Unknown
        Else
            ParseOdbcString("Driver=" & driver, providerName, provider, providerClassType, providerType, serverType)
        End If
        provider = "DSN=" & dsn
        providerClassType = DbProviderClassType.Dsn
    End Sub

    ''' <summary>
    ''' Recognises a .NET provider by finding its invariant name anywhere in s and keeps the text
    ''' from that name up to the next semicolon as both provider name and cache key. For example
    ''' "Data Source=x;System.Data.SqlServerCe.4.0;Mode=y" gives System.Data.SqlServerCe.4.0. Both
    ''' web names map to the fixed Galtario.Data.Web name, and an unmatched string gets an empty
    ''' name and key.
    ''' </summary>
    Private Shared Sub ParseNetString(ByVal s As String,
                                      ByRef providerName As String,
                                      ByRef provider As String,
                                      ByRef providerClassType As DbProviderClassType,
                                      ByRef providerType As DbProviderType,
                                      ByRef serverType As DbServerType)
        ' An empty string defaults to SQL Server over SqlClient.
        If String.IsNullOrEmpty(s) Then
            providerName = "System.Data.SqlClient"
            providerClassType = DbProviderClassType.Net
            providerType = DbProviderType.SqlServerNet
            serverType = DbServerType.SqlServer
        ElseIf s.IndexOf("System.Data.SqlClient", StringComparison.OrdinalIgnoreCase) >= 0 Then
            providerName = s.Substring(s.IndexOf("System.Data.SqlClient", StringComparison.OrdinalIgnoreCase))
            providerClassType = DbProviderClassType.Net
            providerType = DbProviderType.SqlServerNet
            serverType = DbServerType.SqlServer
        ElseIf s.IndexOf("System.Data.SqlServerCe", StringComparison.OrdinalIgnoreCase) >= 0 Then
            providerName = s.Substring(s.IndexOf("System.Data.SqlServerCe", StringComparison.OrdinalIgnoreCase))
            providerClassType = DbProviderClassType.Net
            providerType = DbProviderType.SqlServerCeNet
            serverType = DbServerType.SqlServerCE
        ElseIf s.IndexOf(MySqlProviderName, StringComparison.OrdinalIgnoreCase) >= 0 Then
            providerName = s.Substring(s.IndexOf(MySqlProviderName, StringComparison.OrdinalIgnoreCase))
            providerClassType = DbProviderClassType.Net
            providerType = DbProviderType.MySqlNet
            serverType = DbServerType.MySql
        ElseIf s.IndexOf(WebDataProviderName, StringComparison.OrdinalIgnoreCase) >= 0 OrElse
               s.IndexOf("Galtario.Data.OData", StringComparison.OrdinalIgnoreCase) >= 0 Then
            providerName = WebDataProviderName
            providerClassType = DbProviderClassType.Web
            providerType = DbProviderType.GaltarioWeb
            serverType = DbServerType.OData
        Else
            providerName = ""
            providerClassType = DbProviderClassType.Net
            providerType = DbProviderType.Unknown
            serverType = DbServerType.Unknown
        End If
        ' Cuts at the first semicolon after the matched name so following keys do not enter the
        ' cache key.
        If providerName.IndexOf(";"c) > 0 Then providerName = providerName.Substring(0, providerName.IndexOf(";"c))
        provider = providerName
    End Sub

    ''' <summary>
    ''' Chooses the parser by markers in a fixed order: OLE DB when Provider= starts the string or
    ''' follows a semicolon, or the string starts with OLEDB;. Next comes DSN, then ODBC for Driver=
    ''' or an ODBC; prefix, and .NET otherwise. The semicolon before a mid-string Provider= keeps
    ''' keys such as ProviderName= out of the OLE DB branch. Because DSN is tested before Driver=, a
    ''' string holding both is keyed by its DSN.
    ''' </summary>
    Private Shared Sub ParseConnectionString(ByVal s As String,
                                             ByRef providerName As String,
                                             ByRef provider As String,
                                             ByRef providerClassType As DbProviderClassType,
                                             ByRef providerType As DbProviderType,
                                             ByRef serverType As DbServerType)
        If String.IsNullOrEmpty(s) Then
            ParseNetString(s, providerName, provider, providerClassType, providerType, serverType)
        ElseIf s.IndexOf(";Provider=", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
           s.StartsWith("Provider=", StringComparison.OrdinalIgnoreCase) OrElse
           s.StartsWith("OLEDB;", StringComparison.OrdinalIgnoreCase) Then
            ParseOleDbString(s, providerName, provider, providerClassType, providerType, serverType)
        Else
            If s.IndexOf("DSN=", StringComparison.OrdinalIgnoreCase) >= 0 Then
                ParseDsnString(s, providerName, provider, providerClassType, providerType, serverType)
            ElseIf s.IndexOf("Driver=", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
                    s.StartsWith("ODBC;", StringComparison.OrdinalIgnoreCase) Then
                ParseOdbcString(s, providerName, provider, providerClassType, providerType, serverType)
            Else
                ParseNetString(s, providerName, provider, providerClassType, providerType, serverType)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the shared DbProvider through three lookups: the last string seen, the dictionary
    ''' keyed by the whole string, and, after parsing, the dictionary keyed by the derived provider
    ''' key. A new entry is created and added only when all three miss. For example,
    ''' "Provider=SQLOLEDB.1;Data Source=a" and "Provider=SQLOLEDB.1;Data Source=b" both parse to
    ''' key Provider=SQLOLEDB.1 and return one instance.
    ''' </summary>
    Public Shared Function GetProvider(ByVal connectionString As String) As DbProvider
        If String.IsNullOrEmpty(connectionString) Then
            If DbServerFactory.TraceProvider.Enabled Then
                Trace.WriteLine("DbProviderFactory.GetProvider called with Nothing")
            End If
            ' The not-initialized provider is built outside the dictionary, so an empty string
            ' never creates a cache entry.
            Return NotInitializedProvider
        End If
        ' The memo applies only when a provider was already resolved for the identical, same-cased
        ' string.
        If (LastProvider IsNot Nothing AndAlso
            String.Equals(LastConnectionString, connectionString, StringComparison.Ordinal)) Then
            Return LastProvider
        End If
        LastConnectionString = connectionString
        ' This hits when the connection string is itself a provider key, such as
        ' System.Data.SqlClient from SqlServerNetProvider. On a miss, TryGetValue sets
        ' LastProvider to Nothing until it is assigned below.
        If _ProviderInfoList.TryGetValue(connectionString, LastProvider) Then
            Return LastProvider
        End If
        Dim providerClassType As DbProviderClassType
        Dim providerName As String = Nothing
        Dim providerType As DbProviderType
        Dim serverType As DbServerType
        Dim provider As String = Nothing
        ParseConnectionString(connectionString, providerName, provider, providerClassType, providerType, serverType)
        ' Only provider keys are stored, never whole connection strings, so the dictionary holds
        ' one entry per distinct driver, DSN or .NET name.
        If Not _ProviderInfoList.TryGetValue(provider, LastProvider) Then
            LastProvider = New DbProvider(providerName, provider, providerClassType, providerType, serverType)
            _ProviderInfoList.Add(provider, LastProvider)
        End If
        Return LastProvider
    End Function

    ''' <summary>
    ''' On the first call, merges the platform's provider list into the dictionary, marks each
    ''' listed provider installed with the listed description, then links versioned OLE DB entries
    ''' to unversioned ones. Later calls skip all of that and return a fresh list of the
    ''' dictionary's current values, including providers GetProvider has added since.
    ''' </summary>
    Public Shared Function ProviderList() As IList(Of DbProvider)
        If providersLoaded Then Return _ProviderInfoList.Values.ToList
        providersLoaded = True
        Dim providerItems = DbProviderList.GetProviders()
        Dim webdataprovider As Boolean = False
        Dim mySqlProvider As Boolean = False
        Dim sqlServerCeProvider As Boolean = False
        Dim item As KeyValuePair(Of String, String)
        For Each item In providerItems
            ' Prefix checks note whether the MySQL, SQL Server Compact 4.0 and web providers are
            ' already listed, so each is appended below, with a fixed description, only when
            ' absent.
            If Not webdataprovider AndAlso
               item.Key.StartsWith(WebDataProviderName, StringComparison.OrdinalIgnoreCase) Then
                webdataprovider = True
            ElseIf Not mySqlProvider AndAlso item.Key.StartsWith(MySqlProviderName, StringComparison.OrdinalIgnoreCase) Then
                mySqlProvider = True
            ElseIf Not sqlServerCeProvider AndAlso item.Key.StartsWith(SqlServerCeProviderName, StringComparison.OrdinalIgnoreCase) Then
                sqlServerCeProvider = True
            End If
        Next
        Dim extraInfo As KeyValuePair(Of String, String)
        If Not mySqlProvider Then
            extraInfo = New KeyValuePair(Of String, String)(MySqlProviderName, "MySQL Data Provider")
            providerItems.Add(extraInfo)
        End If
        If Not sqlServerCeProvider Then
            extraInfo = New KeyValuePair(Of String, String)(SqlServerCeProviderName, "Microsoft SQL Server Compact Data Provider 4.0")
            providerItems.Add(extraInfo)
        End If
        If Not webdataprovider Then
            extraInfo = New KeyValuePair(Of String, String)(WebDataProviderName, "Galtario Web Data Provider")
            providerItems.Add(extraInfo)
        End If
        Dim providerClassType As DbProviderClassType
        Dim providerName As String = Nothing
        Dim providerType As DbProviderType
        Dim serverType As DbServerType
        Dim provider As String = Nothing
        Dim p As DbProvider = Nothing
        ' Remembers, per provider type, the last entry seen in this scan, for the Oracle checks
        ' after the loop.
        Dim providersByType = New Dictionary(Of DbProviderType, DbProvider)
        For Each item In providerItems
            ParseConnectionString(item.Key, providerName, provider, providerClassType, providerType, serverType)
            ' The lookup uses the raw listed key, while new entries are stored under the parsed
            ' key. Only new entries with an Unknown server type are skipped, so an entry already
            ' cached is updated whatever its type.
            If Not _ProviderInfoList.TryGetValue(item.Key, p) Then
                If serverType = DbServerType.Unknown Then
                    Continue For
                End If
                p = New DbProvider(providerName, provider, providerClassType, providerType, serverType)
                _ProviderInfoList(provider) = p
            End If
            ' Every listed item that reaches here, including the three appended above, is marked
            ' installed.
            providersByType(providerType) = p
            p.Description = item.Value
            p.Installed = True
        Next
        ' When the Oracle-supplied OLE DB provider was not seen in the scan, the Microsoft one for
        ' Oracle is marked not installed even though it was listed; the ODBC pair below follows
        ' the same rule.
        If Not providersByType.ContainsKey(DbProviderType.OracleOleDb) AndAlso providersByType.TryGetValue(DbProviderType.OracleOleDbMS, p) Then
            p.Installed = False
        End If
        If Not providersByType.ContainsKey(DbProviderType.OracleOdbc) AndAlso providersByType.TryGetValue(DbProviderType.OracleOdbcMS, p) Then
            p.Installed = False
        End If
        provider = Nothing
        ' Links versioned OLE DB entries to an unversioned twin: an ID of Provider=SQLOLEDB.1 is
        ' cut to Provider=SQLOLEDB. If that key is cached, the versioned entry records it as its
        ' generic ID and is hidden from the connection wizard. Only the suffixes .1 and .2 are
        ' handled.
        For Each p In _ProviderInfoList.Values
            If p.ProviderClassType = DbProviderClassType.OleDb Then
                If p.ProviderID.EndsWith(".1", StringComparison.Ordinal) OrElse
                   p.ProviderID.EndsWith(".2", StringComparison.Ordinal) Then
                    provider = p.ProviderID.Substring(0, p.ProviderID.Length - 2)
                    If _ProviderInfoList.ContainsKey(provider) Then
                        p.ProviderGenericID = provider
                        p.ShowInConnectionWizard = False
                    End If
                End If
            End If
        Next
        Return _ProviderInfoList.Values.ToList
    End Function

    ''' <summary>
    ''' Each of these properties resolves its provider once through GetProvider with a canonical
    ''' string and keeps it, so it is the instance cached under that string's provider key, here
    ''' Provider=SQLOLEDB.
    ''' </summary>
    Public Shared ReadOnly Property SqlServerOleDbProvider As DbProvider
        Get
            If _SqlServerOleDbProvider Is Nothing Then
                _SqlServerOleDbProvider = DbProviderFactory.GetProvider("Provider=SQLOLEDB")
            End If
            Return _SqlServerOleDbProvider
        End Get
    End Property

    Public Shared ReadOnly Property SqlServerNetProvider As DbProvider
        Get
            If _SqlServerNetProvider Is Nothing Then
                ' This string has no Provider=, DSN= or Driver= marker, so it parses as .NET with
                ' key System.Data.SqlClient.
                _SqlServerNetProvider = DbProviderFactory.GetProvider("System.Data.SqlClient")
            End If
            Return _SqlServerNetProvider
        End Get
    End Property

    Public Shared ReadOnly Property SqlServerCeNetProvider As DbProvider
        Get
            If _SqlServerCeNetProvider Is Nothing Then
                ' The full name System.Data.SqlServerCe.4.0 becomes the key, typed as SQL Server
                ' Compact over .NET.
                _SqlServerCeNetProvider = DbProviderFactory.GetProvider(SqlServerCeProviderName)
            End If
            Return _SqlServerCeNetProvider
        End Get
    End Property

    Public Shared ReadOnly Property ODataProvider As DbProvider
        Get
            If _ODataProvider Is Nothing Then
                ' Galtario.Data.Web maps to the web class type with an OData server type.
                _ODataProvider = DbProviderFactory.GetProvider(WebDataProviderName)
            End If
            Return _ODataProvider
        End Get
    End Property

    ''' <summary>
    ''' Built directly rather than through GetProvider, so it is never cached in the dictionary or
    ''' returned by ProviderList; empty names and NotInitialized types mark the result for an empty
    ''' connection string.
    ''' </summary>
    Public Shared ReadOnly Property NotInitializedProvider As DbProvider
        Get
            If _NotInitializedProvider Is Nothing Then
                _NotInitializedProvider =
                    New DbProvider(String.Empty,
                                   String.Empty,
                                   DbProviderClassType.NotInitialized,
                                   DbProviderType.NotInitialized,
                                   DbServerType.NotInitialized)
            End If
            Return _NotInitializedProvider
        End Get
    End Property

End Class
End Namespace
