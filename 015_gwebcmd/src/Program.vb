Imports System.IO

''' <summary>gwebcmd &lt;url or file&gt;: writes the table of a web page or CSV text, with the pages that follow it, as CSV.</summary>
Module Program

    Function Main(args As String()) As Integer
        If args.Length = 0 Then
            Console.WriteLine("Usage: gwebcmd <url or file>")
            Console.WriteLine("Loads the CSV text or HTML page, follows its next-page links and writes the rows as CSV to standard output.")
            Return 1
        End If
        Dim parser As IParser = Nothing
        Dim data(,) As Object = Nothing
        Dim loaded As New HashSet(Of String)
        Dim url As String = args(0)
        Do While Not String.IsNullOrEmpty(url) AndAlso loaded.Add(url)
            Dim text As String = Nothing
            If url.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse url.StartsWith("https://", StringComparison.OrdinalIgnoreCase) Then
                Dim status As Integer = WebDataLoad.GetWebText(url, "text/html,text/csv,text/plain,*/*", text)
                If status <> 200 Then
                    Console.Error.WriteLine("{0}: HTTP status {1}", url, status)
                    Return 2
                End If
            Else
                text = File.ReadAllText(url)
            End If
            ' The first page decides the format; the pages that follow are read alike.
            If parser Is Nothing Then parser = If(ParserCsv.IsCSV(text, Nothing) AndAlso Not ParserHTML.IsHtml(text), CType(New ParserCsv(Nothing), IParser), New ParserHTML(Nothing))
            Dim arr(,) As Object = Nothing
            Dim nextUrl As String = Nothing
            parser.ParseText(text, arr, nextUrl)
            data = AppendRows(data, arr)
            If String.IsNullOrEmpty(nextUrl) Then
                nextUrl = url
                parser.GetNextUrl(text, nextUrl)
            End If
            url = Resolve(url, nextUrl)
        Loop
        If data IsNot Nothing Then Console.Write(New ArrayToCsvConverter() With {.Separator = ",", .SkipRowNum = True}.ConvertArrayToCsv(data))
        Return 0
    End Function

    ''' <summary>Adds the data rows of a page, arr(column, row) with row 0 the header, below the rows read so far.</summary>
    Private Function AppendRows(data(,) As Object, page(,) As Object) As Object(,)
        If page Is Nothing Then Return data
        If data Is Nothing Then Return page
        Dim rows As Integer = data.GetLength(1)
        Dim result(data.GetUpperBound(0), rows + page.GetUpperBound(1) - 1) As Object
        For c As Integer = 0 To data.GetUpperBound(0)
            For r As Integer = 0 To rows - 1
                result(c, r) = data(c, r)
            Next
            If c > page.GetUpperBound(0) Then Continue For
            For r As Integer = 1 To page.GetUpperBound(1)
                result(c, rows + r - 1) = page(c, r)
            Next
        Next
        Return result
    End Function

    ''' <summary>A next-page link relative to the page read becomes a full URL or file path.</summary>
    Private Function Resolve(current As String, nextUrl As String) As String
        If String.IsNullOrEmpty(nextUrl) Then Return Nothing
        If current.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse current.StartsWith("https://", StringComparison.OrdinalIgnoreCase) Then
            Return New Uri(New Uri(current), nextUrl).ToString()
        End If
        If nextUrl.Contains("://") Then Return nextUrl
        Return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(Path.GetFullPath(current)), nextUrl))
    End Function

End Module
