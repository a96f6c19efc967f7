Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' Reads one HTML table into arr(column, row): row 0 holds the first table row (the header), column 0 is "_RowNum"
''' with the data row numbers 1, 2, ...
''' </summary>
Friend NotInheritable Class HtmlTableParser

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Rows and cells end at the next opening tag of their kind, at a closing tag or at the end, so
    ''' unclosed tr, td and th still yield text; the lookahead leaves that next tag for the
    ''' following match.
    ''' </summary>
    Private Shared ReadOnly RowPattern As New Regex("<tr\b[^>]*>(.*?)(?=<tr\b|</table>|\z)", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    Private Shared ReadOnly CellPattern As New Regex("<t[dh]\b[^>]*>(.*?)(?=</t[dh]>|<t[dh]\b|</tr>|\z)", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

    ''' <summary>tableIndex counts the tables in document order from 0; -1 takes the one with the most cells. No table gives Nothing.</summary>
    Friend Shared Sub ParseText(text As String, ByRef arr(,) As Object, tableIndex As Integer)
        ' Resetting arr first means every early return leaves Nothing.
        arr = Nothing
        Dim tables As List(Of List(Of List(Of String))) = GetTables(If(text, ""))
        If tables.Count = 0 OrElse tableIndex >= tables.Count Then Return
        ' Any negative tableIndex, not only -1, picks the table with the most cells;
        ' OrderByDescending is stable, so on equal counts the earliest table wins.
        Dim table = If(tableIndex >= 0, tables(tableIndex), tables.OrderByDescending(Function(t) t.Sum(Function(r) r.Count)).First())
        If table.Count = 0 Then Return
        Dim columns As Integer = table.Max(Function(r) r.Count)
        ' Column 0 holds the row numbers, hence columns as the upper bound; rows of 3 and 2 cells
        ' give arr(3, 1), and the shorter row leaves Nothing in its last column.
        ReDim arr(columns, table.Count - 1)
        arr(0, 0) = "_RowNum"
        For row As Integer = 0 To table.Count - 1
            ' Row 0 keeps "_RowNum" as its first cell; data rows get 1, 2, ...
            If row > 0 Then arr(0, row) = row
            For column As Integer = 0 To table(row).Count - 1
                arr(column + 1, row) = table(row)(column)
            Next
        Next
    End Sub

    ''' <summary>The tables in the order they start, each without the tables nested in it, as rows of cell texts.</summary>
    Private Shared Function GetTables(text As String) As List(Of List(Of List(Of String)))
        Dim tags As MatchCollection = Regex.Matches(text, "<(/?)table\b[^>]*>", RegexOptions.IgnoreCase)
        Dim result As New List(Of List(Of List(Of String)))
        Dim open As New Stack(Of Integer)
        Dim inner As New Dictionary(Of Integer, String)
        Dim starts As New List(Of Integer)
        For Each tag As Match In tags
            If tag.Groups(1).Value = "" Then
                ' Each opening tag records where its content starts; a closing tag pops the
                ' innermost open table and stores that table's inner text under the same start.
                open.Push(tag.Index + tag.Length)
                starts.Add(tag.Index + tag.Length)
            ElseIf open.Count > 0 Then
                Dim start As Integer = open.Pop()
                inner(start) = text.Substring(start, tag.Index - start)
            End If
        Next
        For Each start As Integer In starts
            ' A table that is never closed runs to the end of the text.
            Dim html As String = If(inner.ContainsKey(start), inner(start), text.Substring(start))
            ' The greedy pattern removes everything from the first nested opening tag to the last
            ' closing tag, so the cells of nested tables do not mix with this table's own.
            html = Regex.Replace(html, "<table\b.*</table>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim rows As New List(Of List(Of String))
            For Each row As Match In RowPattern.Matches(html)
                Dim cells As List(Of String) = (From cell As Match In CellPattern.Matches(row.Groups(1).Value) Select CellText(cell.Groups(1).Value)).ToList()
                ' Rows without cells are dropped, so a table can end up with no rows, which
                ' ParseText turns into Nothing.
                If cells.Count > 0 Then rows.Add(cells)
            Next
            result.Add(rows)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Breaks become spaces before other tags are stripped so the words on either side stay apart;
    ''' entities are decoded after tag removal and whitespace runs collapse, so
    ''' "a&lt;br/&gt;&amp;amp;  b" gives "a &amp; b".
    ''' </summary>
    Friend Shared Function CellText(html As String) As String
        Dim text As String = Regex.Replace(html, "<br\s*/?>", " ", RegexOptions.IgnoreCase)
        text = WebUtility.HtmlDecode(Regex.Replace(text, "<[^>]*>", ""))
        Return Regex.Replace(text, "\s+", " ").Trim()
    End Function

End Class
