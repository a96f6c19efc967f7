Option Explicit On
Option Infer Off
Option Strict On

Imports System.Globalization
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Galtario.ExcelCore
Imports Galtario.ExcelStorage

Namespace SaveToDB

    ''' <summary>
    ''' Adds a hidden "cursor" next to the listobject using an external range name.
    ''' The external name is used to define conditional formatting on the first column, shading that cell.
    ''' </summary>
    Public NotInheritable Class DbCursor

        Private Const DataSheetName As String = "SaveToDB_Cursors"
        Private Shared RowFunction As String

        Private Sub New()
        End Sub

        Private Shared Sub LoadRowFunction(ByVal ws As Excel.Worksheet)
            ' The function name is cached in a shared field, so the probe cell is written at most
            ' once per process.
            If Not String.IsNullOrEmpty(RowFunction) Then
                Return
            End If

            Dim xlApp As Excel.Application = ws.Application
            Dim rng As Excel.Range = DirectCast(ws.Cells(10, 1), Excel.Range)

            ' Events are off so writing the probe cell does not raise sheet change handlers. The
            ' cell's previous content is put back straight after reading.
            Dim previousFormula As Object = rng.Formula
            xlApp.EnableEvents = False
            Try
                rng.Formula = "=ROW()"
                ' FormulaLocal returns the formula in Excel's UI language, so stripping "()" and
                ' "=" leaves the local name of ROW (for example "ROW" in English). The
                ' conditional-format formula is built with that name.
                RowFunction = CStr(rng.FormulaLocal).Replace("()", "").Replace("=", "")
                rng.Formula = previousFormula
            Finally
                xlApp.EnableEvents = True
            End Try
        End Sub

        Friend Shared Sub UpdateTableCursor(ByVal lo As Excel.ListObject, ByVal cursorRow As Int32)
            Dim loContext As ListObjectContext = New ListObjectContext(lo)

            ' RemoveTableCursor returns True only when it deleted a cursor format, so this re-adds
            ' the cursor only for tables that already had one.
            If RemoveTableCursor(loContext) Then
                AddTableCursorEx(lo, cursorRow)
            End If
        End Sub

        Friend Shared Sub AddTableCursor(ByVal lo As Excel.ListObject, ByVal cursorRow As Int32)
            Dim loContext As ListObjectContext = New ListObjectContext(lo)
            RemoveTableCursor(loContext)
            AddTableCursorEx(lo, cursorRow)
        End Sub

        Private Shared Sub AddTableCursorEx(ByVal lo As Excel.ListObject, ByVal cursorRow As Int32)

            Dim xlApp As Excel.Application = lo.Application
            Dim selectedRange As Excel.Range
            Dim tableBodyRange As Excel.Range

            Dim xlWb As Excel.Workbook
            Dim xlTargetSh As Excel.Worksheet = DirectCast(lo.Parent, Excel.Worksheet)
            xlWb = DirectCast(xlTargetSh.Parent, Excel.Workbook)

            selectedRange = DirectCast(xlApp.Selection, Excel.Range)
            tableBodyRange = lo.DataBodyRange

            If tableBodyRange Is Nothing Then
                tableBodyRange = lo.InsertRowRange
            End If

            If cursorRow = 0 Then
                ' If no cursor row is passed the row is captured from the currently selected cell.
                ' It assumes that the selection is inside the table.
                cursorRow = selectedRange.Row - lo.Range.Row + If(lo.ShowHeaders, 0, 1)

                ' Values above the table's row count or below 1 fall back to the first data row.
                If cursorRow > lo.Range.Rows.Count Then
                    cursorRow = 1
                ElseIf cursorRow < 1 Then
                    cursorRow = 1
                End If
            End If

            xlApp.ScreenUpdating = False

            Try
                WorkbookAsDB.InsertEmptySheet(xlWb, DataSheetName)

                Dim xlSh As Excel.Worksheet = DirectCast(xlWb.Worksheets(DataSheetName), Excel.Worksheet)

                Dim xlCondFmt As Excel.FormatCondition
                Dim formulaText As String

                Dim usedRange As Excel.Range = xlSh.UsedRange
                ' Each cursor gets the next row below the used range. Example: a used range of
                ' A1:A3 gives row 4.
                Dim firstEmptyRow As Int32 = CInt(IIf(usedRange Is Nothing, 1, usedRange.Row + usedRange.Rows.Count))

                ' The "CursorRow_" prefix is what RemoveTableCursor and RemoveTableCursorByName
                ' search for.
                Dim namedCellName As String = String.Concat("CursorRow_", lo.Name)
                Dim namedCellFormula As String = String.Concat("=", DataSheetName, "!$A$",
                                                               firstEmptyRow.ToString("D", CultureInfo.InvariantCulture))

                ' Add the hidden row named cell.
                ' This name is also used to format the cursor row.
                Try
                    xlWb.Names.Add(namedCellName, namedCellFormula)

                    xlApp.EnableEvents = False
                    ' The hidden cell holds the cursor row index that the conditional format
                    ' compares against.
                    xlApp.Range(namedCellName).Value = cursorRow
                Catch ex As COMException
                    ' Ignore error.
                    ' It should never happen but if it is, nothing can be done.
                Finally
                    xlApp.EnableEvents = True
                End Try

                LoadRowFunction(xlSh)
                ' Example result: "=ROW()-ROW($B$5)=CursorRow_Table1". With a stored value of 3
                ' this shades the row three below B5.
                formulaText = String.Format(CultureInfo.InvariantCulture,
                                            "={0}()-{0}({1})={2}",
                                            RowFunction, DirectCast(lo.Range.Cells(1, 1), Excel.Range).Address(), namedCellName)

                ' Select the table body range to fit the active cell in the conditional format dialog.
                ' Needed to replace column with row with the specified formula.
                tableBodyRange.Worksheet.Activate()
                ' Relative references in Formula1 are resolved against the active cell when the
                ' condition is added, so the body range must be selected first.
                tableBodyRange.Select()

                Try
                    ' Add the conditional format.
                    xlCondFmt = DirectCast(tableBodyRange.FormatConditions.Add(Excel.XlFormatConditionType.xlExpression,
                                                                    Formula1:=formulaText), Excel.FormatCondition)
                    ' StopIfTrue False lets other conditional formats on the table still apply to
                    ' the cursor row.
                    xlCondFmt.StopIfTrue = False

                    With xlCondFmt.Interior
                        .PatternColorIndex = Excel.XlColorIndex.xlColorIndexAutomatic
                        .ThemeColor = Excel.XlThemeColor.xlThemeColorAccent5
                        .TintAndShade = 0.3
                    End With
                Catch ex As COMException
                    ' Ignore error.
                    ' It should never happen but if it is, nothing can be done.
                End Try

                ' Restore previous range
                xlApp.EnableEvents = False
                Try
                    selectedRange.Worksheet.Activate()
                    selectedRange.Select()
                Finally
                    xlApp.EnableEvents = True
                End Try
            Finally
                ' This runs even when adding the name or the format failed.
                DbNamedCells.ClearWorkbookData(xlWb)
                xlApp.ScreenUpdating = True
            End Try
        End Sub

        Friend Shared Function RemoveTableCursor(ByVal lo As Excel.ListObject) As Boolean
            Dim loContext As ListObjectContext = New ListObjectContext(lo)

            Return RemoveTableCursor(loContext)
        End Function

        Friend Shared Function RemoveTableCursor(ByVal context As ListObjectContext) As Boolean
            Dim xlApp As Excel.Application = Nothing
            Dim currentRange As Excel.Range = Nothing

            Dim tableBodyRange As Excel.Range = context.ListObjectDataBodyRange
            Dim modified As Boolean
            Dim screenUpdating As Boolean = True
            Dim requiresActivation As Boolean

            If tableBodyRange Is Nothing Then
                tableBodyRange = context.ListObjectInsertRowRange
            End If

            ' Delete all table conditional formats that manage the cursor.
            Try
                Dim formatConditions As Excel.FormatConditions = tableBodyRange.FormatConditions

                ' The loop runs backwards because deleting a condition shifts the indexes of the
                ' later ones.
                For idx As Int32 = formatConditions.Count To 1 Step -1
                    Try
                        If ExcelFunctions.GetFormatConditionType(formatConditions.Item(idx)) <> Excel.XlFormatConditionType.xlExpression Then
                            Continue For
                        End If

                        Dim condFormat As Excel.FormatCondition = DirectCast(formatConditions.Item(idx), Excel.FormatCondition)
                        Dim formula As String = condFormat.Formula1

                        If String.IsNullOrEmpty(formula) Then
                            Continue For
                        End If
                        ' Cursor formulas end with "=CursorRow_<table>", so this substring
                        ' identifies them.
                        If formula.IndexOf("=CursorRow_", StringComparison.OrdinalIgnoreCase) < 0 Then
                            Continue For
                        End If

                        ' Selection and screen state are saved only once, on the first matching
                        ' condition.
                        If Not modified Then
                            modified = True

                            xlApp = context.Application

                            ' The prior ScreenUpdating value is kept, so it is switched back on
                            ' only if it was on before.
                            screenUpdating = xlApp.ScreenUpdating
                            If screenUpdating Then
                                xlApp.ScreenUpdating = False
                            End If

                            currentRange = DirectCast(xlApp.Selection, Excel.Range)
                            requiresActivation = (currentRange.Worksheet.Name <> tableBodyRange.Worksheet.Name)

                            If requiresActivation Then
                                tableBodyRange.Worksheet.Activate()
                            End If

                            ' Select the table body range to fit the active cell in the conditional format dialog.
                            tableBodyRange.Select()
                        End If

                        ' The conditional format must be orphaned
                        condFormat.Delete()
                    Catch ex As COMException
                        ' Ignore error.
                        ' It should never happen but if it is, nothing can be done.
                    End Try
                Next

                ' Names are cleaned up even when no cursor format was found.
                RemoveTableCursorByName(context.Workbook, context.ListObjectName)
            Finally
                ' xlApp and currentRange are assigned only when modified is True, so restoring is
                ' limited to that case.
                If modified Then
                    xlApp.EnableEvents = False
                    Try
                        If requiresActivation Then
                            currentRange.Worksheet.Activate()
                        End If

                        currentRange.Select()
                    Finally
                        xlApp.EnableEvents = True
                    End Try

                    If screenUpdating Then
                        xlApp.ScreenUpdating = screenUpdating
                    End If
                End If
            End Try

            Return modified
        End Function

        Friend Shared Sub RemoveTableCursorByName(ByVal wb As Excel.Workbook, ByVal listObjectName As String)
            Dim xlApp As Excel.Application = wb.Application
            Dim namedCellName As String = String.Concat("CursorRow_", listObjectName)
            Dim workbookFormulaFound As Boolean
            Dim deletedNamedCell As Boolean

            ' The loop runs backwards because names are deleted inside it.
            For idx As Int32 = wb.Names.Count To 1 Step -1
                Dim xlName As Excel.Name = wb.Names.Item(idx)
                Dim refersTo As String

                If xlName.Name Is Nothing Then
                    Continue For
                End If
                If Not xlName.Name.StartsWith("CursorRow_", StringComparison.OrdinalIgnoreCase) Then
                    Continue For
                End If

                refersTo = CStr(xlName.RefersTo)

                ' Orphaned name.
                If refersTo.IndexOf("!#", StringComparison.Ordinal) > 0 OrElse
                   refersTo.IndexOf("]SaveToDB_Cursors", StringComparison.OrdinalIgnoreCase) > 0 Then

                    xlName.Delete()
                    deletedNamedCell = True
                ElseIf String.Equals(xlName.Name, namedCellName, StringComparison.OrdinalIgnoreCase) Then
                    ' Name without sheet.
                    xlName.Delete()
                    deletedNamedCell = True

                    If refersTo.StartsWith("=SaveToDB_Cursors!", StringComparison.OrdinalIgnoreCase) Then
                        Try
                            Dim xlSh As Excel.Worksheet = DirectCast(wb.Worksheets(DataSheetName), Excel.Worksheet)

                            xlApp.EnableEvents = False
                            ' Remove the row from the sheet to avoid the name is automatically rebinded.
                            xlSh.Range(refersTo.Substring(refersTo.IndexOf("!"c) + 1)).Delete(Excel.XlDirection.xlUp)
                        Catch ex As COMException
                            ' Ignore error.
                        Finally
                            xlApp.EnableEvents = True
                        End Try
                    End If
                ElseIf refersTo.StartsWith("=SaveToDB_Cursors!", StringComparison.OrdinalIgnoreCase) Then
                    ' Names in other sheets.
                    ' They will be deleted by walking over the sheets (yuck!).
                    workbookFormulaFound = True
                End If
            Next

            ' The helper sheet is deleted only if this pass removed a name and no other
            ' workbook-level cursor name still points to the sheet.
            If Not workbookFormulaFound Then
                If deletedNamedCell Then
                    Galtario.ExcelStorage.WorkbookAsDB.DeleteSheet(wb, DataSheetName)
                End If
            End If

            ' Delete the named cell for the table in all the worksheets.
            For Each xlSh As Excel.Worksheet In wb.Worksheets
                For iNames As Int32 = xlSh.Names.Count To 1 Step -1
                    Dim xlName As Excel.Name = xlSh.Names.Item(iNames)

                    ' Sheet-level names are returned as "Sheet!CursorRow_...", hence the "!" in
                    ' the search text.
                    If xlName.Name Is Nothing OrElse
                       xlName.Name.IndexOf("!CursorRow_", StringComparison.OrdinalIgnoreCase) < 0 Then

                        Continue For
                    End If

                    Dim refersTo As String = CStr(xlName.RefersTo)

                    ' Orphaned name.
                    If refersTo.IndexOf("!#", StringComparison.Ordinal) > 0 OrElse
                        refersTo.IndexOf("]SaveToDB_Cursors", StringComparison.OrdinalIgnoreCase) > 0 Then

                        xlName.Delete()
                        ' Setting the flag here no longer affects deleting the sheet. It only
                        ' triggers ClearWorkbookData below.
                        deletedNamedCell = True
                    End If
                Next
            Next

            ' Names are duplicated in all the worksheets for the removed table.
            If deletedNamedCell Then
                DbNamedCells.ClearWorkbookData(wb)
            End If
        End Sub
    End Class
End Namespace
