Imports System.Text.RegularExpressions

Friend NotInheritable Class Utilities

    Private Sub New()
    End Sub

    ''' <summary>The address of the next page by the URL alone: a "page=N" query parameter becomes N + 1; else Nothing.</summary>
    Friend Shared Function GetNextPageUrl(url As String) As String
        If String.IsNullOrEmpty(url) Then Return Nothing
        Dim m As Match = Regex.Match(url, "([?&]page=)(\d+)", RegexOptions.IgnoreCase)
        If Not m.Success Then Return Nothing
        Return url.Substring(0, m.Groups(2).Index) & (Long.Parse(m.Groups(2).Value) + 1).ToString() & url.Substring(m.Groups(2).Index + m.Groups(2).Length)
    End Function

End Class
