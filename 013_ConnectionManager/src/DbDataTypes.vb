' Maps database type names to DbDataTypeProperties entries for one server and turns cell values
' into SQL literal text. AddDataType fills two registries: one keyed by type name, compared
' case-insensitively, and one keyed by the first excel type registered. The GetDataTypeProperties
' overloads resolve a type by name, by name plus length, precision and scale, or by excel type.
' They return a registered entry, a clone with a changed select format, or a fallback identity
' entry. ExcelValueToSqlValue formats a value according to the entry's ExcelType; when parsing
' fails it falls back to ExcelValueToSqlValueByType, which picks an entry from the value itself.
' The file also holds an exception for unsupported server or provider types and a shared holder
' for the last execution status and message.
Imports System.Globalization
Imports System.Text
Namespace Galtario.Data

Public Class DbDataTypes
  ''' <summary>
  ''' Owning server; its ServerType drives the server-specific branches in guid lookup, guid
  ''' suitability and value formatting.
  ''' </summary>
  Private Server As DbServer

  Friend Sub New(server As DbServer)
    Me.Server = server
  End Sub

  ''' <summary>
  ''' Read only inside AddDataType, so it must be set before types are registered; when both flags
  ''' are set, uppercase wins.
  ''' </summary>
  Friend Property IsDataTypeInUppercase() As Boolean

  Friend Property IsDataTypeInLowercase() As Boolean

  ''' <summary>
  ''' Holds the first entry registered for each excel type, because AddDataType never overwrites an
  ''' existing key.
  ''' </summary>
  Private ValueDataTypeDictionary As New Dictionary(Of DbExcelType, DbDataTypeProperties)()
  ''' <summary>
  ''' Compared case-insensitively, so lookups match whatever casing the flags forced; registering
  ''' the same name again replaces the earlier entry.
  ''' </summary>
  Private _DataTypeDictionary As New Dictionary(Of String, DbDataTypeProperties)(StringComparer.OrdinalIgnoreCase)
  Friend ReadOnly Property DataTypeDictionary() As Dictionary(Of String, DbDataTypeProperties)
    Get
      Return _DataTypeDictionary
    End Get
  End Property

  ''' <summary>
  ''' Passes a MaxSelectLength of 0, which turns off the length-based select format switch in the
  ''' four-argument lookup.
  ''' </summary>
  Friend Sub AddDataType(dataType As String, excelType As DbExcelType, dbType As DbType, dataTypeNameFormat As String,
    selectFieldFormat As String, isWhereSuitable As Boolean, sqlValueFormat As String, toStringFormat As String)
    AddDataType(dataType, excelType, dbType, dataTypeNameFormat, selectFieldFormat, isWhereSuitable, sqlValueFormat,
      toStringFormat, 0, Nothing)
  End Sub

  Friend Sub AddDataType(dataType As String, excelType As DbExcelType, dbType As DbType, dataTypeNameFormat As String,
    selectFieldFormat As String, isWhereSuitable As Boolean, sqlValueFormat As String, toStringFormat As String,
    maxSelectLength As Integer, maxSelectFieldFormat As String)
    ' Normalizes the name before it becomes a key and before it is stored in the entry's DataType.
    If Me.IsDataTypeInUppercase Then
      dataType = dataType.ToUpperInvariant()
    ElseIf Me.IsDataTypeInLowercase Then
      dataType = dataType.ToLowerInvariant()
    End If
    Dim dataTypeProperties = New DbDataTypeProperties(dataType, excelType, dbType, dataTypeNameFormat, selectFieldFormat,
      isWhereSuitable, sqlValueFormat, toStringFormat, maxSelectLength, maxSelectFieldFormat)
    ' Name keys overwrite, so the last registration of a name wins.
    DataTypeDictionary(dataType) = dataTypeProperties
    ' Excel-type keys keep the first registration, so the earliest type added for an excel type
    ' becomes its default.
    If Not ValueDataTypeDictionary.ContainsKey(excelType) Then
      ValueDataTypeDictionary(excelType) = dataTypeProperties
    End If
  End Sub

  ''' <summary>
  ''' An empty name resolves as "variant". An unknown name gets a fresh identity entry with format
  ''' "{0}", DbType.Object, ExcelType Unknown and MaxSelectLength -1, which is never cached.
  ''' </summary>
  Public Function GetDataTypeProperties(dataType As String, maxLength As String, precision As String,
    scale As String) As DbDataTypeProperties
    If String.IsNullOrEmpty(dataType) Then
      dataType = "variant"
    End If
    Dim dataTypeProperties As DbDataTypeProperties = Nothing
    If Not _DataTypeDictionary.TryGetValue(dataType, dataTypeProperties) Then
      'use default identity handler
      Return New DbDataTypeProperties(dataType, DbExcelType.Unknown, DbType.Object, "{0}", Nothing, False, Nothing,
        Nothing, -1, Nothing)
    Else
      ' If the base entry formats to a different full name that is registered on its own, that
      ' more specific entry replaces the base one.
      Dim dataTypeName As String = dataTypeProperties.FormatDataType(maxLength, precision, scale)
      If Not String.Equals(dataType, dataTypeName, StringComparison.OrdinalIgnoreCase) Then
        Dim formattedTypeProperties As DbDataTypeProperties = Nothing
        If _DataTypeDictionary.TryGetValue(dataTypeName, formattedTypeProperties) Then
          dataTypeProperties = formattedTypeProperties
        End If
      End If
      Dim fieldLength As Integer
      ' Example: MaxSelectLength 4000 and maxLength "8000" gives 8000 > 4000, so a clone uses
      ' MaxSelectFieldFormat. A non-numeric maxLength fails TryParse and keeps the normal format.
      If dataTypeProperties.MaxSelectLength > 0 AndAlso Int32.TryParse(maxLength, fieldLength) AndAlso
          fieldLength > dataTypeProperties.MaxSelectLength Then
        ' Cloning keeps the shared registry entry unchanged for other columns.
        dataTypeProperties = dataTypeProperties.Clone()
        dataTypeProperties.SelectFieldFormat = dataTypeProperties.MaxSelectFieldFormat
      End If
      Return dataTypeProperties
    End If
  End Function

  ''' <summary>
  ''' Resolves a full declaration such as "varchar(50)": first as an exact key, then by the trimmed
  ''' text before the first "(", here "varchar". A null or empty name returns Nothing, unlike the
  ''' other name overload.
  ''' </summary>
  Public Function GetDataTypeProperties(dataType As String) As DbDataTypeProperties
    If String.IsNullOrEmpty(dataType) Then
      Return Nothing
    End If
    Dim dataTypeProperties As DbDataTypeProperties = Nothing
    If _DataTypeDictionary.TryGetValue(dataType, dataTypeProperties) Then
      Return dataTypeProperties
    End If
    Dim propertiesIndex As Integer = dataType.IndexOf("("c)
    ' The index must be above 0, so text starting with "(" skips this step and gets the identity
    ' entry.
    If propertiesIndex > 0 AndAlso
        _DataTypeDictionary.TryGetValue(dataType.Substring(0, dataType.IndexOf("("c)).Trim(), dataTypeProperties) Then
      Return dataTypeProperties
    End If
    'use default identity handler
    Return New DbDataTypeProperties(dataType, DbExcelType.Unknown, DbType.Object, "{0}", Nothing, False, Nothing, Nothing,
      -1, Nothing)
  End Function

  ''' <summary>
  ''' Returns the default entry for an excel type. Date, time and offset types fall back to the
  ''' DateTimeType registration. Guids map to per-server storage types.
  ''' </summary>
  Public Function GetDataTypeProperties(valueType As DbExcelType) As DbDataTypeProperties
    Dim propertiesValue As DbDataTypeProperties = Nothing
    If ValueDataTypeDictionary.TryGetValue(valueType, propertiesValue) Then
      Return propertiesValue
    End If
    Select Case valueType
      Case DbExcelType.DateTimeType, DbExcelType.DateType, DbExcelType.TimeType, DbExcelType.DateTimeOffsetType
        If ValueDataTypeDictionary.TryGetValue(DbExcelType.DateTimeType, propertiesValue) Then
          Return propertiesValue
        End If
      Case DbExcelType.GuidType
        ' These choices match IsGuidSuitable: Oracle RAW 16, DB2 CHARACTER 36, MySql CHAR 36. They
        ' go through the length-aware lookup, so a max select length still applies.
        Select Case Server.ServerType
          Case DbServerType.Oracle
            Return GetDataTypeProperties("RAW", "16", Nothing, Nothing)
          Case DbServerType.DB2
            Return GetDataTypeProperties("CHARACTER", "36", Nothing, Nothing)
          Case DbServerType.MySql
            Return GetDataTypeProperties("CHAR", "36", Nothing, Nothing)
        End Select
    End Select
    ' Anything still unresolved gets an identity entry with an empty type name.
    If propertiesValue Is Nothing Then
      Return New DbDataTypeProperties("", DbExcelType.Unknown, DbType.Object, "{0}", Nothing, False, Nothing, Nothing,
        -1, Nothing)
    Else
      Return propertiesValue
    End If
  End Function

  'database driver specific fixing
  Public Shared Function GetDataTypeProperties(provider As DbProvider, dataType As String, maxLength As String,
    precision As String, scale As String) As DbDataTypeProperties
    ' A null provider gives Nothing. Otherwise the server resolves the type, and driver-specific
    ' changes are made on clones so registry entries stay untouched.
    If provider Is Nothing Then
      Return Nothing
    End If
    Dim dataTypeInfo = provider.Server.DataTypes.GetDataTypeProperties(dataType, maxLength, precision, scale)
    ' Empty names return the base result before any adjustment, which also keeps the
    ' ToUpperInvariant call below away from a null name.
    If String.IsNullOrEmpty(dataType) Then
      Return dataTypeInfo
    End If
    Select Case provider.ProviderType
      Case DbProviderType.SqlServerOdbc10, DbProviderType.SqlServerOdbc11
        ' For the SQL Server ODBC providers, values longer than 32767 characters are read as the
        ' text '<...>', and shorter ones are cast to TEXT or NTEXT. The match is an ordinal,
        ' case-sensitive comparison on the format string.
        If dataTypeInfo.DataTypeNameFormat = "varchar(max)" Then
          dataTypeInfo = dataTypeInfo.Clone()
          dataTypeInfo.SelectFieldFormat = "CASE WHEN LEN([{0}]) > 32767 THEN '<...>' ELSE " &
            "CAST([{0}] AS TEXT) END AS [{0}]"
        ElseIf dataTypeInfo.DataTypeNameFormat = "nvarchar(max)" Then
          dataTypeInfo = dataTypeInfo.Clone()
          dataTypeInfo.SelectFieldFormat = "CASE WHEN LEN([{0}]) > 32767 THEN '<...>' ELSE " &
            "CAST([{0}] AS NTEXT) END AS [{0}]"
        ElseIf dataTypeInfo.DataType = "xml" Then
          dataTypeInfo = dataTypeInfo.Clone()
          dataTypeInfo.SelectFieldFormat = "CASE WHEN LEN(CAST([{0}] AS NVARCHAR(MAX))) > 32767 THEN '<...>' ELSE " &
            "CAST(CAST([{0}] AS NVARCHAR(MAX)) AS NTEXT) END AS [{0}]"
        End If
      Case DbProviderType.DB2OleDbMS
        ' The DB2 OLE DB provider matches the name case-insensitively here, whatever casing the
        ' registry used.
        Select Case dataType.ToUpperInvariant()
          Case "DECIMAL"
            dataTypeInfo = dataTypeInfo.Clone()
            ' DECIMAL columns are read as DECFLOAT(16) instead.
            dataTypeInfo.SelectFieldFormat = "CAST(""{0}"" AS DECFLOAT(16)) AS ""{0}"""
          Case "CHARACTER", "VARCHAR", "GRAPHIC", "VARGRAPHIC"
            dataTypeInfo = dataTypeInfo.Clone()
            ' Character and graphic columns are marked NotSupported while keeping their select
            ' format.
            dataTypeInfo.ExcelType = DbExcelType.NotSupported
          Case "CLOB"
            dataTypeInfo = dataTypeInfo.Clone()
            dataTypeInfo.ExcelType = DbExcelType.NotSupported
            Dim fieldLength As Integer
            ' Example: maxLength "1000" reads as CAST AS VARCHAR(1000). "40000", "32672" or
            ' non-numeric text use the CASE form, where values over 32672 octets become '<...>'.
            If Integer.TryParse(maxLength, fieldLength) AndAlso fieldLength > 0 AndAlso fieldLength < 32672 Then
              dataTypeInfo.SelectFieldFormat = "CAST(""{0}"" AS VARCHAR(" & maxLength & ")) AS ""{0}"""
            Else
              dataTypeInfo.SelectFieldFormat = "CASE WHEN CHARACTER_LENGTH(""{0}"", OCTETS) > 32672 THEN " &
                "'<...>' ELSE CAST(""{0}"" AS VARCHAR(32672)) END AS ""{0}"""
            End If
          Case "DBCLOB"
            dataTypeInfo = dataTypeInfo.Clone()
            dataTypeInfo.ExcelType = DbExcelType.NotSupported
            Dim fieldLength As Integer
            ' Same scheme for DBCLOB, with a 16336 limit counted in CODEUNITS16 and VARGRAPHIC
            ' casts.
            If Integer.TryParse(maxLength, fieldLength) AndAlso fieldLength > 0 AndAlso fieldLength < 16336 Then
              dataTypeInfo.SelectFieldFormat = "CAST(""{0}"" AS VARGRAPHIC(" & maxLength & ")) AS ""{0}"""
            Else
              dataTypeInfo.SelectFieldFormat = "CASE WHEN CHARACTER_LENGTH(""{0}"", CODEUNITS16) > 16336 THEN " &
                "'<...>' ELSE CAST(""{0}"" AS VARGRAPHIC(16336)) END AS ""{0}"""
            End If
          ' Long types have no usable length here, so they always use the capped CASE form.
          Case "LONG VARCHAR"
            dataTypeInfo = dataTypeInfo.Clone()
            dataTypeInfo.ExcelType = DbExcelType.NotSupported
            dataTypeInfo.SelectFieldFormat = "CASE WHEN CHARACTER_LENGTH(""{0}"", OCTETS) > 32672 THEN " &
              "'<...>' ELSE CAST(""{0}"" AS VARCHAR(32672)) END AS ""{0}"""
          Case "LONG VARGRAPHIC"
            dataTypeInfo = dataTypeInfo.Clone()
            dataTypeInfo.ExcelType = DbExcelType.NotSupported
            dataTypeInfo.SelectFieldFormat = "CASE WHEN CHARACTER_LENGTH(""{0}"", CODEUNITS16) > 16336 THEN " &
              "'<...>' ELSE CAST(""{0}"" AS VARGRAPHIC(16336)) END AS ""{0}"""
        End Select
    End Select
    Return dataTypeInfo
  End Function

  ''' <summary>
  ''' The type name compares case-insensitively, but maxLength must equal "16" or "36" exactly as a
  ''' string. Oracle accepts both RAW 16 and CHAR 36, and any server not listed returns False.
  ''' </summary>
  Public Function IsGuidSuitable(dataType As String, maxLength As String) As Boolean
    Select Case Server.ServerType
      Case DbServerType.SqlServer, DbServerType.SqlServerCE
        Return String.Equals(dataType, "uniqueidentifier", StringComparison.OrdinalIgnoreCase)
      Case DbServerType.Oracle
        Return ((String.Equals(dataType, "RAW", StringComparison.OrdinalIgnoreCase) AndAlso maxLength = "16") OrElse
          (String.Equals(dataType, "CHAR", StringComparison.OrdinalIgnoreCase) AndAlso maxLength = "36"))
      Case DbServerType.DB2
        Return (String.Equals(dataType, "CHARACTER", StringComparison.OrdinalIgnoreCase) AndAlso maxLength = "36")
      Case DbServerType.MySql
        Return (String.Equals(dataType, "CHAR", StringComparison.OrdinalIgnoreCase) AndAlso maxLength = "36")
      Case DbServerType.NuoDB
        Return (String.Equals(dataType, "CHAR", StringComparison.OrdinalIgnoreCase) AndAlso maxLength = "36")
      Case Else
        Return False
    End Select
  End Function

  ''' <summary>
  ''' Non-strong overload: a value that fails to parse is converted by its own type instead of
  ''' throwing.
  ''' </summary>
  Public Function ExcelValueToSqlValue(excelValue As Object, dataTypeProperties As DbDataTypeProperties,
    isNullable As Boolean) As String
    Return ExcelValueToSqlValue(excelValue, dataTypeProperties, isNullable, False)
  End Function

  ''' <summary>
  ''' Handles a leading apostrophe by counting every apostrophe. "'123" (one) becomes "123". "'abc'"
  ''' (two, with a closing one) stays as is. "''abc" drops one to give "'abc". Other shapes, such as
  ''' "'a'b", stay unchanged.
  ''' </summary>
  Friend Shared Function GetExcelString(excelValue As String) As String
    If String.IsNullOrEmpty(excelValue) OrElse Not excelValue.StartsWith("'", StringComparison.Ordinal) Then
      Return excelValue
    End If
    Dim count As Integer = excelValue.Length - excelValue.Replace("'", "").Length
    If count = 1 Then
      Return excelValue.Substring(1)
    ElseIf count = 2 AndAlso excelValue.EndsWith("'", StringComparison.Ordinal) Then
      'keep string as is
      Return excelValue
    ElseIf excelValue.StartsWith("''", StringComparison.Ordinal) Then
      Return excelValue.Substring(1)
    Else
      Return excelValue
    End If
  End Function

  ''' <summary>
  ''' A null or empty value, or one that does not parse for the entry's ExcelType, ends in the
  ''' fallback at the bottom. With strong set, that fallback throws instead.
  ''' </summary>
  Public Function ExcelValueToSqlValue(excelValue As Object, dataTypeProperties As DbDataTypeProperties,
    isNullable As Boolean, strong As Boolean) As String
    If dataTypeProperties Is Nothing Then
      Throw New ArgumentNullException("dataTypeProperties")
    End If
    If excelValue Is Nothing Then
      ' A non-nullable string column gets an empty string literal instead of NULL.
      If Not isNullable AndAlso dataTypeProperties.ExcelType = DbExcelType.StringType Then
        'not nullable string
        Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat, "")
      Else
        ' SQL Server CE gets a typed NULL for float columns.
        If Server.ServerType = DbServerType.SqlServerCE Then
          Select Case dataTypeProperties.DataType.ToLowerInvariant()
            Case "float"
              Return "CAST(NULL AS float)"
          End Select
        End If
        Return "NULL"
      End If
    Else
      'workaround for Excel format returning empty string for null date values
      If TypeOf excelValue Is String Then
        ' After apostrophe handling, an empty string counts as null for non-string types, while
        ' string types get an empty literal even when nullable.
        excelValue = GetExcelString(CStr(excelValue))
        If String.IsNullOrEmpty(CStr(excelValue)) Then
          If dataTypeProperties.ExcelType = DbExcelType.StringType Then
            Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat, "")
          End If
          If Server.ServerType = DbServerType.SqlServerCE Then
            Select Case dataTypeProperties.DataType.ToLowerInvariant()
              Case "float"
                Return "CAST(NULL AS float)"
            End Select
          End If
          Return "NULL"
        End If
      End If
    End If
    Try
      ' A branch that cannot parse falls out of the Select without returning and reaches the
      ' fallback below.
      Select Case dataTypeProperties.ExcelType
        Case DbExcelType.IntegerType
          Dim intValue As Long
          If DbSqlHelper.TryParseInteger(excelValue, intValue) Then
            Return intValue.ToString("G", CultureInfo.InvariantCulture)
          End If
          'workaround for Excel format returning boolean strings and "0 - Name" list values
          Dim excelString = TryCast(excelValue, String)
          If excelString IsNot Nothing Then
            Select Case excelString.ToUpperInvariant()
              Case "TRUE", "YES", "Y"
                Return "1"
              Case "FALSE", "NO", "N"
                Return "0"
              Case Else
                Dim intIndex = excelString.IndexOf(" - ", StringComparison.Ordinal)
                If intIndex > 0 Then
                  If (DbSqlHelper.TryParseInteger(excelString.Substring(0, intIndex), intValue)) Then
                    Return intValue.ToString("G", CultureInfo.InvariantCulture)
                  End If
                End If
            End Select
          End If
        Case DbExcelType.DoubleType
          Dim dblValue As Double
          If DbSqlHelper.TryParseDouble(excelValue, dblValue) Then
            Return dblValue.ToString("G", CultureInfo.InvariantCulture)
          End If
          'workaround for Excel format returning percentage string
          Dim excelString = TryCast(excelValue, String)
          If excelString IsNot Nothing Then
            ' Example: "12.5%" parses "12.5" and returns 0.125. A lone "%" is skipped by the
            ' length check.
            If excelString.Length > 1 AndAlso excelString.EndsWith("%", StringComparison.Ordinal) Then
              If DbSqlHelper.TryParseDouble(excelString.Substring(0, excelString.Length - 1), dblValue) Then
                Return (dblValue / 100).ToString("G", CultureInfo.InvariantCulture)
              End If
            End If
          End If
        Case DbExcelType.StringType
          If TypeOf excelValue Is Guid Then
            excelValue = (CType(excelValue, Guid)).ToString()
          End If
          Select Case Server.ServerType
            Case DbServerType.Oracle, DbServerType.DB2
              ' Escaped text is split into pieces of at most 4000 (Oracle) or 16336 (DB2)
              ' characters. Each piece goes through SqlValueFormat, and the pieces are joined with
              ' " || ". Example: 9000 characters with no quotes give pieces of 4000, 4000 and
              ' 1000.
              Dim maxLength = If(Server.ServerType = DbServerType.Oracle, 4000, 16336)
              Dim sqlText As String = CStr(excelValue).Replace("'", "''")
              Dim value As New StringBuilder()
              Dim startIndex As Integer = 0
              While startIndex < sqlText.Length
                Dim size As Integer = sqlText.Length - startIndex
                If size > maxLength Then
                  size = maxLength
                End If
                'try not to separate line ending on several fields
                If startIndex + size < sqlText.Length AndAlso sqlText.Substring(startIndex + size, 1) = vbLf AndAlso sqlText.Substring(startIndex + size - 1, 1) = vbCr Then
                  size -= 1
                End If
                'keep each doubled quote in one piece
                Dim quoteCount As Integer = 0
                While quoteCount < size AndAlso sqlText(startIndex + size - 1 - quoteCount) = "'"c
                  quoteCount += 1
                End While
                If quoteCount Mod 2 = 1 Then
                  size -= 1
                End If
                If value.Length > 0 Then
                  value.Append(" || ")
                End If
                value.AppendFormat(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat,
                  sqlText.Substring(startIndex, size))
                startIndex += size
              End While
              Return value.ToString()
            Case DbServerType.MySql
              ' MySql also doubles backslashes, so they are not read as escape characters.
              Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat,
                CStr(excelValue).Replace("'", "''").Replace("\", "\\"))
            Case Else
              Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat,
                CStr(excelValue).Replace("'", "''"))
          End Select
        Case DbExcelType.GuidType
          Select Case Server.ServerType
            Case DbServerType.Oracle
              ' Oracle guids lose their hyphens before formatting.
              Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat,
                excelValue.ToString().Replace("-", ""))
            Case Else
              Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat,
                excelValue.ToString())
          End Select
        Case DbExcelType.DateTimeType, DbExcelType.DateType
          Dim dateValue As New DateTime()
          If DbSqlHelper.TryParseDateTime(excelValue, dateValue) Then
            ' On MySql, midnight 1899-12-30, which is OLE Automation date zero, is written as
            ' MySql's zero date, or zero datetime for DateTimeType.
            If Server.ServerType = DbServerType.MySql AndAlso dateValue = New DateTime(1899, 12, 30, 0, 0, 0) Then
              If dataTypeProperties.ExcelType = DbExcelType.DateType Then
                Return "'0000-00-00'"
              Else
                Return "'0000-00-00 00:00:00'"
              End If
            Else
              ' The date text comes from the entry's ToStringFormat under the invariant culture,
              ' then goes through SqlValueFormat.
              Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat, dateValue.ToString(dataTypeProperties.ToStringFormat, CultureInfo.InvariantCulture))
            End If
          End If
        Case DbExcelType.TimeType
          Dim timeValue As New DateTime()
          If DbSqlHelper.TryParseDateTime(excelValue, timeValue) Then
            Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat, timeValue.ToString(dataTypeProperties.ToStringFormat, CultureInfo.InvariantCulture))
          End If
        Case DbExcelType.DateTimeOffsetType
          Dim offsetValue As New DateTime()
          ' Offset values are parsed into a plain DateTime and formatted the same way as the other
          ' date types.
          If DbSqlHelper.TryParseDateTime(excelValue, offsetValue) Then
            Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat,
              offsetValue.ToString(dataTypeProperties.ToStringFormat, CultureInfo.InvariantCulture))
          End If
        Case DbExcelType.BooleanType
          Dim booleanValue = False
          ' Booleans are passed to the format as "1" or "0".
          If DbSqlHelper.TryParseBoolean(excelValue, booleanValue) Then
            Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat,
              If(booleanValue, "1", "0"))
          End If
        Case DbExcelType.VariantType
          ' Variant columns take their SQL form from the value's own type.
          Return ExcelValueToSqlValueByType(excelValue)
        ' Any other excel type yields NULL without trying the value.
        Case Else
          Return "NULL"
      End Select
    Catch ex As InvalidCastException
    Catch ex As FormatException
    Catch ex As OverflowException
    Catch ex As ArgumentOutOfRangeException
    End Try
    ' Strong mode reports the type and value. Otherwise the value is converted by its own type, in
    ' strong mode, so at most one extra attempt runs before a throw.
    If strong Then
      Throw New InvalidCastException(String.Format(CultureInfo.InvariantCulture,
        "Data type: {0} value: {1}", dataTypeProperties.DataType, excelValue))
    Else
      'excel value does not match expected excel type (probably property type was changed)
      'so do not care about type
      Return ExcelValueToSqlValueByType(excelValue)
    End If
  End Function

  ''' <summary>
  ''' Chooses the default entry for the value's excel type and converts strictly; a null value gives
  ''' NULL.
  ''' </summary>
  Public Function ExcelValueToSqlValueByType(excelValue As Object) As String
    'select default data type by excel value
    If excelValue Is Nothing Then
      Return "NULL"
    End If
    Dim excelType = DbSqlHelper.GetValueExcelType(excelValue)
    Dim dataType = GetDataTypeProperties(excelType)
    Return ExcelValueToSqlValue(excelValue, dataType, True, True)
  End Function

  ''' <summary>
  ''' Like ExcelValueToSqlValueByType, but a string value is first tried as a date, then as a
  ''' double. For example, "1.5" is emitted through the DoubleType entry as 1.5. A string both
  ''' parsers accept is treated as a date.
  ''' </summary>
  Public Function ExcelValueToSqlValueByValue(excelValue As Object) As String
    'select default data type by excel value,
    'string values that parse as dates or numbers are converted by the parsed value type
    If excelValue Is Nothing Then
      Return "NULL"
    End If
    Dim excelType = DbSqlHelper.GetValueExcelType(excelValue)
    Dim dataType = GetDataTypeProperties(excelType)
    Select Case dataType.ExcelType
      Case DbExcelType.StringType
        Dim dateValue As New DateTime()
        Dim dblValue As Double = 0
        If DbSqlHelper.TryParseDateTime(excelValue, dateValue) Then
          Return ExcelValueToSqlValueByType(dateValue)
        End If

        If DbSqlHelper.TryParseDouble(excelValue, dblValue) Then
          Return ExcelValueToSqlValueByType(dblValue)
        End If
    End Select
    Return ExcelValueToSqlValue(excelValue, dataType, True, True)
  End Function

End Class


''' <summary>
''' Messages name the unknown server or provider type, for example "Unknown server type: " followed
''' by the enum name.
''' </summary>
<Serializable()> _
Public Class UnsupportedDbFeaturesException
  Inherits Exception

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(message As String)
    MyBase.New(message)
  End Sub

  Public Sub New(serverType As DbServerType)
    MyBase.New("Unknown server type: " & serverType.ToString())
  End Sub

  Public Sub New(providerType As DbProviderType)
    MyBase.New("Unknown provider type: " & providerType.ToString())
  End Sub

  Public Sub New(message As String, inner As Exception)
    MyBase.New(message, inner)
  End Sub

  ''' <summary>
  ''' Serialization constructor that restores the exception state when it is deserialized.
  ''' </summary>
  Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
  End Sub
End Class

''' <summary>
''' Process-wide status holder: the private constructor prevents instances, and the setters are
''' Friend, so only this assembly records results.
''' </summary>
Public NotInheritable Class DbLastExecuteStatus
  Private Sub New()
  End Sub

  ''' <summary>
  ''' Starts as NotInitialized until assembly code sets a status.
  ''' </summary>
  Private Shared _LastStatus As DbExecuteStatus = DbExecuteStatus.NotInitialized
  Public Shared Property LastStatus() As DbExecuteStatus
    Get
      Return _LastStatus
    End Get
    Friend Set(value As DbExecuteStatus)
      _LastStatus = value
    End Set
  End Property

  ''' <summary>
  ''' Stays Nothing until assembly code sets a message.
  ''' </summary>
  Private Shared _LastMessage As String
  Public Shared Property LastMessage() As String
    Get
      Return _LastMessage
    End Get
    Friend Set(value As String)
      _LastMessage = value
    End Set
  End Property
End Class
End Namespace
