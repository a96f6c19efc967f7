' Describes MySQL to the data layer. The constructor sets the connection-string capabilities,
' backtick quoting, the :name parameter syntax and the script formats, then registers the MySQL
' type map before calling RegisterVariantDataType. GenerateCreateTableSql writes a DDL script with
' an optional CREATE SCHEMA, an optional DROP TABLE, the CREATE TABLE with its primary key and an
' optional BEFORE INSERT trigger. Each step is followed by a line starting with the same "--
' print" text that is set as ScriptPrintCommand. GetDesignerIdTypes and GetDesignerTypes return
' candidate MySQL column type strings, either for a key column or for a column of a given
' DbExcelType with its observed length, scale and value range.
Imports System.Globalization
Imports System.Text

Namespace Galtario.Data
    Public Class DbServerMySQL
        Inherits DbServer

        ''' <summary>
        ''' Builds the whole script in one StringBuilder and gathers the key column list in a second
        ''' one while the columns are written. For schema "s", table "t", isNewSchema False,
        ''' isNewTable True and fields id (int, identity, key) and nm (varchar(50)), the result is
        ''' "CREATE TABLE `s`.`t` (", "    `id` int NOT NULL AUTO_INCREMENT,", "    `nm`
        ''' varchar(50),", "  PRIMARY KEY (`id`)", ");", an empty line, "-- print Table s.t has been
        ''' created;" and a final empty line.
        ''' </summary>
        Public Overrides Function GenerateCreateTableSql(ByVal schema As String, ByVal name As String, ByVal isNewSchema As Boolean, ByVal isNewTable As Boolean, ByVal fields As IEnumerable(Of IDbCreateTableFieldInfo), ByVal seed As Integer) As String
            ' Only fields is checked; schema and name go into the text as given, inside backticks.
            If fields Is Nothing Then Throw New ArgumentNullException("fields")

            Dim ddlBuilder As New StringBuilder
            Dim pkBuilder As New StringBuilder

            ' The schema is created ahead of the table so that the CREATE TABLE below can be
            ' placed in it.
            If isNewSchema Then
                ddlBuilder.AppendLine(String.Format(CultureInfo.InvariantCulture, "CREATE SCHEMA `{0}`;", schema))
                ddlBuilder.AppendLine(String.Format(CultureInfo.InvariantCulture, "-- print Schema {0} has been created;", schema))
                ddlBuilder.AppendLine()
            End If

            ' When the table is not new, the existing one is dropped first, so the script
            ' recreates it from the field list.
            If Not isNewTable Then
                ddlBuilder.AppendLine(String.Format(CultureInfo.InvariantCulture, "DROP TABLE `{0}`.`{1}`;", schema, name))
                ddlBuilder.AppendLine(String.Format(CultureInfo.InvariantCulture, "-- print Table {0}.{1} has been dropped;", schema, name))
                ddlBuilder.AppendLine()
            End If

            ddlBuilder.AppendLine(String.Format(CultureInfo.InvariantCulture, "CREATE TABLE `{0}`.`{1}` (", schema, name))

            ' Stays Nothing unless a row-guid column is seen; if several fields are flagged, each
            ' one overwrites it and only the last gets a trigger.
            Dim triggerSql As String = Nothing
            ' Columns appear in the order of the field list. Every column line ends in a comma
            ' because the PRIMARY KEY clause follows; without a key the last comma is removed.
            For Each field As IDbCreateTableFieldInfo In fields
                ' A field with a null or empty name produces no column and is left out of the
                ' primary key as well.
                If Not String.IsNullOrEmpty(field.FieldName) Then
                    ' Identity is tested first, so a field that is both identity and row-guid gets
                    ' AUTO_INCREMENT and no trigger. Key membership is decided separately below,
                    ' whichever branch runs here.
                    If field.IsIdentity Then
                        ddlBuilder.AppendLine(String.Format(CultureInfo.InvariantCulture, "    `{0}` {1} NOT NULL AUTO_INCREMENT,", field.FieldName, field.DataType))
                    ElseIf field.IsRowGuidCol Then
                        ' The trigger puts uuid() into the column when ASCII() of the inserted
                        ' value is 0, which MySQL returns for an empty string. The trigger is
                        ' written after the table because it refers to it, and it starts with a
                        ' line break to sit apart from the preceding print line.
                        triggerSql = vbCrLf & String.Format(CultureInfo.InvariantCulture, "CREATE TRIGGER `{0}`.`before_insert_{1}` BEFORE INSERT ON `{0}`.`{1}` FOR EACH ROW IF ASCII(new.`{2}`)=0 THEN SET new.`{2}` = uuid(); END IF;", schema, name, field.FieldName) & vbCrLf & vbCrLf & String.Format(CultureInfo.InvariantCulture, "-- print Trigger {0}.before_insert_{1} has been created;", schema, name)
                        ddlBuilder.AppendLine(String.Format(CultureInfo.InvariantCulture, "    `{0}` {1} NOT NULL,", field.FieldName, field.DataType))
                    ElseIf field.IsPrimaryKey Then
                        ' Key columns that are neither identity nor row-guid are declared NOT NULL
                        ' here.
                        ddlBuilder.AppendLine(String.Format(CultureInfo.InvariantCulture, "    `{0}` {1} NOT NULL,", field.FieldName, field.DataType))
                    Else
                        ddlBuilder.AppendLine(String.Format(CultureInfo.InvariantCulture, "    `{0}` {1},", field.FieldName, field.DataType))
                    End If
                    ' Key columns are joined in field order, so keys a then b give "`a`, `b`".
                    If field.IsPrimaryKey Then
                        If pkBuilder.Length > 0 Then pkBuilder.Append(", ")
                        pkBuilder.Append(String.Format(CultureInfo.InvariantCulture, "`{0}`", field.FieldName))
                    End If
                End If
            Next
            If pkBuilder.Length > 0 Then
                ddlBuilder.AppendLine(String.Format(CultureInfo.InvariantCulture, "  PRIMARY KEY ({0})", pkBuilder.ToString))
            Else
                RemoveLastColumnComma(ddlBuilder)
            End If
            ddlBuilder.AppendLine(");")
            ddlBuilder.AppendLine()
            ddlBuilder.AppendLine(String.Format(CultureInfo.InvariantCulture, "-- print Table {0}.{1} has been created;", schema, name))
            ' The trigger text comes after the table's print line, so the table exists before the
            ' trigger is created.
            If triggerSql IsNot Nothing Then
                ddlBuilder.AppendLine(triggerSql)
            End If
            ddlBuilder.AppendLine()
            Return ddlBuilder.ToString
        End Function

        ''' <summary>
        ''' Offers only the small integer types and char(36), the width of the text that uuid()
        ''' produces for row-guid keys.
        ''' </summary>
        Public Overrides Function GetDesignerIdTypes() As Object()
            ' return supported DB types for the table PK
            Return New Object() {"smallint (2)", "int (4)", _
                                 "char(36)"}
        End Function

        ''' <summary>
        ''' Chooses from the observed data: dataMaxLength for strings and integers, dataMaxScale for
        ''' doubles, and the minimum and maximum values for integers. An empty array means no type
        ''' can be offered.
        ''' </summary>
        Public Overrides Function GetDesignerTypes(ByVal dataType As DbExcelType, ByVal dataMaxLength As Integer, ByVal dataMaxScale As Integer, ByVal dataMaxValue As Double, ByVal dataMinValue As Double) As Object()
            Select Case dataType
                Case DbExcelType.StringType
                    Dim types As New ArrayList
                    Dim sLength As String = dataMaxLength.ToString("G", CultureInfo.InvariantCulture)
                    ' Integer division equals real division only when the length is a multiple of
                    ' 10. So 30 gives 3 = 3.0 and takes this branch (varchar(30), char(30),
                    ' varchar(50), varchar(255)). 37 gives 3 against 3.7 and falls to the branch
                    ' that lists varchar(255) and varchar(50) before varchar(37) and char(37).
                    If dataMaxLength < 50 AndAlso dataMaxLength \ 10 = dataMaxLength / 10 Then
                        types.AddRange(New String() {"varchar(" & sLength & ")", "char(" & sLength & ")"})
                        types.AddRange(New String() {"varchar(50)", "varchar(255)"})
                    ElseIf dataMaxLength < 255 AndAlso dataMaxLength \ 10 = dataMaxLength / 10 Then
                        types.AddRange(New String() {"varchar(" & sLength & ")"})
                        types.AddRange(New String() {"varchar(255)"})
                    ElseIf dataMaxLength < 50 Then
                        types.AddRange(New String() {"varchar(255)", "varchar(50)"})
                        types.AddRange(New String() {"varchar(" & sLength & ")", "char(" & sLength & ")"})
                    ElseIf dataMaxLength < 255 Then
                        types.AddRange(New String() {"varchar(255)"})
                        types.AddRange(New String() {"varchar(" & sLength & ")"})
                    ElseIf dataMaxLength = 255 Then
                        types.AddRange(New String() {"varchar(255)"})
                    End If
                    ' The three text types are appended for every string length.
                    types.AddRange(New String() {"text", "mediumtext", "longtext"})
                    Return types.ToArray
                Case DbExcelType.GuidType
                    Return New Object() {"char(36)", "varchar(255)"}
                Case DbExcelType.DateTimeType, DbExcelType.DateTimeOffsetType
                    Return New Object() {"datetime (8)", "varchar(255)"}
                Case DbExcelType.DateType
                    Return New Object() {"datetime (8)", "date (3)", "varchar(255)"}
                Case DbExcelType.TimeType
                    Return New Object() {"datetime (8)", "time (3)", "varchar(255)"}
                Case DbExcelType.DoubleType
                    ' A scale up to 2 or up to 4 gets a matching decimal(15,n); a larger scale is
                    ' offered no decimal type at all.
                    If dataMaxScale <= 2 Then
                        Return New Object() {"double (8)", "decimal(15,2)", "varchar(255)"}
                    ElseIf dataMaxScale <= 4 Then
                        Return New Object() {"double (8)", "decimal(15,4)", "varchar(255)"}
                    Else
                        Return New Object() {"double (8)", "varchar(255)"}
                    End If
                Case DbExcelType.IntegerType
                    ' Uses And, so all three tests always run. The values must fit in -128..127
                    ' with dataMaxLength at most 3: a range of 0..100 takes this list, the only
                    ' one that includes tinyint, while a maximum of 200 falls to the smallint
                    ' list.
                    If dataMinValue >= -128 And dataMaxValue <= 127 And dataMaxLength <= 3 Then
                        Return New Object() {"smallint (2)", "int (4)", "bigint (8)", "tinyint (1)", "double (8)", "decimal(15,2) (8)", "varchar(255)"}
                    ElseIf dataMinValue >= -32768 And dataMaxValue <= 32767 And dataMaxLength <= 5 Then
                        Return New Object() {"smallint (2)", "int (4)", "bigint (8)", "double (8)", "decimal(15,2)", "varchar(255)"}
                    ElseIf dataMinValue >= -2147483648.0 And dataMaxValue <= 2147483647.0 And dataMaxLength <= 10 Then
                        Return New Object() {"int (4)", "bigint (8)", "double (8)", "decimal(15,2)", "varchar(255)"}
                    Else
                        Return New Object() {"bigint (8)", "double (8)", "varchar(255)"}
                    End If
                Case DbExcelType.BooleanType
                    ' A boolean can be stored as a true/false set or enum, as tinyint, or as text.
                    Return New Object() {"set('true','false')", "enum('true','false')", "tinyint (1)", "varchar(255)", "char(10)"}
                ' Columns that are not supported and image columns get no candidates.
                Case DbExcelType.NotSupported, DbExcelType.ImageType
                    Return New Object() {}
                Case Else
                    ' Any other DbExcelType is offered the full list of MySQL types known to the
                    ' designer.
                    Return New Object() {"varchar(255)", "varchar(4000)", "varchar(50)", "char(10)", "double (8)", "decimal(15,2) (8)", "smallint (2)", "int (4)", "bigint (8)", "datetime (8)", "date (3)", "time (3)", "timestamp (4)", "char(36)", "text", "mediumtext", "longtext"}
            End Select
        End Function

        ''' <summary>
        ''' Registers each MySQL type name with its DbExcelType and DbType, a type format whose
        ''' placeholders are filled from the column's size values (varchar({1}), decimal({2},{3})),
        ''' a column expression, and value formats. Numbers use a bare {0}, while dates, times and
        ''' strings are wrapped in single quotes.
        ''' </summary>
        Protected Sub RegisterDataTypes()
            DataTypes.IsDataTypeInLowercase = True
            ' ColumnNameFormat is set first because most registrations below pass it as their
            ' column expression, which quotes the name in backticks.
            ColumnNameFormat = "`{0}`"
            Dim parameterFormat As String = "{0}"
            Dim sqlRawValueFormat As String = "'{0}'"
            DataTypes.AddDataType("int", DbExcelType.IntegerType, DbType.Int32, "{0}", ColumnNameFormat, True, parameterFormat, "G")
            DataTypes.AddDataType("tinyint", DbExcelType.IntegerType, DbType.Byte, "{0}", ColumnNameFormat, True, parameterFormat, "G")
            DataTypes.AddDataType("smallint", DbExcelType.IntegerType, DbType.Int16, "{0}", ColumnNameFormat, True, parameterFormat, "G")
            DataTypes.AddDataType("mediumint", DbExcelType.IntegerType, DbType.Int64, "{0}", ColumnNameFormat, True, parameterFormat, "G")
            DataTypes.AddDataType("bigint", DbExcelType.IntegerType, DbType.Int64, "{0}", ColumnNameFormat, True, parameterFormat, "G")
            DataTypes.AddDataType("year", DbExcelType.IntegerType, DbType.Int16, "{0}({2})", ColumnNameFormat, True, parameterFormat, "G")
            DataTypes.AddDataType("bit", DbExcelType.BooleanType, DbType.Boolean, "{0}", ColumnNameFormat, True, parameterFormat, Nothing)

            DataTypes.AddDataType("decimal", DbExcelType.DoubleType, DbType.Decimal, "{0}({2},{3})", ColumnNameFormat, True, parameterFormat, "G")
            DataTypes.AddDataType("float", DbExcelType.DoubleType, DbType.Double, "{0}({2},{3})", ColumnNameFormat, True, parameterFormat, "G")
            DataTypes.AddDataType("double", DbExcelType.DoubleType, DbType.Double, "{0}({2},{3})", ColumnNameFormat, True, parameterFormat, "G")

            ' Time columns are read as a fraction of a day: 12:00:00 gives 43200 seconds, and
            ' 43200/86400 = 0.5.
            DataTypes.AddDataType("time", DbExcelType.TimeType, DbType.Time, "{0}", "1.0000000*TIME_TO_SEC(`{0}`)/86400 AS `{0}`", True, sqlRawValueFormat, "HH:mm:ss")
            DataTypes.AddDataType("date", DbExcelType.DateType, DbType.Date, "{0}", ColumnNameFormat, True, sqlRawValueFormat, "yyyy-MM-dd")
            DataTypes.AddDataType("datetime", DbExcelType.DateTimeType, DbType.DateTime, "{0}", ColumnNameFormat, True, sqlRawValueFormat, "yyyy-MM-dd HH:mm:ss")
            DataTypes.AddDataType("timestamp", DbExcelType.DateTimeType, DbType.DateTime, "{0}", ColumnNameFormat, True, sqlRawValueFormat, "yyyy-MM-dd HH:mm:ss")

            DataTypes.AddDataType("varchar", DbExcelType.StringType, DbType.String, "{0}({1})", ColumnNameFormat, True, sqlRawValueFormat, Nothing)
            DataTypes.AddDataType("char", DbExcelType.StringType, DbType.StringFixedLength, "{0}({1})", ColumnNameFormat, True, sqlRawValueFormat, Nothing)
            DataTypes.AddDataType("tinytext", DbExcelType.StringType, DbType.String, "{0}", ColumnNameFormat, False, sqlRawValueFormat, Nothing)
            ' A text value over 32767 characters comes back as the literal '<...>' instead of its
            ' content, still under the column's own name.
            DataTypes.AddDataType("text", DbExcelType.StringType, DbType.String, "{0}", "CASE WHEN CHAR_LENGTH(`{0}`) > 32767 THEN '<...>' ELSE `{0}` END AS `{0}`", False, sqlRawValueFormat, Nothing)
            DataTypes.AddDataType("mediumtext", DbExcelType.StringType, DbType.String, "{0}", "CASE WHEN CHAR_LENGTH(`{0}`) > 32767 THEN '<...>' ELSE `{0}` END AS `{0}`", False, sqlRawValueFormat, Nothing)
            DataTypes.AddDataType("longtext", DbExcelType.StringType, DbType.String, "{0}", "CASE WHEN CHAR_LENGTH(`{0}`) > 32767 THEN '<...>' ELSE `{0}` END AS `{0}`", False, sqlRawValueFormat, Nothing)
            DataTypes.AddDataType("enum", DbExcelType.StringType, DbType.String, "{0}", ColumnNameFormat, True, sqlRawValueFormat, Nothing)
            DataTypes.AddDataType("set", DbExcelType.StringType, DbType.String, "{0}", ColumnNameFormat, True, sqlRawValueFormat, Nothing)

            ' Blob and binary types get no column expression and no value formats.
            DataTypes.AddDataType("blob", DbExcelType.ImageType, DbType.Binary, "{0}", Nothing, False, Nothing, Nothing)
            DataTypes.AddDataType("tinyblob", DbExcelType.ImageType, DbType.Binary, "{0}", Nothing, False, Nothing, Nothing)
            DataTypes.AddDataType("mediumblob", DbExcelType.ImageType, DbType.Binary, "{0}", Nothing, False, Nothing, Nothing)
            DataTypes.AddDataType("longblob", DbExcelType.ImageType, DbType.Binary, "{0}", Nothing, False, Nothing, Nothing)
            ' Fixed-length binary is registered as NotSupported, while varbinary is registered as
            ' an image type.
            DataTypes.AddDataType("binary", DbExcelType.NotSupported, DbType.Binary, "{0}({1})", Nothing, False, Nothing, Nothing)
            DataTypes.AddDataType("varbinary", DbExcelType.ImageType, DbType.Binary, "{0}({1})", Nothing, False, Nothing, Nothing)

            ' Spatial types are registered as NotSupported, for which GetDesignerTypes offers
            ' nothing.
            DataTypes.AddDataType("geometry", DbExcelType.NotSupported, DbType.Object, "{0}", Nothing, False, Nothing, Nothing)
            DataTypes.AddDataType("point", DbExcelType.NotSupported, DbType.Object, "{0}", Nothing, False, Nothing, Nothing)
            DataTypes.AddDataType("linestring", DbExcelType.NotSupported, DbType.Object, "{0}", Nothing, False, Nothing, Nothing)
            DataTypes.AddDataType("polygon", DbExcelType.NotSupported, DbType.Object, "{0}", Nothing, False, Nothing, Nothing)
            DataTypes.AddDataType("multipoint", DbExcelType.NotSupported, DbType.Object, "{0}", Nothing, False, Nothing, Nothing)
            DataTypes.AddDataType("multilinestring", DbExcelType.NotSupported, DbType.Object, "{0}", Nothing, False, Nothing, Nothing)
            DataTypes.AddDataType("multipolygon", DbExcelType.NotSupported, DbType.Object, "{0}", Nothing, False, Nothing, Nothing)
            DataTypes.AddDataType("geometrycollection", DbExcelType.NotSupported, DbType.Object, "{0}", Nothing, False, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Friend, so instances are created only within the assembly. Sets the base server type,
        ''' then the capabilities and formats, then registers the type map; RegisterVariantDataType
        ''' runs last, after every named type is in place.
        ''' </summary>
        Friend Sub New()
            MyBase.New(DbServerType.MySql)

            MyBase.Name = "MySQL"
            _Queries = New DbServerQueriesMySql
            ' ** Connections
            MyBase.DefaultProvider = Nothing
            ' ** Connection string
            Me.PortDelimiter = ";Port="
            ' ** Connection string capabilities
            Me.IsServerSupported = True
            Me.IsServerEmptySupported = True
            Me.IsDatabaseSupported = True
            Me.IsDatabaseDiscoverable = True
            Me.IsFileNameSupported = False
            Me.IsIntegratedSecuritySupported = False
            Me.IsIntegratedSecurityByDefault = False
            Me.IsUserNameSupported = True
            Me.IsPasswordSupported = True
            Me.IsPasswordRequired = False
            ' ** Database server capabilities
            Me.IsServerNameCaseSensitive = False
            Me.IsSqlDB = True
            Me.IsStoredProcedureSupported = True
            Me.IsSchemaRequired = False
            Me.IsSchemaSupported = True
            ' ** Format of database elements
            Me.IsDatabaseObjectInUppercase = False
            Me.IsDatabaseObjectInLowercase = True
            Me.IsColumnNameInUppercase = False
            Me.IsColumnNameInLowercase = False
            ' ** Options
            Me.IsHandlers2Supported = False
            ' ** Information Schema
            Me.InformationSchemaObjectParameters = Nothing
            ' ** File Selection Dialog
            Me.FileNameFilter = "All files (*.*)|*.*"
            ' ** Formats
            Me.ObjectNameFormat = "`{0}`"
            ' NOTE: Not to be used to access UDTs or DataFileInfoDT
            ' which have to be accessed with default option case
            ' (i.e. as Name, not as "Name" or as NAME)
            Me.ParameterNameFormat = ""
            ' Parameters are written in code as :name, for example ":id".
            Me.CodeParameterFormat = ":{0}"
            ' Captures a :name that is preceded by a space, parenthesis, comma or operator and
            ' followed by a space, parenthesis, comma, operator, semicolon or line break, so
            ' "where id = :id;" yields ":id".
            Me.SqlParameterPattern = "[ (,>+-/*<=](:\w+)[ ),+-/*;\r\n]"
            ' For procedure p with argument list "1, 2" this gives "CALL p (1, 2);" followed by a
            ' line break.
            Me.ExecuteProcedureFormat = "CALL {0} ({1});" & vbCrLf
            ' ** Script format
            Me.ScriptBatchTerminator = ";"
            ' Matches the "-- print" lines that GenerateCreateTableSql emits, which MySQL treats
            ' as comments.
            Me.ScriptPrintCommand = "-- print"
            ' For table t, columns "a, b" and values "1, 'x'" this gives "insert into t (a, b)
            ' values (1, 'x');". Every row statement ends with the ; terminator and a line break.
            Me.InsertRowFormat = "insert into {0} ({1}) values ({2});" & vbCrLf
            Me.UpdateRowFormat = "update {0} set {1} where {2};" & vbCrLf
            Me.DeleteRowFormat = "delete from {0} where {1};" & vbCrLf
            Me.PrintTotalFormat = "-- print Processed {0} total records;" & vbCrLf

            ' Builds one parameter row in the information-schema column layout from five values.
            ' Using 0 + NULL makes the three size columns NULL within a numeric expression.
            Me.InformationSchemaObjectParameterFormatString = " '{0}' AS SPECIFIC_SCHEMA, '{1}' AS SPECIFIC_NAME, {2} AS ORDINAL_POSITION, 'IN' AS PARAMETER_MODE, '{3}' AS PARAMETER_NAME, '{4}' AS DATA_TYPE, 0 + NULL AS CHARACTER_MAXIMUM_LENGTH, 0 + NULL AS NUMERIC_PRECISION, 0 + NULL AS NUMERIC_SCALE"

            ' ** Parameters
            Me._ParamListParser = AddressOf DbMySQL.ParamListParser

            ' ** Data types
            RegisterDataTypes()

            ' ** Register Variant datetype
            Me.RegisterVariantDataType()
        End Sub

    End Class
End Namespace
