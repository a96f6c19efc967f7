' Wraps Excel interop operations: splitting long strings into 127-character pieces, choosing a SQL
' or table command type from command text, a match that falls back to a cell scan for long
' strings, and helpers that tolerate a Nothing sheet, workbook or application. The sheet helpers
' take untyped parameters and resolve their members late-bound, so worksheets and charts are both
' accepted. No helper keeps state between calls.
Imports Microsoft.Office.Interop

Module ExcelFunctions

    ''' <summary>
    ''' Cuts the text into consecutive 127-character pieces with 1-based Mid. For a 300-character
    ''' value the count is Ceiling(2.36) = 3, giving pieces of 127, 127 and 46 characters. An empty
    ''' string gives count 0 and an empty array, while Nothing returns Nothing.
    ''' </summary>
    Friend Function StringToArray(ByVal value As String)
        If value Is Nothing Then
            Return Nothing
        End If
        Dim count As Integer = Math.Ceiling(value.Length / 127)
        Dim list(count - 1) As Object
        For i As Integer = 0 To count - 1
            list(i) = Mid(value, i * 127 + 1, 127)
        Next
        Return list
    End Function

    ''' <summary>
    ''' Classifies by prefix only, after trimming: Nothing, empty text and anything not starting
    ''' with a listed keyword or an opening brace count as a table name, while any text beginning
    ''' with those letters, even a table name, counts as SQL.
    ''' </summary>
    Friend Function CommandTextToCommandType(ByVal commandText As String) As Excel.XlCmdType
        If String.IsNullOrEmpty(commandText) Then Return Excel.XlCmdType.xlCmdTable
        Dim ct As String = UCase(Trim(commandText))
        If ct.StartsWith("SELECT", StringComparison.OrdinalIgnoreCase) OrElse _
        ct.StartsWith("EXEC", StringComparison.OrdinalIgnoreCase) OrElse _
        ct.StartsWith("BEGIN", StringComparison.OrdinalIgnoreCase) OrElse _
        ct.StartsWith("CALL", StringComparison.OrdinalIgnoreCase) OrElse _
        ct.StartsWith("WITH", StringComparison.OrdinalIgnoreCase) OrElse _
        ct.StartsWith("DECLARE", StringComparison.OrdinalIgnoreCase) OrElse _
        ct.StartsWith("{", StringComparison.Ordinal) Then
            Return Excel.XlCmdType.xlCmdSql
        End If
        Return Excel.XlCmdType.xlCmdTable
    End Function

    Friend Function ApplicationMatch(ByVal app As Excel.Application, ByVal lookupValue As Object, ByVal lookupArray As Excel.Range, ByVal matchType As Integer) As Integer
        ' Reason to create a method to perform a match on a range from VBA:
        ' The Match method has a limit on the length of the string that it can
        ' process. Therefore we iterate over the array to find a match.
        If TypeOf lookupValue Is String Then
            ' The unescaped text is kept because the fallback scan compares cell values literally,
            ' where wildcards mean nothing.
            Dim original As String = CStr(lookupValue)
            ' Excape 'wildcard characters'.
            lookupValue = CStr(lookupValue).Replace("~", "~~").Replace("?", "~?").Replace("*", "~*")
            ' The length test uses the escaped text, so a shorter original containing many
            ' wildcard characters can also take the scan path.
            If CStr(lookupValue).Length > 255 Then
                ' When the length of the string exceeds the maximum of the Match function of Excel,
                ' use iteration over an array retrieved from cells.
                Dim sh As Excel.Worksheet = lookupArray.Parent
                Dim count As Integer
                With sh.UsedRange
                    ' This is one past the last used row: a used range starting at row 3 with 10
                    ' rows gives 13, so rows 1 to 13 of the lookup column are read, from the
                    ' sheet's first row wherever lookupArray starts.
                    count = .Row + .Rows.Count
                End With
                Dim data As Object(,) = app.Range(sh.Cells(1, lookupArray.Column), sh.Cells(count, lookupArray.Column)).Value
                Dim str As String = original
                ' The returned index is a sheet row number, because the array is 1-based and
                ' starts at row 1. Only string cells longer than one character are compared, and
                ' case-sensitively.
                For i As Integer = 1 To data.GetLength(0)
                    If TypeOf data(i, 1) Is String AndAlso CStr(data(i, 1)).Length > 1 Then
                        If String.Equals(CStr(data(i, 1)), str, StringComparison.Ordinal) Then
                            Return i
                        End If
                    End If
                Next
                ' Return 'not found'.
                Return -1
            End If
        End If
        ' When the string is smaller than 255 characters (or of other than string type)
        ' use WorksheetFunction.Match(...).
        Return app.Match(lookupValue, lookupArray, matchType)
    End Function

    Friend Sub ApplicationCutCopyModeFalse(ByVal app As Excel.Application)
        ' In VSTO Invoking the method/property gives an Exception
        ' Setting the property works, but leaves a 'marching ant' border.
        app.CutCopyMode = False
    End Sub

    ' Sheet

    Friend Function GetSheetApplication(ByVal sh) As Excel.Application
        ' Untyped parameters are Object, so Application, Type, Name, Parent and Activate below are
        ' resolved at run time.
        If sh Is Nothing Then Return Nothing
        Return sh.Application
    End Function

    Friend Function GetSheetType(ByVal sh) As Excel.XlSheetType
        If sh Is Nothing Then Return Excel.XlSheetType.xlWorksheet
        Return sh.Type
    End Function

    Friend Function GetSheetName(ByVal sh) As String
        If sh Is Nothing Then Return Nothing
        Return sh.Name
    End Function

    Friend Function GetSheetWorkbook(ByVal sh) As Excel.Workbook
        If sh Is Nothing Then Return Nothing
        Return sh.Parent
    End Function

    Friend Sub SheetActivate(ByVal sh)
        If sh Is Nothing Then Exit Sub
        sh.Activate()
    End Sub

    Friend Function WorksheetExists(ByVal wb As Excel.Workbook, ByVal sheetName As String) As Boolean
        If wb Is Nothing Then Return False
        For Each sh As Excel.Worksheet In wb.Worksheets
            If sh.Name = sheetName Then Return True
        Next
        Return False
    End Function

    Friend Function ChartExists(ByVal wb As Excel.Workbook, ByVal sheetName As String) As Boolean
        If wb Is Nothing Then Return False
        For Each sh As Excel.Chart In wb.Charts
            If sh.Name = sheetName Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Checks worksheets and then charts, so a name used by either kind of sheet counts as taken.
    ''' </summary>
    Friend Function SheetExists(ByVal wb As Excel.Workbook, ByVal sheetName As String) As Boolean
        If wb Is Nothing Then Return False
        For Each sh As Excel.Worksheet In wb.Worksheets
            If sh.Name = sheetName Then Return True
        Next
        For Each sh As Excel.Chart In wb.Charts
            If sh.Name = sheetName Then Return True
        Next
        Return False
    End Function

    Friend Function FindWorkbook(ByVal app As Excel.Application, ByVal name As String) As Excel.Workbook
        If app Is Nothing Then Return Nothing
        For Each wb As Excel.Workbook In app.Workbooks
            If wb.Name = name Then Return wb
        Next
        Return Nothing
    End Function

    Friend Function AreWindowsResizable(ByVal app As Excel.Application) As Boolean
        If app Is Nothing Then Return False
        Dim wd As Excel.Window = app.ActiveWindow
        If wd Is Nothing Then Return False
        ' Only a maximized active window counts as fixed; normal and minimized windows both return
        ' True.
        If wd.WindowState = Excel.XlWindowState.xlMaximized Then Return False
        Return True
    End Function

    Friend Function IsFormula(ByVal value As Object) As Boolean
        ' Only text beginning with an equals sign counts, so numbers, dates and Nothing return
        ' False.
        If value Is Nothing OrElse Not TypeOf value Is String OrElse Not CStr(value).StartsWith("=", StringComparison.Ordinal) Then Return False
        Return True
    End Function

End Module
