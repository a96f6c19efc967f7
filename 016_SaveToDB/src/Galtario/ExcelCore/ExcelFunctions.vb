' Shared helpers around the Excel interop object model: building Excel error values, splitting
' strings into 127-character pieces, choosing a command type from command text, matching lookup
' values literally, and late-bound sheet, workbook and window accessors that tolerate Nothing. The
' longest path, InsertCellValue, writes a value into a single visible cell the way a user would:
' it brings Excel to the front, selects the cell, and skips the write when CellValueEquals finds
' the value already there. Otherwise it types the value through SendKeys or pastes it from the
' clipboard, then assigns the string directly if the typed result differs. IsSendingKeys is True
' while that typing runs, and the MoveAfterReturn and EnableEvents settings it changes are
' restored in a Finally block.
Imports Microsoft.Office.Interop
Imports Galtario.WinAPI
Imports System.Windows.Forms

Namespace Galtario.ExcelCore

Friend NotInheritable Class ExcelFunctions


#Region "CVErr"

    ''' <summary>
    ''' Each member names an Excel cell error; CVErr wraps the member's value so it reaches Excel as
    ''' an error rather than as a number.
    ''' </summary>
    Friend Enum CVErrEnum As Integer
        ErrDiv0 = &H800A07D7
        ErrNA = &H800A07FA
        ErrName = &H800A07ED
        ErrNull = &H800A07D0
        ErrNum = &H800A07F4
        ErrRef = &H800A07E7
        ErrValue = &H800A07DF
    End Enum

    ''' <summary>
    ''' ErrorWrapper makes COM interop marshal the code as an error variant, so Excel receives an
    ''' error value instead of an integer.
    ''' </summary>
    Friend Shared Function CVErr(ByVal whichCVErr As CVErrEnum) As System.Runtime.InteropServices.ErrorWrapper
        Return New System.Runtime.InteropServices.ErrorWrapper(CType(whichCVErr, Int32))
    End Function

#End Region

#Region "Functions"

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Splits text into 127-character pieces in an Object array; for example, 300 characters give
    ''' Ceiling(300/127) = 3 pieces of 127, 127 and 46 characters. Nothing returns Nothing, and an
    ''' empty string gives an empty array because Count is 0.
    ''' </summary>
    Friend Shared Function StringToArray(ByVal [value] As String) As Object
        If [value] Is Nothing Then
            Return Nothing
        End If
        Dim Count As Integer = Math.Ceiling([value].Length / 127)
        Dim Array(Count - 1) As Object
        For i As Integer = 0 To Count - 1
            ' Mid is 1-based, hence the +1; the last piece is shorter when the length is not a
            ' multiple of 127.
            Array(i) = Mid([value], (i * 127) + 1, 127)
        Next i
        Return Array
    End Function

    ''' <summary>
    ''' Text that starts with a SQL-like keyword or an opening brace is treated as SQL; anything
    ''' else, including Nothing, empty or whitespace-only text, is treated as a table name.
    ''' </summary>
    Friend Shared Function CommandTextToCommandType(ByVal commandText As String) As Excel.XlCmdType
        If String.IsNullOrEmpty(commandText) Then
            Return Excel.XlCmdType.xlCmdTable
        End If

        ' Leading whitespace is trimmed, so text such as "  select ..." still matches a prefix.
        Dim ucCommandText As String = UCase(Trim(commandText))

        If ucCommandText.StartsWith("SELECT", StringComparison.OrdinalIgnoreCase) _
                OrElse ucCommandText.StartsWith("EXEC", StringComparison.OrdinalIgnoreCase) _
                OrElse ucCommandText.StartsWith("BEGIN", StringComparison.OrdinalIgnoreCase) _
                OrElse ucCommandText.StartsWith("CALL", StringComparison.OrdinalIgnoreCase) _
                OrElse ucCommandText.StartsWith("WITH", StringComparison.OrdinalIgnoreCase) _
                OrElse ucCommandText.StartsWith("DECLARE", StringComparison.OrdinalIgnoreCase) _
                OrElse ucCommandText.StartsWith("{", StringComparison.Ordinal) Then
            Return Excel.XlCmdType.xlCmdSql
        End If

        Return Excel.XlCmdType.xlCmdTable
    End Function

    ''' <summary>
    ''' Returns the position that Excel's Match gives, after escaping wildcard characters so the
    ''' string is matched literally.
    ''' </summary>
    Friend Shared Function ApplicationMatch(ByVal app As Excel.Application, ByVal lookupValue As Object, ByVal lookupArray As Excel.Range, ByVal matchType As Integer) As Integer
        If TypeOf lookupValue Is String Then
            Dim unescapedText As String = CStr(lookupValue)
            ' The tilde is escaped first; escaping it after ? and * would double the tildes those
            ' replacements add. For example, a*b becomes a~*b.
            lookupValue = CStr(lookupValue).Replace("~", "~~").Replace("?", "~?").Replace("*", "~*")
            ' Escaped text longer than 255 characters is not passed to Match; instead the lookup
            ' column is scanned with the unescaped text, comparing case-sensitively.
            If CStr(lookupValue).Length > 255 Then
                Dim lookupSheet As Excel.Worksheet = CType(lookupArray.Parent, Excel.Worksheet)
                Dim ur As Excel.Range = lookupSheet.UsedRange
                ' The scan ends one row past the used range's last row: a UsedRange that starts at
                ' row 3 and has 10 rows gives count 13, so rows 1 to 13 are read.
                Dim count As Integer = ur.Row + ur.Rows.Count
                ur = Nothing

                Dim values(,) As Object = app.Range(lookupSheet.Cells(1, lookupArray.Column), lookupSheet.Cells(count, lookupArray.Column)).Value
                Dim s As String = unescapedText
                Dim i As Integer
                ' The Value array is 1-based and starts at row 1 of the sheet, so i is the sheet
                ' row number. Only string cells longer than one character can match, and -1 means
                ' no match.
                For i = 1 To values.GetLength(0)
                    If TypeOf values(i, 1) Is String AndAlso CStr(values(i, 1)).Length > 1 _
                            AndAlso String.Equals(CStr(values(i, 1)), s, StringComparison.Ordinal) Then
                        Return i
                    End If
                Next
                Return -1
            End If
        End If
        Return app.Match(lookupValue, lookupArray, matchType)
    End Function

    Friend Shared Sub ApplicationCutCopyModeFalse(ByVal app As Excel.Application)
        ' Setting CutCopyMode to 0 (False) cancels Excel's cut or copy mode.
        app.CutCopyMode = 0
    End Sub

    ''' <summary>
    ''' Reads the Type property late-bound, so any format-condition object is accepted.
    ''' </summary>
    Friend Shared Function GetFormatConditionType(ByVal fc As Object) As Integer
        Return CInt(fc.Type)
    End Function

    Friend Shared Function GetSheetApplication(ByVal sh As Object) As Excel.Application
        If sh Is Nothing Then
            Return Nothing
        End If
        Return CType(sh.Application, Excel.Application)
    End Function

    ''' <summary>
    ''' A missing sheet is reported as a worksheet; any other sheet object returns its Type
    ''' converted through Integer.
    ''' </summary>
    Friend Shared Function GetSheetType(ByVal sh As Object) As Excel.XlSheetType
        If sh Is Nothing Then
            Return Excel.XlSheetType.xlWorksheet
        End If
        Return CInt(sh.Type)
    End Function

    Friend Shared Function GetSheetName(ByVal sh As Object) As String
        If sh Is Nothing Then
            Return Nothing
        End If
        Return CStr(sh.Name)
    End Function

    Friend Shared Function GetSheetWorkbook(ByVal sh As Object) As Excel.Workbook
        If sh Is Nothing Then
            Return Nothing
        End If
        Return CType(sh.Parent, Excel.Workbook)
    End Function

    Friend Shared Sub SheetActivate(ByVal sh As Object)
        If sh Is Nothing Then
            Return
        End If
        ' Avoid warning AddInWarning.ActivateSheet
        sh.Activate()
    End Sub

    Friend Shared Function WorksheetExists(ByVal wb As Excel.Workbook, ByVal sheetName As String) As Boolean
        If wb Is Nothing Then
            Return False
        End If
        For Each x As Excel.Worksheet In wb.Worksheets
            If x.Name = sheetName Then
                Return True
            End If
        Next
        Return False
    End Function

    Friend Shared Function ChartExists(ByVal wb As Excel.Workbook, ByVal sheetName As String) As Boolean
        If wb Is Nothing Then
            Return False
        End If
        For Each x As Excel.Chart In wb.Charts
            If x.Name = sheetName Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Checks worksheets first and then chart sheets, so a name used by either kind counts.
    ''' </summary>
    Friend Shared Function SheetExists(ByVal wb As Excel.Workbook, ByVal sheetName As String) As Boolean
        If wb Is Nothing Then
            Return False
        End If
        For Each x As Excel.Worksheet In wb.Worksheets
            If x.Name = sheetName Then
                Return True
            End If
        Next
        For Each x As Excel.Chart In wb.Charts
            If x.Name = sheetName Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the first open workbook whose Name matches, or Nothing when none matches or app is
    ''' Nothing.
    ''' </summary>
    Friend Shared Function FindWorkbook(ByVal app As Excel.Application, ByVal name As String) As Excel.Workbook
        If app Is Nothing Then
            Return Nothing
        End If
        For Each wb As Excel.Workbook In app.Workbooks
            If wb.Name = name Then
                Return wb
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns False when there is no application, no active window, or the active window is
    ''' maximized; a window in any other state gives True.
    ''' </summary>
    Friend Shared Function AreWindowsResizable(ByVal app As Excel.Application) As Boolean
        If app Is Nothing Then
            Return False
        End If
        Dim w As Excel.Window = app.ActiveWindow
        If w Is Nothing Then
            Return False
        End If
        If (w.WindowState = Excel.XlWindowState.xlMaximized) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Only a String that starts with = counts; numbers, dates and Nothing give False.
    ''' </summary>
    Friend Shared Function IsFormula(value As Object) As Boolean
        If value Is Nothing OrElse Not TypeOf value Is String OrElse Not DirectCast(value, String).StartsWith("=", StringComparison.Ordinal) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Writes the value into one visible cell through keystrokes or a paste instead of assignment,
    ''' after bringing Excel to the front and selecting the cell.
    ''' </summary>
    Friend Shared Sub InsertCellValue(ByVal cell As Excel.Range, ByVal value As Object)
        If cell Is Nothing Then
            Return
        End If

        ' Ranges of more than one cell, and a cell in a hidden row or column, take the plain Value
        ' assignment instead of the keystroke path.
        If cell.Columns.Count > 1 OrElse cell.Rows.Count > 1 OrElse cell.Cells.Count > 1 OrElse cell.EntireRow.Hidden OrElse cell.EntireColumn.Hidden Then
            cell.Value = value
            Return
        End If

        Dim app As Excel.Application = cell.Application
        ' Keystrokes go to the foreground window, so Excel must be in front and the target cell
        ' active before SendKeys runs.
        Call NativeMethods.SetForegroundWindow(app.Hwnd)
        If CType(app.ActiveWindow.ActiveSheet, Excel.Worksheet).Name <> cell.Worksheet.Name Then
            cell.Worksheet.Activate()
        End If
        If app.ActiveCell.Address <> cell.Address Then
            cell.Select()
        End If
        ' Nothing is typed when the value already matches the cell's formula, R1C1 formula or
        ' value.
        If CellValueEquals(cell, value) Then
            Return
        End If

        ' Saved before the Try so that Finally can put it back after the keystrokes.
        Dim moveAfterReturn As Boolean = app.MoveAfterReturn
        Try
            Dim currentValue As Object = cell.Value
            Dim isContentContainsNewLine As Boolean = currentValue IsNot Nothing AndAlso TypeOf currentValue Is String _
                AndAlso CStr(currentValue).IndexOf(ChrW(10)) >= 0
            Dim isContentFormula As Boolean = currentValue IsNot Nothing AndAlso CStr(cell.FormulaLocal).StartsWith("=", StringComparison.Ordinal)
            Dim isValueContainsNewLine As Boolean = value IsNot Nothing AndAlso TypeOf value Is String _
                AndAlso CStr(value).IndexOf(ChrW(10)) >= 0
            Dim isValueEmptyString As Boolean = (value Is Nothing OrElse (TypeOf value Is String AndAlso String.IsNullOrEmpty(CType(value, String))))
            ' Existing multi-line or formula content first runs command bar control 3125 with
            ' events turned off; a Nothing value then stops here.
            If isContentContainsNewLine OrElse isContentFormula Then
                app.EnableEvents = False
                app.CommandBars.FindControl(, 3125).Execute()
                app.EnableEvents = True
                If value Is Nothing Then
                    Return
                End If

            ElseIf isValueEmptyString Then
                ' An empty or Nothing value over plain existing content runs the same control and
                ' writes nothing else.
                app.CommandBars.FindControl(, 3125).Execute()
                ' Returning inside the Try still runs the Finally block.
                Return
            End If

            Dim s As String = value.ToString()
            ' With MoveAfterReturn off, the Enter that commits the entry leaves the selection on
            ' this cell.
            If moveAfterReturn Then
                app.MoveAfterReturn = False
            End If
            IsSendingKeys = True
            ' Text that contains a line feed or tab is pasted through the clipboard with
            ' Backspace, Ctrl+V and then Enter (~), which replaces the clipboard's previous
            ' content.
            If isValueContainsNewLine OrElse s.IndexOf(vbTab, StringComparison.Ordinal) >= 0 Then
                My.Computer.Clipboard.SetText(s, TextDataFormat.UnicodeText)
                SendKeys.SendWait("{BS}^(v)~")
            Else
                ' PrepareForSendKeys runs before the Alt+Enter codes are inserted; otherwise the %
                ' and the braces in %{ENTER} would be escaped into literal characters.
                Dim sendString As String = _
                            PrepareForSendKeys(s) _
                            .Replace(ChrW(13) & ChrW(10), "%{ENTER}") _
                            .Replace(ChrW(10), "%{ENTER}") _
                            .Replace(ChrW(9), "    ")
                SendKeys.SendWait("{BS}" & sendString & "~")
            End If

            Dim valueInserted As Object = cell.Value
            ' A non-string result, such as a number Excel parsed from the text, is left as it is;
            ' only a string that differs is overwritten with s.
            If valueInserted IsNot Nothing AndAlso TypeOf valueInserted Is String _
                    AndAlso Not String.Equals(DirectCast(valueInserted, String), s) Then
                ' need to reset cell value
                cell.Value = s
            End If
        Catch ex As System.Exception
            ' Failures are only traced; the Finally block still restores the application settings.
            Trace.WriteLine(ex.Message)
        Finally
            ' Runs on every exit, including the early Returns, so events are not left disabled.
            app.EnableEvents = True
            If moveAfterReturn Then
                app.MoveAfterReturn = moveAfterReturn
            End If
            IsSendingKeys = False
        End Try

    End Sub

    ''' <summary>
    ''' True only while InsertCellValue is sending keystrokes; the flag is shared across all
    ''' callers.
    ''' </summary>
    Friend Shared Property IsSendingKeys As Boolean = False

    ''' <summary>
    ''' Escapes SendKeys special characters by wrapping each one in braces. Braces pass through the
    ''' placeholders Chr(1) and Chr(2) so that the braces added around one are not escaped again:
    ''' a{b becomes a{{}b, and } becomes {}}. The remaining characters are wrapped afterwards, and
    ''' the braces they add are not touched by any later step.
    ''' </summary>
    Private Shared Function PrepareForSendKeys(text As String) As String
        If String.IsNullOrEmpty(text) Then
            Return text
        End If
        text = Replace(text, "{", Chr(1) & "{" & Chr(2))
        text = Replace(text, "}", Chr(1) & "}" & Chr(2))
        text = Replace(text, Chr(1), "{")
        text = Replace(text, Chr(2), "}")
        text = Replace(text, "+", "{+}")
        text = Replace(text, "^", "{^}")
        text = Replace(text, "%", "{%}")
        text = Replace(text, "~", "{~}")
        text = Replace(text, "(", "{(}")
        text = Replace(text, ")", "{)}")
        text = Replace(text, "[", "{[}")
        text = Replace(text, "]", "{]}")
        Return text
    End Function

    ''' <summary>
    ''' Returns True when the value matches any of FormulaLocal, FormulaR1C1Local or Value; for a
    ''' cell holding =A1+1, the value "=A1+1" matches FormulaLocal.
    ''' </summary>
    Private Shared Function CellValueEquals(ByVal cell As Excel.Range, ByVal value As Object) As Boolean
        If Not ValueEquals(cell.FormulaLocal, value) AndAlso Not ValueEquals(cell.FormulaR1C1Local, value) AndAlso Not ValueEquals(cell.Value, value) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Two Nothing values are equal, and one Nothing with a value is not. Double with Double and
    ''' Date with Date use Object.Equals, while any other mixed pair, such as Double 1 and String
    ''' "1", is unequal. Strings compare ordinally, then again with CRLF turned into LF, so "a"
    ''' &amp; vbCrLf &amp; "b" equals "a" &amp; vbLf &amp; "b".
    ''' </summary>
    Private Shared Function ValueEquals(ByVal a As Object, ByVal b As Object) As Boolean
        If a Is Nothing AndAlso b Is Nothing Then
            Return True
        ElseIf a Is Nothing OrElse b Is Nothing Then
            Return False
        ElseIf TypeOf a Is Double AndAlso TypeOf b Is Double Then
            Return Object.Equals(a, b)
        ElseIf TypeOf a Is Date AndAlso TypeOf b Is Date Then
            Return Object.Equals(a, b)
        ElseIf Not TypeOf a Is String OrElse Not TypeOf b Is String Then
            Return False
        End If
        If String.Equals(CType(a, String), CType(b, String), StringComparison.Ordinal) Then
            Return True
        End If
        Return String.Equals(CType(a, String).Replace(vbCrLf, vbLf), CType(b, String).Replace(vbCrLf, vbLf), StringComparison.Ordinal)
    End Function

#End Region

End Class

End Namespace
