Imports System
Imports System.Globalization
Imports Galtario.Core
Imports Galtario.Data

''' <summary>
''' Represents a DbProvider to display in the Providers window.
''' </summary>
''' <remarks></remarks>
Friend Class DbProviderInfo
    ''' <summary>
    ''' The wrapped provider is never replaced after construction, so every display property reads
    ''' from it.
    ''' </summary>
    Private _Provider As DbProvider
    ''' <summary>
    ''' Creates a DbProviderInfo instance.
    ''' </summary>
    ''' <param name="provider">The original provider.</param>
    ''' <remarks></remarks>
    Friend Sub New(provider As DbProvider)
        _Provider = provider
        ' Runs on every construction, but the shared flag makes the string table register only
        ' once per process.
        LoadNames()
    End Sub
    ''' <summary>
    ''' Returns the original provider.
    ''' </summary>
    ''' <value>The DbProvider mapped.</value>
    ''' <returns>A DbProvider instance.</returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property Provider() As DbProvider
        Get
            Return _Provider
        End Get
    End Property
    ''' <summary>
    ''' Returns a description of the DbServer.
    ''' </summary>
    ''' <value>The name of the server type.</value>
    ''' <returns>A String instance.</returns>
    ''' <remarks></remarks>
    <Reflection.Obfuscation(Exclude:=False, Feature:="-rename")>
    Public ReadOnly Property ServerTypeName() As String
        Get
            ' The key comes from the enum member name, for example "ServerName_SqlServer".
            ' Renaming a server type member needs a matching AddString key in LoadNames.
            Return LocalizationManager.GetString(String.Format(CultureInfo.InvariantCulture, "ServerName_{0}", Provider.Server.ServerType.ToString()))
        End Get
    End Property
    ''' <summary>
    ''' Returns a description of the DbProvider class.
    ''' </summary>
    ''' <value>The name of the provider class.</value>
    ''' <returns>A String instance.</returns>
    ''' <remarks></remarks>
    <Reflection.Obfuscation(Exclude:=False, Feature:="-rename")>
    Public ReadOnly Property ProviderClassTypeName() As String
        Get
            ' Several class types share one display text. Web, Text and Net all map to ".NET".
            Return LocalizationManager.GetString(String.Format(CultureInfo.InvariantCulture, "ProviderClassName_{0}", Provider.ProviderClassType.ToString()))
        End Get
    End Property
    ''' <summary>
    ''' Returns the short description of the provider.
    ''' </summary>
    ''' <value>The name of the provider.</value>
    ''' <returns>A String instance.</returns>
    ''' <remarks></remarks>
    <Reflection.Obfuscation(Exclude:=False, Feature:="-rename")>
    Public ReadOnly Property Description() As String
        Get
            Return Provider.Description
        End Get
    End Property
    ''' <summary>
    ''' Returns additional informations.
    ''' </summary>
    ''' <value>The message of the provider.</value>
    ''' <returns>A String instance.</returns>
    ''' <remarks></remarks>
    <Reflection.Obfuscation(Exclude:=False, Feature:="-rename")>
    Public ReadOnly Property Message() As String
        Get
            ' The DSN check comes first, so DSN providers always show the DSN note instead of the
            ' message for their provider type.
            If Provider.IsDsn Then
                Return LocalizationManager.GetString("ProviderMessage_DSN")
            End If
            ' The key is "ProviderMessage_" plus the ProviderType member name. Types registered
            ' with an empty string deliberately show no message.
            Return LocalizationManager.GetString(String.Format(CultureInfo.InvariantCulture, "ProviderMessage_{0}", Provider.ProviderType.ToString()))
        End Get
    End Property

    ''' <summary>
    ''' Shared across all instances, so the strings are added on the first construction only.
    ''' </summary>
    Private Shared StringsLoaded As Boolean = False
    Private Shared Sub LoadNames()
        If StringsLoaded Then
            Exit Sub
        End If
        ' The flag is set before the strings are added, so a second call returns early even while
        ' the strings are still being added.
        StringsLoaded = True
        'Server
        LocalizationManager.AddString("ServerName_SqlServer", "SQL Server/SQL Azure")
        LocalizationManager.AddString("ServerName_Oracle", "Oracle Database")
        LocalizationManager.AddString("ServerName_DB2", "IBM DB2")
        LocalizationManager.AddString("ServerName_OData", "Web Data")
        LocalizationManager.AddString("ServerName_SqlServerCE", "SQL Server Compact")
        LocalizationManager.AddString("ServerName_MySql", "MySQL")
        LocalizationManager.AddString("ServerName_Text", "Text Data")
        LocalizationManager.AddString("ServerName_NuoDB", "NuoDB")
        LocalizationManager.AddString("ServerName_PostgreSQL", "PostgreSQL")
        LocalizationManager.AddString("ServerName_SQLite", "SQLite")
        'ProviderClassName
        LocalizationManager.AddString("ProviderClassName_OleDb", "OLEDB")
        LocalizationManager.AddString("ProviderClassName_Odbc", "ODBC")
        LocalizationManager.AddString("ProviderClassName_Dsn", "ODBC DSN")
        LocalizationManager.AddString("ProviderClassName_Web", ".NET")
        LocalizationManager.AddString("ProviderClassName_Text", ".NET")
        LocalizationManager.AddString("ProviderClassName_Net", ".NET")
        'Now the messages for SqlServer
        LocalizationManager.AddString("ProviderMessage_SqlServerOleDb", "This provider is preferable to connect to Microsoft SQL Server and Windows Azure SQL Database.")
        ' An empty string registers the key with no text, so Message returns an empty description
        ' for these providers.
        LocalizationManager.AddString("ProviderMessage_SqlServerOleDb10", "")
        LocalizationManager.AddString("ProviderMessage_SqlServerOleDb11", "")
        LocalizationManager.AddString("ProviderMessage_SqlServerOdbc", "")
        LocalizationManager.AddString("ProviderMessage_SqlServerOdbc10", "")
        LocalizationManager.AddString("ProviderMessage_SqlServerOdbc11", "")
        LocalizationManager.AddString("ProviderMessage_SqlServerNet", "")
        'Now the messages for Oracle
        LocalizationManager.AddString("ProviderMessage_OracleNet", "To use the provider, accept the license terms at\r\nhttp://www.oracle.com/technetwork/licenses/distribution-license-152002.html")
        LocalizationManager.AddString("ProviderMessage_OracleOleDb", "This provider is preferable to connect to Oracle Database.")
        LocalizationManager.AddString("ProviderMessage_OracleOleDbMS", "This provider is obsolete and does not support some new Oracle Database features.")
        LocalizationManager.AddString("ProviderMessage_OracleOdbc", "")
        LocalizationManager.AddString("ProviderMessage_OracleOdbcMS", "This provider is obsolete and does not support some new Oracle Database features.")
        'Now the messages for DB2
        LocalizationManager.AddString("ProviderMessage_DB2Net", "")
        LocalizationManager.AddString("ProviderMessage_DB2OleDb", "This provider is preferable to connect to IBM DB2.")
        LocalizationManager.AddString("ProviderMessage_DB2OleDbMS", "")
        LocalizationManager.AddString("ProviderMessage_DB2Odbc", "")
        'Now the messages for MySql
        LocalizationManager.AddString("ProviderMessage_MySqlNet", "")
        LocalizationManager.AddString("ProviderMessage_MySqlOleDb", "")
        LocalizationManager.AddString("ProviderMessage_MySqlOdbc", "This provider is preferable to connect to MySQL and MariaDB.")
        'Now the messages for NuoDB
        LocalizationManager.AddString("ProviderMessage_NuoDbNet", "This provider is used to connect to NuoDB.")
        LocalizationManager.AddString("ProviderMessage_NuoDbOdbc", "")
        'Now the messages for PostgreSql
        LocalizationManager.AddString("ProviderMessage_PostgreSqlNet", "This provider is used to connect to PostgreSQL.")
        LocalizationManager.AddString("ProviderMessage_PostgreSqlOdbc", "")
        'Now the messages for OData
        LocalizationManager.AddString("ProviderMessage_GaltarioWeb", "This provider is used to connect to web pages and web services including OData web services. Supported types: html, xml, json and csv.")
        'Now the messages for Text
        LocalizationManager.AddString("ProviderMessage_GaltarioText", "This provider is used to connect to text files. Supported types: csv, xml, html and json.")
        'Now the messages for SqlServerCe
        LocalizationManager.AddString("ProviderMessage_SqlServerCeNet", "This provider is used to connect to SQL Server Compact.")
        LocalizationManager.AddString("ProviderMessage_SqlServerCeOleDb", "This provider is used to connect to SQL Server Compact.")
        'Now the messages for SQLite
        LocalizationManager.AddString("ProviderMessage_SQLiteNet", "")
        LocalizationManager.AddString("ProviderMessage_SQLiteOdbc", "")
        'Now the messages for DSN
        LocalizationManager.AddString("ProviderMessage_DSN", "This provider may limit connection distribution as it could be not installed on other computers.")
    End Sub
End Class
