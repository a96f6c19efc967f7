' Builds query URLs for daily historical quotes per symbol, names the file each download is stored
' in, and reads values back out of the downloaded XML, in which quotes are ordered newest first.
' The second key selects one of three modes: "TradingDay" lists trading dates, a short number
' averages volume over that many quotes, and anything else returns one day's quote with changes
' from the quote after it. GetDataKey widens the shared StartDate/EndDate range so that one
' download per symbol covers every requested date. GetDataUrl builds the request from that range
' and records it in FirstDates. GetDataFromFile later uses FirstDates to judge dates that are
' missing from the file.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml

Public Class YahooFinanceHistoricalData
    Implements RenlaLix.IDataProvider

    ''' <summary>
    ''' Maps XML element names, ignoring case, to the conversion AddValue applies; AddValue stores
    ''' only elements listed here, so other children of a quote are dropped.
    ''' </summary>
    Private Shared ColumnTypes As Dictionary(Of String, String) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) _
        From {{"Volume", "Integer"}, {"Adj_Close", "Double"}, {"Close", "Double"}, {"High", "Double"}, {"Low", "Double"}, {"Open", "Double"}, {"Date", "DateTimeSQL"}}

    ''' <summary>
    ''' After parsing, the Adj_Close value is copied under AdjClose, which the change calculation in
    ''' GetDataFromFile reads.
    ''' </summary>
    Private Shared ColumnSynonyms As Dictionary(Of String, String) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) _
        From {{"Adj_Close", "AdjClose"}}

    ''' <summary>
    ''' Renames each column of the following, older quote to a Prev-prefixed key so it sits beside
    ''' the current quote's values.
    ''' </summary>
    Private Shared PrevColumns As Dictionary(Of String, String) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) _
        From {{"Volume", "PrevVolume"}, {"Adj_Close", "PrevAdjClose"}, {"Close", "PrevClose"}, {"High", "PrevHigh"}, {"Low", "PrevLow"}, {"Open", "PrevOpen"}, {"Date", "PrevDate"}}

    ''' <summary>
    ''' Steps back to the previous weekday without looking at holidays: Monday goes back 3 days to
    ''' Friday, Sunday 2 days to Friday, and every other day, Saturday included, one day.
    ''' </summary>
    Friend Shared Function GetLastTradeDate(ByVal fromDate As Date) As Date
        Select Case fromDate.DayOfWeek
            Case DayOfWeek.Monday
                Return fromDate.AddDays(-3)
            Case DayOfWeek.Sunday
                Return fromDate.AddDays(-2)
            Case Else
                Return fromDate.AddDays(-1)
        End Select

    End Function


    ''' <summary>
    ''' Remember the furthest date currently queried
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Property EndDate As Date = GetLastTradeDate(Now.AddDays(-1))

    ''' <summary>
    ''' Remember the furthest date currently queried
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Property StartDate As Date = GetLastTradeDate(Now.AddDays(-7))

    ''' <summary>
    ''' Holds, per symbol, the StartDate in force when GetDataUrl built its URL; GetAggregates and
    ''' ParseYqlData use it to accept requests that reach before the downloaded range.
    ''' </summary>
    Private Shared FirstDates As New Dictionary(Of String, Date)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Reads keys(1) as a date, a count of trading days or an OLE Automation date, and returns the
    ''' earliest date the request needs. When the input is an OLE date or unparseable, it rewrites
    ''' keys(1) in place as yyyy-MM-dd so that later calls see a date string.
    ''' </summary>
    Friend Shared Function GetTradeDate(ByVal keys As IList(Of String)) As Date
        Dim days As Double = 0
        Dim tradeDate As Date = Nothing

        If keys.Count = 1 OrElse String.IsNullOrEmpty(keys(1)) OrElse keys(1) = "0" Then
            tradeDate = GetLastTradeDate(Now)
        ElseIf Date.TryParseExact(keys(1), "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.NoCurrentDateDefault, tradeDate) Then
        ElseIf Double.TryParse(keys(1), NumberStyles.Float, CultureInfo.InvariantCulture, days) Then
            ' Trading days are turned into calendar days at 7 for every 5, with floors of one and
            ' two years. For example, 20 gives 28 and goes back 365 days; 300 gives 420 and goes
            ' back 731; 600 gives 840 and goes back 841.
            If days < 10000 Then
                days = days / 5 * 7
                If days <= 365 Then
                    tradeDate = Now.AddDays(-365)
                ElseIf days < 730 Then
                    tradeDate = Now.AddDays(-731)
                Else
                    tradeDate = Now.AddDays(-days - 1)
                End If
            Else
                ' Values of 10000 or more are taken as OLE Automation serial dates.
                tradeDate = Date.FromOADate(days)
                keys(1) = tradeDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            End If
        Else
            tradeDate = GetLastTradeDate(Now.AddDays(-1))
            keys(1) = tradeDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        End If

        Return tradeDate
    End Function

    ''' <summary>
    ''' Returns the cache file name. TradingDay requests get their own file; all other requests
    ''' share one file per symbol, so the shared date range is widened here before GetDataUrl reads
    ''' it.
    ''' </summary>
    Public Function GetDataKey(keys As IList(Of String)) As String Implements IDataProvider.GetDataKey
        If keys Is Nothing OrElse keys.Count = 0 OrElse String.IsNullOrEmpty(keys(0)) Then Return Nothing

        If keys.Count > 1 AndAlso String.Equals(keys(1), "TradingDay") Then Return keys(0) & "-TradingDays.xml"

        Dim tradeDate As Date = GetTradeDate(keys)

        If EndDate < tradeDate AndAlso keys.Count > 1 Then EndDate = tradeDate
        ' The five-day margin keeps the previous trading day's quote inside the range even across
        ' a weekend, so the change against the prior close can be computed.
        If StartDate > tradeDate.AddDays(-5) Then StartDate = tradeDate.AddDays(-5)

        Return keys(0) & ".xml"
    End Function

    ''' <summary>
    ''' TradingDay requests start 732 days back. Others use the shared StartDate and end at the
    ''' shared EndDate, or at the last trade date when no date key is given.
    ''' </summary>
    Public Function GetDataUrl(keys As IList(Of String)) As String Implements IDataProvider.GetDataUrl
        If keys Is Nothing OrElse keys.Count = 0 OrElse String.IsNullOrEmpty(keys(0)) Then Return Nothing

        Dim endDateString As String, startDateString As String
        If keys.Count > 1 AndAlso String.Equals(keys(1), "TradingDay") Then
            startDateString = Now.AddDays(-732).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        Else
            startDateString = StartDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            ' Store first date for each symbol for missing date analysis
            FirstDates(keys(0)) = StartDate
        End If
        If keys.Count = 1 OrElse String.IsNullOrEmpty(keys(1)) OrElse keys(1) = "0" Then
            endDateString = GetLastTradeDate(Now).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        Else
            endDateString = EndDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        End If

        ' The YQL statement is percent-encoded, with placeholders {0} for the symbol, {1} for the
        ' start date and {2} for the end date.
        Dim URL As String =
"http://query.yahooapis.com/v1/public/yql?q=select%20*%20from%20yahoo.finance.historicaldata%20where%20symbol%20%3D%20%22{0}%22%20and%20startDate%20%3D%20%22{1}%22%20and%20endDate%20%3D%20%22{2}%22&env=store%3A%2F%2Fdatatables.org%2Falltableswithkeys"

        URL = String.Format(CultureInfo.InvariantCulture, URL, keys(0), startDateString, endDateString)

        Return URL
    End Function


    ''' <summary>
    ''' Returns 0 on success, -1 for bad arguments or a caught read error, and -10, passed up from
    ''' the helpers, when the file does not hold the requested data.
    ''' </summary>
    Public Function GetDataFromFile(ByVal keys As IList(Of String), ByVal values As IDictionary(Of String, Object), ByVal fileName As String) As Integer Implements IDataProvider.GetDataFromFile
        If keys Is Nothing OrElse keys.Count = 0 OrElse String.IsNullOrEmpty(keys(0)) Then Return -1
        If values Is Nothing Then Return -1
        If String.IsNullOrEmpty(fileName) Then Return -1

        Try
            If keys.Count > 1 AndAlso String.Equals(keys(1), "TradingDay", StringComparison.OrdinalIgnoreCase) Then
                Dim text As String = IO.File.ReadAllText(fileName, Encoding.UTF8)
                Return GetTradingDates(text, values)
            ElseIf keys.Count = 2 AndAlso keys(1) > "0" AndAlso keys(1).Length < 5 Then
                Dim text As String = IO.File.ReadAllText(fileName, Encoding.UTF8)
                Return GetAggregates(text, keys, values)
            Else

                ' Receives the quote that follows the matched one in the file, which is the
                ' previous trading day because quotes run newest first.
                Dim prevValues As Dictionary(Of String, Object) = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

                Dim result As Integer = ParseYqlData(keys, values, fileName, prevValues)
                If result <> 0 Then Return result

                If values.Count > 0 Then
                    For Each key As String In ColumnSynonyms.Keys
                        If values.ContainsKey(key) Then
                            values(ColumnSynonyms(key)) = values(key)
                        End If
                    Next
                End If
                If prevValues.Count > 0 Then
                    For Each column As String In PrevColumns.Keys
                        If prevValues.ContainsKey(column) Then
                            values(PrevColumns(column)) = prevValues(column)
                        End If
                    Next

                    ' Example: Close 102 and PrevClose 100 give Change 2 and ChangeInPercent 0.02,
                    ' a fraction rather than a percentage. A zero previous close is skipped to
                    ' avoid dividing by zero.
                    If values.ContainsKey("Close") AndAlso values.ContainsKey("PrevClose") AndAlso TypeOf values("Close") Is Double AndAlso TypeOf values("PrevClose") Is Double AndAlso CDbl(values("PrevClose")) <> 0 Then
                        values("Change") = CDbl(values("Close")) - CDbl(values("PrevClose"))
                        values("ChangeInPercent") = CDbl(values("Close")) / CDbl(values("PrevClose")) - 1
                    End If

                    If values.ContainsKey("AdjClose") AndAlso values.ContainsKey("PrevAdjClose") AndAlso TypeOf values("AdjClose") Is Double AndAlso TypeOf values("PrevAdjClose") Is Double AndAlso CDbl(values("PrevAdjClose")) <> 0 Then
                        values("AdjChange") = CDbl(values("AdjClose")) - CDbl(values("PrevAdjClose"))
                        values("AdjChangeInPercent") = CDbl(values("AdjClose")) / CDbl(values("PrevAdjClose")) - 1
                    End If
                End If

                Return 0
            End If



        Catch ex As FileNotFoundException
        Catch ex As DirectoryNotFoundException
        Catch ex As IOException
        Catch ex As InvalidOperationException
        Catch ex As NotSupportedException
        End Try
        ' Reached only after one of the caught exceptions above; other exception types propagate.
        Return -1
    End Function

    ''' <summary>
    ''' Sums Volume over the first days quotes in file order, which are the newest, and reports the
    ''' date of the oldest one counted. For example, days 3 with volumes 100, 200 and 300 gives
    ''' AverageVolume 200.
    ''' </summary>
    Friend Shared Function GetAggregates(ByVal text As String, ByVal keys As IList(Of String), ByVal values As IDictionary(Of String, Object)) As Integer
        Dim days As Integer = 0

        If Not Integer.TryParse(keys(1), NumberStyles.Integer, CultureInfo.InvariantCulture, days) Then Return -1

        Const volumeStart As String = "<Volume>"
        Dim volumeIndex As Integer = text.IndexOf(volumeStart, StringComparison.Ordinal)
        If volumeIndex < 0 Then Return -10
        Dim lastIndex As Integer = text.Length - 1
        Dim volumeStartLength As Integer = volumeStart.Length
        Dim startIndex As Integer = volumeIndex
        Dim count As Integer = 0
        Dim volume As Long = 0
        ' Each pass adds the volume after the current tag, then searches again from one character
        ' past it; the loop stops at the requested count or when no tag remains.
        While volumeIndex >= 0 AndAlso volumeIndex < lastIndex
            startIndex = volumeIndex
            volume += GetVolume(text, volumeIndex + volumeStartLength)
            count += 1
            If count = days Then Exit While
            volumeIndex = text.IndexOf(volumeStart, volumeIndex + 1, StringComparison.Ordinal)
        End While

        If count = 0 Then Return -1

        Const dateStart As String = "<Date>"
        ' startIndex is the last counted Volume. The date is taken from the Date tag before it,
        ' the first child of the same quote.
        volumeIndex = text.LastIndexOf(dateStart, startIndex, StringComparison.Ordinal)
        ' Only the first 10 characters after the tag are read, i.e. a yyyy-MM-dd date.
        If volumeIndex < 0 Then Return -1

        Dim datePrev As Date = CDate(GetDateTime(text.Substring(volumeIndex + dateStart.Length, 10)))

        values("Date") = datePrev
        values("Day") = count
        ' With fewer quotes than requested, Date and Day are still set but AverageVolume is not.
        ' The result is 0 only when the oldest counted quote predates the symbol's recorded first
        ' date, otherwise -10.
        If count < days Then
            Dim firstDate As Date
            If FirstDates.TryGetValue(keys(0), firstDate) AndAlso datePrev < firstDate Then Return 0
            Return -10
        End If

        values("AverageVolume") = volume / count

        Return 0
    End Function

    ''' <summary>
    ''' Parses the digits from start up to the next "&lt;", the closing tag; returns -1 if no tag
    ''' follows or the text is not an integer.
    ''' </summary>
    Friend Shared Function GetVolume(ByVal text As String, ByVal start As Integer) As Integer
        Dim volumeEnd As Integer = text.IndexOf("<", start)

        If volumeEnd < 0 Then Return -1

        Dim volume As Integer = 0
        If Not Integer.TryParse(text.Substring(start, volumeEnd - start), NumberStyles.Integer, CultureInfo.InvariantCulture, volume) Then Return -1

        Return volume
    End Function

    ''' <summary>
    ''' Stores each quote's date under keys "1", "2" and so on in file order; a date that does not
    ''' parse as yyyy-MM-dd is stored as Nothing.
    ''' </summary>
    Friend Shared Function GetTradingDates(ByVal text As String, ByVal values As IDictionary(Of String, Object)) As Integer

        Const dateStart As String = "<Date>"
        Dim dateIndex As Integer = text.IndexOf(dateStart, StringComparison.Ordinal)
        ' -10 marks a file with no Date elements at all.
        If dateIndex < 0 Then Return -10
        Dim lastIndex As Integer = text.Length - 1
        Dim dateStartLength As Integer = dateStart.Length

        Dim count As Integer = 0
        While dateIndex >= 0 AndAlso dateIndex < lastIndex

            count += 1
            values(count.ToString("D", CultureInfo.InvariantCulture)) = GetDateTime(text.Substring(dateIndex + dateStartLength, 10))
            dateIndex = text.IndexOf(dateStart, dateIndex + 1, StringComparison.Ordinal)

        End While

        If values.Count Then Return 0
        Return -1
    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns an Object: the parsed Date, or Nothing if the
    ''' text is not yyyy-MM-dd.
    ''' </summary>
    Private Shared Function GetDateTime(ByVal value As String)
        Dim result As Date
        If Date.TryParseExact(value, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.NoCurrentDateDefault, result) Then Return result
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the quote whose Date equals keys(1), or the newest date when no date key is given, and
    ''' fills values from it and prevValues from the quote after it.
    ''' </summary>
    Private Shared Function ParseYqlData(ByVal keys As IList(Of String), ByVal values As IDictionary(Of String, Object),
                                             ByVal fileName As String, ByVal prevValues As IDictionary(Of String, Object)) As Integer
        Dim text As String = IO.File.ReadAllText(fileName)
        Dim dateTarget As String = Nothing
        If keys.Count = 1 OrElse String.IsNullOrEmpty(keys(1)) OrElse keys(1) = "0" Then
            dateTarget = String.Format(CultureInfo.InvariantCulture, "<Date>{0}</Date>", GetEndDateFromXML(text))
        Else
            dateTarget = String.Format(CultureInfo.InvariantCulture, "<Date>{0}</Date>", keys(1))
        End If

        Dim dateIndex As Integer = text.IndexOf(dateTarget, StringComparison.Ordinal)

        ' When the date is absent, the file's oldest and newest dates decide the outcome. A date
        ' before the file's range returns only Date if it is after the symbol's recorded first
        ' date. A gap inside the range, or a date past the shared EndDate, sets rtd_StaticValues.
        ' A date past the file's end but not past EndDate returns -10.
        If dateIndex < 0 Then

            Dim startDateText As String = GetStartDateFromXML(text), endDateText As String = GetEndDateFromXML(text)
            If String.IsNullOrEmpty(startDateText) Then Return -1
            If keys(1) < startDateText Then
                Dim firstDate As Date
                If FirstDates.TryGetValue(keys(0), firstDate) AndAlso keys(1) > firstDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) Then
                    values("Date") = GetDateTime(keys(1))
                    Return 0
                End If
                Return -10
            ElseIf keys(1) <= endDateText Then

                values("rtd_StaticValues") = 1

                Return 0
            ElseIf keys(1) > EndDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) Then

                values("rtd_StaticValues") = 1

                Return 0
            End If

            Return -10
        End If

        ' Moves back to the "<" that opens the enclosing quote, since Date is its first child, so
        ' the fragment below starts at the quote tag.
        dateIndex = text.Substring(0, dateIndex).LastIndexOf("<"c)

        Dim item As String = text.Substring(dateIndex, text.IndexOf("</quote>", dateIndex, StringComparison.Ordinal) - dateIndex + "</quote>".Length)

        GetValues(item, values)

        ' The next quote element holds the previous trading day; the oldest quote in the file has
        ' none, which yields -10.
        dateIndex = text.IndexOf("<quote ", dateIndex + 1, StringComparison.Ordinal)

        If dateIndex < 0 Then Return -10

        item = text.Substring(dateIndex, text.IndexOf("</quote>", dateIndex, StringComparison.Ordinal) - dateIndex + "</quote>".Length)

        GetValues(item, prevValues)

        Return 0
    End Function

    ''' <summary>
    ''' Quotes run newest first, so the last Date in the file is the oldest, i.e. the start date.
    ''' </summary>
    Friend Shared Function GetStartDateFromXML(ByVal text As String) As String
        Const dateTarget = "<Date>"
        Dim index = text.LastIndexOf(dateTarget, StringComparison.Ordinal)
        If index < 0 Then Return Nothing
        Return text.Substring(index + dateTarget.Length, 10)
    End Function
    ''' <summary>
    ''' The first Date in the file is the newest, i.e. the end date; as with the start date, only 10
    ''' characters are taken.
    ''' </summary>
    Friend Shared Function GetEndDateFromXML(ByVal text As String) As String
        Const dateTarget = "<Date>"
        Dim index = text.IndexOf(dateTarget, StringComparison.Ordinal)
        If index < 0 Then Return Nothing
        Return text.Substring(index + dateTarget.Length, 10)
    End Function

    ''' <summary>
    ''' Parses one quote fragment. The StringReader is closed directly only when the XmlTextReader
    ''' over it was never created.
    ''' </summary>
    Private Shared Sub GetValues(ByVal text As String, ByVal values As IDictionary(Of String, Object))
        Dim stringReader As StringReader = Nothing
        Dim xmlTextReader As XmlTextReader = Nothing

        Try
            stringReader = New StringReader(text)
            xmlTextReader = New XmlTextReader(stringReader)
            GetValues(xmlTextReader, values)
        Finally
            If xmlTextReader IsNot Nothing Then
                xmlTextReader.Close()
            ElseIf stringReader IsNot Nothing Then
                stringReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Each text node is stored under the most recently opened element's name; empty elements store
    ''' Nothing, and attributes are not read.
    ''' </summary>
    Private Shared Sub GetValues(ByVal reader As XmlTextReader, ByVal values As IDictionary(Of String, Object))
        Dim name As String = Nothing
        While reader.Read()
            Select Case reader.NodeType
                Case XmlNodeType.Element
                    name = reader.Name
                    If reader.IsEmptyElement Then
                        AddValue(values, name, Nothing)
                    End If
                Case XmlNodeType.Text
                    AddValue(values, name, reader.Value)

            End Select
        End While
    End Sub

    ''' <summary>
    ''' Converts a raw string by its ColumnTypes entry, for example Volume "12345" to Integer 12345
    ''' and Close "101.5" to Double. Unlisted names are ignored, and conversion errors store Nothing
    ''' instead of failing the read.
    ''' </summary>
    Private Shared Sub AddValue(ByVal values As IDictionary(Of String, Object), ByVal name As String, ByVal value As String)

        Dim type As String = Nothing
        Dim typedValue As Object = Nothing
        Try
            If ColumnTypes.TryGetValue(name, type) Then
                If Not value Is Nothing Then
                    Select Case type
                        Case "String"
                            typedValue = value
                        Case "Integer"
                            typedValue = XmlConvert.ToInt32(value)
                        Case "Double"
                            typedValue = XmlConvert.ToDouble(value)
                        Case "Percent"
                            typedValue = XmlConvert.ToDouble(value.Replace("%", "")) / 100
                        Case "DateTime"
                            typedValue = XmlConvert.ToDateTime(value, "M/d/yyyy")
                        Case "DateTimeSQL"
                            typedValue = XmlConvert.ToDateTime(value, "yyyy-MM-dd")
                        Case "TimeSpan"
                            ' Keeps only the time of day, attached to the date part of
                            ' Date.MinValue.
                            typedValue = Date.MinValue.Date.Add(XmlConvert.ToDateTime(value, "h:mmtt").TimeOfDay)
                        Case Else
                            typedValue = value
                    End Select
                Else
                    If type = "String" Then
                        typedValue = String.Empty
                    Else
                        typedValue = Nothing
                    End If
                End If

                values(name) = typedValue

            End If
        Catch ex As NullReferenceException
            values(name) = Nothing
        Catch ex As ArgumentNullException
            values(name) = Nothing
        Catch ex As FormatException
            values(name) = Nothing
        Catch ex As OverflowException
            values(name) = Nothing
        End Try
    End Sub
End Class
