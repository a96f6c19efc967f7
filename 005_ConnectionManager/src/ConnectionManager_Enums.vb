''' <summary>
''' NotInitialized is first, so it is the value 0 that an unassigned field of this type holds.
''' </summary>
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

''' <summary>
''' DbProviderType lists specific supported provider types.
''' </summary>
Public Enum DbProviderType
  ''' <summary>
  ''' Values are implicit by position. Inserting or reordering members renumbers every later one,
  ''' which breaks any stored or numerically compared values.
  ''' </summary>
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
  GaltarioText
  GaltarioWeb
End Enum

''' <summary>
''' DbServerType lists specific supported server types.
''' </summary>
Public Enum DbServerType
  ''' <summary>
  ''' NotInitialized is the 0 default here too. Keep new members after the existing ones to preserve
  ''' the numbering.
  ''' </summary>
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
End Enum

''' <summary>
''' DbExecuteStatus list specific supported execute status types.
''' Note that the execute status is really only for returning
''' a particular error.  It does not represent the current status.
''' </summary>
Public Enum DbExecuteStatus
  ''' <summary>
  ''' The 0 default means no error code has been set yet. The summary notes these values report an
  ''' error, not the current connection state.
  ''' </summary>
  NotInitialized               'Initialized value
  Ok                           'Connection is ok
  BadConnectionString          'Connection string is invalid
  ServerNotFound               'Could not find the server
  DatabaseNotFound             'Could not find the database
  LoginNotFound                'Invalid login
  SqlError                     'SQL error (see the exception for details)
  GeneralError                 'Non specific error (see the exception for details)
  CertificateNotTrusted        'Certificate not trusted (for SqlServer encryption)
  EncryptionNotSupported       'Encryption not supported (for older versions of SQL server)
  SysNotSupported              'Sys database not supported for the current action
  BracketsNotSupported         'Brackets are not supported for the current object type
  ProviderNotInstalled         'Could not find the OleDb or ODBC provider
  NoPermission                 'Server or other resource permission denied
  UnknownProviderName          'Could not find the provider ProgID
  EmptyConnectionString        'The connection string is empty
  UnhandledException           'The connection manager component caused an unhandled exception
  PasswordExpired              'The provider supports the password needs to be changed 
End Enum

''' <summary>
''' Here Unknown, not NotInitialized, is the 0 default for an unassigned field.
''' </summary>
Public Enum DbExcelType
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
End Enum
