' Maps a DbProvider to display text for the connection wizard. The server type, the provider class
' and a per-provider message are each looked up in LocalizationManager by a key built from an enum
' name. The constructor stores the provider and triggers LoadNames, which uses a shared flag to
' register default text for the keys once per process. The properties then read the provider on
' each call and format the key, so they return text only for keys registered there or elsewhere.
Imports System.Globalization

' This class is introduced to add different names for one database provider type.
' For example, if provider type is SqlServer, provider name depends on FormTypeName member.
' For ConnectionWizardMainForm main, it is SqlServerNet, but for some other forms, such as 
' CommandEditorForm, it is always SqlServer type.
Friend Class DbProviderInfo
    ''' <summary>
    ''' Calling LoadNames here ensures the shared strings exist before any property of the first
    ''' instance is read.
    ''' </summary>
    Friend Sub New(ByVal provider As DbProvider)
        _Provider = provider
        LoadNames()
    End Sub

    Friend ReadOnly Property Provider() As DbProvider
        Get
            Return _Provider
        End Get
    End Property

    ''' <summary>
    ''' The key is "ServerName_" plus the enum name, so a ServerType of SqlServer reads
    ''' "ServerName_SqlServer". InvariantCulture keeps the key text fixed whatever the current
    ''' culture is.
    ''' </summary>
    Public ReadOnly Property ServerTypeName() As String
        Get
            Return LocalizationManager.GetString(String.Format(CultureInfo.InvariantCulture, "ServerName_{0}", Provider.Server.ServerType.ToString()))
        End Get
    End Property

    ''' <summary>
    ''' Uses the same key scheme with "ProviderClassName_". The Web, Text and Net class types are
    ''' registered with identical text, so they display alike.
    ''' </summary>
    Public ReadOnly Property ProviderClassTypeName() As String
        Get
            Return LocalizationManager.GetString(String.Format(CultureInfo.InvariantCulture, "ProviderClassName_{0}", Provider.ProviderClassType.ToString()))
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return Provider.Description
        End Get
    End Property

    ''' <summary>
    ''' The DSN check comes first, so a DSN provider always gets the single DSN message whatever its
    ''' ProviderType. Otherwise the key is "ProviderMessage_" plus the ProviderType name; for
    ''' example, OracleOleDb reads "ProviderMessage_OracleOleDb".
    ''' </summary>
    Public ReadOnly Property Message() As String
        Get
            If (Provider.IsDsn) Then
                Return LocalizationManager.GetString("ProviderMessage_DSN")
            End If

            Return LocalizationManager.GetString(String.Format(CultureInfo.InvariantCulture, "ProviderMessage_{0}", Provider.ProviderType.ToString()))
        End Get
    End Property

    ''' <summary>
    ''' Shared across all instances, so the registration below runs only on the first construction
    ''' in the process.
    ''' </summary>
    Private Shared StringsLoaded As Boolean = False

    Private Shared Sub LoadNames()
        If (StringsLoaded) Then
            Return
        End If

        ' Set at the start, so later calls from any instance return at the check above without
        ' registering again.
        StringsLoaded = True
        LocalizationManager.AddString("ServerName_SqlServer", "SQL Server/SQL Azure")
        LocalizationManager.AddString("ServerName_Oracle", "Oracle Database")
        LocalizationManager.AddString("ServerName_DB2", "IBM DB2")
        LocalizationManager.AddString("ServerName_OData", "Web Data")
        LocalizationManager.AddString("ServerName_SqlServerCE", "SQL Server Compact")
        LocalizationManager.AddString("ServerName_MySql", "MySQL")
        LocalizationManager.AddString("ServerName_Text", "Text Data")
        LocalizationManager.AddString("ServerName_NuoDB", "NuoDB")
        LocalizationManager.AddString("ServerName_PostgreSQL", "PostgreSQL")
        LocalizationManager.AddString("ProviderClassName_OleDb", "OLEDB")
        LocalizationManager.AddString("ProviderClassName_Odbc", "ODBC")
        LocalizationManager.AddString("ProviderClassName_Dsn", "ODBC DSN")
        LocalizationManager.AddString("ProviderClassName_Web", ".NET")
        LocalizationManager.AddString("ProviderClassName_Text", ".NET")
        LocalizationManager.AddString("ProviderClassName_Net", ".NET")

        ' Message keys follow the ProviderType enum names exactly. A new ProviderType needs an
        ' entry here with a matching name for Message to find text registered by this class.
        LocalizationManager.AddString("ProviderMessage_SqlServerOleDb", _
  "This provider is preferable to connect to Microsoft SQL Server and Windows Azure SQL Database.")
        LocalizationManager.AddString("ProviderMessage_SqlServerOleDb10", "")
        LocalizationManager.AddString("ProviderMessage_SqlServerOleDb11", "")
        LocalizationManager.AddString("ProviderMessage_SqlServerOdbc", "")
        LocalizationManager.AddString("ProviderMessage_SqlServerOdbc10", "")
        LocalizationManager.AddString("ProviderMessage_SqlServerOdbc11", "")
        LocalizationManager.AddString("ProviderMessage_SqlServerNet", "")

        LocalizationManager.AddString("ProviderMessage_OracleNet", "To use the provider, accept the license terms at" & vbCrLf & "http://www.oracle.com/technetwork/licenses/distribution-license-152002.html")
        LocalizationManager.AddString("ProviderMessage_OracleOleDb", _
  "This provider is preferable to connect to Oracle Database.")
        LocalizationManager.AddString("ProviderMessage_OracleOleDbMS", _
  "This provider is obsolete and does not support some new Oracle Database features.")
        LocalizationManager.AddString("ProviderMessage_OracleOdbc", "")
        LocalizationManager.AddString("ProviderMessage_OracleOdbcMS", _
  "This provider is obsolete and does not support some new Oracle Database features.")

        LocalizationManager.AddString("ProviderMessage_DB2Net", "")
        LocalizationManager.AddString("ProviderMessage_DB2OleDb", _
  "This provider is preferable to connect to IBM DB2.")
        LocalizationManager.AddString("ProviderMessage_DB2OleDbMS", "")
        LocalizationManager.AddString("ProviderMessage_DB2Odbc", "")

        LocalizationManager.AddString("ProviderMessage_MySqlNet", "")
        LocalizationManager.AddString("ProviderMessage_MySqlOleDb", "")
        LocalizationManager.AddString("ProviderMessage_MySqlOdbc", _
  "This provider is preferable to connect to MySQL and MariaDB.")

        LocalizationManager.AddString("ProviderMessage_NuoDbNet", "This provider is used to connect to NuoDB.")
        LocalizationManager.AddString("ProviderMessage_NuoDbOdbc", "")

        LocalizationManager.AddString("ProviderMessage_PostgreSqlNet", "This provider is used to connect to PostgreSQL.")
        LocalizationManager.AddString("ProviderMessage_PostgreSqlOdbc", "")

        LocalizationManager.AddString("ProviderMessage_GaltarioWeb", "This provider is used to connect to web pages and web services including OData web services. Supported types: html, xml, json and csv.")
        LocalizationManager.AddString("ProviderMessage_GaltarioText", "This provider is used to connect to text files. Supported types: csv, xml, html and json.")

        LocalizationManager.AddString("ProviderMessage_SqlServerCeNet", "This provider is used to connect to SQL Server Compact.")
        LocalizationManager.AddString("ProviderMessage_SqlServerCeOleDb", "This provider is used to connect to SQL Server Compact.")

        ' Message reads this key for every provider whose IsDsn is true, independent of the
        ' ProviderType entries above.
        LocalizationManager.AddString("ProviderMessage_DSN", "This provider may limit connection distribution as it could be not installed on other computers.")
    End Sub

    ''' <summary>
    ''' Set once by the constructor and read by all the properties through Provider. The properties
    ''' dereference it without checks, so a non-null provider is required.
    ''' </summary>
    Private _Provider As DbProvider
End Class
