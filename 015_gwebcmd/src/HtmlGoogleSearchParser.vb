Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>Reads the results of a Google web search page into arr(column, row): _RowNum, Title, Url, Description.</summary>
Friend NotInheritable Class HtmlGoogleSearchParser

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Each match starts at an h3 heading whose first child is a link. Group 1 is the href, group 2
    ''' is the link's inner HTML, and group 3 is everything after the link up to the next h3 or the
    ''' end of the text, which is where the snippet is sought.
    ''' </summary>
    Private Shared ReadOnly ResultPattern As New Regex("<h3\b[^>]*>\s*<a\b[^>]*href=""([^""]*)""[^>]*>(.*?)</a>(.*?)(?=<h3\b|\z)", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    Private Shared ReadOnly SnippetPattern As New Regex("<span class=""st"">(.*?)</span>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

    Friend Shared Sub ParsePage(text As String, ByRef arr(,) As Object)
        Dim results As MatchCollection = ResultPattern.Matches(If(text, ""))
        ' Row 0 is the header and there is one row per result, so a page with no results still
        ' gives a header-only array of four columns.
        ReDim arr(3, results.Count)
        arr(0, 0) = "_RowNum" : arr(1, 0) = "Title" : arr(2, 0) = "Url" : arr(3, 0) = "Description"
        For i As Integer = 1 To results.Count
            Dim result As Match = results(i - 1)
            Dim url As String = WebUtility.HtmlDecode(result.Groups(1).Value)
            ' Result links go through "/url?q=<address>&sa=...".
            If url.StartsWith("/url?", StringComparison.Ordinal) Then
                Dim q As Match = Regex.Match(url, "[?&]q=([^&]*)")
                ' The q value is unescaped as one data string, so "q=a%20b" yields "a b"; without
                ' a q parameter the relative "/url?" link is kept as found.
                If q.Success Then url = Uri.UnescapeDataString(q.Groups(1).Value)
            End If
            Dim snippet As Match = SnippetPattern.Match(result.Groups(3).Value)
            arr(0, i) = i
            arr(1, i) = HtmlTableParser.CellText(result.Groups(2).Value)
            arr(2, i) = url
            ' Description stays Nothing when the text after the link holds no span of class "st".
            arr(3, i) = If(snippet.Success, HtmlTableParser.CellText(snippet.Groups(1).Value), Nothing)
        Next
    End Sub

End Class
