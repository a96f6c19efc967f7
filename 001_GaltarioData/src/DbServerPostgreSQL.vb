' Supplies the PostgreSQL-specific behaviour for the shared DbServer base. The constructor fills
' in connection, feature and script-format settings and then calls RegisterDataTypes, which
' records each native type name with its DbExcelType, DbType, declaration template, column read
' expression and literal format. GetDesignerTypes and GetDesignerIdTypes turn a column's inferred
' kind and measured range into an ordered list of native type names, with the preferred choice
' first. GenerateCreateTableSql takes the chosen field definitions and writes a script of an
' optional CREATE SCHEMA, an optional DROP TABLE and a CREATE TABLE, each followed by a "-- print"
' line that uses the same marker as ScriptPrintCommand.
Imports System.Globalization
Imports System.Text

Namespace Galtario.Data
    Public Class DbServerPostgreSQL
        Inherits DbServer

        ''' <summary>
        ''' Makes a name usable inside a double-quoted PostgreSQL identifier by doubling each
        ''' embedded quote; for example my"tab becomes my""tab and is emitted as "my""tab". A
        ''' Nothing input returns Nothing, which String.Format writes as an empty string.
        ''' </summary>
        Private Shared Function EscapeIdentifier(value As String) As String
            If value Is Nothing Then
                Return Nothing
            End If
            Return value.Replace("""", """""")
        End Function

        ''' <summary>
        ''' Builds the whole script as text and executes nothing. schema and name are quoted with
        ''' EscapeIdentifier in the SQL statements, but they are written raw into the "-- print"
        ''' lines. fields must not be Nothing, while a field with an empty name is skipped silently,
        ''' together with its key membership.
        ''' </summary>
        Public Overrides Function GenerateCreateTableSql(schema As String, name As String, isNewSchema As Boolean, isNewTable As Boolean, fields As IEnumerable(Of IDbCreateTableFieldInfo), seed As Integer) As String
            If fields Is Nothing Then
                Throw New ArgumentNullException("fields")
            End If

            ' Generate Create Table SQL
            Dim Build As New StringBuilder
            ' Collects the quoted key column names in field order, separated by ", ", for the
            ' PRIMARY KEY clause written after the loop.
            Dim PrimaryKey As New StringBuilder

            ' The schema statement comes first, so that the DROP and CREATE that follow can refer
            ' to a schema that now exists.
            If isNewSchema Then
                Build.AppendLine(String.Format(CultureInfo.InvariantCulture, "CREATE SCHEMA IF NOT EXISTS ""{0}"";", EscapeIdentifier(schema)))
                Build.AppendLine(String.Format(CultureInfo.InvariantCulture, "-- print Schema {0} has been created;", schema))
                Build.AppendLine()
            End If

            ' When the table is not new, it is dropped before being created, so the CREATE TABLE
            ' IF NOT EXISTS that follows always builds it again from these fields instead of
            ' keeping the old definition.
            If Not isNewTable Then
                Build.AppendLine(String.Format(CultureInfo.InvariantCulture, "DROP TABLE IF EXISTS ""{0}"".""{1}"";", EscapeIdentifier(schema), EscapeIdentifier(name)))
                Build.AppendLine(String.Format(CultureInfo.InvariantCulture, "-- print Table {0}.{1} has been dropped;", schema, name))
                Build.AppendLine()
            End If

            ' Column lines are indented with four spaces and the key clause with two, and the
            ' statement is closed by ");" once the column loop has finished.
            Build.AppendLine(String.Format(CultureInfo.InvariantCulture, "CREATE TABLE IF NOT EXISTS ""{0}"".""{1}"" (", EscapeIdentifier(schema), EscapeIdentifier(name)))
            Dim identity As String = Nothing 'Not Supported

            ' Worked example: an identity key "id" of type integer followed by "name" varchar(50)
            ' gives the lines "id" integer NOT NULL, then "name" varchar(50), then PRIMARY KEY
            ' ("id"). The DataType text is inserted as it stands, so any length or precision must
            ' already be part of it.
            For Each field As IDbCreateTableFieldInfo In fields
                If Not String.IsNullOrEmpty(field.FieldName) Then
                    ' Identity, row-guid and key columns all get NOT NULL, and the first matching
                    ' flag decides the branch. Every other column is left nullable.
                    If field.IsIdentity Then
                        Build.AppendLine(String.Format(CultureInfo.InvariantCulture, "    ""{0}"" {1} NOT NULL,", EscapeIdentifier(field.FieldName), field.DataType))
                    ElseIf field.IsRowGuidCol Then
                        Build.AppendLine(String.Format(CultureInfo.InvariantCulture, "    ""{0}"" {1} NOT NULL,", EscapeIdentifier(field.FieldName), field.DataType))
                    ElseIf field.IsPrimaryKey Then
                        Build.AppendLine(String.Format(CultureInfo.InvariantCulture, "    ""{0}"" {1} NOT NULL,", EscapeIdentifier(field.FieldName), field.DataType))
                    Else
                        Build.AppendLine(String.Format(CultureInfo.InvariantCulture, "    ""{0}"" {1},", EscapeIdentifier(field.FieldName), field.DataType))
                    End If

                    ' This check is made apart from the branch above, so an identity or row-guid
                    ' column that is also a key still joins the key list. Two key fields a and b
                    ' give ("a", "b").
                    If field.IsPrimaryKey Then
                        If (PrimaryKey.Length > 0) Then
                            PrimaryKey.Append(", ")
                        End If

                        PrimaryKey.Append(String.Format(CultureInfo.InvariantCulture, """{0}""", EscapeIdentifier(field.FieldName)))
                    End If
                End If
            Next

            ' When there is a key, its clause is the last entry in the column list. That is why every
            ' column line above ends in a comma; without a key the last comma is removed.
            If PrimaryKey.Length > 0 Then
                ' The clause carries no constraint name, so PostgreSQL assigns its own name to the
                ' key.
                Build.AppendLine(String.Format(CultureInfo.InvariantCulture, "  PRIMARY KEY ({0})", PrimaryKey.ToString))
            Else
                ' With no key column, the last column line would otherwise leave a trailing comma
                ' before ");", which would make the statement invalid.
                RemoveLastColumnComma(Build)
            End If
            Build.AppendLine(");")
            Build.AppendLine()
            ' The completion message is written after the statement's terminating semicolon, so it
            ' stays a separate script line.
            Build.AppendLine(String.Format(CultureInfo.InvariantCulture, "-- print Table {0}.{1} has been created;", schema, name))
            If identity IsNot Nothing Then
                Build.AppendLine(identity)
            End If
            Build.AppendLine()
            GenerateCreateTableSql = Build.ToString
        End Function

        ''' <summary>
        ''' Lists the types offered for identity columns, with the auto-incrementing serial kinds
        ''' before the plain integer kinds.
        ''' </summary>
        Public Overrides Function GetDesignerIdTypes() As Object()
            Return {"serial", "smallserial", "bigserial", "integer", "smallint", "bigint"}
        End Function

        ''' <summary>
        ''' Returns the candidates as an Object array in order of preference, and callers can take
        ''' the first entry as the default. Only the string and integer branches look at the
        ''' measured limits.
        ''' </summary>
        Public Overrides Function GetDesignerTypes(dataType As DbExcelType, dataMaxLength As Integer, dataMaxScale As Integer, dataMaxValue As Double, dataMinValue As Double) As Object()
            ' Get a list of native data types in the preferred first order.
            Dim result As System.Collections.ArrayList
            Select Case dataType
                Case DbExcelType.StringType
                    result = New System.Collections.ArrayList
                    ' The length is formatted with the invariant culture so that the char(n) text
                    ' never contains culture-specific digits or group separators.
                    Dim MaxLengthString As String = dataMaxLength.ToString("G", CultureInfo.InvariantCulture)

                    ' Plain varchar without a length always comes first, and text always comes
                    ' last.
                    result.AddRange({"varchar"})
                    ' Worked example: a length of 5 gives varchar, char(5), varchar(50), text; a
                    ' length of 30 gives varchar, varchar(50), text; a length of 200 gives
                    ' varchar, text. A length of 0 falls in the first branch and yields char(0).
                    If dataMaxLength < 10 Then
                        result.AddRange({"char(" & MaxLengthString & ")"})
                        result.AddRange({"varchar(50)"})
                    ElseIf dataMaxLength < 50 Then
                        result.AddRange({"varchar(50)"})
                    End If
                    result.AddRange({"text"})
                    GetDesignerTypes = result.ToArray

                Case DbExcelType.GuidType
                    ' A GUID goes to the native UUID type first, with char(36) as the textual
                    ' fallback that fits the hyphenated form.
                    GetDesignerTypes = {"UUID", "char(36)", "varchar"}
                Case DbExcelType.DateTimeType, DbExcelType.DateTimeOffsetType
                    ' Date-time and offset values share one list; the numbers in brackets are
                    ' fractional-second precision, 0 for whole seconds and 3 for milliseconds.
                    GetDesignerTypes = {"timestamp(0)", "timestamp(3)", "timestamptz(0)", "timestamptz(3)", "varchar"}
                Case DbExcelType.DateType
                    GetDesignerTypes = {"date", "timestamp(0)", "varchar"}
                Case DbExcelType.TimeType
                    GetDesignerTypes = {"time(0)", "time(3)", "timestamp(0)", "timestamp(3)", "varchar"}
                Case DbExcelType.DoubleType
                    ' For any scale the list is double precision, then money, then varchar.
                    If dataMaxScale <= 2 Then
                        GetDesignerTypes = {"double precision", "money", "varchar"}
                    ElseIf dataMaxScale <= 4 Then
                        GetDesignerTypes = {"double precision", "money", "varchar"}
                    Else
                        GetDesignerTypes = {"double precision", "money", "varchar"}
                    End If
                Case DbExcelType.IntegerType
                    ' Integer Range
                    ' smallint (-32768 to 32767)
                    ' integer (-2147483648 to +2147483647, also referred to as "int")
                    ' bigint (-9223372036854775808 to 9223372036854775807)
                    ' When using a whole-number MaxValue for a SQL column, use the smallest
                    ' data type that is big enough to hold the MaxValue. If you use a column
                    ' wider than needed, you waste space in the database server.
                    If (dataMinValue >= -32768 And dataMaxValue <= 32767) And (dataMaxLength <= 5) Then
                        ' Worked example: min -100, max 500 and length 3 fit every check, so
                        ' smallint is preferred. min 0, max 100000 and length 6 fail the smallint
                        ' range and get integer. A max of 3000000000 falls through to bigint. The
                        ' range and the digit length must both fit, so small values with a length
                        ' of 6 still land on integer.
                        GetDesignerTypes = {"smallint", "integer", "bigint", "serial", "smallserial", "bigserial", "double precision", "money", "varchar"}
                    ElseIf (dataMinValue >= -2147483648 And dataMaxValue <= 2147483647) And (dataMaxLength <= 10) Then
                        GetDesignerTypes = {"integer", "bigint", "serial", "bigserial", "double precision", "money", "varchar"}
                    Else
                        GetDesignerTypes = {"bigint", "bigserial", "double precision", "money", "varchar"}
                    End If
                Case DbExcelType.BooleanType
                    GetDesignerTypes = {"boolean", "varchar"}
                ' An empty array means no native type is offered for unsupported or image columns.
                Case DbExcelType.NotSupported, DbExcelType.ImageType
                    GetDesignerTypes = {}
                Case Else
                    ' Any other kind gets the full menu of common types, starting with the string
                    ' types.
                    GetDesignerTypes = {
                    "varchar",
                    "varchar(50)",
                    "char(10)",
                    "double precision",
                    "money",
                    "integer",
                    "smallint",
                    "bigint",
                    "serial",
                    "smallserial",
                    "bigserial",
                    "timestamp(0)",
                    "timestamp(3)",
                    "timestamptz(0)",
                    "timestamptz(3)",
                    "date",
                    "time(0)",
                    "time(3)",
                    "char(36)",
                    "UUID",
                    "text"}
            End Select
        End Function

        ''' <summary>
        ''' Fills the DataTypes registry that the base class uses to map native type names to
        ''' DbExcelType and DbType and to format column reads and literals. It must run after
        ''' ColumnNameFormat is set at its top, because most entries take that format as their
        ''' column read expression.
        ''' </summary>
        Protected Sub RegisterDataTypes()
            ' The type names are registered in lowercase; UUID is the only mixed-case entry.
            DataTypes.IsDataTypeInLowercase = True
            ' Columns are read as their double-quoted names, the same quoting that
            ' GenerateCreateTableSql applies.
            ColumnNameFormat = """{0}"""

            ' Object Formats
            Dim SqlFormat As String = "{0}"
            ' Literal values of this kind are wrapped in single quotes, for example '2024-01-31'.
            ' SqlFormat writes numbers unquoted.
            Dim CharFormat As String = "'{0}'"

            ' Notes for PostgreSQL
            ' Maximum Row Size 1.6TB
            ' Maximum Field Size 1GB
            ' Maximum Table Size Unlimited - The size is only limited by its physical drive space available to the file system.

            DataTypes.AddDataType("integer", DbExcelType.IntegerType, DbType.Int32, "{0}", ColumnNameFormat, True, SqlFormat, "G")
            ' Each serial type is registered with the same DbType as its plain integer
            ' counterpart, so both read back as the same .NET type.
            DataTypes.AddDataType("smallint", DbExcelType.IntegerType, DbType.Int16, "{0}", ColumnNameFormat, True, SqlFormat, "G")
            DataTypes.AddDataType("bigint", DbExcelType.IntegerType, DbType.Int64, "{0}", ColumnNameFormat, True, SqlFormat, "G")
            DataTypes.AddDataType("serial", DbExcelType.IntegerType, DbType.Int32, "{0}", ColumnNameFormat, True, SqlFormat, "G")
            DataTypes.AddDataType("smallserial", DbExcelType.IntegerType, DbType.Int16, "{0}", ColumnNameFormat, True, SqlFormat, "G")
            DataTypes.AddDataType("bigserial", DbExcelType.IntegerType, DbType.Int64, "{0}", ColumnNameFormat, True, SqlFormat, "G")
            ' Boolean literals are quoted like strings and carry no .NET format string.
            DataTypes.AddDataType("boolean", DbExcelType.BooleanType, DbType.Boolean, "{0}", ColumnNameFormat, True, CharFormat, Nothing)
            DataTypes.AddDataType("double precision", DbExcelType.DoubleType, DbType.Double, "{0}", ColumnNameFormat, True, SqlFormat, "G")
            DataTypes.AddDataType("real", DbExcelType.DoubleType, DbType.Double, "{0}", ColumnNameFormat, True, SqlFormat, "G")
            ' numeric and decimal use a declaration template with two extra placeholders, while
            ' varchar and char use one; they are the only entries here mapped to DbType.Decimal.
            DataTypes.AddDataType("numeric", DbExcelType.DoubleType, DbType.Decimal, "{0}({2},{3})", ColumnNameFormat, True, SqlFormat, "G")
            DataTypes.AddDataType("decimal", DbExcelType.DoubleType, DbType.Decimal, "{0}({2},{3})", ColumnNameFormat, True, SqlFormat, "G")
            DataTypes.AddDataType("money", DbExcelType.DoubleType, DbType.Double, "{0}", ColumnNameFormat, True, SqlFormat, "G")
            ' Bare time uses a template with a placeholder for the precision. The numbered entries
            ' below already include it in their names and use the plain {0} template.
            DataTypes.AddDataType("time", DbExcelType.TimeType, DbType.Time, "{0}({3})", ColumnNameFormat, True, CharFormat, "HH:mm:ss")
            ' Precisions 1 to 3 are read natively and written with three fractional digits (fff),
            ' so time(1) literals also carry milliseconds.
            DataTypes.AddDataType("time(1)", DbExcelType.TimeType, DbType.Time, "{0}", ColumnNameFormat, True, CharFormat, "HH:mm:ss.fff")
            DataTypes.AddDataType("time(2)", DbExcelType.TimeType, DbType.Time, "{0}", ColumnNameFormat, True, CharFormat, "HH:mm:ss.fff")
            DataTypes.AddDataType("time(3)", DbExcelType.TimeType, DbType.Time, "{0}", ColumnNameFormat, True, CharFormat, "HH:mm:ss.fff")
            ' Precisions 4 to 6 are read with a CAST to VARCHAR under the original column name,
            ' and their literals use six fractional digits (ffffff) for microsecond values.
            DataTypes.AddDataType("time(4)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "HH:mm:ss.ffffff")
            DataTypes.AddDataType("time(5)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "HH:mm:ss.ffffff")
            DataTypes.AddDataType("time(6)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "HH:mm:ss.ffffff")
            ' The "without time zone" spellings repeat the time entries so that the long names
            ' that PostgreSQL reports in metadata map the same way.
            DataTypes.AddDataType("time without time zone", DbExcelType.TimeType, DbType.Time, "{0}({3})", ColumnNameFormat, True, CharFormat, "HH:mm:ss")
            DataTypes.AddDataType("time without time zone(1)", DbExcelType.TimeType, DbType.Time, "{0}", ColumnNameFormat, True, CharFormat, "HH:mm:ss.fff")
            DataTypes.AddDataType("time without time zone(2)", DbExcelType.TimeType, DbType.Time, "{0}", ColumnNameFormat, True, CharFormat, "HH:mm:ss.fff")
            DataTypes.AddDataType("time without time zone(3)", DbExcelType.TimeType, DbType.Time, "{0}", ColumnNameFormat, True, CharFormat, "HH:mm:ss.fff")
            DataTypes.AddDataType("time without time zone(4)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "HH:mm:ss.ffffff")
            DataTypes.AddDataType("time without time zone(5)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "HH:mm:ss.ffffff")
            DataTypes.AddDataType("time without time zone(6)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "HH:mm:ss.ffffff")
            ' Zoned times are always read through a VARCHAR cast, and their literals end with the
            ' .NET zzz offset, for example 14:30:00 +02:00.
            DataTypes.AddDataType("time with time zone", DbExcelType.TimeType, DbType.Time, "{0}({3})", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "HH:mm:ss zzz")
            DataTypes.AddDataType("time with time zone(1)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "HH:mm:ss.fff zzz")
            DataTypes.AddDataType("time with time zone(2)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "HH:mm:ss.fff zzz")
            DataTypes.AddDataType("time with time zone(3)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "HH:mm:ss.fff zzz")
            DataTypes.AddDataType("time with time zone(4)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "HH:mm:ss.ffffff zzz")
            DataTypes.AddDataType("time with time zone(5)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "HH:mm:ss.ffffff zzz")
            DataTypes.AddDataType("time with time zone(6)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "HH:mm:ss.ffffff zzz")
            ' Date literals use the ISO year-month-day form, which PostgreSQL parses the same way
            ' whatever the date style setting.
            DataTypes.AddDataType("date", DbExcelType.DateType, DbType.Date, "{0}", ColumnNameFormat, True, CharFormat, "yyyy-MM-dd")
            ' Timestamps follow the same precision split as time: precisions 1 to 3 are read
            ' natively with fff, and 4 to 6 are cast to VARCHAR with ffffff.
            DataTypes.AddDataType("timestamp", DbExcelType.DateTimeType, DbType.DateTime, "{0}({3})", ColumnNameFormat, True, CharFormat, "yyyy-MM-dd HH:mm:ss")
            DataTypes.AddDataType("timestamp(1)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", ColumnNameFormat, True, CharFormat, "yyyy-MM-dd HH:mm:ss.fff")
            DataTypes.AddDataType("timestamp(2)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", ColumnNameFormat, True, CharFormat, "yyyy-MM-dd HH:mm:ss.fff")
            DataTypes.AddDataType("timestamp(3)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", ColumnNameFormat, True, CharFormat, "yyyy-MM-dd HH:mm:ss.fff")
            DataTypes.AddDataType("timestamp(4)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "yyyy-MM-dd HH:mm:ss.ffffff")
            DataTypes.AddDataType("timestamp(5)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "yyyy-MM-dd HH:mm:ss.ffffff")
            DataTypes.AddDataType("timestamp(6)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "yyyy-MM-dd HH:mm:ss.ffffff")
            DataTypes.AddDataType("timestamp without time zone", DbExcelType.DateTimeType, DbType.DateTime, "{0}({3})", ColumnNameFormat, True, CharFormat, "yyyy-MM-dd HH:mm:ss")
            DataTypes.AddDataType("timestamp without time zone(1)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", ColumnNameFormat, True, CharFormat, "yyyy-MM-dd HH:mm:ss.fff")
            DataTypes.AddDataType("timestamp without time zone(2)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", ColumnNameFormat, True, CharFormat, "yyyy-MM-dd HH:mm:ss.fff")
            DataTypes.AddDataType("timestamp without time zone(3)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", ColumnNameFormat, True, CharFormat, "yyyy-MM-dd HH:mm:ss.fff")
            DataTypes.AddDataType("timestamp without time zone(4)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "yyyy-MM-dd HH:mm:ss.ffffff")
            DataTypes.AddDataType("timestamp without time zone(5)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "yyyy-MM-dd HH:mm:ss.ffffff")
            DataTypes.AddDataType("timestamp without time zone(6)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "yyyy-MM-dd HH:mm:ss.ffffff")
            ' Zoned timestamps are the only entries mapped to DateTimeOffsetType and
            ' DbType.DateTimeOffset, and they are always read as text with a zzz offset in their
            ' literals.
            DataTypes.AddDataType("timestamp with time zone", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}({3})", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "yyyy-MM-dd HH:mm:ss zzz")
            DataTypes.AddDataType("timestamp with time zone(1)", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "yyyy-MM-dd HH:mm:ss.fff zzz")
            DataTypes.AddDataType("timestamp with time zone(2)", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "yyyy-MM-dd HH:mm:ss.fff zzz")
            DataTypes.AddDataType("timestamp with time zone(3)", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "yyyy-MM-dd HH:mm:ss.fff zzz")
            DataTypes.AddDataType("timestamp with time zone(4)", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "yyyy-MM-dd HH:mm:ss.ffffff zzz")
            DataTypes.AddDataType("timestamp with time zone(5)", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "yyyy-MM-dd HH:mm:ss.ffffff zzz")
            DataTypes.AddDataType("timestamp with time zone(6)", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, CharFormat, "yyyy-MM-dd HH:mm:ss.ffffff zzz")
            ' varchar and character varying are the same type under two names, so both spellings
            ' are registered with the same settings.
            DataTypes.AddDataType("varchar", DbExcelType.StringType, DbType.String, "{0}({1})", ColumnNameFormat, True, CharFormat, Nothing)
            DataTypes.AddDataType("character varying", DbExcelType.StringType, DbType.String, "{0}({1})", ColumnNameFormat, True, CharFormat, Nothing)
            ' char and character map to DbType.StringFixedLength, unlike the varying types.
            DataTypes.AddDataType("char", DbExcelType.StringType, DbType.StringFixedLength, "{0}({1})", ColumnNameFormat, True, CharFormat, Nothing)
            DataTypes.AddDataType("character", DbExcelType.StringType, DbType.StringFixedLength, "{0}({1})", ColumnNameFormat, True, CharFormat, Nothing)
            ' A text value longer than 32767 characters is read as the placeholder '<...>' instead
            ' of its content, so very large values are never fetched in full.
            DataTypes.AddDataType("text", DbExcelType.StringType, DbType.String, "{0}", "CASE WHEN LENGTH(""{0}"") > 32767 THEN '<...>' ELSE ""{0}"" END AS ""{0}""", False, CharFormat, Nothing)
            ' Values of unknown type are mapped to VariantType and DbType.Object and written
            ' without quotes.
            DataTypes.AddDataType("unknown", DbExcelType.VariantType, DbType.Object, "{0}", ColumnNameFormat, True, SqlFormat, Nothing)
            ' refcursor has neither a column read expression nor a literal format.
            DataTypes.AddDataType("refcursor", DbExcelType.StringType, DbType.String, "{0}", Nothing, False, Nothing, Nothing)
            DataTypes.AddDataType("enum", DbExcelType.StringType, DbType.String, "{0}", ColumnNameFormat, True, CharFormat, Nothing)
            ' UUID, cidr, inet and macaddr are read through a VARCHAR cast, so their values come
            ' back as text.
            DataTypes.AddDataType("UUID", DbExcelType.GuidType, DbType.Guid, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", False, CharFormat, Nothing)
            DataTypes.AddDataType("interval", DbExcelType.StringType, DbType.String, "{0}", ColumnNameFormat, True, CharFormat, Nothing)
            DataTypes.AddDataType("cidr", DbExcelType.StringType, DbType.String, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", False, CharFormat, Nothing)
            DataTypes.AddDataType("inet", DbExcelType.StringType, DbType.String, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", False, CharFormat, Nothing)
            DataTypes.AddDataType("macaddr", DbExcelType.StringType, DbType.String, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", False, CharFormat, Nothing)
            ' BINARY
            DataTypes.AddDataType("blob", DbExcelType.ImageType, DbType.Binary, "{0}", Nothing, False, Nothing, Nothing)
            ' bytea is registered as NotSupported, while the other binary names map to ImageType.
            ' Both kinds get an empty list from GetDesignerTypes.
            DataTypes.AddDataType("bytea", DbExcelType.NotSupported, DbType.Binary, "{0}({1})", Nothing, False, Nothing, Nothing)
            DataTypes.AddDataType("binary varying", DbExcelType.ImageType, DbType.Binary, "{0}({1})", Nothing, False, Nothing, Nothing)
            DataTypes.AddDataType("varbinary", DbExcelType.ImageType, DbType.Binary, "{0}({1})", Nothing, False, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' The constructor is Friend, so only code in this assembly can create the server object.
        ''' Settings are assigned before the registration calls at the end, and RegisterDataTypes
        ''' then overwrites ColumnNameFormat with the same value.
        ''' </summary>
        Friend Sub New()
            MyBase.New(DbServerType.PostgreSQL)
            Name = "PostgreSQL"
            _Queries = New DbServerQueriesPostgreSql
            DefaultProvider = Nothing
            ' The port is joined to the server part of the connection string with this key, for
            ' example ;Port=5432.
            PortDelimiter = ";Port="

            ' Display Parameters
            IsServerSupported = True
            IsServerEmptySupported = True
            IsDatabaseSupported = True
            IsDatabaseDiscoverable = True
            IsFileNameSupported = False
            IsIntegratedSecuritySupported = True
            IsIntegratedSecurityByDefault = False
            IsUserNameSupported = True
            IsPasswordSupported = True
            IsPasswordRequired = True
            IsServerNameCaseSensitive = False

            ' Features
            IsSqlDB = True
            IsStoredProcedureSupported = True
            IsSchemaRequired = False
            IsSchemaSupported = True
            IsDatabaseObjectInUppercase = False
            IsDatabaseObjectInLowercase = False
            IsColumnNameInUppercase = False
            IsColumnNameInLowercase = False
            IsHandlers2Supported = False
            ' The subquery replaces specific_name with the routine name from
            ' information_schema.routines, so parameters are listed under the name used to call
            ' the function rather than the internal specific name.
            InformationSchemaObjectParameters = "(SELECT p.specific_schema, r.routine_name AS specific_name, p.ordinal_position, p.parameter_mode, p.parameter_name, p.data_type, p.character_maximum_length, p.numeric_precision, p.numeric_scale FROM information_schema.parameters p INNER JOIN information_schema.routines r ON r.specific_schema = p.specific_schema AND r.specific_name = p.specific_name)"


            FileNameFilter = "All files (*.*)|*.*"

            ' Delimiter for Objects and Parameters
            ObjectNameFormat = """{0}"""
            ' ParameterNameFormat is empty, while CodeParameterFormat writes parameters into SQL
            ' text with a leading colon.
            ParameterNameFormat = ""
            CodeParameterFormat = ":{0}"
            ' The pattern finds :name tokens between delimiters, for example ":id" in "WHERE
            ' id=:id)". Inside the brackets, +-/ is a range from plus to slash, so a comma, minus
            ' or period also counts as a delimiter. A token at the very start or end of the text
            ' has no delimiter on that side and is not matched.
            SqlParameterPattern = "[ (,>+-/*<=](:\w+)[ ),+-/*;\r\n]"

            ' Script Format
            ExecuteProcedureFormat = "SELECT * FROM {0} ({1});" & vbCrLf
            ' Statements in a script are separated by a semicolon, and status lines begin with the
            ' "-- print" marker that GenerateCreateTableSql also writes.
            ScriptBatchTerminator = ";"
            ScriptPrintCommand = "-- print"
            InsertRowFormat = "INSERT INTO {0} ({1}) VALUES ({2});" & vbCrLf
            UpdateRowFormat = "UPDATE {0} SET {1} WHERE {2};" & vbCrLf
            DeleteRowFormat = "DELETE FROM {0} WHERE {1};" & vbCrLf
            ' The total line uses the same "-- print" marker, so running the script treats it as a
            ' comment.
            PrintTotalFormat = "-- print Processed {0} total records;" & vbCrLf

            ' InformationSchemaObjectParameters strings
            InformationSchemaObjectParameterFormatString = " '{0}' as specific_schema, '{1}' as specific_name, {2} as ordinal_position, 'in' as parameter_mode, '{3}' as parameter_name, '{4}' as data_type, 0 + NULL AS character_maximum_length, 0 + NULL AS numeric_precision, 0 + NULL AS numeric_scale, 0 + NULL AS datetime_precision"

            ' Native types are registered first, and the variant type is registered after them.
            RegisterDataTypes()
            RegisterVariantDataType()
        End Sub

    End Class
End Namespace
