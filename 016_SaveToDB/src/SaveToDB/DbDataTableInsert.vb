' Builds Excel tables and pivot tables on a worksheet, either bound to an external query or filled
' from an in-memory two-dimensional array, and rebuilds any that already sit at the target cell.
' Query paths set a connection and command and refresh synchronously. Array paths first run the
' data through Transpose and GetCellValue, which reorder columns and mark number- or formula-like
' strings as text. They then write a block of cells or an ADO recordset. FindDataTableName and
' FindPivotTableName supply unique names. CommentFormulas and UncommentFormulas form a pair: the
' first turns outside formulas that depend on a table into text, and the second turns that text
' back into formulas.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Excel
Imports Galtario.ExcelCore.ExcelFunctions

Namespace SaveToDB
    Public NotInheritable Class DbDataTableInsert

        'ADO data types
        Private Const adVarChar = 200
        Private Const adVariant = 12
        Private Const adDate = 7
        Private Const adDouble = 5
        Private Const adInteger = 3

        ''' <summary>
        ''' OLE Automation base date; GetCellValue turns earlier dates into their OADate doubles
        ''' instead of passing them on as Date values.
        ''' </summary>
        Private Const MinDateTime As Date = #12/30/1899#

        ''' <summary>
        ''' Private constructor stops instances being made; every member is Shared.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Returns the name of the table that already holds the cell. Otherwise it builds the sheet
        ''' name without '-', ' ', '(' or ')' plus "_Table" plus the first index from 1 to 100000
        ''' not used by a list object on the same sheet. For sheet "Sales (2)" with no tables, it
        ''' returns "Sales2_Table1".
        ''' </summary>
        Private Shared Function FindDataTableName(cell As Range) As String
            Dim baseName As String
            Dim lo As ListObject = cell.ListObject
            If lo IsNot Nothing Then
                Return lo.DisplayName
            End If
            Dim tableName As String
            Dim existingNames As HashSet(Of String)
            Dim suffix As String
            Dim sheet As Worksheet = cell.Worksheet
            baseName = sheet.Name.Replace("-", "").Replace(" ", "").Replace("(", "").Replace(")", "")
            suffix = "_Table"
            ' Any COM error from here on skips to the next statement, so a failing lookup cannot
            ' stop a name from being produced.
            On Error Resume Next
            existingNames = New HashSet(Of String)
            Dim loIdx As Integer, nameIdx As Integer
            For loIdx = 1 To sheet.ListObjects.Count
                existingNames.Add(sheet.ListObjects(loIdx).Name)
            Next
            For nameIdx = 1 To 100000
                tableName = String.Format(CultureInfo.InvariantCulture, "{0}{1}{2}", baseName, suffix, nameIdx)
                If Not existingNames.Contains(tableName) Then
                    Return tableName
                End If
            Next
            ' Reached only if all 100000 indexed names are taken; the name returned then has no
            ' index.
            Return baseName & suffix
        End Function

        ''' <summary>
        ''' Works like FindDataTableName but for pivot tables, with the suffix "_PivotTable". Errors
        ''' are ignored for the whole function, and that is what makes the name probe below work.
        ''' </summary>
        Private Shared Function FindPivotTableName(cell As Range) As String
            On Error Resume Next
            Dim baseName As String, ptName As String
            Dim pt As PivotTable = cell.GetPivotTable()
            If pt IsNot Nothing Then
                Return pt.Name
            End If
            Dim suffix As String
            Dim sheet As Worksheet = cell.Worksheet
            baseName = sheet.Name.Replace("-", "").Replace(" ", "").Replace("(", "").Replace(")", "")
            suffix = "_PivotTable"
            Dim nameIdx As Integer
            For nameIdx = 1 To 100000
                ptName = String.Format(CultureInfo.InvariantCulture, "{0}{1}{2}", baseName, suffix, nameIdx)
                ' PivotTables(name) raises when no such pivot exists. Under On Error Resume Next
                ' the assignment is then skipped, so clearing pt first is what makes "Is Nothing"
                ' mean the name is free.
                pt = Nothing
                pt = CType(sheet.PivotTables(ptName), PivotTable)
                If pt Is Nothing Then
                    Return ptName
                End If
            Next
            Return baseName & suffix
        End Function

        ''' <summary>
        ''' Puts an external-query table at the first cell of address, replacing any table already
        ''' there, refreshes it synchronously and sets the print area around it.
        ''' </summary>
        Friend Shared Sub CreateQueryDataTable(ws As Worksheet, address As String, connectionString As String, commandText As String)

            Dim app As Application = ws.Application
            Dim globalRange As Range = ws.Range(address).Cells(1, 1)
            Dim lo As ListObject = globalRange.ListObject
            ' Worked out before the old table is deleted, so an existing table keeps its
            ' DisplayName.
            Dim dataTableName As String = FindDataTableName(globalRange)

            If lo IsNot Nothing Then
                'clear the list object if one already exists
                Dim loRange As Range
                Try
                    ' Clears sheet filters before deletion; a COMException, as when nothing is
                    ' filtered, is ignored.
                    ws.ShowAllData()
                Catch ex As COMException
                End Try
                loRange = lo.Range
                ' The new table is anchored at the old table's top-left cell, which may lie above
                ' or left of the address given.
                globalRange = loRange.Cells(1, 1)
                lo.Delete()
                lo = Nothing

                ' Restores standard widths and unhides the columns the old table used, so hidden
                ' or resized columns do not carry over.
                loRange.UseStandardWidth = True
                loRange.EntireColumn.Hidden = False
            End If

            Dim eventsStatus As Boolean = app.EnableEvents
            ' Events stay off while the table is added and refreshed; the Finally restores the
            ' earlier setting even when the refresh fails.
            app.EnableEvents = False
            Try
                'add the listobject
                lo = ws.ListObjects.Add(SourceType:=XlListObjectSourceType.xlSrcExternal, _
                            Source:=StringToArray(connectionString), _
                            XlListObjectHasHeaders:=XlYesNoGuess.xlGuess, destination:=globalRange)
                Try
                    ' A name Excel rejects is ignored, and the name Excel assigned stays.
                    lo.DisplayName = dataTableName
                Catch ex As COMException
                End Try

                With lo.QueryTable
                    .CommandText = commandText
                    .CommandType = CommandTextToCommandType(commandText)
                    .SavePassword = True
                    .RowNumbers = True
                    .PreserveColumnInfo = True
                    .PreserveFormatting = True
                    .AdjustColumnWidth = False
                End With
                ' The flag is raised only for the synchronous refresh and always reset in Finally,
                ' including when the refresh throws.
                DbListObject.IsUpdating = True
                Try
                    lo.QueryTable.Refresh(BackgroundQuery:=False)
                Finally
                    DbListObject.IsUpdating = False
                End Try
            Finally
                app.EnableEvents = eventsStatus
            End Try

            '...add a print area
            Dim printComm As Boolean = True
            ' PrintCommunication is touched only when Version compares greater than "12.0", and it
            ' is restored to its earlier value after the print area is set.
            If app.Version > "12.0" Then
                printComm = app.PrintCommunication
                app.PrintCommunication = False
            End If
            Try
                ws.PageSetup.PrintArea = lo.Range.CurrentRegion.Address
            Finally
                If app.Version > "12.0" Then
                    app.PrintCommunication = printComm
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Points the pivot table at the address to a new connection and command. It updates the
        ''' pivot's own cache in place when no other pivot shares it; otherwise it builds a new
        ''' cache, so other pivots on the old cache stay unchanged.
        ''' </summary>
        Friend Shared Sub CreateQueryPivotTable(ws As Worksheet, address As String, connectionString As String, commandText As String)

            Dim globalRange As Range = ws.Range(address).Cells(1, 1)
            Dim pt As PivotTable = globalRange.GetPivotTable()
            Dim ptCache As PivotCache = Nothing
            If pt IsNot Nothing Then
                Dim cacheIdx As Integer = pt.CacheIndex
                Dim cacheIdxCount As Integer = 0
                'Check if it is the only Pivot Table using this connection
                For Each sheet As Worksheet In CType(ws.Parent, Workbook).Sheets
                    For Each sheetPivotTable As PivotTable In sheet.PivotTables
                        If sheetPivotTable.CacheIndex = cacheIdx Then
                            cacheIdxCount += 1
                            If cacheIdxCount > 1 Then Exit For '...already found more user connections
                        End If
                    Next
                    If cacheIdxCount > 1 Then Exit For
                Next
                If cacheIdxCount = 1 Then
                    ptCache = pt.PivotCache()
                End If
            End If
            If ptCache IsNot Nothing Then
                'Set ADO connection
                With ptCache
                    Dim isODBCdb As Boolean = connectionString.StartsWith("ODBC;", StringComparison.OrdinalIgnoreCase)
                    If isODBCdb Then
                        .Connection = StringToArray(connectionString)
                    Else
                        ' Non-ODBC connection strings have their first "ODBC;", matched without
                        ' regard to case, replaced by "OLEDB;".
                        .Connection = StringToArray(Replace(connectionString, "ODBC;", "OLEDB;", 1, 1, CompareMethod.Text))
                    End If
                    .CommandType = CommandTextToCommandType(commandText)
                    .CommandText = StringToArray(commandText)
                    If isODBCdb Then
                        ' For ODBC sources the connection is set again after the command text and
                        ' type are changed.
                        .Connection = StringToArray(connectionString)
                    End If
                    .Refresh()
                End With
            Else
                Dim wb As Workbook = ws.Parent
                Dim ptName As String = FindPivotTableName(globalRange)
                ' New external cache, used either for a fresh pivot or to re-source an existing
                ' one.
                ptCache = wb.PivotCaches().Create(XlPivotTableSourceType.xlExternal)
                With ptCache
                    .Connection = StringToArray(connectionString)
                    .CommandType = CommandTextToCommandType(commandText)
                    .CommandText = commandText
                End With
                If pt Is Nothing Then
                    'Create a new Pivot Table
                    ptCache.CreatePivotTable(globalRange, ptName, False)
                Else
                    'Set in a temporal sheet and then move the Range of the Pivot Table
                    Dim app As Application = ws.Application
                    Dim alertsStatus As Boolean = app.DisplayAlerts
                    Dim tempSheet As Worksheet = Nothing
                    Try
                        app.EnableEvents = False
                        tempSheet = wb.Sheets.Add() 'create temp sheet
                        ptCache.CreatePivotTable(tempSheet.Cells(1, 1), ptName, False)
                        pt.CacheIndex = ptCache.Index
                    Finally
                        ' Alerts are suppressed only if they were on, so deleting the temporary
                        ' sheet does not prompt; events are then set to True.
                        If alertsStatus Then app.DisplayAlerts = False
                        If tempSheet IsNot Nothing Then tempSheet.Delete()
                        If alertsStatus Then app.DisplayAlerts = True
                        app.EnableEvents = True
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' Fills the pivot at the address from the array through an ADO recordset, reusing its
        ''' cache or creating a new cache and pivot under a name from FindPivotTableName.
        ''' </summary>
        Friend Shared Sub CreateNonQueryPivotTable(ws As Worksheet, address As String, arr As Object(,))
            Dim globalRange As Range = ws.Range(address).Cells(1, 1)
            Dim pt As PivotTable = globalRange.GetPivotTable()
            Dim ptCache As PivotCache
            If pt IsNot Nothing Then
                ptCache = pt.PivotCache()
                With ptCache
                    .Recordset = GetRecordSet(arr)
                    .Refresh()
                End With
            Else
                Dim wb As Workbook = ws.Parent
                Dim ptName As String = FindPivotTableName(globalRange)
                With wb.PivotCaches().Create(XlPivotTableSourceType.xlExternal)
                    .Recordset = GetRecordSet(arr)
                    .CreatePivotTable(globalRange, ptName, False)
                End With
            End If
        End Sub

        ''' <summary>
        ''' Builds an ADO recordset with no source connection from arr. The first index selects a
        ''' field and the second selects a record, with index 0 holding the field name. A field gets
        ''' adDate when every non-Nothing value in it is a Date, so a field with no values also gets
        ''' adDate. Any other field gets adVariant.
        ''' </summary>
        Friend Shared Function GetRecordSet(arr As Object(,)) As Object
            Dim Row As Integer, Col As Integer, CountCol As Integer, CountRow As Integer, skipFirstColumn As Integer

            'get recordset
            Dim rst As Object = CreateObject("ADODB.Recordset")
            CountCol = arr.GetLength(1) - 1
            CountRow = arr.GetLength(0) - 1
            skipFirstColumn = 0
            'Check if Rows were added
            If CountRow > 1 AndAlso String.Equals(CType(arr(0, 0), String), "_RowNum", StringComparison.OrdinalIgnoreCase) Then
                skipFirstColumn = 1
            End If
            'Create columns in the recordset
            With rst.Fields
                For Col = skipFirstColumn To CountRow
                    Dim fieldName As Object = arr(Col, 0)
                    If fieldName Is Nothing Then
                        ' A missing name becomes "Column" plus the field index and is also written
                        ' back into arr.
                        fieldName = String.Format(CultureInfo.InvariantCulture, "Column{0}", Col)
                        arr(Col, 0) = fieldName
                    End If
                    Dim isDBDate As Boolean = True
                    For Row = 1 To CountCol
                        If (arr(Col, Row) IsNot Nothing) AndAlso Not (TypeOf (arr(Col, Row)) Is Date) Then
                            isDBDate = False
                            Exit For
                        End If
                    Next
                    If isDBDate Then
                        .Append(fieldName, adDate, 25)
                    Else
                        .Append(fieldName, adVariant, 25)
                    End If
                Next
            End With

            'Open Recordset
            rst.Open()

            For Row = 1 To CountCol
                rst.AddNew()
                For Col = skipFirstColumn To CountRow
                    ' Values go through GetCellValue, so empty strings arrive as Nothing and
                    ' number-like strings gain a leading apostrophe.
                    rst.Fields(Col - skipFirstColumn) = GetCellValue(arr(Col, Row))
                Next
            Next
            Return rst
        End Function

        ''' <summary>
        ''' Writes arr as a table whose top-left cell is at the address. The existing table is kept
        ''' and resized when isSameObject is set and Transpose reports the stored column order was
        ''' kept in formatLoaded; otherwise the table is deleted and created again. formatLoaded is
        ''' set by Transpose, whatever it was on entry.
        ''' </summary>
        Friend Shared Sub CreateNonQueryDataTable(ws As Worksheet, address As String, arr As Object(,), columns As IList(Of String), _
            formulaColumns As ISet(Of String), ByRef formatLoaded As Boolean, isSameObject As Boolean)

            Dim app As Application = ws.Application
            Dim globalRange As Range = ws.Range(address).Cells(1, 1)
            Dim lo As ListObject = globalRange.ListObject
            Dim intersectRange As Range
            Dim dataTableName As String
            Dim eventsStatus As Boolean
            Dim numCols As Integer, numRows As Integer
            Dim dataStartIdx As Integer

            Dim transposedValues As Object(,) = Transpose(arr, columns, formulaColumns, formatLoaded, isSameObject)
            ' With dataStartIdx 0, the existing header is reused and transposedValues holds data only, written
            ' from the row below the header. Example: table at row 5 with 10 data rows fills rows
            ' 6-15. With 1, transposedValues row 0 is the header, written at row 5, so 10 rows fill rows 5-14.
            dataStartIdx = If(isSameObject AndAlso formatLoaded, 0, 1)

            dataTableName = FindDataTableName(globalRange)

            numCols = transposedValues.GetLength(1)
            numRows = transposedValues.GetLength(0)

            eventsStatus = app.EnableEvents
            If (lo IsNot Nothing) Then
                ' From here the existing table's top-left cell and name take precedence over the
                ' address passed in.
                address = lo.Range.Cells(1, 1).Address
                dataTableName = lo.DisplayName
                Try
                    Dim lo_AutoFilter As AutoFilter = lo.AutoFilter
                    If lo_AutoFilter IsNot Nothing Then
                        lo_AutoFilter.ShowAllData()
                    End If
                Catch ex As COMException
                End Try
                ' Target size counts the header row: with dataStartIdx 0 and 10 data rows it is
                ' 11, and with 1 numRows already includes the header.
                ResizeListObject(app, lo, numRows + 1 - dataStartIdx)
                If Not isSameObject OrElse Not formatLoaded Then
                    '...clear all formats and delete the list object
                    app.EnableEvents = False
                    Try
                        lo.Delete()
                    Finally
                        app.EnableEvents = eventsStatus
                    End Try
                    lo = Nothing
                ElseIf numRows = 0 Then '...no lines were added
                    Exit Sub
                ElseIf lo.SourceType = XlListObjectSourceType.xlSrcQuery Then
                    ' A query-bound table is unlinked so its cells can be overwritten from the
                    ' array.
                    lo.Unlink()
                End If
                globalRange = ws.Range(address)
            End If

            app.EnableEvents = False
            Try
                'add the data in the range
                intersectRange = app.Range(ws.Cells(globalRange.Row + 1 - dataStartIdx, globalRange.Column), ws.Cells(globalRange.Row + numRows - dataStartIdx, globalRange.Column + numCols - 1))
                intersectRange.Value = transposedValues
                If lo Is Nothing Then
                    'add the listobject
                    lo = ws.ListObjects.Add(XlListObjectSourceType.xlSrcRange, intersectRange, , XlYesNoGuess.xlYes)
                    Try
                        lo.DisplayName = dataTableName
                    Catch ex As COMException
                    End Try
                    Dim colIdx As Integer = -1
                    For Each lc As ListColumn In lo.ListColumns
                        colIdx += 1
                        ' Where a column's name differs from the header that was written, and that
                        ' header does not already begin with an apostrophe, the name is set to the
                        ' header with an apostrophe in front.
                        If lc.Name <> CStr(transposedValues(0, colIdx)) AndAlso Not CStr(transposedValues(0, colIdx)).StartsWith("'", StringComparison.Ordinal) Then
                            lc.Name = "'" & CStr(transposedValues(0, colIdx))
                        End If
                    Next
                End If
            Finally
                app.EnableEvents = eventsStatus
            End Try
        End Sub

        ''' <summary>
        ''' Resizes the table to rowCount rows including the header, leaving any totals row out of
        ''' the count. Rows are inserted or deleted right under the header across the table's
        ''' columns; events are turned off for the change and then set to True.
        ''' </summary>
        Friend Shared Sub ResizeListObject(app As Application, lo As ListObject, rowCount As Integer)

            Dim extraRowsCount As Integer = If(lo.ShowTotals, 1, 0)
            Dim prevRowCount As Integer = lo.Range.Rows.Count - extraRowsCount
            If prevRowCount = rowCount Then Exit Sub

            Dim firstCell As Range = lo.Range.Cells(1, 1)
            Dim cols As Integer = lo.ListColumns.Count
            ' A header-only table with no data body is left alone when only the header row is
            ' wanted.
            If rowCount = 1 AndAlso lo.DataBodyRange Is Nothing Then
                '...do nothing
            ElseIf prevRowCount > rowCount Then '...delete rows
                Dim lrng As Range
                With lo.Parent
                    ' Range below the header sized to the surplus. Example: 11 rows now and
                    ' rowCount 6 deletes 5 rows, from header row + 1 to header row + 5.
                    lrng = lo.Application.Range(.Cells(firstCell.Row + 1, firstCell.Column), .Cells(firstCell.Row + 1 + prevRowCount - rowCount - 1, firstCell.Column + cols - 1))
                End With
                app.EnableEvents = False
                Try
                    lrng.Delete(XlDeleteShiftDirection.xlShiftUp)
                Finally
                    app.EnableEvents = True
                End Try
            ElseIf prevRowCount < rowCount Then '...insert rows
                Dim lrng As Range
                With lo.Parent
                    ' Range below the header sized to the shortfall; inserted rows copy their
                    ' format from above.
                    lrng = lo.Application.Range(.Cells(firstCell.Row + 1, firstCell.Column), .Cells(firstCell.Row + 1 + rowCount - prevRowCount - 1, firstCell.Column + cols - 1))
                End With
                app.EnableEvents = False
                Try
                    lrng.Insert(XlInsertShiftDirection.xlShiftDown, XlInsertFormatOrigin.xlFormatFromLeftOrAbove)
                Finally
                    app.EnableEvents = True
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Returns a rows-by-columns array whose columns keep the order of columns and are limited
        ''' to names present in arr or listed in formulaColumns. Columns are matched by name and
        ''' case matters, while formatLoaded compares ignoring case. It sets formatLoaded only when
        ''' that order matches columns one for one.
        ''' </summary>
        Friend Shared Function Transpose(arr As Object(,), columns As IList(Of String), formulaColumns As ISet(Of String), ByRef formatLoaded As Boolean, isSameObject As Boolean) As Object(,)
            Dim countCol As Integer, countRow As Integer
            countCol = arr.GetLength(1) - 1
            countRow = arr.GetLength(0) - 1

            Dim pos As Integer
            Dim dicColumns As New Dictionary(Of String, Integer)
            Dim dicColumnPos As New SortedList(Of Integer, String)
            'add previous user columns
            If columns IsNot Nothing Then
                For colIdx As Integer = 0 To columns.Count - 1
                    ' Known columns are spaced 1000 apart so new names can slot between them.
                    ' Example: columns A, B become 0 and 1000; arr names A, X, B give X position
                    ' 1, so the order is A, X, B.
                    dicColumns.Item(columns(colIdx)) = colIdx * 1000
                    dicColumnPos.Item(colIdx * 1000) = columns(colIdx)
                Next
            End If

            'Obtain the column positions
            Dim foundCols As New HashSet(Of String)
            Dim maxPos As Integer = 0
            For rowIdx As Integer = 0 To countRow
                Dim colName As Object = GetCellValue(arr(rowIdx, 0))
                If colName Is Nothing Then
                    colName = String.Format(CultureInfo.InvariantCulture, "Column{0}", rowIdx)
                    arr(rowIdx, 0) = colName
                Else
                    arr(rowIdx, 0) = colName
                End If
                foundCols.Add(CStr(colName))
                ' A new name is placed one after the last name seen in arr. A name seen twice
                ' reuses its first position, so both rows write into the same output column.
                If Not dicColumns.TryGetValue(CStr(colName), pos) Then
                    pos = maxPos + 1
                    dicColumns.Item(CStr(colName)) = pos
                    dicColumnPos.Item(pos) = CStr(colName)
                End If
                maxPos = pos
            Next

            'Obtain the ordered column names
            Dim orderedCols As IList(Of String) = dicColumnPos.Values
            Dim orderedColsFound As New List(Of String)

            For colIdx As Integer = 0 To orderedCols.Count - 1
                ' Listed formula columns are kept even when arr lacks them, and they stay empty.
                If foundCols.Contains(orderedCols(colIdx)) OrElse (formulaColumns IsNot Nothing AndAlso formulaColumns.Contains(orderedCols(colIdx))) Then
                    orderedColsFound.Add(orderedCols(colIdx))
                End If
            Next
            formatLoaded = False
            If columns IsNot Nothing AndAlso columns.Count = orderedColsFound.Count Then
                'Check if format was loaded
                formatLoaded = True
                For colIdx As Integer = 0 To columns.Count - 1
                    If Not String.Equals(columns(colIdx), orderedColsFound(colIdx), StringComparison.OrdinalIgnoreCase) Then
                        formatLoaded = False
                        Exit For
                    End If
                Next
            End If

            Dim dataStartIdx As Integer = If(isSameObject AndAlso formatLoaded, 0, 1)

            ' One row per record plus a header row when dataStartIdx is 1, and one column per kept
            ' name.
            Dim transposedValues(countCol - 1 + dataStartIdx, orderedColsFound.Count - 1) As Object
            Dim dicFoundColPos As New Dictionary(Of String, Integer)
            Dim newColumnCount As Integer = orderedColsFound.Count - 1
            For colIdx As Integer = 0 To newColumnCount
                If dataStartIdx = 1 Then transposedValues(0, colIdx) = orderedColsFound(colIdx)
                dicFoundColPos.Item(orderedColsFound(colIdx)) = colIdx

            Next

            'Load the data
            For rowIdx As Integer = 0 To countRow
                If dicFoundColPos.TryGetValue(CStr(arr(rowIdx, 0)), pos) Then
                    For colIdx As Integer = 1 To countCol
                        Dim value As Object = GetCellValue(arr(rowIdx, colIdx))
                        ' Nothing values are skipped, so the cell stays empty rather than being
                        ' written over.
                        If value IsNot Nothing Then
                            transposedValues(colIdx - 1 + dataStartIdx, pos) = value
                        End If
                    Next
                End If
            Next

            Return transposedValues
        End Function

        ''' <summary>
        ''' Prepares a value for a worksheet cell. Dates before the base date become doubles. Empty
        ''' strings become Nothing, and strings are cut to their first 32767 characters. Strings
        ''' that Excel could read as a formula, number or date get a leading apostrophe so they stay
        ''' text: "007" becomes "'007" and "=A1" becomes "'=A1".
        ''' </summary>
        Friend Shared Function GetCellValue(value As Object) As Object
            If value Is Nothing Then Return value
            If TypeOf (value) Is Date Then
                If value < MinDateTime Then
                    Return CDate(value).ToOADate()
                End If
                Return value
            ElseIf TypeOf (value) Is String Then
                If String.IsNullOrEmpty(CStr(value)) Then Return Nothing
                Dim num As Double
                Dim dt As Date
                Dim strValue As String = CStr(value)
                If strValue.Length >= 32767 Then strValue = strValue.Substring(0, 32767)
                If strValue.StartsWith("=", StringComparison.Ordinal) OrElse strValue.StartsWith("'", StringComparison.Ordinal) Then
                    Return "'" & strValue
                ElseIf "0123456789".IndexOf(strValue(0)) >= 0 Then
                    If Double.TryParse(strValue, NumberStyles.Number, CultureInfo.InvariantCulture, num) OrElse _
                       Date.TryParse(strValue, CultureInfo.InvariantCulture, DateTimeStyles.None, dt) Then
                        Return "'" & strValue
                    End If
                End If
                ' Strings of at least 6 characters ending in a digit are checked as
                ' invariant-culture dates, for dates that start with a word.
                If strValue.Length >= 6 AndAlso "0123456789".IndexOf(strValue(strValue.Length - 1)) >= 0 Then
                    If Date.TryParse(strValue, CultureInfo.InvariantCulture, DateTimeStyles.None, dt) Then
                        Return "'" & strValue
                    End If
                End If
                Return strValue
            Else
                Return value
            End If
        End Function

        ''' <summary>
        ''' Finds cells outside the table that directly depend on it, replaces each cell's formula
        ''' with the formula text after an apostrophe, and returns those cells for
        ''' UncommentFormulas. While they hold text, changes to the table leave them unaltered.
        ''' Returns Nothing when there are no such cells or the lookup fails.
        ''' </summary>
        Friend Shared Function CommentFormulas(lo As ListObject) As Range
            Dim app As Application = lo.Application
            Dim rng As Range = lo.Range
            Dim depRange As Range = Nothing
            Dim commentedRange As Range
            Dim intersectRange As Range

            app.EnableEvents = False
            Try
                ' DirectDependents raises when there are no dependents, and that lands in the
                ' COMException handler.
                depRange = rng.DirectDependents
            Catch ex As System.Reflection.TargetInvocationException
                '...an Worksheet_Calculate event may be raised in parallel
                Return Nothing
            Catch ex As COMException
                Return Nothing
            Finally
                app.EnableEvents = True
            End Try
            If depRange Is Nothing OrElse depRange.Count = 0 Then Return Nothing
            Dim dependentsRange As Range = Nothing
            For Each depArea As Range In depRange.Areas
                ' Areas lying wholly inside the table are dropped. Areas partly inside are kept,
                ' and their cells are filtered one by one below.
                intersectRange = app.Intersect(depArea, rng)
                If intersectRange IsNot Nothing _
                   AndAlso intersectRange.Address = depArea.Address Then
                    Continue For
                ElseIf dependentsRange Is Nothing Then
                    dependentsRange = depArea
                Else
                    dependentsRange = app.Union(dependentsRange, depArea)
                End If
            Next
            If dependentsRange Is Nothing Then Return Nothing
            commentedRange = Nothing
            For Each cell As Range In dependentsRange
                If app.Intersect(cell, rng) Is Nothing Then
                    If commentedRange Is Nothing Then
                        commentedRange = cell
                    Else
                        commentedRange = app.Union(commentedRange, cell)
                    End If
                    cell.Value = "'" & CStr(cell.Formula)
                End If
            Next
            Return commentedRange
        End Function

        ''' <summary>
        ''' Turns cells returned by CommentFormulas back into formulas by writing each cell's text
        ''' into Formula. A cell that fails is skipped, so the remaining cells are still restored.
        ''' </summary>
        Friend Shared Sub UncommentFormulas(commentedRange As Range)
            If commentedRange Is Nothing Then Exit Sub

            For Each cell As Range In commentedRange
                'in case it was not formatted as text....
                Try
                    cell.Formula = cell.Value()
                Catch ex As COMException
                End Try
            Next
        End Sub
    End Class
End Namespace
