' Defines the enumerations the data layer uses to classify cell value types, the outcome of a
' connection or query attempt, the provider family and concrete provider, and the server kind. No
' member has an explicit value, so each member's number is its position counting from zero. The
' first member is therefore what a field of that type holds before it is set.
Imports System

Namespace Galtario.Data

<System.Reflection.Obfuscation(Exclude:=False, Feature:="-rename")>
Public Enum DbExcelType
    ''' <summary>
    ''' Unknown is zero, so a DbExcelType field that was never assigned reads as Unknown rather than
    ''' NullType.
    ''' </summary>
    Unknown
    NotSupported
    NullType
    StringType
    IntegerType
    DoubleType
    BooleanType
    DateTimeType
    DateType
    TimeType
    DateTimeOffsetType
    GuidType
    VariantType
    RefCursor
    ImageType
End Enum ' DbExcelType

<System.Reflection.Obfuscation(Exclude:=False, Feature:="-rename")>
Public Enum DbExecuteStatus
    ''' <summary>
    ''' NotInitialized is zero; TextLoader.GetText sets Ok before reading and maps each file
    ''' exception it catches onto one of the other members.
    ''' </summary>
    NotInitialized
    Ok
    BadConnectionString
    ServerNotFound
    DatabaseNotFound
    LoginNotFound
    SqlError
    GeneralError
    CertificateNotTrusted
    EncryptionNotSupported
    SysNotSupported
    BracketsNotSupported
    ProviderNotInstalled
    NoPermission
    UnknownProviderName
    EmptyConnectionString
    UnhandledException
    PasswordExpired
End Enum ' DbExecuteStatus


<System.Reflection.Obfuscation(Exclude:=False, Feature:="-rename")>
Public Enum DbProviderClassType

    NotInitialized
    Unknown
    Net
    OleDb
    Odbc
    Dsn
    Web
    Text
End Enum

<System.Reflection.Obfuscation(Exclude:=False, Feature:="-rename")>
Public Enum DbProviderType

    NotInitialized
    Unknown
    SqlServerNet
    SqlServerOleDb
    SqlServerOleDb10
    SqlServerOleDb11
    SqlServerOdbc
    SqlServerOdbc10
    SqlServerOdbc11
    OracleNet
    OracleOleDb
    OracleOleDbMS
    OracleOdbc
    OracleOdbcMS
    DB2Net
    DB2OleDb
    DB2OleDbMS
    DB2Odbc
    MySqlNet
    MySqlOleDb
    MySqlOdbc
    NuoDbNet
    NuoDbOdbc
    PostgreSqlNet
    PostgreSqlOdbc
    SqlServerCeNet
    SqlServerCeOleDb
    SQLiteNet
    SQLiteOleDb
    SQLiteOdbc
    GaltarioText
    GaltarioWeb
End Enum

<System.Reflection.Obfuscation(Exclude:=False, Feature:="-rename")>
Public Enum DbServerType

    NotInitialized
    Unknown
    SqlServer
    Oracle
    DB2
    MySql
    SqlServerCE
    OData
    Text
    NuoDB
    PostgreSQL
    SQLite

End Enum
End Namespace ' Galtario.Data
