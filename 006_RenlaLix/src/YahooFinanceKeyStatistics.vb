' Reads a saved copy of a stock's key-statistics web page and turns the label/value rows of its
' HTML tables into a name-to-value dictionary. GetDataKey and GetDataUrl derive a cache file name
' and the page address from the first key. GetDataFromFile reads that file and hands the text to
' ParseText, which walks the tags, stores two-cell rows only after a qualifying heading row, and
' cleans each row with FormatName and FormatValue. The shared ColumnTypes and ColumnSynonyms
' tables are built once in the shared constructor and ignore case.
Imports System.Globalization
Imports System.IO
Imports System.Text

Public Class YahooFinanceKeyStatistics
	Implements IDataProvider2

	''' <summary>
	''' Maps a column name to one of the type labels "String", "Integer", "Double", "Percent",
	''' "DateTime" or "TimeSpan".
	''' </summary>
	Private Shared ColumnTypes As Dictionary(Of String, String)
	Private Shared ColumnSynonyms As Dictionary(Of String, String)

	''' <summary>
	''' Runs once before the class is first used. Add throws on a duplicate key, and the comparer
	''' ignores case, so a new entry differing from an existing one only by case would make the type
	''' unusable.
	''' </summary>
	Shared Sub New()
		ColumnTypes = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
		ColumnTypes.Add("DividendPayDate", "String")
		ColumnTypes.Add("ExDividendDate", "String")
		ColumnTypes.Add("MarketCapitalization", "String")
		ColumnTypes.Add("Name", "String")
		ColumnTypes.Add("StockExchange", "String")
		ColumnTypes.Add("Symbol", "String")
		ColumnTypes.Add("Commission", "String")
		ColumnTypes.Add("DaysRange", "String")
		ColumnTypes.Add("DaysRangeRealtime", "String")
		ColumnTypes.Add("EBITDA", "String")
		ColumnTypes.Add("MarketCapRealtime", "String")
		ColumnTypes.Add("Notes", "String")
		ColumnTypes.Add("YearRange", "String")

		ColumnTypes.Add("Volume", "Integer")
		ColumnTypes.Add("AverageDailyVolume", "Integer")

		ColumnTypes.Add("Ask", "Double")
		ColumnTypes.Add("AskRealtime", "Double")
		ColumnTypes.Add("Bid", "Double")
		ColumnTypes.Add("BidRealtime", "Double")
		ColumnTypes.Add("BookValue", "Double")

		ColumnTypes.Add("Change", "Double")
		ColumnTypes.Add("ChangeFromFiftydayMovingAverage", "Double")
		ColumnTypes.Add("ChangeFromTwoHundreddayMovingAverage", "Double")
		ColumnTypes.Add("ChangeFromYearHigh", "Double")
		ColumnTypes.Add("ChangeFromYearLow", "Double")
		ColumnTypes.Add("ChangeRealtime", "Double")
		ColumnTypes.Add("DaysHigh", "Double")
		ColumnTypes.Add("DaysLow", "Double")
		ColumnTypes.Add("DividendYield", "Double")
		ColumnTypes.Add("DividendShare", "Double")
		ColumnTypes.Add("EarningsShare", "Double")
		ColumnTypes.Add("EPSEstimateCurrentYear", "Double")
		ColumnTypes.Add("EPSEstimateNextQuarter", "Double")
		ColumnTypes.Add("EPSEstimateNextYear", "Double")
		ColumnTypes.Add("FiftydayMovingAverage", "Double")
		ColumnTypes.Add("LastTradePriceOnly", "Double")
		ColumnTypes.Add("OneyrTargetPrice", "Double")
		ColumnTypes.Add("Open", "Double")
		ColumnTypes.Add("PEGRatio", "Double")
		ColumnTypes.Add("PERatio", "Double")
		ColumnTypes.Add("PERatioRealtime", "Double")
		ColumnTypes.Add("PreviousClose", "Double")
		ColumnTypes.Add("PriceBook", "Double")
		ColumnTypes.Add("PriceEPSEstimateCurrentYear", "Double")
		ColumnTypes.Add("PriceEPSEstimateNextYear", "Double")
		ColumnTypes.Add("PriceSales", "Double")
		ColumnTypes.Add("ShortRatio", "Double")
		ColumnTypes.Add("TwoHundreddayMovingAverage", "Double")
		ColumnTypes.Add("YearHigh", "Double")
		ColumnTypes.Add("YearLow", "Double")

		ColumnTypes.Add("ChangeinPercent", "Percent")
		ColumnTypes.Add("PercebtChangeFromYearHigh", "Percent")
		ColumnTypes.Add("PercentChange", "Percent")
		ColumnTypes.Add("PercentChangeFromFiftydayMovingAverage", "Percent")
		ColumnTypes.Add("PercentChangeFromTwoHundreddayMovingAverage", "Percent")
		ColumnTypes.Add("PercentChangeFromYearLow", "Percent")

		ColumnTypes.Add("LastTradeDate", "DateTime")
		ColumnTypes.Add("TradeDate", "DateTime")

		ColumnTypes.Add("LastTradeTime", "TimeSpan")

		' Keys match ColumnTypes entries regardless of case, so "TwoHundredDayMovingAverage" pairs
		' with "TwoHundreddayMovingAverage" and "ChangeInPercent" with "ChangeinPercent".
		ColumnSynonyms = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
		ColumnSynonyms.Add("DaysHigh", "High")
		ColumnSynonyms.Add("DaysLow", "Low")
		ColumnSynonyms.Add("LastTradePriceOnly", "Last")
		ColumnSynonyms.Add("PercebtChangeFromYearHigh", "PercentChangeFromYearHigh")
		ColumnSynonyms.Add("PreviousClose", "PrevClose")
		ColumnSynonyms.Add("FiftydayMovingAverage", "MA50")
		ColumnSynonyms.Add("TwoHundredDayMovingAverage", "MA200")
		ColumnSynonyms.Add("ChangeFromFiftyDayMovingAverage", "ChangeFromMA50")
		ColumnSynonyms.Add("ChangeFromTwoHundredDayMovingAverage", "ChangeFromMA200")
		ColumnSynonyms.Add("PercentChangeFromFiftyDayMovingAverage", "PercentChangeFromMA50")
		ColumnSynonyms.Add("PercentChangeFromTwoHundredDayMovingAverage", "PercentChangeFromMA200")

		ColumnSynonyms.Add("OneYrTargetPrice", "OneYearTargetPrice")

		ColumnSynonyms.Add("PERatio", "PE")
		ColumnSynonyms.Add("PEGRatio", "PEG")
		ColumnSynonyms.Add("EPSEstimateCurrentYear", "EPSEstCurrentYear")
		ColumnSynonyms.Add("EPSEstimateNextQuarter", "EPSEstNextQuarter")
		ColumnSynonyms.Add("EPSEstimateNextYear", "EPSEstNextYear")
		ColumnSynonyms.Add("MarketCapitalization", "MarketCap")
		ColumnSynonyms.Add("PriceEPSEstimateCurrentYear", "PriceEPSEstCurrentYear")
		ColumnSynonyms.Add("PriceEPSEstimateNextYear", "PriceEPSEstNextYear")
		ColumnSynonyms.Add("Name", "CompanyName")
		ColumnSynonyms.Add("ChangeInPercent", "PercentChange")
	End Sub

	Public Sub Initialize(ByVal settings As IDictionary(Of String, Object)) Implements IDataProvider2.Initialize
	End Sub

	''' <summary>
	''' Only the first key is used: {"MSFT"} gives "MSFT.htm". A null or empty list gives Nothing.
	''' </summary>
	Public Function GetDataKey(ByVal keys As IList(Of String)) As String Implements IDataProvider.GetDataKey
		If keys Is Nothing OrElse keys.Count = 0 Then
			Return Nothing
		End If

		Return keys(0) & ".htm"
	End Function

	Public Function GetDataUrl(ByVal keys As IList(Of String)) As String Implements IDataProvider.GetDataUrl
		If keys Is Nothing OrElse keys.Count = 0 Then
			Return Nothing
		End If

		' Invariant culture keeps the formatting independent of the current thread culture.
		Return String.Format(CultureInfo.InvariantCulture, "http://finance.yahoo.com/q/ks?s={0}+Key+Statistics", keys(0))
	End Function

	''' <summary>
	''' Returns 0 on success, even when nothing was parsed. Returns -1 for bad arguments or the
	''' caught exception types; any other exception reaches the caller.
	''' </summary>
	Public Function GetDataFromFile(ByVal keys As IList(Of String), ByVal values As IDictionary(Of String, Object), ByVal fileName As String) As Integer Implements IDataProvider.GetDataFromFile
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
			Dim text As String = System.IO.File.ReadAllText(fileName)
			ParseText(text, values)
			If values.Count > 0 Then
				' Symbol is added only when parsing found something, so an empty result stays
				' empty.
				values("Symbol") = keys(0)
			End If
		Catch ex As FileNotFoundException
			Return -1
		Catch ex As DirectoryNotFoundException
			Return -1
		Catch ex As UriFormatException
			Return -1
		Catch ex As InvalidOperationException
			Return -1
		Catch ex As NotSupportedException
			Return -1
		End Try

		Return 0
	End Function

	''' <summary>
	''' Scans tags without an HTML parser. sb gathers the text of the open cell, cells holds the
	''' finished cells of the current row, rowCount counts rows since the last table tag, and valid
	''' decides whether two-cell rows are stored.
	''' </summary>
	Friend Sub ParseText(ByVal text As String, ByVal values As IDictionary(Of String, Object))
		Dim sb As StringBuilder = New StringBuilder()
		Dim cells As List(Of String)
		Dim hasTd As Boolean
		Dim valid As Boolean
		Dim rowCount As Integer
		Dim cellTagStart As Integer
		Dim tagStart As Integer

		cells = New List(Of String)()
		hasTd = False
		valid = False
		cellTagStart = -1
		rowCount = 0

		tagStart = text.IndexOf("<"c)
		' Starting one before the first '<' means no text is taken from before the first tag.
		Dim tagEnd As Integer = tagStart - 1
		While tagStart >= 0
			' handle accumulations in the cell
			If hasTd Then
				' Text between the previous '>' and this '<' belongs to the open cell, so text
				' split by inner tags is trimmed piece by piece and joined with no separator.
				If tagStart > tagEnd + 1 Then sb.Append(Trim(text.Substring(tagEnd + 1, tagStart - tagEnd - 1)))
			End If

			' handle the tag
			Dim tag As String = text.Substring(tagStart, Math.Min(4, text.Length - tagStart))
			If tag = "<td " OrElse _
			  tag = "<td>" OrElse _
			  tag = "<th " OrElse _
			  tag = "<th>" Then
				' Remembered so the single-cell check can search this cell's markup.
				cellTagStart = tagStart
				sb.Clear()
				hasTd = True
			ElseIf tag = "<tr " OrElse tag = "<tr>" Then
				rowCount += 1
				cells.Clear()
				hasTd = False
			ElseIf tag = "</td" OrElse tag = "</th" Then
				cells.Add(sb.ToString())
				hasTd = False
			ElseIf tag = "</tr" Then
				' A two-cell row is a label/value pair. While valid, a repeated label overwrites
				' the earlier value. Otherwise only an exact "Valuation Measures" or "Financial
				' Highlights" label turns storing on for the rows that follow.
				If cells.Count = 2 Then
					If valid Then
						Dim name As String = FormatName(cells(0))
						If Not String.IsNullOrEmpty(name) Then
							values(name) = FormatValue(cells(1))
						End If
					ElseIf String.Equals(Trim(cells(0)), "Valuation Measures", StringComparison.Ordinal) _
					 OrElse String.Equals(Trim(cells(0)), "Financial Highlights", StringComparison.Ordinal) Then
						valid = True
					End If
				ElseIf cells.Count = 1 Then
					' Only the first row of a table decides here. It enables storing when
					' colspan="2" appears anywhere from the cell's opening tag to the row end, and
					' disables it otherwise. Later single-cell rows leave valid unchanged.
					If rowCount <= 1 Then
						If text.Substring(cellTagStart, tagStart - cellTagStart).IndexOf("colspan=""2""") > 0 Then
							valid = True
						Else
							valid = False
						End If
					End If
				Else
					' Rows with no cells or three or more cells stop storing until a new heading
					' qualifies.
					valid = False
				End If
				cells.Clear()
				hasTd = False
			ElseIf tag = "<tab" Then
				' Resetting the count lets each table's first row go through the single-cell
				' heading check.
				rowCount = 0
			End If

			' move to the next
			tagEnd = text.IndexOf(">"c, tagStart + 1)
			' Without another '>' the rest of the text cannot close a tag, so scanning ends.
			If tagEnd < 0 Then Exit While
			tagStart = text.IndexOf("<"c, tagEnd + 1)
		End While
	End Sub

	''' <summary>
	''' Example: "Trailing P/E (ttm, intraday):" loses the colon, then ", intraday", then the
	''' parenthetical, giving "Trailing P/E". Text under three characters gives Nothing and the row
	''' is skipped.
	''' </summary>
	Private Function FormatName(ByVal s As String) As String
		Dim index As Integer

		' trim and correct the text
		s = Trim(s).Replace("  ", " ")
		If String.IsNullOrEmpty(s) OrElse s.Length < 3 Then
			Return Nothing
		End If

		' remove unwanted characters
		Select Case s.Substring(s.Length - 2, 2)
			' A footnote digit from 1 to 7 followed by a colon is cut from the end, and the colon
			' check below then finds nothing more.
			Case "1:", "2:", "3:", "4:", "5:", "6:", "7:"
				s = s.Substring(0, s.Length - 2)
		End Select
		If s.EndsWith(":", StringComparison.Ordinal) Then s = s.Substring(0, s.Length - 1)

		' more formatting
		s = s.Replace("&amp;", "&").Replace(", intraday", "").Replace(" (intraday)", "")

		' This cuts a trailing date note even from "Avg Vol" labels, which the next step leaves
		' whole.
		index = s.IndexOf(" (as of ", StringComparison.Ordinal)
		If index > 0 Then
			s = s.Substring(0, index)
		End If

		' "Avg Vol" labels keep their parenthetical so that averages over different periods remain
		' separate keys.
		If s.StartsWith("Avg Vol", StringComparison.Ordinal) Then
			' don't truncate
		Else
			index = s.IndexOf(" (", StringComparison.Ordinal)
			If index > 0 Then
				s = s.Substring(0, index)
			End If
		End If

		Return s
	End Function

	''' <summary>
	''' Tries each format in turn, and the first that parses wins. "1,234" gives Integer 1234. "-5"
	''' and "3,000,000,000" fail as Integer (no sign allowed, out of range) and become Double.
	''' "4.25%" gives 0.0425, "N/A" gives Nothing, and anything else, such as "1.2B", stays text.
	''' </summary>
	Private Function FormatValue(ByVal s As String) As Object
		Dim doubleValue As Double
		Dim intValue As Integer
		Dim dateValue As DateTime

		' in general remove problematic text
		s = Trim(s).Replace("&nbsp;", " ").Replace("&amp;", "&").Replace("  ", " ")

		' look for something that parses
		If Integer.TryParse(s, NumberStyles.AllowThousands, CultureInfo.InvariantCulture, intValue) Then
			Return intValue
		End If
		If Double.TryParse(s, NumberStyles.Number, CultureInfo.InvariantCulture, doubleValue) Then
			Return doubleValue
		End If
		' Accepts an abbreviated month name, a day without padding and a four-digit year.
		If DateTime.TryParseExact(s, "MMM d, yyyy", CultureInfo.InvariantCulture, DateTimeStyles.NoCurrentDateDefault, dateValue) Then
			Return dateValue
		End If

		' check for percent
		If s.EndsWith("%", StringComparison.Ordinal) _
		 AndAlso Double.TryParse(s.Substring(0, s.Length - 1), NumberStyles.Number, CultureInfo.InvariantCulture, doubleValue) Then
			Return doubleValue / 100
		End If

		' check for null
		If String.Equals(s, "N/A", StringComparison.Ordinal) Then
			Return Nothing
		End If

		' return text
		Return s
	End Function
End Class
