' Reads the quote for one option contract out of a downloaded option-chain JSON text and fills the
' RTD value dictionary with it. Request keys come either as one option code or as four parts
' (symbol, expiry, strike, call/put), and GetParameters reduces both forms to a symbol, expiry,
' strike and type. GetDataKey turns those into a file name for each underlying and expiry,
' GetDataUrl turns them into the request address, and GetDataFromFile uses them to find the
' contract in the downloaded text. The contract's object is split by GetValues and AddValue using
' the shared ColumnTypes and ColumnSynonyms tables. Neighbouring strikes are read around the
' match, or found by an ordered scan when the exact contract is absent.
Imports System.Globalization
Imports System.IO

Public Class GoogleFinanceOptions
  Implements IDataProvider2

  ''' <summary>
  ''' Maps short JSON field names, case-insensitively, to the conversion AddValue applies; AddValue
  ''' drops any field not listed here, and "date" matches no case there, so expiry text is kept as a
  ''' string.
  ''' </summary>
  Private Shared ColumnTypes As Dictionary(Of String, String)

  ''' <summary>
  ''' Short field name to readable name; GetValues copies each present field under its readable name
  ''' before removing the short one.
  ''' </summary>
  Private Shared ColumnSynonyms As Dictionary(Of String, String)

  Shared Sub New()

    Dim types As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    types.Add("cid", "String")
    types.Add("name", "String")
    types.Add("s", "String")
    types.Add("e", "String")
    types.Add("p", "Double")
    types.Add("c", "Double")
    types.Add("b", "Double")
    types.Add("a", "Double")
    types.Add("oi", "Integer")
    types.Add("vol", "Integer")
    types.Add("strike", "Double")
    types.Add("expiry", "date")
    ColumnTypes = types

    Dim synonyms As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    synonyms.Add("p", "Last")
    synonyms.Add("c", "Change")
    synonyms.Add("b", "Bid")
    synonyms.Add("a", "Ask")
    synonyms.Add("oi", "OpenInt")
    synonyms.Add("vol", "Volume")
    ColumnSynonyms = synonyms
  End Sub

  Public Sub New()
  End Sub

  ''' <summary>
  ''' With one key it parses an option code; with four it reads symbol, expiry, strike and
  ''' C/CALL/P/PUT. Any other count or any parse failure returns early without setting symb, and
  ''' every caller treats an empty symb as "keys not understood".
  ''' </summary>
  Friend Shared Sub GetParameters(ByVal keys As IList(Of String), ByRef optionCode As String, ByRef symb As String, ByRef exp As DateTime, ByRef strike As Double, ByRef optionType As String)
    If keys.Count = 1 Then
      optionCode = keys(0)
      ParseOptionCode(optionCode, symb, exp, strike, optionType)
    ElseIf keys.Count = 4 Then
      Dim dblDate As Double = 0
      Dim dateText As String = keys(1)
      ' Expiry may also be a number, read as an OLE Automation serial date, so a date cell value
      ' passed as a number still works.
      If Not DateTime.TryParseExact(dateText, {"yyyy-MM-dd", "yyMMdd", "MMMdd,yy", "MMMdd\'yy"}, CultureInfo.InvariantCulture, DateTimeStyles.NoCurrentDateDefault, exp) Then
        If Not Double.TryParse(keys(1), NumberStyles.Float, CultureInfo.InvariantCulture, dblDate) Then
          Return
        End If
        exp = DateTime.FromOADate(dblDate)
      End If
      If String.Equals(keys(3), "C", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(keys(3), "CALL", StringComparison.OrdinalIgnoreCase) Then
        optionType = "CALL"
      ElseIf String.Equals(keys(3), "P", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(keys(3), "PUT", StringComparison.OrdinalIgnoreCase) Then
        optionType = "PUT"
      Else
        Return
      End If
      ' symb is assigned only after the strike parses, so a bad strike makes the whole key set
      ' invalid even though exp and optionType are already set.
      If Double.TryParse(keys(2), NumberStyles.Float, CultureInfo.InvariantCulture, strike) Then
        symb = keys(0)
        optionCode = GetYahooOptionCode(symb, exp, strike, optionType)
      End If
    End If
  End Sub

  ''' <summary>
  ''' The first '1' or '2' marks the start of the yyMMdd digits, and the first C or P at or after it
  ''' marks the type. Requiring index &gt;= 7 keeps at least one symbol character before the six
  ''' date digits and also rejects -1. Symbol characters before the digits are never taken as the
  ''' type letter.
  ''' </summary>
  Friend Shared Sub ParseOptionCode(ByVal optionCode As String, ByRef symb As String, ByRef exp As DateTime, ByRef strike As Double, ByRef optionType As String)
    If String.IsNullOrEmpty(optionCode) Then
      Return
    End If
    Dim index As Integer
    index = optionCode.IndexOfAny({"1"c, "2"c})
    If index < 0 Then
      Return
    End If
    index = optionCode.IndexOfAny({"C"c, "P"c}, index)
    If index < 7 Then
      Return
    End If
    If optionCode.Substring(index, 1) = "C" Then
      optionType = "CALL"
    Else
      optionType = "PUT"
    End If
    If Not DateTime.TryParseExact(optionCode.Substring(index - 6, 6), "yyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.NoCurrentDateDefault, exp) Then
      Return
    End If
    ' Only digits and leading blanks are allowed, so strike text containing a decimal point fails
    ' here and leaves symb unset.
    If Not Double.TryParse(optionCode.Substring(index + 1), NumberStyles.AllowLeadingWhite, CultureInfo.InvariantCulture, strike) Then
      Return
    End If
    ' Digit count gives the implied decimals: "00110000" has eight digits, so 110000 / 1000 = 110;
    ' other lengths are kept as parsed.
    Select Case optionCode.Substring(index + 1).Length
      Case 8
        strike = strike / 1000
      Case 7
        strike = strike / 100
      Case 6
        strike = strike / 10
    End Select
    symb = optionCode.Substring(0, index - 6)
    ' A single leading '.' is dropped, but only from symbols longer than one character.
    If symb.Length > 1 AndAlso symb.StartsWith(".", StringComparison.Ordinal) Then
      symb = symb.Substring(1)
    End If
  End Sub

  ''' <summary>
  ''' Builds the inverse of ParseOptionCode: upper-case symbol, yyMMdd, C or P, and the strike times
  ''' 1000 padded to eight digits, so 110 gives "00110000" and 12.5 gives "00012500".
  ''' </summary>
  Friend Shared Function GetYahooOptionCode(ByVal symb As String, ByVal exp As DateTime, ByVal strike As Double, ByVal optionType As String) As String
    Return (symb.ToUpperInvariant & exp.ToString("yyMMdd", CultureInfo.InvariantCulture) & optionType.Substring(0, 1).ToUpperInvariant & (strike * 1000).ToString("00000000", CultureInfo.InvariantCulture))
  End Function

  ''' <summary>
  ''' Removes one trailing '7' or '1', so "XYZ7" gives "XYZ"; that result is used for the file name
  ''' and the "Symbol" value.
  ''' </summary>
  Friend Shared Function GetStockSymb(ByVal symb As String) As String
    If String.IsNullOrEmpty(symb) Then
      Return symb
    End If
    If symb.EndsWith("7", StringComparison.Ordinal) OrElse symb.EndsWith("1", StringComparison.Ordinal) Then
      Return symb.Substring(0, symb.Length - 1)
    End If
    Return symb
  End Function

  ''' <summary>
  ''' Returns a Double on success, Nothing for "N/A", and otherwise the original text, so unparsed
  ''' content is still passed on.
  ''' </summary>
  Friend Shared Function GetDouble(ByVal value As String) As Object
    Dim dblValue As Double = 0
    If Double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, dblValue) Then
      Return dblValue
    End If
    If String.Equals(value, "N/A", StringComparison.Ordinal) OrElse String.Equals(value, "NaN", StringComparison.Ordinal) Then
      Return Nothing
    End If
    Return value
  End Function

  ''' <summary>
  ''' Accepts surrounding blanks, a sign and thousands separators, so "1,250" gives 1250; text with
  ''' a decimal point such as "12.0" is returned unchanged as a string.
  ''' </summary>
  Friend Shared Function GetInteger(ByVal value As String) As Object
    Dim intValue As Integer = 0
    If Integer.TryParse(value, NumberStyles.AllowLeadingWhite Or NumberStyles.AllowTrailingWhite Or NumberStyles.AllowLeadingSign Or NumberStyles.AllowThousands, CultureInfo.InvariantCulture, intValue) Then
      Return intValue
    End If
    If String.Equals(value, "N/A", StringComparison.Ordinal) OrElse String.Equals(value, "NaN", StringComparison.Ordinal) Then
      Return Nothing
    End If
    Return value
  End Function

  ''' <summary>
  ''' No settings are read; the provider keeps no per-instance state.
  ''' </summary>
  Public Sub Initialize(ByVal settings As System.Collections.Generic.IDictionary(Of String, Object)) Implements IDataProvider2.Initialize
  End Sub

  ''' <summary>
  ''' Every strike and both types for the same underlying and expiry share one file name, such as
  ''' "XYZ-" + yyMMdd + ".json", so one download serves them all.
  ''' </summary>
  Public Function GetDataKey(ByVal keys As IList(Of String)) As String Implements IDataProvider.GetDataKey
    If keys Is Nothing OrElse keys.Count = 0 Then
      Return Nothing
    End If
    Dim optionCode As String = Nothing
    Dim symb As String = Nothing
    Dim expiry As New DateTime
    Dim strike As Double = 0
    Dim optionType As String = Nothing
    GetParameters(keys, optionCode, symb, expiry, strike, optionType)
    If String.IsNullOrEmpty(symb) Then
      Return Nothing
    End If
    Return GetStockSymb(symb) & "-" & expiry.ToString("yyMMdd", CultureInfo.InvariantCulture) & ".json"
  End Function

  Public Function GetDataUrl(ByVal keys As IList(Of String)) As String Implements IDataProvider.GetDataUrl
    If keys Is Nothing OrElse keys.Count = 0 Then
      Return Nothing
    End If
    Dim optionCode As String = Nothing
    Dim symb As String = Nothing
    Dim expiry As New DateTime
    Dim strike As Double = 0
    Dim optionType As String = Nothing
    GetParameters(keys, optionCode, symb, expiry, strike, optionType)
    If String.IsNullOrEmpty(symb) Then
      Return Nothing
    Else
      ' Day, month and year go into separate query values without padding; the option symbol is
      ' passed as given, not the GetStockSymb result.
      Return String.Format(CultureInfo.InvariantCulture, "http://www.google.com/finance/option_chain?q={0}&expd={1}&expm={2}&expy={3}&authuser=0&output=json", symb, expiry.Day, expiry.Month, expiry.Year)
    End If
  End Function

  ''' <summary>
  ''' Returns -1 for missing arguments, unparsable keys or the caught exceptions, and 0 otherwise,
  ''' even when the contract is not in the file.
  ''' </summary>
  Public Function GetDataFromFile(ByVal keys As System.Collections.Generic.IList(Of String), ByVal values As System.Collections.Generic.IDictionary(Of String, Object), ByVal fileName As String) As Integer Implements IDataProvider.GetDataFromFile
    If keys Is Nothing OrElse keys.Count = 0 Then
      Return -1
    End If
    If values Is Nothing Then
      Return -1
    End If
    If String.IsNullOrEmpty(fileName) Then
      Return -1
    End If
    Try
      Dim optionCode As String = Nothing
      Dim symb As String = Nothing
      Dim expiry As New DateTime
      Dim strike As Double = 0
      Dim optionType As String = Nothing
      GetParameters(keys, optionCode, symb, expiry, strike, optionType)
      If String.IsNullOrEmpty(symb) Then
        Return -1
      End If
      Dim text As String = File.ReadAllText(fileName)
      Dim optionCodeText As String = GetYahooOptionCode(symb, expiry, strike, optionType)
      ' Identity fields are written before the search so they are present even when no quote is
      ' found.
      values.Item("OptionCode") = optionCodeText
      values.Item("OptionSymbol") = symb
      values.Item("Symbol") = GetStockSymb(symb)
      values.Item("Exp") = expiry
      values.Item("ExpDate") = expiry
      values.Item("Strike") = strike
      values.Item("Type") = optionType

      ' Chain keys are unquoted, so the section is located by the literal "calls:[" or "puts:["
      ' text and the code search starts there.
      Dim optionIndex As Integer
      Select Case optionType
        Case "CALL"
          optionIndex = text.IndexOf("calls:[", StringComparison.Ordinal)
        Case "PUT"
          optionIndex = text.IndexOf("puts:[", StringComparison.Ordinal)
        Case Else
          optionIndex = -1
      End Select
      If optionIndex < 0 Then
        Return 0
      End If
      Dim index As Integer = text.IndexOf(optionCodeText, optionIndex, StringComparison.Ordinal)
      ' When the exact code is absent, the request is marked with rtd_StaticValues = 1 and only
      ' nearby strikes are reported.
      If index < 0 Then
        values.Item("rtd_StaticValues") = 1
        FindNeighborStrikesByScan(text, optionCodeText, values)
        Return 0
      End If
      ' Backs up to the '{' that opens the contract's object; the next step cuts up to the first
      ' '}', which relies on the object having no nested braces.
      index = text.Substring(0, index).LastIndexOf("{", StringComparison.Ordinal)

      Dim json As String = text.Substring(index, text.IndexOf("}", index, StringComparison.Ordinal) - index + 1)
      ' GetValues must run first: FindNeighborStrikes reads the "strike" entry that GetValues
      ' stores from the object.
      GetValues(json, values)
      FindNeighborStrikes(text, optionCodeText, index, values)
      Return 0

    Catch ex As FileNotFoundException
    Catch ex As DirectoryNotFoundException
    Catch ex As IOException
    Catch ex As InvalidOperationException
    Catch ex As NotSupportedException
    End Try
    Return -1
  End Function

  ''' <summary>
  ''' Strike-0 and Strike+0 both start as the contract's own strike. optionIndex is the object's
  ''' opening brace, so the last ",strike:" before it belongs to the previous contract. The second
  ''' ",strike:" after it belongs to the next contract, because the first one is the contract's own.
  ''' </summary>
  Friend Shared Sub FindNeighborStrikes(ByVal text As String, ByVal optionCode As String, ByVal optionIndex As Integer, ByVal values As IDictionary(Of String, Object))
    Dim previousStrikeIndex As Integer
    Dim nextStrikeIndex As Integer
    Dim strike As Double = CDbl(values.Item("strike"))
    values.Item("Strike-0") = strike
    values.Item("Strike+0") = strike
    previousStrikeIndex = text.Substring(0, optionIndex).LastIndexOf(",strike:", StringComparison.Ordinal)
    If previousStrikeIndex > 0 Then
      ' The value starts 9 characters after the match, past the 8-character ",strike:" and the
      ' opening quote, and runs to the closing quote.
      Dim index As Integer = text.IndexOf(""""c, previousStrikeIndex + 9)
      Dim dblvalue As Double
      Dim value As String = text.Substring(previousStrikeIndex + 9, index - previousStrikeIndex - 9)
      ' Only a strictly lower value is taken as Strike-1, and only a strictly higher one as
      ' Strike+1.
      If Double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, dblvalue) AndAlso dblvalue < strike Then
        values.Item("Strike-1") = dblvalue
      End If
    End If
    nextStrikeIndex = text.IndexOf(",strike:", optionIndex, StringComparison.Ordinal)
    nextStrikeIndex = text.IndexOf(",strike:", nextStrikeIndex + 1, StringComparison.Ordinal)
    If nextStrikeIndex > 0 Then
      Dim index As Integer = text.IndexOf(""""c, nextStrikeIndex + 9)
      Dim dblvalue As Double
      Dim value As String = text.Substring(nextStrikeIndex + 9, index - nextStrikeIndex - 9)
      If Double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, dblvalue) AndAlso dblvalue > strike Then
        values.Item("Strike+1") = dblvalue
      End If
    End If
  End Sub

  ''' <summary>
  ''' Called when the exact code is missing. Every entry sharing the symbol, date and type prefix is
  ''' compared as text with the requested code. Because strikes are zero-padded to eight digits,
  ''' text order matches numeric order. For example, looking for C00110000 among C00105000 and
  ''' C00115000 gives 105 as Strike-1 and Strike-0, and 115 as Strike+1 and Strike+0.
  ''' </summary>
  Friend Shared Sub FindNeighborStrikesByScan(ByVal text As String, ByVal optionCode As String, ByVal values As IDictionary(Of String, Object))

    Dim optionCodeBase As String = GetOptionCodeBase(optionCode)

    If String.IsNullOrEmpty(optionCodeBase) Then
      Return
    End If

    Dim searchKey As String
    Dim optionKey As String
    Dim optionLength As Integer

    searchKey = ",s:""" + optionCodeBase
    optionKey = ",s:""" + optionCode
    optionLength = optionKey.Length

    Dim higherIndex As Integer
    Dim lowerIndex As Integer
    Dim equalIndex As Integer

    Dim index As Integer = text.IndexOf(searchKey, StringComparison.Ordinal)

    lowerIndex = -1
    equalIndex = -1
    higherIndex = -1
    ' Entries are taken to be in ascending order: lowerIndex keeps the last lower entry seen, and
    ' the loop stops at the first higher one.
    While index >= 0

      Dim key As String
      ' Takes exactly as many characters as the requested key, so strikes of the same width are
      ' compared.
      key = text.Substring(index, optionLength)
      If key < optionKey Then
        lowerIndex = index
      ElseIf key > optionKey Then
        higherIndex = index
        Exit While
      Else
        equalIndex = index
      End If
      index = text.IndexOf(searchKey, index + 1, StringComparison.Ordinal)
    End While

    If lowerIndex >= 0 Then
      ' The strike text is the part after the prefix, with the same length as the requested code's
      ' strike digits.
      values.Item("Strike-1") = GetOptionStrike(text.Substring(lowerIndex + searchKey.Length, optionCode.Length - optionCodeBase.Length))
      values.Item("Strike-0") = values.Item("Strike-1")
    End If

    If higherIndex >= 0 Then
      values.Item("Strike+1") = GetOptionStrike(text.Substring(higherIndex + searchKey.Length, optionCode.Length - optionCodeBase.Length))
      values.Item("Strike+0") = values.Item("Strike+1")
    End If

    ' An exact text match overrides both zero-offset strikes with its own value.
    If equalIndex >= 0 Then
      values.Item("Strike-0") = GetOptionStrike(text.Substring(equalIndex + searchKey.Length, optionCode.Length - optionCodeBase.Length))
      values.Item("Strike+0") = values.Item("Strike-0")
      Return
    End If
  End Sub

  ''' <summary>
  ''' Uses the same locating rule as ParseOptionCode and returns the upper-case prefix through the
  ''' type letter, or Nothing when that rule fails.
  ''' </summary>
  Friend Shared Function GetOptionCodeBase(ByVal optionCode As String) As String
    If String.IsNullOrEmpty(optionCode) Then
      Return Nothing
    End If
    Dim index As Integer
    index = optionCode.IndexOfAny({"1"c, "2"c})
    If index < 0 Then
      Return Nothing
    End If
    index = optionCode.IndexOfAny({"C"c, "P"c}, index)
    If index < 7 Then
      Return Nothing
    End If
    Return (optionCode.Substring(0, index + 1)).ToUpperInvariant()
  End Function

  ''' <summary>
  ''' Parsing here uses the current culture. Failure gives 0. Digit-only text is scaled by its
  ''' length like ParseOptionCode, so "00115000" gives 115, while text containing '.' is kept as
  ''' parsed.
  ''' </summary>
  Friend Shared Function GetOptionStrike(ByVal value As String) As Double
    Dim dblValue As Double
    If Not Double.TryParse(value, dblValue) Then
      Return 0
    End If
    If value.IndexOf("."c) < 0 Then
      Select Case value.Length
        Case 8
          dblValue = dblValue / 1000
        Case 7
          dblValue = dblValue / 100
        Case 6
          dblValue = dblValue / 10
      End Select
    End If
    Return dblValue
  End Function

  ''' <summary>
  ''' Parses a flat object of the form {key:"value",...}. startIndex 1 skips '{'; each value starts
  ''' two past the colon, after the quote, and runs to the next quote; the next key starts two past
  ''' that quote, after the comma. For {s:"X",p:"1.5"} this yields s = X and p = 1.5. Values
  ''' containing quotes or colons would be split wrongly.
  ''' </summary>
  Private Shared Sub GetValues(ByVal text As String, ByVal values As IDictionary(Of String, Object))

    Dim startIndex As Integer = 1
    Dim index As Integer = text.IndexOf(":"c)
    While index >= 0
      Dim closeIndex As Integer = text.IndexOf(""""c, index + 2)
      If closeIndex < 0 Then
        Exit While
      End If
      AddValue(values, text.Substring(startIndex, index - startIndex), text.Substring(index + 2, closeIndex - index - 2))
      startIndex = closeIndex + 2
      index = text.IndexOf(":"c, startIndex)
    End While

    ' The count includes the seven identity entries already written by GetDataFromFile, so
    ' renaming happens only once parsed fields have been added.
    If values.Count > 8 Then
      Dim key As String
      For Each key In ColumnSynonyms.Keys
        If (values.ContainsKey(key)) Then
          values.Item(ColumnSynonyms.Item(key)) = values.Item(key)
        End If
      Next
      ' Short names are removed after copying; "s" and "name" have no synonym and are simply
      ' dropped, while "strike" stays for FindNeighborStrikes.
      values.Remove("s")
      values.Remove("p")
      values.Remove("c")
      values.Remove("b")
      values.Remove("a")
      values.Remove("oi")
      values.Remove("vol")
      values.Remove("name")
    End If

    If values.ContainsKey("bid") AndAlso values.ContainsKey("ask") AndAlso (TypeOf (values.Item("bid")) Is Double) AndAlso (TypeOf (values.Item("ask")) Is Double) Then
      values.Item("Mark") = (CDbl(values.Item("bid")) + CDbl(values.Item("ask"))) / 2
    End If

    ' The change is given as a fraction of the previous price: Last 2.2 and Change 0.2 give 0.2 /
    ' 2.0 = 0.1. It is skipped when the previous price is zero.
    If values.ContainsKey("Last") AndAlso values.ContainsKey("Change") AndAlso TypeOf (values.Item("Last")) Is Double AndAlso TypeOf (values.Item("Change")) Is Double Then
      Dim previousPrice As Double = CDbl(values.Item("Last")) - CDbl(values.Item("Change"))
      If previousPrice <> 0 Then
        values.Item("ChangeInPercent") = CDbl(values.Item("Change")) / previousPrice
        values.Item("PercentChange") = values.Item("ChangeInPercent")
      End If
    End If
  End Sub

  ''' <summary>
  ''' Only names listed in ColumnTypes are stored. "N/A", "NaN" and "-" become Nothing. XmlConvert
  ''' parses culture-invariantly and rejects separators, so "1,250" for an Integer column raises
  ''' FormatException and is stored as Nothing rather than aborting the object.
  ''' </summary>
  Private Shared Sub AddValue(ByVal values As IDictionary(Of String, Object), ByVal name As String, ByVal value As String)
    Dim [type] As String = Nothing
    Dim val As Object = Nothing
    Try
      If ColumnTypes.TryGetValue(name, [type]) Then
        If String.Equals(value, "N/A", StringComparison.Ordinal) OrElse String.Equals(value, "NaN", StringComparison.Ordinal) OrElse String.Equals(value, "-", StringComparison.Ordinal) Then
          val = Nothing
        ElseIf value IsNot Nothing Then
          Select Case [type]
            Case "String"
              val = value
            Case "Integer"
              val = Xml.XmlConvert.ToInt32(value)
            Case "Double"
              val = Xml.XmlConvert.ToDouble(value)
            Case "Percent"
              val = (Xml.XmlConvert.ToDouble(value.Replace("%", "")) / 100.0)
            Case "DateTime"
              val = Xml.XmlConvert.ToDateTime(value, "M/d/yyyy")
            Case "DateTimeSQL"
              val = Xml.XmlConvert.ToDateTime(value, "yyyy-MM-dd")
            Case "TimeSpan"
              Dim dateValue As DateTime = DateTime.MinValue
              val = dateValue.Date.Add(Xml.XmlConvert.ToDateTime(value, "h:mmtt").TimeOfDay)
            Case Else
              val = value
          End Select
        Else
          ' A missing value becomes an empty string for String columns and Nothing for all others.
          If [type] = "String" Then
            val = String.Empty
          Else
            val = Nothing
          End If
        End If
        values.Item(name) = val
      End If
    Catch ex As NullReferenceException
      values.Item(name) = Nothing
    Catch ex As ArgumentNullException
      values.Item(name) = Nothing
    Catch ex As FormatException
      values.Item(name) = Nothing
    Catch ex As OverflowException
      values.Item(name) = Nothing
    End Try
  End Sub

End Class
