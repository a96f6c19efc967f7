' Supplies the NuoDB dialect of a DbServer. The constructor sets its connection capabilities,
' identifier and parameter syntax, and script templates, then registers the column types it knows.
' GenerateCreateTableSql turns field definitions into a script: an optional CREATE SCHEMA, an
' optional DROP TABLE, then CREATE TABLE. The script carries "-- print" lines that match the
' ScriptPrintCommand set in the constructor. GetDesignerTypes and GetDesignerIdTypes offer
' candidate type names for a designer data type, mostly names that RegisterDataTypes also
' registers.
Imports System.Globalization
Imports System.Text

Namespace Galtario.Data
    Public Class DbServerNuoDB
        Inherits DbServer
        ''' <summary>
        '''   Returns a SQL query to create a table
        ''' </summary>
        ''' <param name="schema">Schema name</param>
        ''' <param name="name">Table name</param>
        ''' <param name="isNewSchema">True if the schema should be created</param>
        ''' <param name="isNewTable">True if the table should be created, False if the table should be dropped and recreated</param>
        ''' <param name="fields">Field definitions</param>
        ''' <param name="seed">Identity seed</param>
        ''' <returns>SQL query to create a table</returns>
        Public Overrides Function GenerateCreateTableSql(ByVal schema As String, ByVal name As String,
                                                         ByVal isNewSchema As Boolean, ByVal isNewTable As Boolean,
                                                         ByVal fields As IEnumerable(Of IDbCreateTableFieldInfo), ByVal seed As Integer) As String
            ' Only fields is checked; schema and name go into the script as given, wrapped in
            ' double quotes.
            If (fields Is Nothing) Then
                Throw New ArgumentNullException("fields")
            End If

            Dim sql As New StringBuilder()
            Dim primaryKey As New StringBuilder()
            ' The schema statement is written first so that the DROP and CREATE statements that
            ' follow can refer to a schema created in the same script.
            If (isNewSchema) Then
                sql.AppendLine(String.Format(CultureInfo.InvariantCulture, "CREATE SCHEMA ""{0}"";", schema))
                sql.AppendLine(String.Format(CultureInfo.InvariantCulture, "-- print Schema {0} has been created;", schema))
                sql.AppendLine()
            End If

            ' False means an existing table is being replaced, so its DROP is placed before the
            ' CREATE in the same script.
            If (Not isNewTable) Then
                sql.AppendLine(String.Format(CultureInfo.InvariantCulture, "DROP TABLE ""{0}"".""{1}"";", schema, name))
                sql.AppendLine(String.Format(CultureInfo.InvariantCulture, "-- print Table {0}.{1} has been dropped;", schema, name))
                sql.AppendLine()
            End If

            sql.AppendLine(String.Format(CultureInfo.InvariantCulture, "CREATE TABLE ""{0}"".""{1}"" (", schema, name))
            Dim identity As String = Nothing
            ' Example: an identity key field "id" of type integer and a plain field "name" of type
            ' varchar(50) produce the lines "id" integer NOT NULL GENERATED ALWAYS AS IDENTITY,
            ' then "name" varchar(50), then PRIMARY KEY ("id").
            For Each field As IDbCreateTableFieldInfo In fields
                ' A field with a null or empty name is skipped entirely, so it appears neither as
                ' a column nor in the key list.
                If (Not String.IsNullOrEmpty(field.FieldName)) Then
                    ' Identity is tested before row GUID and key, so a field that is both identity
                    ' and key gets the identity clause here and is still added to the key list by
                    ' the separate test below.
                    If (field.IsIdentity) Then
                        sql.AppendLine(String.Format(CultureInfo.InvariantCulture, "    ""{0}"" {1} NOT NULL GENERATED ALWAYS AS IDENTITY,", field.FieldName, field.DataType))
                    ElseIf (field.IsRowGuidCol) Then
                        sql.AppendLine(String.Format(CultureInfo.InvariantCulture, "    ""{0}"" {1} NOT NULL,", field.FieldName, field.DataType))
                    ElseIf (field.IsPrimaryKey) Then
                        sql.AppendLine(String.Format(CultureInfo.InvariantCulture, "    ""{0}"" {1} NOT NULL,", field.FieldName, field.DataType))
                    Else
                        sql.AppendLine(String.Format(CultureInfo.InvariantCulture, "    ""{0}"" {1},", field.FieldName, field.DataType))
                    End If

                    If (field.IsPrimaryKey) Then
                        If (primaryKey.Length > 0) Then
                            primaryKey.Append(", ")
                        End If
                        ' Key columns are joined with ", ", so key fields "a" then "b" give the
                        ' clause PRIMARY KEY ("a", "b").
                        primaryKey.Append(String.Format(CultureInfo.InvariantCulture, """{0}""", field.FieldName))
                    End If
                End If
            Next

            ' Each column line above ends with a comma, so this clause closes the column list, or
            ' the last comma is dropped when no key column is given. Key columns appear in the
            ' order the fields were supplied.
            If (primaryKey.Length > 0) Then
                sql.AppendLine(String.Format(CultureInfo.InvariantCulture, "  PRIMARY KEY ({0})", primaryKey.ToString()))
            Else
                RemoveLastColumnComma(sql)
            End If
            sql.AppendLine(");")
            sql.AppendLine()
            sql.AppendLine(String.Format(CultureInfo.InvariantCulture, "-- print Table {0}.{1} has been created;", schema, name))
            If (identity IsNot Nothing) Then
                sql.AppendLine(identity)
            End If
            sql.AppendLine()
            Return sql.ToString()
        End Function

        ''' <summary>
        '''   Returns a list of data types for primary key identity field
        ''' </summary>
        Public Overrides Function GetDesignerIdTypes() As Object()
            ' Integer types are listed from narrowest to widest.
            Return New Object() {"smallint", "integer", "bigint"}
        End Function

        ''' <summary>
        '''   Returns a list of data types for a specified designer data type
        ''' </summary>
        ''' <param name="dataType">Designer data type</param>
        ''' <param name="dataMaxLength">Maximum data length</param>
        ''' <param name="dataMaxScale">Maximum places after the comma</param>
        ''' <param name="dataMaxValue">Maximum value</param>
        ''' <param name="dataMinValue">Minimum value</param>
        ''' <returns>List of data types</returns>
        Public Overrides Function GetDesignerTypes(ByVal dataType As DbExcelType, ByVal dataMaxLength As Integer, ByVal dataMaxScale As Integer,
                                                   ByVal dataMaxValue As Double, ByVal dataMinValue As Double) As Object()
            Select Case dataType
                Case DbExcelType.StringType
                    Dim list As New ArrayList()
                    ' Invariant "G" formatting keeps the length as plain digits, with no
                    ' culture-specific grouping, inside type names such as varchar(30).
                    Dim length As String = dataMaxLength.ToString("G", CultureInfo.InvariantCulture)
                    ' Integer division and floating division agree only for multiples of 10. For
                    ' example, 30 gives 3 and 3.0 and takes this branch, while 35 gives 3 and 3.5
                    ' and falls through.
                    If (dataMaxLength < 50 AndAlso dataMaxLength \ 10 = (dataMaxLength / 10)) Then
                        list.AddRange(New String() {"varchar(" & length & ")", "char(" & length & ")"})
                        list.AddRange(New String() {"varchar(50)", "varchar(255)"})
                    ElseIf (dataMaxLength < 255 AndAlso dataMaxLength \ 10 = (dataMaxLength / 10)) Then
                        ' Example: a length of 120 gives varchar(120) followed by varchar(255).
                        list.AddRange(New String() {"varchar(" & length & ")"})
                        list.AddRange(New String() {"varchar(255)"})
                    ElseIf (dataMaxLength < 50) Then
                        ' Lengths under 50 that are not multiples of 10 put the standard sizes
                        ' first. For example, 37 gives varchar(255), varchar(50), varchar(37),
                        ' char(37).
                        list.AddRange(New String() {"varchar(255)", "varchar(50)"})
                        list.AddRange(New String() {"varchar(" & length & ")", "char(" & length & ")"})
                    ElseIf (dataMaxLength < 255) Then
                        ' Example: a length of 123 gives varchar(255) followed by varchar(123).
                        list.AddRange(New String() {"varchar(255)"})
                        list.AddRange(New String() {"varchar(" & length & ")"})
                    ElseIf (dataMaxLength = 255) Then
                        ' No sized varchar is offered above 255, so longer data gets only the two
                        ' unbounded types appended below.
                        list.AddRange(New String() {"varchar(255)"})
                    End If

                    ' Every string case ends with these two types, whatever the length was.
                    list.AddRange(New String() {"clob", "string"})
                    Return list.ToArray()

                Case DbExcelType.GuidType
                    Return New Object() {"char(36)", "varchar(255)"}

                Case DbExcelType.DateTimeType, DbExcelType.DateTimeOffsetType
                    Return New Object() {"timestamp", "varchar(255)"}

                Case DbExcelType.DateType
                    Return New Object() {"timestamp", "date", "varchar(255)"}

                Case DbExcelType.TimeType
                    Return New Object() {"timestamp", "time", "time(3)", "varchar(255)"}

                Case DbExcelType.DoubleType
                    ' Scale picks the decimal size. A scale of 2 or less gives decimal(15,2), 3 or
                    ' 4 gives decimal(15,4), and anything larger offers no decimal at all.
                    If (dataMaxScale <= 2) Then
                        Return New Object() {"double", "decimal(15,2)", "varchar(255)", "nvarchar(255)"}
                    ElseIf (dataMaxScale <= 4) Then
                        Return New Object() {"double", "decimal(15,4)", "varchar(255)", "nvarchar(255)"}
                    Else
                        Return New Object() {"double", "varchar(255)", "nvarchar(255)"}
                    End If

                Case DbExcelType.IntegerType
                    ' All three bounds must hold. For example, minimum 0, maximum 1000 and 4
                    ' digits fails here and matches the next branch, while 11 digits reaches the
                    ' bigint-only list.
                    If (dataMinValue >= (-128) And dataMaxValue <= 127 And dataMaxLength <= 3) Then
                        Return New Object() {"smallint", "integer", "bigint", "double",
                                             "decimal(15,2)", "varchar(255)"}
                    ElseIf (dataMinValue >= (-32768) And dataMaxValue <= 32767 And dataMaxLength <= 5) Then
                        Return New Object() {"smallint", "integer", "bigint", "double",
                                             "decimal(15,2)", "varchar(255)"}
                    ElseIf (dataMinValue >= (-2147483648) And dataMaxValue <= 2147483647 And dataMaxLength <= 10) Then
                        Return New Object() {"integer", "bigint", "double",
                                             "decimal(15,2)", "varchar(255)"}
                    Else
                        ' Values outside the 32-bit range, or longer than 10 characters, are
                        ' offered only bigint, double and text, with no decimal option.
                        Return New Object() {"bigint", "double", "varchar(255)"}
                    End If

                Case DbExcelType.BooleanType
                    Return New Object() {"boolean", "varchar(255)", "char(10)"}

                ' An empty array leaves the designer no type to choose for these kinds.
                Case DbExcelType.NotSupported, DbExcelType.ImageType
                    Return New Object() {}

                Case Else
                    ' Any other designer type gets the full catalogue of types used above.
                    Return New Object() {"varchar(255)", "varchar(4000)", "varchar(50)", "char(10)", "double", "decimal(15,2)",
                                         "smallint", "integer", "bigint", "timestamp", "date", "time", "time(3)",
                                         "char(36)", "clob", "string"}
            End Select
        End Function

        ''' <summary>
        '''   Register data types
        ''' </summary>
        Protected Sub RegisterDataTypes()
            ' This is set before any type is added, so every entry below is registered with the
            ' flag already in place.
            DataTypes.IsDataTypeInLowercase = True

            ' The column format is assigned here, before it is passed as an argument to the
            ' AddDataType calls below.
            ColumnNameFormat = """{0}"""
            ' Numeric and boolean values are written bare, while dates, times and strings use the
            ' quoted format and are enclosed in single quotes.
            Dim integerValueFormat As String = "{0}"
            Dim quotesValueFormat As String = "'{0}'"
            '
            ' integer
            '
            DataTypes.AddDataType("integer", DbExcelType.IntegerType, DbType.Int32,
                                  "{0}", ColumnNameFormat, True, integerValueFormat, "G")
            ' Each integer entry uses the "G" .NET number format and the bare value format.
            DataTypes.AddDataType("smallint", DbExcelType.IntegerType, DbType.Int16,
                                  "{0}", ColumnNameFormat, True, integerValueFormat, "G")
            DataTypes.AddDataType("bigint", DbExcelType.IntegerType, DbType.Int64,
                                  "{0}", ColumnNameFormat, True, integerValueFormat, "G")
            DataTypes.AddDataType("boolean", DbExcelType.BooleanType, DbType.Boolean,
                                  "{0}", ColumnNameFormat, True, integerValueFormat, Nothing)
            DataTypes.AddDataType("float", DbExcelType.DoubleType, DbType.Double,
                                  "{0}", ColumnNameFormat, True, integerValueFormat, "G")
            DataTypes.AddDataType("double", DbExcelType.DoubleType, DbType.Double,
                                  "{0}", ColumnNameFormat, True, integerValueFormat, "G")
            ' The number, numeric and decimal entries use a type template with {2} and {3} slots,
            ' where the other numeric types use only {0}.
            DataTypes.AddDataType("number", DbExcelType.DoubleType, DbType.Decimal,
                                  "{0}({2},{3})", ColumnNameFormat, True, integerValueFormat, "G")
            DataTypes.AddDataType("numeric", DbExcelType.DoubleType, DbType.Decimal,
                                  "{0}({2},{3})", ColumnNameFormat, True, integerValueFormat, "G")
            DataTypes.AddDataType("decimal", DbExcelType.DoubleType, DbType.Decimal,
                                  "{0}({2},{3})", ColumnNameFormat, True, integerValueFormat, "G")
            '
            ' time
            '
            DataTypes.AddDataType("time", DbExcelType.TimeType, DbType.Time,
                                  "{0}({3})", "CAST(""{0}"" AS TIMESTAMP) AS ""{0}""", True, quotesValueFormat, "HH:mm:ss")
            ' Unlike plain time, which is cast to TIMESTAMP, time(1) through time(9) are read back
            ' as VARCHAR(255) under the same name and use a seven-digit fractional-second format.
            DataTypes.AddDataType("time(1)", DbExcelType.TimeType, DbType.Time,
                                  "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, quotesValueFormat, "HH:mm:ss.fffffff")
            DataTypes.AddDataType("time(2)", DbExcelType.TimeType, DbType.Time,
                                  "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, quotesValueFormat, "HH:mm:ss.fffffff")
            DataTypes.AddDataType("time(3)", DbExcelType.TimeType, DbType.Time,
                                  "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, quotesValueFormat, "HH:mm:ss.fffffff")
            DataTypes.AddDataType("time(4)", DbExcelType.TimeType, DbType.Time,
                                  "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, quotesValueFormat, "HH:mm:ss.fffffff")
            DataTypes.AddDataType("time(5)", DbExcelType.TimeType, DbType.Time,
                                  "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, quotesValueFormat, "HH:mm:ss.fffffff")
            DataTypes.AddDataType("time(6)", DbExcelType.TimeType, DbType.Time,
                                  "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, quotesValueFormat, "HH:mm:ss.fffffff")
            DataTypes.AddDataType("time(7)", DbExcelType.TimeType, DbType.Time,
                                  "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, quotesValueFormat, "HH:mm:ss.fffffff")
            DataTypes.AddDataType("time(8)", DbExcelType.TimeType, DbType.Time,
                                  "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, quotesValueFormat, "HH:mm:ss.fffffff")
            DataTypes.AddDataType("time(9)", DbExcelType.TimeType, DbType.Time,
                                  "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, quotesValueFormat, "HH:mm:ss.fffffff")
            '
            ' date
            '
            DataTypes.AddDataType("date", DbExcelType.DateType, DbType.Date,
                                  "{0}", ColumnNameFormat, True, quotesValueFormat, "yyyy-MM-dd")

            '
            ' timestamp
            '
            DataTypes.AddDataType("timestamp", DbExcelType.DateTimeType, DbType.DateTime,
                                  "{0}({3})", ColumnNameFormat, True, quotesValueFormat, "yyyy-MM-dd HH:mm:ss")
            ' timestamp(6) keeps the plain column format and a whole-second value format. The
            ' other precisions below are cast to VARCHAR(255) and use seven fractional digits.
            DataTypes.AddDataType("timestamp(6)", DbExcelType.DateTimeType, DbType.DateTime,
                                  "{0}", ColumnNameFormat, True, quotesValueFormat, "yyyy-MM-dd HH:mm:ss")
            DataTypes.AddDataType("timestamp(1)", DbExcelType.DateTimeType, DbType.DateTime,
                                  "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, quotesValueFormat, "yyyy-MM-dd HH:mm:ss.fffffff")
            DataTypes.AddDataType("timestamp(2)", DbExcelType.DateTimeType, DbType.DateTime,
                                  "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, quotesValueFormat, "yyyy-MM-dd HH:mm:ss.fffffff")
            DataTypes.AddDataType("timestamp(3)", DbExcelType.DateTimeType, DbType.DateTime,
                                  "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, quotesValueFormat, "yyyy-MM-dd HH:mm:ss.fffffff")
            DataTypes.AddDataType("timestamp(4)", DbExcelType.DateTimeType, DbType.DateTime,
                                  "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, quotesValueFormat, "yyyy-MM-dd HH:mm:ss.fffffff")
            DataTypes.AddDataType("timestamp(5)", DbExcelType.DateTimeType, DbType.DateTime,
                                  "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, quotesValueFormat, "yyyy-MM-dd HH:mm:ss.fffffff")
            DataTypes.AddDataType("timestamp(7)", DbExcelType.DateTimeType, DbType.DateTime,
                                  "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, quotesValueFormat, "yyyy-MM-dd HH:mm:ss.fffffff")
            DataTypes.AddDataType("timestamp(8)", DbExcelType.DateTimeType, DbType.DateTime,
                                  "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, quotesValueFormat, "yyyy-MM-dd HH:mm:ss.fffffff")
            DataTypes.AddDataType("timestamp(9)", DbExcelType.DateTimeType, DbType.DateTime,
                                  "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, quotesValueFormat, "yyyy-MM-dd HH:mm:ss.fffffff")
            '
            ' String
            '
            DataTypes.AddDataType("varchar", DbExcelType.StringType, DbType.String,
                                  "{0}({1})", ColumnNameFormat, True, quotesValueFormat, Nothing)
            ' The sized string types use a "{0}({1})" template, while string, text, clob and enum
            ' use "{0}" alone.
            DataTypes.AddDataType("nvarchar", DbExcelType.StringType, DbType.String,
                                  "{0}({1})", ColumnNameFormat, True, quotesValueFormat, Nothing)
            DataTypes.AddDataType("char", DbExcelType.StringType, DbType.StringFixedLength,
                                  "{0}({1})", ColumnNameFormat, True, quotesValueFormat, Nothing)
            DataTypes.AddDataType("nchar", DbExcelType.StringType, DbType.StringFixedLength,
                                  "{0}({1})", ColumnNameFormat, True, quotesValueFormat, Nothing)
            ' When read back, any value longer than 32767 characters is replaced by the literal
            ' '<...>', and the column keeps its own name as an alias.
            DataTypes.AddDataType("string", DbExcelType.StringType, DbType.String,
                                  "{0}", "CASE WHEN LENGTH(""{0}"") > 32767 THEN '<...>' ELSE ""{0}"" END AS ""{0}""", True, quotesValueFormat, Nothing)
            DataTypes.AddDataType("text", DbExcelType.StringType, DbType.String,
                                  "{0}", "CASE WHEN LENGTH(""{0}"") > 32767 THEN '<...>' ELSE ""{0}"" END AS ""{0}""", False, quotesValueFormat, Nothing)
            DataTypes.AddDataType("clob", DbExcelType.StringType, DbType.String,
                                  "{0}", "CASE WHEN LENGTH(""{0}"") > 32767 THEN '<...>' ELSE ""{0}"" END AS ""{0}""", False, quotesValueFormat, Nothing)
            DataTypes.AddDataType("enum", DbExcelType.StringType, DbType.String,
                                  "{0}", ColumnNameFormat, True, quotesValueFormat, Nothing)
            '
            ' Blob
            '
            DataTypes.AddDataType("blob", DbExcelType.ImageType, DbType.Binary,
                                  "{0}", Nothing, False, Nothing, Nothing)
            ' The binary entries pass Nothing for both the column and value formats. binary is
            ' marked NotSupported and the others ImageType, and GetDesignerTypes returns no
            ' choices for either kind.
            DataTypes.AddDataType("binary", DbExcelType.NotSupported, DbType.Binary,
                                  "{0}({1})", Nothing, False, Nothing, Nothing)
            DataTypes.AddDataType("binary varying", DbExcelType.ImageType, DbType.Binary,
                                  "{0}({1})", Nothing, False, Nothing, Nothing)
            DataTypes.AddDataType("varbinary", DbExcelType.ImageType, DbType.Binary,
                                  "{0}({1})", Nothing, False, Nothing, Nothing)
        End Sub


        ''' <summary>
        '''   Constructor
        ''' </summary>
        Friend Sub New()
            ' The base class receives the NuoDB server type before any of the properties below are
            ' assigned.
            MyBase.New(DbServerType.NuoDB)
            Name = "NuoDB"
            _Queries = New DbServerQueriesNuoDB()
            DefaultProvider = Nothing
            PortDelimiter = ":"

            IsServerSupported = True
            IsServerEmptySupported = True
            IsDatabaseSupported = True
            ' A database must be named, because none can be discovered, and a password is required
            ' as well.
            IsDatabaseDiscoverable = False
            IsFileNameSupported = False
            IsIntegratedSecuritySupported = False
            IsIntegratedSecurityByDefault = False
            IsUserNameSupported = True
            IsPasswordSupported = True
            IsPasswordRequired = True
            IsServerNameCaseSensitive = False
            IsSqlDB = True

            IsStoredProcedureSupported = True
            IsSchemaRequired = False
            IsSchemaSupported = True
            IsDatabaseObjectInUppercase = False
            IsDatabaseObjectInLowercase = False
            IsColumnNameInUppercase = False
            IsColumnNameInLowercase = False
            IsHandlers2Supported = False
            ' Procedure parameter metadata is read from this system table.
            InformationSchemaObjectParameters = "SYSTEM.PROCEDURECOLUMNS"

            FileNameFilter = "All files (*.*)|*.*"
            ObjectNameFormat = """{0}"""
            ' Parameter names get no decoration in SQL, while code-side parameters take the
            ' ":name" form.
            ParameterNameFormat = ""
            CodeParameterFormat = ":{0}"
            ' The capture group takes a colon-prefixed word that follows a space, parenthesis,
            ' comma or operator and is followed by a similar delimiter. For example, "WHERE id =
            ' :id;" captures ":id".
            SqlParameterPattern = "[ (,>+-/*<=](:\w+)[ ),+-/*;\r\n]"
            ' {0} is the procedure and {1} the argument list, giving for example CALL p (1, 2);
            ' followed by a newline.
            ExecuteProcedureFormat = "CALL {0} ({1});" & vbNewLine
            ScriptBatchTerminator = ";"
            ' This prefix matches the "-- print" lines that GenerateCreateTableSql and
            ' PrintTotalFormat write into scripts.
            ScriptPrintCommand = "-- print"

            ' Each row template ends with the ";" batch terminator and a newline, so generated
            ' rows can be concatenated directly into a script.
            InsertRowFormat = "INSERT INTO {0} ({1}) VALUES ({2});" & vbNewLine
            UpdateRowFormat = "UPDATE {0} SET {1} WHERE {2};" & vbNewLine
            DeleteRowFormat = "DELETE FROM {0} WHERE {1};" & vbNewLine
            PrintTotalFormat = "-- print Processed {0} total records;" & vbNewLine
            ' Builds one SELECT row describing an input parameter. Adding NULL to 0 yields a
            ' numeric NULL for length, precision and scale, and PARAMETER_MODE is always 'IN'.
            InformationSchemaObjectParameterFormatString =
                " '{0}' AS SCHEMA, '{1}' AS PROCEDURENAME, {2} AS ORDINAL, 'IN' AS PARAMETER_MODE" &
                ", '{3}' AS NAME, '{4}' AS DATATYPENAME, 0 + NULL AS LENGTH, 0 + NULL AS PRECISION, 0 + NULL AS SCALE"

            ' The fixed types are registered first, then the variant data type.
            RegisterDataTypes()
            RegisterVariantDataType()
        End Sub
    End Class
End Namespace
