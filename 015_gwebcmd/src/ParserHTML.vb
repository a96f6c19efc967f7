' Turns HTML into an Object(,) table and finds the address of the following page. ParseText picks
' one route: the Google search parser when GoogleWebSearch is set, the Yahoo option expiration
' list when RootPath is "Dates", and otherwise HtmlTableParser with TableIndex, after a Yahoo
' address book page has been rewritten into a plain two-column table. GetNextUrl receives the
' current address in nextUrl. A Yahoo options address steps through expiration codes read from the
' page; any other address goes through HtmlNextPage, with Utilities.GetNextPageUrl as the
' fallback.
Imports System.Globalization
Imports System.Collections.Generic
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary> Parses any HTML table </summary>
Public Class ParserHTML
    Implements IParser

    Public Property RootPath As String
    Public Property TableIndex As Integer
    Public Property AsGoogleWebSearch As Boolean
    Private Property MaxDate As Date

    Friend Sub New(parserParameters As IDictionary(Of String, Object))
        If parserParameters IsNot Nothing Then

            Dim obj As Object = Nothing
            If parserParameters.TryGetValue("RootPath", obj) Then
                RootPath = CStr(obj)
            End If
            If parserParameters.TryGetValue("GoogleWebSearch", obj) Then
                AsGoogleWebSearch = CBool(obj)
            End If
            If parserParameters.TryGetValue("MaxDate", obj) Then
                ' Without MaxDate it stays Date.MinValue, and the date filter in
                ' GetYahooOptionsNextLinkOld then applies no upper limit.
                MaxDate = CDate(obj)
            End If
            ' A RootPath that is a non-negative whole number selects that table; any other
            ' non-empty RootPath, such as "Dates", sets TableIndex to -1, and an empty one leaves
            ' it at 0.
            If Not String.IsNullOrEmpty(RootPath) Then
                If Not Int32.TryParse(RootPath, TableIndex) OrElse TableIndex < 0 Then
                    TableIndex = -1
                End If
            End If
        End If
    End Sub

    Friend Shared Function IsHtml(text As String) As Boolean
        If String.IsNullOrEmpty(text) Then
            Return False
        End If
        ' Both tags must be written either all lower or all upper case, and the body tag must not
        ' start the text; the second test matches the fragment layout that PrepareYahooAddressBook
        ' handles.
        If (text.IndexOf("<html", StringComparison.Ordinal) >= 0 OrElse
                    text.IndexOf("<HTML", StringComparison.Ordinal) >= 0) AndAlso
                     (text.IndexOf("<body", StringComparison.Ordinal) > 0 OrElse
                      text.IndexOf("<BODY", StringComparison.Ordinal) > 0) Then
            Return True
        End If
        If text.StartsWith("<style ", StringComparison.Ordinal) AndAlso
             text.EndsWith("</div>", StringComparison.Ordinal) Then
            Return True
        End If
        Return False
    End Function

    Friend Sub ParseText(ByVal text As String, ByRef arr(,) As Object, ByRef nextUrl As String)
        nextUrl = Nothing
        If AsGoogleWebSearch Then
            HtmlGoogleSearchParser.ParsePage(text, arr)
            Return
        End If
        If String.Equals(RootPath, "Dates", StringComparison.OrdinalIgnoreCase) Then
            ParseYahooOptionChainDates(text, arr)
            Return
        End If
        ' The text is passed ByRef and replaced only for address book pages; other pages reach the
        ' table parser unchanged.
        PrepareYahooAddressBook(text)
        HtmlTableParser.ParseText(text, arr, TableIndex)
        nextUrl = Nothing
    End Sub

    Private Sub IParser_ParseText(text As String, ByRef arr(,) As Object, ByRef nextUrl As String) Implements IParser.ParseText
        Me.ParseText(text, arr, nextUrl)
    End Sub

    Friend Sub GetNextUrl(text As String, ByRef nextUrl As String)
        ' nextUrl holds the current page address on entry; Yahoo options addresses are paged by
        ' the expiration codes read from the page, not by links.
        If nextUrl IsNot Nothing AndAlso nextUrl.IndexOf("finance.yahoo.com/q/op?", StringComparison.OrdinalIgnoreCase) > 0 Then
            GetYahooOptionsNextLink(text, nextUrl)
            Return
        End If
        ' The current address is kept because GetNextLink overwrites nextUrl; it serves both as
        ' the base for rebasing hrefs and as input to the fallback.
        Dim oldValue As String = nextUrl
        HtmlNextPage.GetNextLink(text, oldValue, nextUrl)
        If String.IsNullOrEmpty(nextUrl) Then
            nextUrl = Utilities.GetNextPageUrl(oldValue)
        End If
    End Sub

    Private Sub IParser_GetNextUrl(text As String, ByRef nextUrl As String) Implements IParser.GetNextUrl
        Me.GetNextUrl(text, nextUrl)
    End Sub

    'replace entire text with table
    Friend Shared Function PrepareYahooAddressBook(ByRef text As String) As Boolean
        If String.IsNullOrEmpty(text) Then
            Return False
        End If
        If Not text.Contains("Yahoo! Address Book") AndAlso
            Not text.Contains("Yahoo Address Book") Then
            Return False
        End If

        Dim yahooStyleAddressBook As Boolean = False
        Dim re As Regex

        ' The "phead" layout pairs each heading row with the next plain row; the fragment layout
        ' takes the bold name in a span and the text of a nested div after it.
        If text.Contains("<tr class=""phead""") Then
            re = New Regex("<tr class=\""phead\""[^>]*>(.*?)</tr>.*?" &
                           "<tr>(.*?)</tr>")
        ElseIf text.StartsWith("<style ", StringComparison.Ordinal) AndAlso
             text.EndsWith("</div>", StringComparison.Ordinal) Then
            re = New Regex("<span.*?<b>(.*?)</b>.*?</span>.*?</div>.*?<br>.*?" &
                           "<div.*?<div.*?<div.*?<div.?>(.*?)</div>")
            yahooStyleAddressBook = True
        Else
            Return False
        End If
        Dim sb As New StringBuilder
        sb.AppendLine("<html><body><table>")
        sb.AppendLine("<tr><td>name</td><td>email</td></tr>")
        ' Line breaks become spaces because the patterns' dots do not match them without
        ' Singleline.
        For Each mt As Match In re.Matches(text.Replace(vbCr, " ").Replace(vbLf, " "))
            sb.Append("<tr>")
            ' In the phead layout the two captured row contents are appended as they are, inside
            ' one output row; the fragment layout wraps each capture in its own td cell.
            If yahooStyleAddressBook Then
                sb.Append("<td>")
            End If
            sb.Append(NormalizeString(mt.Groups(1).Value))
            If yahooStyleAddressBook Then
                sb.Append("</td><td>")
            End If
            sb.Append(NormalizeString(mt.Groups(2).Value))
            If yahooStyleAddressBook Then
                sb.Append("</td>")
            End If
            sb.AppendLine("</tr>")
        Next
        sb.AppendLine("</table></body></html>")
        text = sb.ToString()
        Return True
    End Function

    Private Shared Function NormalizeString(value As String) As String
        ' "&nbsp;" is replaced before "&nbsp" so that no stray semicolons remain.
        Return value.Replace("&nbsp;", " ").Replace("&nbsp", " ").Replace("  ", " ").Trim()
    End Function

    Friend Sub GetYahooOptionsNextLink(text As String, ByRef nextUrl As String)
        If String.IsNullOrEmpty(nextUrl) Then
            Return
        End If
        Dim dateCodes As New List(Of Tuple(Of String, Date))
        GetYahooDateCodes(text, dateCodes)
        ' A page without codes ends the paging.
        If dateCodes.Count = 0 Then
            nextUrl = Nothing
            Return
        End If
        ' Codes without a dash, or an address that already uses &date=, follow the older scheme.
        If dateCodes(0).Item1.IndexOf("-") < 0 OrElse
                nextUrl.IndexOf("&date=", StringComparison.Ordinal) > 0 Then
            GetYahooOptionsNextLinkOld(dateCodes, nextUrl)
            Return
        End If
        Dim imIndex As Integer = nextUrl.IndexOf("&m=", StringComparison.Ordinal)
        ' The first request has no m= parameter, so the first code on the page is appended.
        If imIndex < 0 Then
            nextUrl = nextUrl & "&m=" & dateCodes(0).Item1
            Return
        End If
        ' The seven characters after &m= are the current yyyy-MM code; codes compare as plain
        ' strings, which for this fixed format orders them by month, and Replace swaps every
        ' occurrence of that code in the address.
        Dim curDate As String = nextUrl.Substring(imIndex + 3, 7)

        For Each dateCode As Tuple(Of String, Date) In dateCodes
            ' The first code later than the current one wins; if there is none, nextUrl is
            ' set to Nothing.
            If dateCode.Item1 > curDate Then
                nextUrl = nextUrl.Replace(curDate, dateCode.Item1)
                Return
            End If
        Next
        nextUrl = Nothing
    End Sub

    Friend Sub GetYahooOptionsNextLinkOld(dateCodes As IList(Of Tuple(Of String, Date)),
                                 ByRef nextUrl As String)
        Const parameterNameAndEqualsSign As String = "&date="
        ' With at most one code there is nothing to step to.
        If dateCodes.Count <= 1 Then
            nextUrl = Nothing
            Return
        End If
        ' Without a &date= parameter the second code is appended, not the first.
        If nextUrl.IndexOf(parameterNameAndEqualsSign, StringComparison.OrdinalIgnoreCase) < 0 Then
            nextUrl = nextUrl & parameterNameAndEqualsSign & dateCodes(1).Item1
            Return
        End If
        ' partialUrl ends just after &date=, so partialUrl & code is compared as a whole string
        ' with the current address, and the first code in page order that sorts after it is taken.
        Dim partialUrl As String = nextUrl.Substring(0, nextUrl.IndexOf(parameterNameAndEqualsSign, StringComparison.OrdinalIgnoreCase) + parameterNameAndEqualsSign.Length)

        For Each dateCode As Tuple(Of String, Date) In dateCodes
            If partialUrl & dateCode.Item1 > nextUrl AndAlso (MaxDate = Date.MinValue OrElse dateCode.Item2 < MaxDate) Then
                nextUrl = partialUrl & dateCode.Item1
                Return
            End If
        Next
        nextUrl = Nothing
    End Sub

    ''' <summary>
    ''' Gets date codes for buffer containing given HTML text.
    ''' </summary>
    Friend Shared Sub GetYahooDateCodesOld(ByVal text As String,
                                 dateCodes As IList(Of Tuple(Of String, Date)))
        Dim iOpt As Integer = text.IndexOf("<option", StringComparison.Ordinal)
        Do While iOpt > 0
            Dim iOpt2 As Integer = text.IndexOf("</option>", iOpt, StringComparison.Ordinal)
            Dim opt As String = text.Substring(iOpt, iOpt2 - iOpt + "</option>".Length)
            ' iLt is the end of the option's opening tag, so the text from there up to </option>
            ' is the date shown.
            Dim iLt As Integer = text.IndexOf(">"c, iOpt + 1)
            Dim curDate As Date
            'parse date and code
            If opt.IndexOf("""/q/op?s=", StringComparison.Ordinal) > 0 AndAlso
                     iLt > 0 AndAlso
                     Date.TryParse(text.Substring(iLt + 1, iOpt2 - iLt - 1), curDate) Then
                ' Reached only when the option links to a quoted "/q/op?s= address and its text
                ' parses as a date under the current culture; the code kept is the value
                ' attribute.
                iLt = opt.IndexOf("""/q/op?s=", StringComparison.Ordinal)
                Dim dataCode As String = opt.Substring(iLt + 9)
                dataCode = dataCode.Substring(0, dataCode.IndexOf("&"c))
                iLt = opt.IndexOf("value=""", StringComparison.Ordinal)
                If iLt > 0 Then
                    Dim dateCode As String = opt.Substring(iLt + "value=""".Length)
                    dateCode = dateCode.Substring(0, dateCode.IndexOf(""""c))
                    dateCodes.Add(New Tuple(Of String, Date)(dateCode, curDate))
                End If
            End If
            iOpt = text.IndexOf("<option", iOpt + opt.Length, StringComparison.Ordinal)
        Loop
    End Sub

    ''' <summary>
    ''' Gets date codes for buffer containing given HTML text.
    ''' </summary>
    ''' <remarks>New yahoo options page changed html code</remarks>
    Friend Shared Sub GetYahooDateCodes(ByVal text As String, dateCodes As IList(Of Tuple(Of String, Date)))
        ' Pages without the "View By Expiration:" marker use the option-list layout.
        Dim marker As Integer = text.IndexOf(">View By Expiration:", StringComparison.Ordinal)
        If marker < 0 Then
            GetYahooDateCodesOld(text, dateCodes)
            Return
        End If
        ' Links are scanned only up to the next <table, else the next </td, else the end of the
        ' text.
        Dim scanEnd As Integer = text.IndexOf("<table", marker)
        If scanEnd < 0 Then
            scanEnd = text.IndexOf("</td", marker)
        End If
        If scanEnd < 0 Then
            scanEnd = text.Length - 1
        End If
        marker = text.IndexOf("href=""/q/op?", marker)

        Do While marker > 0 AndAlso marker < scanEnd
            Dim iOpt As Integer = text.IndexOf("</a>", marker, StringComparison.Ordinal)
            ' The m= value must lie before the link's </a> and runs to the next double quote. It
            ' counts only if, with -01 added, it parses as yyyy-MM-dd, so each code is a yyyy-MM
            ' month paired with its first day.
            Dim im As Integer = text.IndexOf("m=", marker, StringComparison.Ordinal)
            If im > 0 AndAlso im < iOpt Then
                im = im + 2
                Dim frag As String = text.Substring(im, text.IndexOf(""""c, im) - im)
                Dim dt As Date
                If Date.TryParseExact(frag & "-01", "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.NoCurrentDateDefault, dt) Then
                    dateCodes.Add(New Tuple(Of String, Date)(frag, dt))
                End If
            End If
            marker = text.IndexOf("href=""/q/op?", iOpt + "</a>".Length, StringComparison.Ordinal)
        Loop
    End Sub

    Friend Shared Sub ParseYahooOptionChainDates(ByVal text As String, ByRef data(,) As Object)
        Dim dateCodes As New List(Of Tuple(Of String, Date))
        GetYahooDateCodes(text, dateCodes)

        ' Three columns (_RowNum, Date, Code) by one header row plus one row per code; row numbers
        ' start at 1 here, and a page with no codes gives a header-only array.
        ReDim data(2, dateCodes.Count)
        Dim ind As Integer = 0
        data(0, 0) = "_RowNum"
        data(1, 0) = "Date"
        data(2, 0) = "Code"
        For Each dateCode As Tuple(Of String, Date) In dateCodes
            ind = ind + 1
            data(0, ind) = ind
            data(1, ind) = dateCode.Item2
            data(2, ind) = dateCode.Item1
        Next
    End Sub

End Class
