Option Strict On
Option Explicit On
Option Infer On

Imports System.Text
Imports System.Xml
Imports System.Xml.XPath
Imports System.Globalization

Namespace Galtario.Data

''' <summary>
''' SQLite server description: file based, with no server name, database list, user name or schema,
''' an optional password, bracket quoting and ';' as the statement terminator.
''' </summary>
Public Class DbServerSQLite
  Inherits DbServer

  ''' <summary>
  ''' Returns a set of PKs that is best suited for the Sqlite database.
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overrides Function GetDesignerIdTypes() As Object()
    'https://www.sqlite.org/datatype3.html
    'INTEGER PRIMARY KEY TYPE SUBSTITUTION DOES NOT APPLY TO COMPOSITE PRIMARY KEYS.
    'Except for INTEGER PRIMARY KEYs (which are really aliases for the internal "rowid"), a PRIMARY KEY constraint in SQLite is basically the same as a UNIQUE constraint
    Return New Object() _
            {"integer"} ' rowid
  End Function

  ''' <summary>
  ''' Returns a set of Sqlite types for given DataType, max length, max scale, max and min values
  ''' </summary>
  ''' <param name="dataType"></param>
  ''' <param name="dataMaxLength"></param>
  ''' <param name="dataMaxScale"></param>
  ''' <param name="dataMaxValue"></param>
  ''' <param name="dataMinValue"></param>
  ''' <returns></returns>
  ''' <remarks>Spatialite
  ''' https://www.gaia-gis.it/gaia-sins/spatialite-sql-latest.html
  ''' integer  -1
  ''' float     4
  ''' float     8
  ''' text      x
  ''' blob      x
  ''' 
  ''' Sqlite
  ''' https://www.sqlite.org/datatype3.html
  ''' INTEGER 	The value is a signed integer, stored in 1, 2, 3, 4, 6, or 8 bytes depending on the magnitude of the value.
  ''' REAL 	The value is a floating point value, stored as an 8-byte IEEE floating point number.
  ''' BLOB   0x90 	The value is a blob of data, stored exactly as it was input.
  ''' TEXT 	The value is a text string, stored using the database encoding (UTF-8, UTF-16BE or UTF-16LE).
  ''' 
  ''' SQLite does not have a storage class set aside for storing dates and/or times. Instead, the built-in Date And Time Functions of SQLite are capable of storing dates and times as TEXT, REAL, or INTEGER values:
  '''     TEXT as ISO8601 strings ("YYYY-MM-DD HH:MM:SS.SSS").
  '''     REAL as Julian day numbers, the number of days since noon in Greenwich on November 24, 4714 B.C. according to the proleptic Gregorian calendar.
  '''     INTEGER as Unix Time, the number of seconds since 1970-01-01 00:00:00 UTC.
  ''' </remarks>
  Public Overrides Function GetDesignerTypes(dataType As DbExcelType, dataMaxLength As Integer, dataMaxScale As Integer, dataMaxValue As Double,
    dataMinValue As Double) As Object()
    Select Case dataType
      Case DbExcelType.StringType
        Dim list As New ArrayList
        Dim length As String = dataMaxLength.ToString("G", CultureInfo.InvariantCulture)
        ' Integer division equals real division only for multiples of 10, e.g. 30 gives 3 and 3.0,
        ' but 35 gives 3 against 3.5, so 35 falls through to the later branches.
        If dataMaxLength < 50 AndAlso dataMaxLength \ 10 = dataMaxLength / 10 Then
          'text, 5, 10, 15, 20, 25...
          list.AddRange({"varchar(" & length & ")", "char(" & length & ")"})
          list.AddRange({"varchar(50)", "varchar(255)"})
        ElseIf dataMaxLength < 255 AndAlso dataMaxLength \ 10 = dataMaxLength / 10 Then
          'text, 5, 10, 15, 20, 25...
          list.AddRange({"varchar(" & length & ")"})
          list.AddRange({"varchar(255)"})
        ElseIf dataMaxLength < 50 Then
          ' Lengths that are not multiples of 10 list the standard widths first and the exact
          ' length after them.
          list.AddRange({"varchar(255)", "varchar(50)"})
          list.AddRange({"varchar(" & length & ")", "char(" & length & ")"})
        ElseIf dataMaxLength < 255 Then
          list.AddRange({"varchar(255)"})
          list.AddRange({"varchar(" & length & ")"})
        ElseIf dataMaxLength = 255 Then
          list.AddRange({"varchar(255)"})
        End If
        ' Every string length ends with the wider choices, so "text" is always offered. Examples:
        ' 30 gives varchar(30), char(30), varchar(50), varchar(255), varchar(1000), varchar(2000),
        ' text; 300 gives varchar(1000), varchar(2000), text; 1500 gives varchar(2000), text.
        If dataMaxLength <= 1000 Then
          list.AddRange({"varchar(1000)", "varchar(2000)", "text"})
        ElseIf dataMaxLength <= 2000 Then
          list.AddRange({"varchar(2000)", "text"})
        Else
          list.AddRange({"text"})
        End If
        Return list.ToArray
      Case DbExcelType.GuidType
        Return {"uniqueidentifier", "varchar(255)"}
      Case DbExcelType.DateType
        Return {"date", "datetime", "varchar(255)"}
      Case DbExcelType.DateTimeType, DbExcelType.TimeType, DbExcelType.DateTimeOffsetType
        Return {"datetime", "varchar(255)"}
      Case DbExcelType.DoubleType
        ' "real" always comes first for doubles. Only a scale of 2 or less adds numeric(15,2),
        ' whichever range branch is taken.
        If dataMinValue >= -214748 And dataMaxValue <= 214748 And dataMaxScale <= 4 Then
          If dataMaxScale <= 2 Then
            Return {"real", "numeric(15,2)", "varchar(255)"}
          Else
            Return {"real", "varchar(255)"}
          End If
        ElseIf dataMaxScale <= 2 Then
          Return {"real", "numeric(15,2)", "varchar(255)"}
        ElseIf dataMaxScale <= 4 Then
          Return {"real", "varchar(255)"}
        Else
          Return {"real", "varchar(255)"}
        End If
      Case DbExcelType.IntegerType
        ' Both the value range and dataMaxLength must fit. Values from 0 to 300 fail the 255 bound
        ' and start at the smallint list, which has no tinyint.
        If dataMinValue >= 0 And dataMaxValue <= 255 And dataMaxLength <= 3 Then
          Return {"integer", "tinyint", "smallint", "bigint", "real", "numeric(15,2)", "varchar(255)"}
        ElseIf dataMinValue >= -32768 And dataMaxValue <= 32767 And dataMaxLength <= 5 Then
          Return {"integer", "smallint", "bigint", "real", "numeric(15,2)", "varchar(255)"}
        ElseIf dataMinValue >= -2147483648.0 And dataMaxValue <= 2147483647.0 And dataMaxLength <= 10 Then
          Return {"integer", "bigint", "real", "numeric(15,2)", "varchar(255)"}
        Else
          ' Values outside the 32-bit range, or longer than 10, are not offered "integer" and
          ' start with bigint.
          Return {"bigint", "real", "numeric(15,2)", "varchar(255)"}
        End If
      Case DbExcelType.BooleanType
        Return {"boolean", "integer", "varchar(255)"}
      ' Unsupported types get no choices at all.
      Case DbExcelType.NotSupported
        Return New Object() {}
      ' Any type not handled above is offered every type this method can return.
      Case Else
        Return {"integer", "tinyint", "smallint", "bigint", "real", "numeric(15,2)",
          "date", "datetime", "uniqueidentifier", "varchar(255)", "varchar(2000)", "char(10)", "text"}
    End Select
  End Function

  Protected Sub RegisterDataTypes()
    'https://www.sqlite.org/datatype3.html
    'https://www.gaia-gis.it/gaia-sins/spatialite-sql-latest.html
    'integer -1
    'integer 4
    'integer 8
    'float 4
    'float 8
    'text X
    'blob X
    'TEXT, REAL, or INTEGER values
    '    TEXT as ISO8601 strings ("YYYY-MM-DD HH:MM:SS.SSS").
    '    REAL as Julian day numbers, the number of days since noon in Greenwich on November 24, 4714 B.C. according to the proleptic Gregorian calendar.
    '    INTEGER as Unix Time, the number of seconds since 1970-01-01 00:00:00 UTC.

    DataTypes.IsDataTypeInLowercase = True
    ' Set before the AddDataType calls because most of them pass ColumnNameFormat.
    ColumnNameFormat = "[{0}]"
    ' Numeric and boolean values are written bare. The quoted form below is used for date, time,
    ' text and GUID types.
    Dim bareFormat As String = "{0}"
    Dim quotedFormat As String = "'{0}'"
    DataTypes.AddDataType("integer", DbExcelType.IntegerType, DbType.Int32, "{0}", ColumnNameFormat, True, bareFormat, "G")
    DataTypes.AddDataType("int", DbExcelType.IntegerType, DbType.Int32, "{0}", ColumnNameFormat, True, bareFormat, "G")
    DataTypes.AddDataType("tinyint", DbExcelType.IntegerType, DbType.Byte, "{0}", ColumnNameFormat, True, bareFormat, "G")
    DataTypes.AddDataType("smallint", DbExcelType.IntegerType, DbType.Int16, "{0}", ColumnNameFormat, True, bareFormat, "G")
    DataTypes.AddDataType("bigint", DbExcelType.IntegerType, DbType.Int64, "{0}", ColumnNameFormat, True, bareFormat, "G")
    DataTypes.AddDataType("identity", DbExcelType.IntegerType, DbType.Int64, "{0}", ColumnNameFormat, True, bareFormat, "G")
    DataTypes.AddDataType("long", DbExcelType.IntegerType, DbType.Int64, "{0}", ColumnNameFormat, True, bareFormat, "G")
    DataTypes.AddDataType("counter", DbExcelType.IntegerType, DbType.Int64, "{0}", ColumnNameFormat, True, bareFormat, "G")
    DataTypes.AddDataType("bit", DbExcelType.BooleanType, DbType.Boolean, "{0}", ColumnNameFormat, True, bareFormat, Nothing)
    DataTypes.AddDataType("logical", DbExcelType.BooleanType, DbType.Boolean, "{0}", ColumnNameFormat, True, bareFormat, Nothing)
    DataTypes.AddDataType("yesno", DbExcelType.BooleanType, DbType.Boolean, "{0}", ColumnNameFormat, True, bareFormat, Nothing)
    DataTypes.AddDataType("bool", DbExcelType.BooleanType, DbType.Boolean, "{0}", ColumnNameFormat, True, bareFormat, Nothing)
    DataTypes.AddDataType("boolean", DbExcelType.BooleanType, DbType.Boolean, "{0}", ColumnNameFormat, True, bareFormat, Nothing)
    DataTypes.AddDataType("float", DbExcelType.DoubleType, DbType.Double, "{0}", ColumnNameFormat, True, bareFormat, "G")
    DataTypes.AddDataType("double", DbExcelType.DoubleType, DbType.Double, "{0}", ColumnNameFormat, True, bareFormat, "G")
    DataTypes.AddDataType("numeric", DbExcelType.DoubleType, DbType.Decimal, "{0}({2},{3})", ColumnNameFormat, True, bareFormat, "G")
    DataTypes.AddDataType("decimal", DbExcelType.DoubleType, DbType.Decimal, "{0}({2},{3})", ColumnNameFormat, True, bareFormat, "G")
    DataTypes.AddDataType("real", DbExcelType.DoubleType, DbType.Double, "{0}", ColumnNameFormat, True, bareFormat, "G")
    DataTypes.AddDataType("single", DbExcelType.DoubleType, DbType.Single, "{0}", ColumnNameFormat, True, bareFormat, "G")
    DataTypes.AddDataType("smallmoney", DbExcelType.DoubleType, DbType.Decimal, "{0}", ColumnNameFormat, True, bareFormat, "G")
    DataTypes.AddDataType("money", DbExcelType.DoubleType, DbType.Decimal, "{0}", ColumnNameFormat, True, bareFormat, "G")
    DataTypes.AddDataType("currency", DbExcelType.DoubleType, DbType.Decimal, "{0}", ColumnNameFormat, True, bareFormat, "G")
    DataTypes.AddDataType("date", DbExcelType.DateType, DbType.Date, "{0}", ColumnNameFormat, True, quotedFormat, "yyyy-MM-dd")
    DataTypes.AddDataType("smalldate", DbExcelType.DateType, DbType.Date, "{0}", ColumnNameFormat, True, quotedFormat, "yyyy-MM-dd")
    DataTypes.AddDataType("smalldatetime", DbExcelType.DateTimeType, DbType.DateTime, "{0}", ColumnNameFormat, True, quotedFormat, "yyyy-MM-dd HH:mm:ss")
    DataTypes.AddDataType("datetime", DbExcelType.DateTimeType, DbType.DateTime, "{0}", ColumnNameFormat, True, quotedFormat, "yyyy-MM-dd HH:mm:ss.fff")
    DataTypes.AddDataType("timestamp", DbExcelType.DateTimeType, DbType.DateTime, "{0}", ColumnNameFormat, True, quotedFormat, "yyyy-MM-dd HH:mm:ss.fff")
    DataTypes.AddDataType("time", DbExcelType.TimeType, DbType.Time, "{0}({2})", ColumnNameFormat, True, quotedFormat, "HH:mm:ss.fff")
    DataTypes.AddDataType("datetime2", DbExcelType.DateTimeType, DbType.DateTime2, "{0}({2})", ColumnNameFormat, True, quotedFormat, "yyyy-MM-dd HH:mm:ss.fff")
    DataTypes.AddDataType("datetimeoffset", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}({2})", ColumnNameFormat, True, quotedFormat, "yyyy-MM-dd HH:mm:ss.fff zzz")
    DataTypes.AddDataType("nvarchar", DbExcelType.StringType, DbType.String, "{0}({1})", ColumnNameFormat, True, quotedFormat, Nothing)
    DataTypes.AddDataType("varchar", DbExcelType.StringType, DbType.AnsiString, "{0}({1})", ColumnNameFormat, True, quotedFormat, Nothing)
    DataTypes.AddDataType("nchar", DbExcelType.StringType, DbType.StringFixedLength, "{0}({1})", ColumnNameFormat, True, quotedFormat, Nothing)
    DataTypes.AddDataType("char", DbExcelType.StringType, DbType.AnsiStringFixedLength, "{0}({1})", ColumnNameFormat, True, quotedFormat, Nothing)
    DataTypes.AddDataType("sysname", DbExcelType.StringType, DbType.String, "{0}", ColumnNameFormat, True, quotedFormat, Nothing)
    DataTypes.AddDataType("string", DbExcelType.StringType, DbType.String, "{0}", ColumnNameFormat, True, quotedFormat, Nothing)
    DataTypes.AddDataType("sql_variant", DbExcelType.StringType, DbType.String, "{0}", ColumnNameFormat, True, quotedFormat, Nothing)
    DataTypes.AddDataType("rowversion", DbExcelType.StringType, DbType.String, "{0}", ColumnNameFormat, True, quotedFormat, Nothing)
    DataTypes.AddDataType("hierarchyid", DbExcelType.StringType, DbType.String, "{0}", ColumnNameFormat, True, quotedFormat, Nothing)
    ' Long text types are read through a CASE that returns '<...>' for values longer than 32767
    ' characters (65534 for ntext).
    DataTypes.AddDataType("text", DbExcelType.StringType, DbType.String, "{0}", "CASE WHEN LENGTH([{0}]) > 32767 THEN '<...>' ELSE [{0}] END AS [{0}]", False, quotedFormat, Nothing)
    DataTypes.AddDataType("ntext", DbExcelType.StringType, DbType.String, "{0}", "CASE WHEN LENGTH([{0}]) > 65534 THEN '<...>' ELSE [{0}] END AS [{0}]", False, quotedFormat, Nothing)
    DataTypes.AddDataType("longtext", DbExcelType.StringType, DbType.String, "{0}", "CASE WHEN LENGTH([{0}]) > 32767 THEN '<...>' ELSE [{0}] END AS [{0}]", False, quotedFormat, Nothing)
    DataTypes.AddDataType("memo", DbExcelType.StringType, DbType.String, "{0}", "CASE WHEN LENGTH([{0}]) > 32767 THEN '<...>' ELSE [{0}] END AS [{0}]", False, quotedFormat, Nothing)
    DataTypes.AddDataType("note", DbExcelType.StringType, DbType.String, "{0}", "CASE WHEN LENGTH([{0}]) > 32767 THEN '<...>' ELSE [{0}] END AS [{0}]", False, quotedFormat, Nothing)
    DataTypes.AddDataType("xml", DbExcelType.StringType, DbType.String, "{0}", "CASE WHEN LENGTH([{0}]) > 32767 THEN '<...>' ELSE [{0}] END AS [{0}]", False, quotedFormat, Nothing)
    DataTypes.AddDataType("guid", DbExcelType.GuidType, DbType.Guid, "{0}", ColumnNameFormat, False, quotedFormat, Nothing)
    DataTypes.AddDataType("uniqueidentifier", DbExcelType.GuidType, DbType.Guid, "{0}", ColumnNameFormat, False, quotedFormat, Nothing)
    ' binary, oleobject and general are NotSupported, while varbinary, image and blob count as
    ' ImageType. None of the binary types has a column or value format.
    DataTypes.AddDataType("binary", DbExcelType.NotSupported, DbType.Binary, "{0}({1})", Nothing, False, Nothing, Nothing)
    DataTypes.AddDataType("varbinary", DbExcelType.ImageType, DbType.Binary, "{0}({1})", Nothing, False, Nothing, Nothing)
    DataTypes.AddDataType("image", DbExcelType.ImageType, DbType.Binary, "{0}", Nothing, False, Nothing, Nothing)
    DataTypes.AddDataType("blob", DbExcelType.ImageType, DbType.Binary, "{0}", Nothing, False, Nothing, Nothing)
    DataTypes.AddDataType("oleobject", DbExcelType.NotSupported, DbType.Binary, "{0}", Nothing, False, Nothing, Nothing)
    DataTypes.AddDataType("general", DbExcelType.NotSupported, DbType.Binary, "{0}", Nothing, False, Nothing, Nothing)
  End Sub

  ''' <summary>
  ''' Friend: instances come from DbServerFactory.GetServer.
  ''' </summary>
  Friend Sub New()
    MyBase.New(DbServerType.SQLite)
    Name = "SQLite"
    _Queries = New DbServerQueriesSQLite
    DefaultProvider = "System.Data.SQLite"
    PortDelimiter = ""

    ' SQLite has no server name, and an empty server is accepted.
    IsServerSupported = False
    IsServerEmptySupported = True

    IsDatabaseSupported = False
    IsDatabaseDiscoverable = False
    IsFileNameSupported = True

    IsIntegratedSecuritySupported = False
    IsIntegratedSecurityByDefault = False
    IsUserNameSupported = False
    ' A password may be given but is never required.
    IsPasswordSupported = True
    IsPasswordRequired = False

    IsServerNameCaseSensitive = False
    IsSqlDB = True
    IsStoredProcedureSupported = False

    IsSchemaRequired = False
    IsSchemaSupported = False

    IsDatabaseObjectInUppercase = False
    IsDatabaseObjectInLowercase = False

    IsColumnNameInUppercase = False
    IsColumnNameInLowercase = False

    IsHandlers2Supported = False

    InformationSchemaObjectParameters = Nothing

    FileNameFilter = "SQLite Databases (*.db)|*.db|All files (*.*)|*.*"

    ObjectNameFormat = "[{0}]"
    ParameterNameFormat = ""
    CodeParameterFormat = "@{0}"
    ' A name like @id is matched only between the listed delimiters, e.g. "WHERE id=@id;" yields
    ' @id.
    SqlParameterPattern = "[ (,>+-/*<=](@\w+)[ ),+-/*;\r\n]"

    ExecuteProcedureFormat = ""

    ScriptBatchTerminator = ";"
    ' SQLite has no PRINT statement, so print output is written as an SQL comment.
    ScriptPrintCommand = "-- print"
    InsertRowFormat = "INSERT INTO {0} ({1}) VALUES ({2});" & vbCrLf
    UpdateRowFormat = "UPDATE {0} SET {1} WHERE {2};" & vbCrLf
    DeleteRowFormat = "DELETE FROM {0} WHERE {1};" & vbCrLf
    PrintTotalFormat = "-- print Processed {0} total records" & vbCrLf
    InformationSchemaObjectParameterFormatString = "'{0}' AS SPECIFIC_SCHEMA, '{1}' AS SPECIFIC_NAME, {2} AS ORDINAL_POSITION, '{3}' AS PARAMETER_NAME, '{4}' AS DATA_TYPE"

    IsCommandTimeoutSupported = False

    ' Runs after the formats above are set.
    RegisterDataTypes()
    RegisterVariantDataType()

  End Sub
End Class

End Namespace
