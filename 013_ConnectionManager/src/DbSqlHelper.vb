' Classifies CLR values into DbExcelType categories and converts between typed values and three
' text forms: ribbon input, SQL literals and command parameter text. Each conversion has a Try
' variant that returns an error message and a variant that throws. The integer, double and boolean
' parsers branch on GetValueExcelType, so the type table decides how each value is read. The class
' also splits bracketed or quoted multipart object names into schema and name, and normalizes
' statement endings around semicolons and GO. Every member is shared, and AppCultureInfo is shared
' mutable state that the date and number parsers use as a fallback culture.
Imports System.Collections.Generic
Imports System.Globalization
Namespace Galtario.Data

''' <summary>
''' Static functions to manipulate TSQL script
''' </summary>
Public NotInheritable Class DbSqlHelper
  ''' <summary>
  ''' Fallback culture: the date parser tries it after the current culture, and the integer and
  ''' double parsers try it after the invariant culture. Setting it changes parsing for every
  ''' caller.
  ''' </summary>
  Shared Property AppCultureInfo As CultureInfo = New CultureInfo("en-US")

  ''' <summary>
  ''' Keyed by the full CLR type name, compared case-insensitively. A runtime type not listed here
  ''' is classified as Unknown, and DateTime entries are narrowed further by GetValueExcelType.
  ''' </summary>
  Private Shared ReadOnly ExcelTypeDictionary As New Dictionary(Of String, DbExcelType)(StringComparer.OrdinalIgnoreCase) From {
      {GetType(Byte).ToString(), DbExcelType.IntegerType},
      {GetType(SByte).ToString(), DbExcelType.IntegerType},
      {GetType(Int16).ToString(), DbExcelType.IntegerType},
      {GetType(Int32).ToString(), DbExcelType.IntegerType},
      {GetType(Int64).ToString(), DbExcelType.IntegerType},
      {GetType(UInt16).ToString(), DbExcelType.IntegerType},
      {GetType(UInt32).ToString(), DbExcelType.IntegerType},
      {GetType(UInt64).ToString(), DbExcelType.IntegerType},
      {GetType(Single).ToString(), DbExcelType.DoubleType},
      {GetType(Double).ToString(), DbExcelType.DoubleType},
      {GetType(Decimal).ToString(), DbExcelType.DoubleType},
      {GetType(DateTime).ToString(), DbExcelType.DateTimeType},
      {GetType(TimeSpan).ToString(), DbExcelType.TimeType},
      {GetType(Boolean).ToString(), DbExcelType.BooleanType},
      {GetType(Char).ToString(), DbExcelType.StringType},
      {GetType(String).ToString(), DbExcelType.StringType},
      {GetType(Guid).ToString(), DbExcelType.GuidType}
  }

  ''' <summary>
  ''' The OLE Automation base date (OA value 0). Like the default Date, a DateTime whose date part
  ''' equals it is treated as holding only a time of day.
  ''' </summary>
  Private Shared ReadOnly OleMinDate As Date = DateTime.FromOADate(0)

  Private Sub New()
  End Sub

  ''' <summary>
  ''' Splits at the first separator after a leading bracketed or quoted part and leaves the quoting
  ''' on both outputs. The search starts at delim.Length - 1 so that an opening quote cannot be
  ''' taken for a closing one. Example: "[dbo].[T]" finds "]." at 4, giving schema "[dbo]" and name
  ''' "[T]"; "dbo.T" gives "dbo" and "T"; "a.b.c" gives "a" and "b.c"; ".T" sets only the name,
  ''' "dbo." only the schema, and text without a separator becomes the name.
  ''' </summary>
  Friend Shared Sub SplitQueryObject(queryObject As String, ByRef schema As String, ByRef name As String)
    schema = Nothing
    name = Nothing

    If String.IsNullOrEmpty(queryObject) Then Return

    Dim delim As String

    If queryObject.StartsWith("[", StringComparison.Ordinal) Then
      delim = "]."
    ElseIf queryObject.StartsWith("""", StringComparison.Ordinal) Then
      delim = """."
    ElseIf queryObject.StartsWith("`", StringComparison.Ordinal) Then
      delim = "`."
    Else
      ' Without this check a lone dot would reach the idx = 0 branch and produce an empty name;
      ' here both outputs stay Nothing.
      If queryObject = "." Then
        Return
      End If

      delim = "."
    End If

    Dim idx = queryObject.IndexOf(delim, delim.Length - 1, StringComparison.Ordinal)

    If idx < 0 Then
      name = queryObject
    ElseIf idx = 0 Then
      name = queryObject.Substring(delim.Length)
    ElseIf idx + delim.Length = queryObject.Length Then
      ' idx + delim.Length - 1 ends just before the dot, so a closing bracket or quote stays in
      ' the schema part.
      schema = queryObject.Substring(0, idx + delim.Length - 1)
    Else
      schema = queryObject.Substring(0, idx + delim.Length - 1)
      name = queryObject.Substring(idx + delim.Length)
    End If
  End Sub

  ''' <summary>
  ''' Whenever the name starts with a bracket, double quote or backtick, drops both the first and
  ''' the last character without checking the last one. Single-character names are returned
  ''' unchanged, because Substring(1, -1) would throw.
  ''' </summary>
  Friend Shared Function RemoveNameBrackets(name As String) As String
    If String.IsNullOrEmpty(name) Then Return name
    If name.Length = 1 Then Return name

    If name.StartsWith("[", StringComparison.Ordinal) Then
      Return name.Substring(1, name.Length - 2)
    ElseIf name.StartsWith("""", StringComparison.Ordinal) Then
      Return name.Substring(1, name.Length - 2)
    ElseIf name.StartsWith("`", StringComparison.Ordinal) Then
      Return name.Substring(1, name.Length - 2)
    End If

    Return name
  End Function

  ''' <summary>
  ''' Handles up to three parts (catalog, schema, name) by calling SplitQueryObject twice, then
  ''' strips quoting from the pieces. Example: "[db].[dbo].[T]" gives schema "dbo" and name "T";
  ''' "dbo.T" gives "dbo" and "T"; "T" gives only a name.
  ''' </summary>
  Public Shared Sub ParseQueryObject(queryObject As String, ByRef schema As String, ByRef name As String)
    schema = Nothing
    name = Nothing

    If String.IsNullOrEmpty(queryObject) Then Return

    Dim catalog As String = Nothing
    Dim remain As String = Nothing
    Dim remain2 As String = Nothing

    SplitQueryObject(queryObject, catalog, remain)

    ' Returns early only when the first split produced a single part, as for "T" or "dbo.".
    If catalog Is Nothing OrElse remain Is Nothing Then
      schema = RemoveNameBrackets(catalog)
      name = RemoveNameBrackets(remain)
      Return
    End If

    ' remain is passed in by value and also receives the schema output, so it is replaced by the
    ' middle part, or by Nothing when no separator follows.
    SplitQueryObject(remain, remain, remain2)

    ' An empty middle part means there were only two parts (the second split of "T" in "dbo.T"
    ' finds no separator) or an empty middle as in "db..T". In both cases the first part becomes
    ' the schema.
    If String.IsNullOrEmpty(remain) Then
      schema = RemoveNameBrackets(catalog)
    Else
      schema = RemoveNameBrackets(remain)
    End If

    name = RemoveNameBrackets(remain2)
  End Sub

  Public Shared Function GetObjectSchema(queryObject As String) As String
    If String.IsNullOrEmpty(queryObject) Then Return Nothing

    Dim schema As String = Nothing
    Dim name As String = Nothing

    ParseQueryObject(queryObject, schema, name)

    Return schema
  End Function

  Public Shared Function GetObjectName(queryObject As String) As String
    If String.IsNullOrEmpty(queryObject) Then Return Nothing

    Dim schema As String = Nothing
    Dim name As String = Nothing

    ParseQueryObject(queryObject, schema, name)

    Return name
  End Function

  ''' <summary>
  ''' Removes a trailing GO batch separator, then one trailing semicolon. GO counts only as a whole
  ''' word, meaning it is the entire text or follows whitespace or ";", and case is ignored.
  ''' Example: "SELECT 1;" CRLF "GO" becomes "SELECT 1", while "SELECT LOGO" is left unchanged.
  ''' </summary>
  Public Shared Function FormatExcelSqlCommandEnd(command As String) As String
    If String.IsNullOrEmpty(command) Then Return command

    command = command.TrimEnd()

    If command.EndsWith("GO", StringComparison.OrdinalIgnoreCase) AndAlso
       (command.Length = 2 OrElse Char.IsWhiteSpace(command(command.Length - 3)) OrElse command(command.Length - 3) = ";"c) Then
      command = command.Substring(0, command.Length - 2).TrimEnd()
    End If
    If command.EndsWith(";", StringComparison.Ordinal) Then
      command = command.Substring(0, command.Length - 1).TrimEnd()
    End If

    Return command
  End Function

  ''' <summary>
  ''' Appends a semicolon unless the trimmed text already ends in ";" or in the letters GO in any
  ''' case. Only the last two characters are compared, so any text ending in those letters counts.
  ''' </summary>
  Public Shared Function FormatSqlCommandEnd(command As String) As String
    If String.IsNullOrEmpty(command) Then Return command

    command = command.TrimEnd()

    If command.EndsWith(";", StringComparison.Ordinal) Then
      Return command
    End If

    If command.EndsWith("GO", StringComparison.OrdinalIgnoreCase) Then
      Return command
    End If

    Return command & ";"
  End Function

  ''' <summary>
  ''' Uses the same ending rule as FormatSqlCommandEnd and appends CRLF to every non-empty result,
  ''' so the lines can be concatenated into a script.
  ''' </summary>
  Public Shared Function FormatSqlLineEnd(command As String) As String
    If String.IsNullOrEmpty(command) Then Return command

    command = command.TrimEnd()

    If command.EndsWith(";", StringComparison.Ordinal) Then
      Return command & vbCrLf
    End If

    If command.EndsWith("GO", StringComparison.OrdinalIgnoreCase) Then
      Return command & vbCrLf
    End If

    Return command & ";" & vbCrLf
  End Function

  ''' <summary>
  ''' True only for a string exactly equal to the marker "&lt;...&gt;". Other types and null give
  ''' False.
  ''' </summary>
  Public Shared Function IsLongTextValue(value As Object) As Boolean
    If value Is Nothing OrElse Not TypeOf value Is String Then Return False

    Return CStr(value) = "<...>"
  End Function

  ''' <summary>
  ''' Looks up the exact runtime type and narrows DateTime values. A zero time of day gives
  ''' DateType; a date part equal to the default Date or OleMinDate gives TimeType; anything else
  ''' stays DateTimeType. The default Date itself returns DateTimeType before these checks, and null
  ''' returns NullType.
  ''' </summary>
  Public Shared Function GetValueExcelType(value As Object) As DbExcelType
    If value Is Nothing Then Return DbExcelType.NullType

    Dim excelType As DbExcelType = DbExcelType.Unknown

    If Not ExcelTypeDictionary.TryGetValue(value.GetType().ToString(), excelType) Then
      Return DbExcelType.Unknown
    End If

    If excelType <> DbExcelType.DateTimeType Then Return excelType

    Dim dt = CDate(value)

    If dt = Nothing Then Return excelType

    ' This test runs before the time-only tests, so midnight on the OLE base date counts as a date
    ' rather than a time.
    If dt.Date = dt Then Return DbExcelType.DateType

    If dt.Date = Nothing Then Return DbExcelType.TimeType
    If dt.Date = OleMinDate Then Return DbExcelType.TimeType

    Return excelType
  End Function

  ''' <summary>
  ''' Comparison ignores case. Only YES, TRUE, 1 and Y give True; every other text, including null,
  ''' empty, NO and 0, gives False.
  ''' </summary>
  Public Shared Function GetBooleanValue(value As String) As Boolean
    If String.IsNullOrEmpty(value) Then Return False

    Select Case UCase(value)
      Case "YES"
        Return True
      Case "TRUE"
        Return True
      Case "1"
        Return True
      Case "Y"
        Return True
    End Select

    Return False
  End Function

  ''' <summary>
  ''' Throws on Nothing. A DateTime passes through; a Double is read as an OLE Automation date; a
  ''' TimeSpan is added to the default Date, which puts it in the range GetValueExcelType reports as
  ''' TimeType. Any other value is parsed from its ToString using the current culture, then
  ''' AppCultureInfo, then the invariant culture, then fixed formats, and the first success wins.
  ''' </summary>
  Public Shared Function TryParseDateTime(excelValue As Object, ByRef dt As Date) As Boolean
    If excelValue Is Nothing Then Throw New ArgumentNullException("excelValue")

    Select Case excelValue.GetType().ToString()

      Case "System.DateTime"
        dt = CDate(excelValue)
        Return True

      Case "System.Double"
        dt = DateTime.FromOADate(CDbl(excelValue))
        Return True

      Case "System.TimeSpan"
        dt = (New Date).Add(CType(excelValue, TimeSpan))
        Return True

      Case Else

        Dim str = excelValue.ToString()

        ' NoCurrentDateDefault gives a time-only string the default date instead of today's, which
        ' is the date part the TimeType checks accept.
        If Date.TryParse(str, CultureInfo.CurrentCulture, DateTimeStyles.NoCurrentDateDefault, dt) Then
          Return True
        End If

        If Date.TryParse(str, AppCultureInfo, DateTimeStyles.NoCurrentDateDefault, dt) Then
          Return True
        End If

        If Date.TryParse(str, CultureInfo.InvariantCulture, DateTimeStyles.NoCurrentDateDefault, dt) Then
          Return True
        End If

        ' These fixed formats are tried last and cover compact forms such as yyyyMMdd that the
        ' culture-based parsers may reject.
        If Date.TryParseExact(str, {"yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.fff", "yyyy-MM-dd HH:mm:ss.fffffff",
          "yyyyMMdd HH:mm:ss", "yyyyMMdd HH:mm:ss.fff", "yyyyMMdd HH:mm:ss.fffffff",
          "yyyy-MM-dd", "yyyyMMdd", "HH:mm:ss", "HH:mm:ss.fff", "HH:mm:ss.fffffff"},
            CultureInfo.InvariantCulture, DateTimeStyles.None, dt) Then
          Return True
        End If

    End Select

    Return False
  End Function

  ''' <summary>
  ''' IntegerType values convert directly, booleans map to 1 or 0, doubles succeed only when whole,
  ''' and strings are tried in the invariant culture and then AppCultureInfo. Null and every other
  ''' category give False.
  ''' </summary>
  Public Shared Function TryParseInteger(excelValue As Object, ByRef int As Long) As Boolean
    Select Case GetValueExcelType(excelValue)

      Case DbExcelType.IntegerType
        int = CLng(excelValue)
        Return True

      Case DbExcelType.DoubleType
        Dim dbl = CDbl(excelValue)
        ' Rounds, then compares back to the original. 3.0 gives 3 and True; 2.5 rounds to 2, which
        ' differs, so the method returns False with int already set to 2.
        int = CLng(Math.Round(dbl, 0))
        If int = dbl Then Return True

      Case DbExcelType.StringType
        Dim str = CStr(excelValue)
        If Long.TryParse(str, NumberStyles.Number, CultureInfo.InvariantCulture, int) Then Return True
        If Long.TryParse(str, NumberStyles.Number, AppCultureInfo, int) Then Return True

      Case DbExcelType.BooleanType
        int = If(CBool(excelValue), 1, 0)
        Return True
    End Select

    Return False
  End Function

  ''' <summary>
  ''' Uses the same dispatch as TryParseInteger but accepts integers and doubles as they are. A
  ''' string that fails in both cultures returns False.
  ''' </summary>
  Public Shared Function TryParseDouble(excelValue As Object, ByRef value As Double) As Boolean
    Select Case GetValueExcelType(excelValue)

      Case DbExcelType.IntegerType
        value = CDbl(excelValue)
        Return True

      Case DbExcelType.DoubleType
        value = CDbl(excelValue)
        Return True

      Case DbExcelType.StringType
        Dim str = CStr(excelValue)
        If Double.TryParse(str, NumberStyles.Number, CultureInfo.InvariantCulture, value) Then Return True
        If Double.TryParse(str, NumberStyles.Number, AppCultureInfo, value) Then Return True

      Case DbExcelType.BooleanType
        value = If(CBool(excelValue), 1, 0)
        Return True
    End Select

    Return False
  End Function

  ''' <summary>
  ''' Every successful branch falls through to the final Return True. Numbers count only when
  ''' exactly 0 or 1. Strings accept YES/TRUE/1/Y and NO/FALSE/0/N in any case, and unlike
  ''' GetBooleanValue, any other text fails instead of giving False.
  ''' </summary>
  Public Shared Function TryParseBoolean(excelValue As Object, ByRef bool As Boolean) As Boolean
    Select Case GetValueExcelType(excelValue)

      Case DbExcelType.BooleanType
        bool = CBool(excelValue)

      Case DbExcelType.IntegerType
        Select Case CInt(excelValue)
          Case 1
            bool = True
          Case 0
            bool = False
          Case Else
            Return False
        End Select

      Case DbExcelType.DoubleType
        Dim dbl = CDbl(excelValue)
        If dbl = 1 Then
          bool = True
        ElseIf dbl = 0 Then
          bool = False
        Else
          Return False
        End If

      Case DbExcelType.StringType
        Select Case CStr(excelValue).ToUpperInvariant()
          Case "YES"
            bool = True
          Case "TRUE"
            bool = True
          Case "1"
            bool = True
          Case "Y"
            bool = True
          Case "NO"
            bool = False
          Case "FALSE"
            bool = False
          Case "0"
            bool = False
          Case "N"
            bool = False
          Case Else
            Return False
        End Select

      Case Else
        Return False
    End Select

    Return True
  End Function

  ''' <summary>
  ''' Converts ribbon text to a value of the requested category. Empty text succeeds with Nothing,
  ''' and errorMessage is set only when the method returns False. Because ribbonValue is always a
  ''' String, the Try helpers take their string branches.
  ''' </summary>
  Friend Shared Function TryRibbonValueToExcelValue(ribbonValue As String, excelType As DbExcelType, ByRef excelValue As Object, ByRef errorMessage As String) As Boolean
    excelValue = Nothing
    errorMessage = Nothing

    If String.IsNullOrEmpty(ribbonValue) Then
      Return True
    End If

    Select Case excelType

      Case DbExcelType.StringType
        excelValue = ribbonValue
        Return True

      Case DbExcelType.DoubleType
        Dim doubleValue As Double
        If Not TryParseDouble(ribbonValue, doubleValue) Then
          errorMessage = "Enter a double value"
          Return False
        End If

        excelValue = doubleValue
        Return True

      Case DbExcelType.IntegerType
        Dim int As Long
        If Not TryParseInteger(ribbonValue, int) Then
          errorMessage = "Enter an integer value"
          Return False
        End If

        excelValue = int
        Return True

      Case DbExcelType.DateTimeType, DbExcelType.DateTimeOffsetType
        Dim dt As Date = Nothing
        If Not TryParseDateTime(ribbonValue, dt) Then
          errorMessage = "Enter a datetime value"
          Return False
        End If

        excelValue = dt

        Return True

      Case DbExcelType.DateType
        Dim dt As Date = Nothing
        If Not TryParseDateTime(ribbonValue, dt) Then
          errorMessage = "Enter a date value"
          Return False
        End If

        ' A parsed value with a nonzero time of day is rejected, for example a full date-and-time
        ' string given for a DateType value.
        If dt.Date <> dt Then
          errorMessage = "Enter a date value"
          Return False
        Else
          excelValue = dt

          Return True
        End If

      Case DbExcelType.TimeType
        Dim dt As Date = Nothing

        If Not TryParseDateTime(ribbonValue, dt) Then
          errorMessage = "Enter a time value"
          Return False
        End If

        ' Accepts only a date part equal to the default Date or OleMinDate, which is what a
        ' time-only string parsed with NoCurrentDateDefault produces. Text that contains a real
        ' date is rejected.
        If dt.Date <> Nothing AndAlso dt.Date <> OleMinDate Then
          errorMessage = "Enter a time value"
          Return False
        Else
          excelValue = dt

          Return True
        End If

      Case DbExcelType.BooleanType
        Dim bool As Boolean = Nothing

        If Not TryParseBoolean(ribbonValue, bool) Then
          errorMessage = "Enter a boolean value (0/1, Y/N, Yes/No, True/False)"
          Return False
        End If

        excelValue = bool
        Return True

      Case DbExcelType.GuidType
        Dim guidValue As New Guid
        If Not Guid.TryParse(ribbonValue, guidValue) Then
          errorMessage = "Enter a GUID value"
          Return False
        End If

        excelValue = guidValue
        Return True

      ' Chooses a concrete category from the text. If the text parses as a date or time, the
      ' method recurses with the category GetValueExcelType gives that Date; otherwise, if it is
      ' numeric, it recurses with DoubleType; otherwise the raw text is kept. The recursion ends
      ' because GetValueExcelType never returns VariantType.
      Case DbExcelType.VariantType
        Dim dt = DateTime.MinValue
        Dim dbl As Double

        If TryParseDateTime(ribbonValue, dt) Then
          Return TryRibbonValueToExcelValue(ribbonValue, GetValueExcelType(dt), excelValue, errorMessage)
        ElseIf TryParseDouble(ribbonValue, dbl) Then
          Return TryRibbonValueToExcelValue(ribbonValue, GetValueExcelType(dbl), excelValue, errorMessage)
        End If

        excelValue = ribbonValue
        Return True

      Case DbExcelType.NullType
        Return True

      Case DbExcelType.RefCursor, DbExcelType.ImageType
        errorMessage = "Datatype not supported"
        Return False

      Case DbExcelType.Unknown
        errorMessage = "Datatype is unknown"
        Return False

      Case DbExcelType.NotSupported
        errorMessage = "Datatype not supported"
        Return False

      Case Else
        errorMessage = "Invalid value for datatype"
        Return False

    End Select
  End Function

  ''' <summary>
  ''' Throwing wrapper: returns the converted value, or raises InvalidCastException with the Try
  ''' method's message. Empty text returns Nothing.
  ''' </summary>
  Public Shared Function RibbonValueToExcelValue(ribbonValue As String, excelType As DbExcelType) As Object
    If String.IsNullOrEmpty(ribbonValue) Then
      Return Nothing
    End If

    Dim errorMessage As String = Nothing
    Dim excelValue As Object = Nothing

    If TryRibbonValueToExcelValue(ribbonValue, excelType, excelValue, errorMessage) Then
      Return excelValue
    End If

    Debug.Assert(errorMessage IsNot Nothing)
    Throw New InvalidCastException(errorMessage)
  End Function

  ''' <summary>
  ''' Converts in the other direction for display: numbers are written in the invariant culture,
  ''' DateTime values in the current culture, and dates with the short date pattern. Categories
  ''' without a branch fall through to the InvalidCastException at the end.
  ''' </summary>
  Public Shared Function ExcelValueToRibbonValue(excelValue As Object) As String
    If excelValue Is Nothing Then
      Return String.Empty
    End If

    Select Case GetValueExcelType(excelValue)

      Case DbExcelType.StringType
        Return CStr(excelValue)

      Case DbExcelType.IntegerType
        ' Formatted with the invariant culture, matching the culture tried first when parsing back.
        Return Convert.ToString(excelValue, CultureInfo.InvariantCulture)

      Case DbExcelType.DoubleType
        Return Convert.ToString(excelValue, CultureInfo.InvariantCulture)

      Case DbExcelType.DateTimeOffsetType
        Return CDate(excelValue).ToString(CultureInfo.CurrentCulture)

      Case DbExcelType.DateTimeType
        Return CDate(excelValue).ToString(CultureInfo.CurrentCulture)

      Case DbExcelType.DateType
        Return CDate(excelValue).ToShortDateString()

      ' TimeType covers both TimeSpan values and time-only DateTime values. TryParseDateTime turns
      ' either into a Date, so one formatter serves both.
      Case DbExcelType.TimeType
        Dim dt As DateTime
        If TryParseDateTime(excelValue, dt) Then
          Return dt.ToShortTimeString()       ' Date part discarded (if any)
        End If

      Case DbExcelType.BooleanType
        Return excelValue.ToString()

      Case DbExcelType.GuidType
        Return CType(excelValue, Guid).ToString()

      Case DbExcelType.NullType
        Return String.Empty

    End Select

    Throw New InvalidCastException(String.Format(CultureInfo.InvariantCulture, "Data type {0} not supported", excelValue.GetType().ToString()))
  End Function

  ''' <summary>
  ''' Parses the literal, then coerces it with TryParseBoolean only for BooleanType, defaulting to
  ''' False. For example, "1" becomes the double 1 and then True, "'Y'" becomes "Y" and then True,
  ''' and NULL gives False.
  ''' </summary>
  Public Shared Function SqlValueToExcelValue(sqlValue As String, excelType As DbExcelType) As Object
    Dim xlValue = SqlValueToExcelValue(sqlValue)

    Select Case excelType
      Case DbExcelType.BooleanType
        Dim bool As Boolean
        If TryParseBoolean(xlValue, bool) Then Return bool
        Return False

      Case Else
        Return xlValue
    End Select
  End Function

  ''' <summary>
  ''' Reads one SQL literal. Empty text and NULL in any case give Nothing; unquoted text becomes a
  ''' Double when it parses and otherwise stays text.
  ''' </summary>
  Public Shared Function SqlValueToExcelValue(sqlValue As String) As Object
    If String.IsNullOrEmpty(sqlValue) Then Return Nothing

    sqlValue = sqlValue.Trim()

    If String.Equals(sqlValue, "NULL", StringComparison.OrdinalIgnoreCase) Then Return Nothing

    If sqlValue.StartsWith("'", StringComparison.Ordinal) = False AndAlso
       sqlValue.StartsWith("N'", StringComparison.Ordinal) = False Then

      Dim dbl As Double

      If TryParseDouble(sqlValue, dbl) Then Return dbl

      Return sqlValue
    End If

    ' N'...' literals are returned as text with doubled quotes undone and no date detection; for
    ' example, N'O''Brien' gives O'Brien.
    If sqlValue.StartsWith("N'", StringComparison.Ordinal) Then
      Return sqlValue.Substring(2, sqlValue.Length - 3).Replace("''", "'")
    End If

    ' Strips the outer quotes, assuming the text ends with one, and undoes doubled quotes before
    ' the date formats are tried.
    sqlValue = sqlValue.Substring(1, sqlValue.Length - 2).Replace("''", "'")

    Dim dt As Date

    If Date.TryParseExact(sqlValue, {"yyyyMMdd HH:mm:ss", "yyyy-MM-dd HH:mm:ss"}, CultureInfo.InvariantCulture, DateTimeStyles.None, dt) Then
      Return dt
    End If

    If Date.TryParseExact(sqlValue, {"yyyyMMdd", "yyyy-MM-dd"}, CultureInfo.InvariantCulture, DateTimeStyles.None, dt) Then
      Return dt
    End If

    ' Unlike TryParseDateTime, this call has no NoCurrentDateDefault, so a time-only value
    ' receives today's date.
    If Date.TryParseExact(sqlValue, "HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.None, dt) Then
      Return dt
    End If

    Return sqlValue
  End Function

  ''' <summary>
  ''' Reads a command parameter in this order: SQL-quoted values go through SqlValueToExcelValue,
  ''' double-quoted text is unquoted with "" undone, then numbers, then date and time formats.
  ''' Anything else stays as the trimmed text.
  ''' </summary>
  Public Shared Function CmdValueToObject(cmdValue As String) As Object
    If String.IsNullOrEmpty(cmdValue) Then Return Nothing

    cmdValue = cmdValue.Trim()

    If String.Equals(cmdValue, "NULL", StringComparison.OrdinalIgnoreCase) Then Return Nothing

    If cmdValue.StartsWith("'", StringComparison.Ordinal) OrElse
       cmdValue.StartsWith("N'", StringComparison.Ordinal) Then Return SqlValueToExcelValue(cmdValue)

    If cmdValue.StartsWith("""", StringComparison.Ordinal) Then
      ' A value with an opening double quote but no closing one is returned with its quote intact.
      If cmdValue.EndsWith("""", StringComparison.Ordinal) Then Return cmdValue.Substring(1, cmdValue.Length - 2).Replace("""""", """")
      Return cmdValue
    End If

    Dim number As Double

    ' NumberStyles.Float allows no group separators. So "1,5" fails the first parse and becomes
    ' 1.5 in the second, while "1.5" succeeds in the first.
    If Double.TryParse(cmdValue, NumberStyles.Float, New NumberFormatInfo With {.NumberDecimalSeparator = "."}, number) OrElse
      Double.TryParse(cmdValue, NumberStyles.Float, New NumberFormatInfo With {.NumberDecimalSeparator = ","}, number) Then
      Return number
    End If

    Dim dt As DateTime

    If DateTime.TryParseExact(cmdValue, {"yyyyMMdd HH:mm:ss", "yyyy-MM-dd HH:mm:ss"}, CultureInfo.InvariantCulture, DateTimeStyles.None, dt) Then
      Return dt
    End If

    ' Only the dashed date form is tried here, because an eight-digit compact date has already
    ' been taken as a number above.
    If DateTime.TryParseExact(cmdValue, {"yyyy-MM-dd"}, CultureInfo.InvariantCulture, DateTimeStyles.None, dt) Then
      Return dt
    End If

    ' Unlike SqlValueToExcelValue, time-only text returns a TimeSpan rather than a Date.
    If DateTime.TryParseExact(cmdValue, "HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.None, dt) Then
      Return dt.TimeOfDay
    End If

    Return cmdValue
  End Function

End Class
End Namespace
