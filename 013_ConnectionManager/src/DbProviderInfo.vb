' Wraps a DbProvider to supply display text for it: a localized server type name, a provider class
' name, a description and an explanatory message. The first construction of any instance registers
' every display string with LocalizationManager once, guarded by a shared flag. Each property then
' builds its lookup key by adding an enum value's name to a fixed prefix. Because of this, an enum
' value shows text only if LoadNames registers a key that spells its name exactly.
Imports System.Globalization
Imports Gtk2Tools
Imports ExtendedControls

Friend Class DbProviderInfo
    Friend ReadOnly Property Provider As DbProvider

    ''' <summary>
    ''' Shared across all instances, so the strings are registered once per process rather than once
    ''' per provider.
    ''' </summary>
    Private Shared StringsLoaded As Boolean = False

    ''' <summary>
    ''' LoadNames runs in the constructor so the properties can be read right after the object is
    ''' created.
    ''' </summary>
    Friend Sub New(provider As DbProvider)
        _Provider = provider
        LoadNames()
    End Sub

    Public ReadOnly Property ServerTypeName As String
        Get
            ' The key uses the enum member's name, formatted with the invariant culture. For
            ' example, ServerType PostgreSQL gives "ServerName_PostgreSQL", which LoadNames maps
            ' to "PostgreSQL".
            Return LocalizationManager.GetString(String.Format(CultureInfo.InvariantCulture, "ServerName_{0}", Provider.Server.ServerType.ToString()))
        End Get
    End Property

    Public ReadOnly Property ProviderClassTypeName As String
        Get
            ' For example, ProviderClassType Odbc gives the key "ProviderClassName_Odbc", which
            ' resolves to "ODBC".
            Return LocalizationManager.GetString(String.Format(CultureInfo.InvariantCulture, "ProviderClassName_{0}", Provider.ProviderClassType.ToString()))
        End Get
    End Property

    Public ReadOnly Property Description As String
        Get
            Return Provider.Description
        End Get
    End Property

    Public ReadOnly Property Message As String
        Get
            ' The DSN check comes first, so any DSN provider shows the single DSN message whatever
            ' its ProviderType is.
            If Provider.IsDsn Then
                Return LocalizationManager.GetString("ProviderMessage_DSN")
            Else
                ' For example, ProviderType MySqlOdbc gives the key "ProviderMessage_MySqlOdbc".
                Return LocalizationManager.GetString(String.Format(CultureInfo.InvariantCulture, "ProviderMessage_{0}", Provider.ProviderType.ToString()))
            End If
        End Get
    End Property

    Private Shared Sub LoadNames()
        If StringsLoaded Then
            Return
        End If

        ' The flag is set before the strings are added, so later calls return at once.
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
        ' The Web, Text and Net provider classes all show the same ".NET" label.
        LocalizationManager.AddString("ProviderClassName_Web", ".NET")
        LocalizationManager.AddString("ProviderClassName_Text", ".NET")
        LocalizationManager.AddString("ProviderClassName_Net", ".NET")

        ' Message keys follow the pattern "ProviderMessage_" plus the ProviderType name. A new
        ' provider type needs a matching entry here.
        LocalizationManager.AddString("ProviderMessage_SqlServerOleDb", "This provider is preferable to connect to Microsoft SQL Server and Windows Azure SQL Database.")
        LocalizationManager.AddString("ProviderMessage_SqlServerOleDb10", "")
        LocalizationManager.AddString("ProviderMessage_SqlServerOleDb11", "")
        LocalizationManager.AddString("ProviderMessage_SqlServerOdbc", "")
        LocalizationManager.AddString("ProviderMessage_SqlServerOdbc10", "")
        LocalizationManager.AddString("ProviderMessage_SqlServerOdbc11", "")
        LocalizationManager.AddString("ProviderMessage_SqlServerNet", "")

        LocalizationManager.AddString("ProviderMessage_OracleNet", "To use the provider, accept the license terms at\r\nhttp://www.oracle.com/technetwork/licenses/distribution-license-152002.html")
        LocalizationManager.AddString("ProviderMessage_OracleOleDb", "This provider is preferable to connect to Oracle Database.")
        LocalizationManager.AddString("ProviderMessage_OracleOleDbMS", "This provider is obsolete and does not support some new Oracle Database features.")
        LocalizationManager.AddString("ProviderMessage_OracleOdbc", "")
        LocalizationManager.AddString("ProviderMessage_OracleOdbcMS", "This provider is obsolete and does not support some new Oracle Database features.")

        LocalizationManager.AddString("ProviderMessage_DB2Net", "")
        LocalizationManager.AddString("ProviderMessage_DB2OleDb", "This provider is preferable to connect to IBM DB2.")
        LocalizationManager.AddString("ProviderMessage_DB2OleDbMS", "")
        LocalizationManager.AddString("ProviderMessage_DB2Odbc", "")

        LocalizationManager.AddString("ProviderMessage_MySqlNet", "")
        LocalizationManager.AddString("ProviderMessage_MySqlOleDb", "")
        LocalizationManager.AddString("ProviderMessage_MySqlOdbc", "This provider is preferable to connect to MySQL and MariaDB.")

        LocalizationManager.AddString("ProviderMessage_NuoDbNet", "This provider is used to connect to NuoDB.")
        LocalizationManager.AddString("ProviderMessage_NuoDbOdbc", "")

        LocalizationManager.AddString("ProviderMessage_PostgreSqlNet", "This provider is used to connect to PostgreSQL.")
        LocalizationManager.AddString("ProviderMessage_PostgreSqlOdbc", "")

        LocalizationManager.AddString("ProviderMessage_GaltarioWeb", "This provider is used to connect to web pages and web services including OData web services. Supported types: html, xml, json and csv.")
        LocalizationManager.AddString("ProviderMessage_GaltarioText", "This provider is used to connect to text files. Supported types: csv, xml, html and json.")

        LocalizationManager.AddString("ProviderMessage_SqlServerCeNet", "This provider is used to connect to SQL Server Compact.")
        LocalizationManager.AddString("ProviderMessage_SqlServerCeOleDb", "This provider is used to connect to SQL Server Compact.")

        ' This text backs the IsDsn branch of Message, not any ProviderType value.
        LocalizationManager.AddString("ProviderMessage_DSN", "This provider may limit connection distribution as it could be not installed on other computers.")
    End Sub
End Class
