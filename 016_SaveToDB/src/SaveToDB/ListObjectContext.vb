' Caches Excel COM lookups around a worksheet, a table (ListObject) or a selected cell, so that
' repeated property reads do not call Excel again. WorksheetContext works at sheet level: it
' counts tables and pivot tables, finds the pivot table under a range, and links the workbook to
' its DbWorkbook. ListObjectContext starts from either a table or a cell and fills its caches
' lazily along the parent chain (cell, worksheet, workbook, application). Assigning a new Cell
' clears only the caches that the move makes stale. Row-relative and column-relative positions
' inside the table are derived from the cached table geometry.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Namespace SaveToDB
    ''' <summary>
    ''' Each cache here is filled on first read. Count fields use -1 to mean not yet read, because 0
    ''' is a valid count. The Worksheet setter is the only place that clears the caches.
    ''' </summary>
    Friend Class WorksheetContext
        Private _Application As Excel.Application
        Private _Workbook As Excel.Workbook
        Private _Worksheet As Excel.Worksheet
        Private _WorksheetName As String

        Private _ListObjects As Excel.ListObjects
        Private _PivotTables As Excel.PivotTables
        Private _ListObjectsCount As Integer = -1
        Private _PivotTablesCount As Integer = -1

        Private _DbWorkbook As DbWorkbook

        Friend Sub New(ByVal ws As Excel.Worksheet)
            _Worksheet = ws
        End Sub
        Friend Sub New(ByVal r As Excel.Range)
            _Worksheet = r.Worksheet
        End Sub

        Friend ReadOnly Property Application As Excel.Application
            Get
                If _Application IsNot Nothing Then Return _Application
                ' The application is kept when Worksheet is reassigned, because every sheet
                ' reached this way belongs to the same Excel instance.
                _Application = _Worksheet.Application
                Return _Application
            End Get
        End Property
        Friend ReadOnly Property Workbook As Excel.Workbook
            Get
                If _Workbook IsNot Nothing Then Return _Workbook
                _Workbook = DirectCast(_Worksheet.Parent, Excel.Workbook)
                Return _Workbook
            End Get
        End Property
        Friend Property Worksheet As Excel.Worksheet
            Get
                Return _Worksheet
            End Get
            Set(value As Excel.Worksheet)
                ' Every value derived from the old sheet is reset here, so the next read of each
                ' property queries the new sheet. The counts go back to the -1 sentinel, not to 0.
                _Worksheet = value
                _Workbook = Nothing
                _WorksheetName = Nothing
                _ListObjects = Nothing
                _PivotTables = Nothing
                _ListObjectsCount = -1
                _PivotTablesCount = -1
                _DbWorkbook = Nothing
            End Set
        End Property
        Friend ReadOnly Property WorksheetName As String
            Get
                ' Both Nothing and an empty string trigger a fresh read of the sheet name.
                If String.IsNullOrEmpty(_WorksheetName) Then
                    _WorksheetName = Worksheet.Name
                End If
                Return _WorksheetName
            End Get
        End Property
        Friend ReadOnly Property DbWorkbook As DbWorkbook
            Get
                If _DbWorkbook Is Nothing Then
                    ' The DbWorkbook is looked up from the workbook and reused until the Worksheet
                    ' changes.
                    _DbWorkbook = DbApplication.GetDbWorkbook(Workbook)
                End If
                Return _DbWorkbook
            End Get
        End Property

        Friend ReadOnly Property DbListObjectCount As Integer
            Get
                ' PivotTablesCount stays -1 when the sheet has no PivotTables collection (for
                ' example a chart sheet), so it is clamped to 0. For example, 2 tables on a chart
                ' sheet give 2 + Max(-1, 0) = 2, not 1.
                Return ListObjectsCount + Math.Max(PivotTablesCount, 0)
            End Get
        End Property
        Friend ReadOnly Property ListObjects As Excel.ListObjects
            Get
                If _ListObjects Is Nothing Then
                    _ListObjects = Worksheet.ListObjects
                End If
                Return _ListObjects
            End Get
        End Property
        Friend ReadOnly Property ListObjectsCount As Integer
            Get
                If _ListObjectsCount = -1 Then
                    _ListObjectsCount = ListObjects.Count
                End If
                Return _ListObjectsCount
            End Get
        End Property
        Friend ReadOnly Property PivotTables As Excel.PivotTables
            Get
                If _PivotTables Is Nothing Then
                    Try
                        _PivotTables = DirectCast(Worksheet.PivotTables(), Excel.PivotTables)
                    Catch ex As COMException
                        'In Excel 2013, referring to Worksheet.PivotTables throws an exception on ChartSheets
                        'instead of just returning Nothing - the same as in Excel 2010 and earlier.
                    End Try
                End If
                Return _PivotTables
            End Get
        End Property
        Friend ReadOnly Property PivotTablesCount As Integer
            Get
                ' If PivotTables is Nothing, the count is left at -1 and every later call retries
                ' the lookup.
                If _PivotTablesCount = -1 AndAlso PivotTables IsNot Nothing Then
                    _PivotTablesCount = PivotTables.Count
                End If
                Return _PivotTablesCount
            End Get
        End Property
        ''' <summary>
        ''' Returns the first pivot table whose TableRange2 overlaps r. TableRange2 covers the whole
        ''' report including page fields, so a range on a report filter still matches. If a COM
        ''' error interrupts the scan, the answer comes from r.GetPivotTable instead. Returns
        ''' Nothing when no report overlaps the range.
        ''' </summary>
        Friend Function GetPivotTable(ByVal r As Excel.Range) As Excel.PivotTable
            Dim Result As Excel.PivotTable = Nothing
            Try
                For Each tmpPivotTable As Excel.PivotTable In PivotTables
                    If Application.Intersect(r, tmpPivotTable.TableRange2) IsNot Nothing Then
                        Result = tmpPivotTable
                        Exit For
                    End If
                Next
            Catch ex As COMException '| Not a PivotTable - or invalid
                Result = r.GetPivotTable
            End Try
            Return Result
        End Function
        Friend Function HasEditablePivotTables() As Boolean
            If PivotTables Is Nothing Then Return False
            For Each tmpPivotTable As Excel.PivotTable In PivotTables
                ' Only caches whose source type is xlDatabase, which Excel uses for data taken
                ' from a worksheet range or table, count here. Reports built on other source types
                ' make this return False unless some other report qualifies.
                If tmpPivotTable.PivotCache.SourceType = Excel.XlPivotTableSourceType.xlDatabase Then
                    Return True
                End If
            Next
            Return False
        End Function
    End Class

    ''' <summary>
    ''' A context is built from a ListObject or a Cell, and every other object is derived lazily
    ''' from whichever of these is set. Integer caches use 0 or Nothing as not yet computed. Row
    ''' caches store -1 to mean the table has no such range, so an absent range is not queried
    ''' again.
    ''' </summary>
    Friend Class ListObjectContext
        Private _Application As Excel.Application
        Private _Workbook As Excel.Workbook
        Private _Worksheet As Excel.Worksheet

        Private _DbWorkbook As DbWorkbook

        ''' <summary>
        ''' Tri-state: 0 means not yet read, 1 means on and 2 means off. This lets the setter skip
        ''' redundant COM writes.
        ''' </summary>
        Private _ScreenUpdating As Integer

        Private _Cell As Excel.Range
        Private _CellRow As Integer
        Private _CellColumn As Integer
        Private _CellColumnName As String

        Private _ListObjectCellRowValues As Object(,)
        Private _ListObjectCellRowRange As Excel.Range

        Private _DbListObject As DbListObject
        Private _ListObject As Excel.ListObject
        Private _ListObjectName As String
        Private _ListObjectRange As Excel.Range
        Private _ListObjectDataBodyRange As Excel.Range
        Private _ListObjectInsertRowRange As Excel.Range
        Private _ListObjectRangeRow As Integer
        Private _ListObjectRangeColumn As Integer
        Private _ListObjectDataBodyRangeRow As Integer
        Private _ListObjectInsertRowRangeRow As Integer

        Friend Sub New(ByVal lo As Excel.ListObject)
            _ListObject = lo
        End Sub
        Friend Sub New(ByVal cell As Excel.Range)
            _Cell = cell
        End Sub

        Friend Property Cell As Excel.Range
            Get
                Return _Cell
            End Get
            Set(value As Excel.Range)
                ' The column always changes meaning with a new cell, so its cached index and name
                ' are always dropped.
                _CellColumn = Nothing
                _CellColumnName = Nothing
                ' _Worksheet, _Workbook and _DbWorkbook are cleared. _Application is kept across
                ' cell changes.
                _Worksheet = Nothing
                _Workbook = Nothing
                _DbWorkbook = Nothing

                ' The new cell's table is resolved up front so it can be compared with the cached
                ' table before any cache is cleared.
                Dim NewListObject = value.ListObject
                Dim NewListObjectName As String = If(NewListObject Is Nothing, _
                                                     Nothing, NewListObject.Name)

                ' Table caches are kept only when the new cell is in a table with the same name in
                ' a workbook with the same name. Excel table names are unique within a workbook,
                ' so the two names together identify the table.
                If _ListObject IsNot Nothing _
                        AndAlso ListObjectName = NewListObjectName _
                        AndAlso DirectCast(DirectCast(_ListObject.Parent, Excel.Worksheet).Parent, Excel.Workbook).Name = _
                            DirectCast(value.Worksheet.Parent, Excel.Workbook).Name Then

                    ' Within the same table, the row values survive only when the new cell is on
                    ' the same row. For example, moving from row 7 column B to row 7 column D
                    ' keeps the cached row array, while moving to row 8 reloads it.
                    If _ListObjectCellRowValues Is Nothing _
                            OrElse CellRow <> value.Row Then
                        _CellRow = Nothing
                        _ListObjectCellRowValues = Nothing
                        _ListObjectCellRowRange = Nothing
                    End If
                Else
                    ' The new cell is in a different table or in no table, so every table-derived
                    ' cache is reset. _ListObject is set directly to the new table, which may be
                    ' Nothing.
                    _CellRow = Nothing
                    _ListObjectCellRowValues = Nothing
                    _ListObjectCellRowRange = Nothing
                    _DbListObject = Nothing
                    _ListObject = NewListObject
                    _ListObjectName = NewListObjectName
                    _ListObjectRange = Nothing
                    _ListObjectDataBodyRange = Nothing
                    _ListObjectInsertRowRange = Nothing
                    _ListObjectRangeRow = Nothing
                    _ListObjectRangeColumn = Nothing
                    _ListObjectDataBodyRangeRow = Nothing
                    _ListObjectInsertRowRangeRow = Nothing
                End If
                _Cell = value
            End Set
        End Property

        Friend Property Application As Excel.Application
            Get
                ' Sources are tried from the most specific to the least specific object. The first
                ' one that is set supplies the application, and the result is cached.
                If _Application IsNot Nothing Then
                    Return _Application
                ElseIf _Cell IsNot Nothing Then
                    _Application = _Cell.Application
                ElseIf _Worksheet IsNot Nothing Then
                    _Application = _Worksheet.Application
                ElseIf _Workbook IsNot Nothing Then
                    _Application = _Workbook.Application
                ElseIf _ListObject IsNot Nothing Then
                    _Application = _ListObject.Application
                ElseIf _DbListObject IsNot Nothing Then
                    _Application = _DbListObject.Application
                End If
                Return _Application
            End Get
            Set(value As Excel.Application)
                _Application = value
            End Set
        End Property
        Friend Property Workbook As Excel.Workbook
            Get
                If _Workbook IsNot Nothing Then
                    Return _Workbook
                ElseIf _Worksheet IsNot Nothing Then
                    _Workbook = DirectCast(_Worksheet.Parent, Excel.Workbook)
                ElseIf _Cell IsNot Nothing Then
                    ' Resolving the workbook through a cell or table also fills _Worksheet, so a
                    ' later Worksheet read needs no extra COM call.
                    _Worksheet = DirectCast(_Cell.Parent, Excel.Worksheet)
                    _Workbook = DirectCast(_Worksheet.Parent, Excel.Workbook)
                ElseIf _ListObject IsNot Nothing Then
                    _Worksheet = DirectCast(_ListObject.Parent, Excel.Worksheet)
                    _Workbook = DirectCast(_Worksheet.Parent, Excel.Workbook)
                ElseIf _DbListObject IsNot Nothing Then
                    ' A DbListObject supplies the workbook directly, without going through its
                    ' worksheet.
                    _Workbook = _DbListObject.Workbook
                End If
                Return _Workbook
            End Get
            Set(value As Excel.Workbook)
                _Workbook = value
            End Set
        End Property
        Friend Property Worksheet As Excel.Worksheet
            Get
                If _Worksheet IsNot Nothing Then
                    Return _Worksheet
                ElseIf _Cell IsNot Nothing Then
                    _Worksheet = DirectCast(_Cell.Parent, Excel.Worksheet)
                ElseIf _ListObject IsNot Nothing Then
                    _Worksheet = DirectCast(_ListObject.Parent, Excel.Worksheet)
                ElseIf _DbListObject IsNot Nothing Then
                    _Worksheet = _DbListObject.Worksheet
                End If
                Return _Worksheet
            End Get
            Set(value As Excel.Worksheet)
                _Worksheet = value
            End Set
        End Property
        Friend Property ListObject As Excel.ListObject
            Get
                If _ListObject IsNot Nothing Then
                    Return _ListObject
                ElseIf _Cell IsNot Nothing Then
                    _ListObject = _Cell.ListObject
                ElseIf _DbListObject IsNot Nothing Then
                    _ListObject = _DbListObject.ListObject
                End If
                Return _ListObject
            End Get
            Private Set(value As Excel.ListObject)
                _ListObject = value
            End Set
        End Property
        Friend Property DbListObject As DbListObject
            Get
                If _DbListObject IsNot Nothing Then
                    Return _DbListObject
                ElseIf ListObject IsNot Nothing Then
                    ' Looked up from the Excel table through DbListObjects. It stays Nothing if
                    ' the context has no table.
                    _DbListObject = DbListObjects.GetDbListObject(ListObject)
                End If
                Return _DbListObject
            End Get
            Private Set(value As DbListObject)
                _DbListObject = value
            End Set
        End Property
        Friend ReadOnly Property DbWorkbook As DbWorkbook
            Get
                If _DbWorkbook Is Nothing Then
                    _DbWorkbook = DbApplication.GetDbWorkbook(Workbook)
                End If
                Return _DbWorkbook
            End Get
        End Property

        Friend Property ScreenUpdating As Boolean
            Get
                If _ScreenUpdating = 0 Then
                    Try
                        ' If reading the flag fails, updating is assumed to be on (1), so the
                        ' setter can still turn it off later.
                        _ScreenUpdating = If(Application.ScreenUpdating, 1, 2)
                    Catch ex As COMException
                        _ScreenUpdating = 1
                    End Try
                End If
                Return _ScreenUpdating = 1
            End Get
            Set(value As Boolean)
                ' Writing the current state again is skipped, which avoids a COM call to Excel.
                If ScreenUpdating = value Then Exit Property
                _ScreenUpdating = If(value, 1, 2)
                Application.ScreenUpdating = value
            End Set
        End Property
        Friend ReadOnly Property IsOneCell As Boolean
            Get
                ' A single cell's A1 address has no colon and no comma. For example, "$B$2" counts
                ' as one cell, while "$B$2:$C$3" (a block) and "$B$2,$D$4" (several areas) do not.
                Return Cell.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1).IndexOfAny(":,".ToCharArray) < 0
            End Get
        End Property
        Friend ReadOnly Property IsOneMergedCell As Boolean
            Get
                ' True when the range is exactly the merge area of its first cell. If B2:C3 is
                ' merged and selected, both addresses read "$B$2:$C$3". An unmerged single cell is
                ' its own merge area, so it also returns True.
                Return Cell.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1) = DirectCast(Cell.Cells(1, 1), Excel.Range).MergeArea.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)
            End Get
        End Property
        Friend ReadOnly Property CellValue As Object
            Get
                Return Cell.Value()
            End Get
        End Property
        Friend ReadOnly Property CellRow As Integer
            Get
                ' Row numbers start at 1, so 0 (Nothing) safely marks the value as not yet read.
                If _CellRow = Nothing AndAlso _Cell IsNot Nothing Then
                    _CellRow = _Cell.Row
                End If
                Return _CellRow
            End Get
        End Property
        Friend ReadOnly Property CellColumn As Integer
            Get
                If _CellColumn = Nothing AndAlso _Cell IsNot Nothing Then
                    _CellColumn = _Cell.Column
                End If
                Return _CellColumn
            End Get
        End Property

        Friend ReadOnly Property ListObjectName As String
            Get
                If _ListObjectName Is Nothing AndAlso ListObject IsNot Nothing Then
                    _ListObjectName = ListObject.Name
                End If
                Return _ListObjectName
            End Get
        End Property
        Friend ReadOnly Property ListObjectRange As Excel.Range
            Get
                If _ListObjectRange Is Nothing Then
                    _ListObjectRange = ListObject.Range
                End If
                Return _ListObjectRange
            End Get
        End Property
        Friend ReadOnly Property ListObjectRangeRow As Integer
            Get
                If _ListObjectRangeRow = 0 Then
                    _ListObjectRangeRow = ListObjectRange.Row
                End If
                Return _ListObjectRangeRow
            End Get
        End Property
        Friend ReadOnly Property ListObjectRangeColumn As Integer
            Get
                If _ListObjectRangeColumn = 0 Then
                    _ListObjectRangeColumn = ListObjectRange.Column
                End If
                Return _ListObjectRangeColumn
            End Get
        End Property
        ''' <summary>
        ''' Gives the sheet row of the first data record. That is the data body's first row if one
        ''' exists, otherwise the insert row of an empty table, and -1 if neither exists.
        ''' </summary>
        Friend ReadOnly Property ListObjectDataRow As Integer
            Get
                If ListObjectDataBodyRangeRow > 0 Then
                    Return ListObjectDataBodyRangeRow
                End If
                Return ListObjectInsertRowRangeRow
            End Get
        End Property

        Friend ReadOnly Property ListObjectDataBodyRange As Excel.Range
            Get
                If _ListObjectDataBodyRange Is Nothing Then
                    _ListObjectDataBodyRange = ListObject.DataBodyRange
                End If
                Return _ListObjectDataBodyRange
            End Get
        End Property
        Friend ReadOnly Property ListObjectDataBodyRangeRow As Integer
            Get
                If _ListObjectDataBodyRangeRow = 0 Then
                    ' The cached range is reused if ListObjectDataBodyRange has already been read,
                    ' and filled here otherwise, so both properties share one COM call.
                    If _ListObjectDataBodyRange Is Nothing Then
                        _ListObjectDataBodyRange = ListObject.DataBodyRange
                    End If
                    ' An empty table has no data body, so -1 is stored. This keeps 0 available to
                    ' mean not computed and prevents a repeated lookup.
                    _ListObjectDataBodyRangeRow = If(_ListObjectDataBodyRange Is Nothing, _
                                                     -1, _ListObjectDataBodyRange.Row)
                End If
                Return _ListObjectDataBodyRangeRow
            End Get
        End Property
        Friend ReadOnly Property ListObjectHasDataBodyRange As Boolean
            Get
                Return ListObjectDataBodyRange IsNot Nothing
            End Get
        End Property
        Friend ReadOnly Property ListObjectInsertRowRange As Excel.Range
            Get
                If _ListObjectInsertRowRange Is Nothing Then
                    _ListObjectInsertRowRange = ListObject.InsertRowRange
                End If
                Return _ListObjectInsertRowRange
            End Get
        End Property
        Friend ReadOnly Property ListObjectInsertRowRangeRow As Integer
            Get
                If _ListObjectInsertRowRangeRow = 0 Then
                    ' Same caching scheme as the data body row: the range is shared with
                    ' ListObjectInsertRowRange, and -1 means the table shows no insert row.
                    If _ListObjectInsertRowRange Is Nothing Then
                        _ListObjectInsertRowRange = ListObject.InsertRowRange
                    End If
                    _ListObjectInsertRowRangeRow = If(_ListObjectInsertRowRange Is Nothing, _
                                                      -1, _ListObjectInsertRowRange.Row)
                End If
                Return _ListObjectInsertRowRangeRow
            End Get
        End Property

        Friend ReadOnly Property ListObjectCellRow As Integer
            Get
                ' Gives a 1-based record index. For example, if data starts on sheet row 4 and the
                ' cell is on row 6, the result is 6 - 4 + 1 = 3. A cell on the header row gives 0.
                Return CellRow - ListObjectDataRow + 1
            End Get
        End Property
        Friend ReadOnly Property ListObjectCellColumn As Integer
            Get
                ' Gives a 1-based column index within the table. For example, a table starting in
                ' column C (3) with the cell in column E (5) gives 5 - 3 + 1 = 3.
                Return CellColumn - ListObjectRangeColumn + 1
            End Get
        End Property
        Friend ReadOnly Property ListObjectCellColumnName As String
            Get
                If String.IsNullOrEmpty(_CellColumnName) Then
                    ' A cell to the right of the known column names returns Nothing and is not
                    ' cached, so the lookup runs again on the next read.
                    If ListObjectCellColumn > DbListObject.ColumnNames.Count Then Return Nothing
                    ' ColumnNames is zero-based, hence the -1. In the example above, index 3 reads
                    ' ColumnNames(2).
                    _CellColumnName = DbListObject.ColumnNames(ListObjectCellColumn - 1)
                End If
                Return _CellColumnName
            End Get
        End Property
        Friend ReadOnly Property ListObjectCellRowRange As Excel.Range
            Get
                If _ListObjectCellRowRange Is Nothing Then
                    ' The part of the cell's sheet row that lies inside the table's full range,
                    ' including the header. It is Nothing when the row is outside the table.
                    _ListObjectCellRowRange = Application.Intersect(ListObjectRange, Cell.EntireRow)
                End If
                Return _ListObjectCellRowRange
            End Get
        End Property
        Friend ReadOnly Property ListObjectCellRowValues As Object(,)
            Get
                ' The array is loaded once per row. The Cell setter clears it only when the row or
                ' the table changes.
                If _ListObjectCellRowValues Is Nothing Then
                    Dim r As Excel.Range = ListObjectCellRowRange
                    ' Nothing is returned without caching when the cell's row does not cross the
                    ' table.
                    If r Is Nothing Then Return Nothing
                    _ListObjectCellRowValues = r.GetRangeValueArray
                End If
                Return _ListObjectCellRowValues
            End Get
        End Property
    End Class
End Namespace
