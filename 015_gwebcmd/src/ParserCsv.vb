' Recognises delimited text and turns it into an Object(,) indexed as (column, row), with the
' header in row 0 and a _RowNum column at index 0. The separator is either given through the
' InputSeparator parser parameter or guessed from the first line by GetColumnSeparator. ReadData
' drives CsvReader as a state machine: the header row fixes the column count, then each later row
' fills the array. There is no paging, so ParseText and GetNextUrl both set nextUrl to Nothing.
Imports System.Collections.Generic

Public Class ParserCsv
    Implements IParser

    ''' <summary>
    ''' When True, ReadData takes values through GetUnquotedValue instead of GetValue.
    ''' </summary>
    Public Property Unquote As Boolean = True

    ''' <summary> Gets whether text represents CSV input that has first column "_RowNum" </summary>
    Public Shared Function HasRowNum(text As String) As Boolean
        If String.IsNullOrEmpty(text) Then
            Return False
        End If
        ' Only the first 15 characters are checked, after trimming and removing double quotes, so
        ' both "_RowNum",... and _rownum;... qualify.
        text = text.Substring(0, If(text.Length > 15, 15, text.Length)).Trim().Replace("""", "")
        Return text.StartsWith("_RowNum", StringComparison.OrdinalIgnoreCase)
    End Function

    Private Property InputSeparator As String

    Friend Sub New(parserParameters As IDictionary(Of String, Object))
        If parserParameters IsNot Nothing Then
            If parserParameters.ContainsKey("InputSeparator") Then
                ' The property stays Nothing when the parameter is absent, which makes ReadData
                ' guess the separator.
                InputSeparator = CStr(parserParameters("InputSeparator"))
            End If
        End If
    End Sub

    ''' <summary> Gets whether text represents CSV input </summary>
    Friend Shared Function IsCSV(text As String, parserParameters As IDictionary(Of String, Object)) As Boolean
        If String.IsNullOrEmpty(text) Then
            Return False
        End If
        ' An explicit InputSeparator makes any non-empty text count as CSV; otherwise
        ' GetColumnSeparator must find one, since it returns Chr(0) when none is found.
        If parserParameters IsNot Nothing Then
            If parserParameters.ContainsKey("InputSeparator") Then
                Return True
            End If
        End If
        Return GetColumnSeparator(text) <> Chr(0)
    End Function

    ''' <summary> Gets column separator </summary>
    ''' <returns> Column separator </returns>
    Public Shared Function GetColumnSeparator(ByVal text As String) As String
        '
        'the string buffer text consists of several rows separated by \r\n
        'it is expected that each row has same number of columns, delimited by same character
        '
        'this function counts occurrences of characters that can be column delimiters
        '
        If String.IsNullOrEmpty(text) Then
            Return Nothing
        End If
        Dim line As String
        ' Only the first line, up to the first CR or LF, is measured.
        Dim iEof As Integer = text.IndexOfAny({ControlChars.Cr, ControlChars.Lf})
        If iEof < 0 Then
            line = text
        Else
            line = text.Substring(0, iEof)
        End If
        ' Each count is the length lost by removing that text; every ",," pair removes two
        ' characters, so cp equals cc exactly when all commas come in pairs. E.g. a,,b,,c gives cp
        ' = cc = 4 and returns ",,".
        Dim cp As Integer = line.Length - line.Replace(",,", "").Length
        Dim cc As Integer = line.Length - line.Replace(",", "").Length
        Dim cs As Integer = line.Length - line.Replace(";", "").Length
        Dim ct As Integer = line.Length - line.Replace(vbTab, "").Length
        'condition cp > 0 and assume "," characters in price should not be interpreted as column separator
        If cp > 0 AndAlso cp = cc AndAlso cc > ct AndAlso cc > cs Then
            Return ",,"
        End If
        ' A strict majority decides; on ties any semicolon still wins, e.g. one comma and one
        ' semicolon give ";", while one comma and one tab with no semicolon give Chr(0).
        If cs > cc AndAlso cs > ct Then
            Return ";"
        End If
        If cc > cs AndAlso cc > ct Then
            Return ","
        End If
        If ct > cs AndAlso ct > cc Then
            Return vbTab
        End If
        If cs > 0 Then
            Return ";"
        End If
        Return Chr(0)
    End Function

    ''' <summary> Gets row separator </summary>
    ''' <returns> Row separator </returns>
    Public Shared Function GetLineSeparator(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then
            Return Nothing
        End If
        For Each seq As String In {vbCrLf, vbCr, vbLf}
            ' A line break at any position, including 0, is detected. vbCrLf is tried
            ' first so that CRLF text is not reported as vbCr.
            If text.IndexOf(seq, StringComparison.Ordinal) >= 0 Then
                Return seq
            End If
        Next
        Return Nothing
    End Function

    Public Shared Function GetStringDelimiter(ByVal text As String, ByVal columnSeparator As String) As Char
        If String.IsNullOrEmpty(text) Then
        End If
        ' Always the double quote; neither argument changes it.
        Return """"c
    End Function

    Friend Sub ParseText(ByVal text As String, ByRef arr(,) As Object, ByRef nextUrl As String)
        ReadData(text, InputSeparator, arr, Unquote)
        nextUrl = Nothing
    End Sub

    Private Sub IParser_ParseText(text As String, ByRef arr As Object(,), ByRef nextUrl As String) Implements IParser.ParseText
        Me.ParseText(text, arr, nextUrl)
    End Sub

    Friend Shared Sub ReadData(text As String, separator As String, ByRef arr(,) As Object, unquoteValues As Boolean)
        If String.IsNullOrEmpty(text) Then
            arr = Nothing
            Return
        End If
        ' An empty separator is guessed from the text.
        Dim columnSeparator As String = If(String.IsNullOrEmpty(separator), GetColumnSeparator(text), separator)
        Dim stringDelimiter As Char = GetStringDelimiter(text, columnSeparator)
        Dim data As New List(Of String)
        Dim str As String = Nothing
        Dim reader As New CsvReader(text, columnSeparator, stringDelimiter)
        Dim state As CsvReaderState = reader.ReadNext()
        ' The first row is read up to RowEnd; only ColumnEnd states carry a value, so data ends up
        ' holding the header cells.
        Do While state <> CsvReaderState.RowEnd
            If state = CsvReaderState.ColumnEnd Then
                If unquoteValues Then
                    reader.GetUnquotedValue(str)
                Else
                    reader.GetValue(str)
                End If
                data.Add(str)
            End If
            state = reader.ReadNext()
        Loop

        ' If the header already starts with _RowNum (any case), columns are kept as they are;
        ' otherwise indexRow 1 shifts every column right to make room for a generated row number.
        Dim indexRow As Integer = If(String.Equals(data(0), "_RowNum", StringComparison.OrdinalIgnoreCase), 0, 1)

        Dim nRows As Integer = CsvReader.GetRowCount(text, stringDelimiter)
        ' The first index covers the header columns plus any generated _RowNum; the second covers
        ' the rows counted by CsvReader.GetRowCount, with the header at 0.
        ReDim arr(data.Count + indexRow - 1, nRows - 1)
        Dim ir As Integer = 0               'data row index
        Dim ic As Integer = indexRow - 1    'data column index
        If indexRow = 1 Then
            arr(0, 0) = "_RowNum"
        End If
        For Each colData As String In data
            ic += 1
            arr(ic, ir) = colData
        Next
        Dim colLast As Integer = arr.GetUpperBound(0)
        Do Until state = CsvReaderState.FileEnd
            If state = CsvReaderState.RowStart Then
                ir += 1
                ic = indexRow - 1
                If indexRow = 1 Then
                    ' Generated numbers start at 0 for the first data row (ir = 1).
                    arr(0, ir) = ir - 1
                End If
            ElseIf state = CsvReaderState.ColumnEnd Then
                ic += 1
                If unquoteValues Then
                    reader.GetUnquotedValue(str)
                Else
                    reader.GetValue(str)
                End If
                ' Cells beyond the header width are joined onto the last column with the
                ' separator: under header a,b, a row x,y,z stores y,z in column b.
                If ic <= colLast Then
                    arr(ic, ir) = str
                Else
                    arr(colLast, ir) = CStr(arr(colLast, ir)) & columnSeparator & str
                End If
            End If
            state = reader.ReadNext()
        Loop
    End Sub

    Friend Sub GetNextUrl(text As String, ByRef nextUrl As String)
        nextUrl = Nothing
    End Sub

    Private Sub IParser_GetNextUrl(text As String, ByRef nextUrl As String) Implements IParser.GetNextUrl
        Me.GetNextUrl(text, nextUrl)
    End Sub
End Class
