' Wraps one Excel table (ListObject) or pivot table as a database-connected object, keeping its
' last known name, sheet and address so renames, moves and removals can be passed on to the
' named-cell, task-pane, change-cache and view helpers. Constructors copy Excel state in through
' CopyFromExcelListObject or CopyFromExcelPivotTable, and the Update* methods later refresh that
' copy and fire the rename and move side effects. A pivot table resolves to the DbListObject of
' its base table through ConnectedObject, so saving, change checks and editability act on that
' table. A cursor row tracks the selected data row, writes it to a named cursor cell and copies
' that row's values into named field cells, then asks dependent parameter queries to reload.
' Column names, header translations and formula columns are loaded lazily and cached, each behind
' its own flag or null check.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports Galtario.Data ' DbObjectConnection
Imports Galtario.ExcelCore
Imports Galtario.WebAuth
Imports Excel = Microsoft.Office.Interop.Excel '  _Application, Worksheet, Range,
                ' ListObject, ListRow
Imports Office = Microsoft.Office.Core

Namespace SaveToDB
Partial Friend Class DbListObject

    Inherits DbConnectedObjectInfo


    ''' <summary>
    ''' Declared WithEvents so Excel's refresh events can reach the QueryTable_BeforeRefresh and
    ''' QueryTable_AfterRefresh handlers.
    ''' </summary>
    Private WithEvents QueryTable As Excel.QueryTable

    Friend ReadOnly Property ListObject As Excel.ListObject
    Friend ReadOnly Property PivotTable As Excel.PivotTable

    ''' <summary>
    ''' Connection string last read from Excel; CheckCommandTextChange compares it without regard to
    ''' case to spot a connection edited in Excel.
    ''' </summary>
    Private SourceConnectionString As String

    Friend ReadOnly Property Name As String
        Get
            If _ListObject IsNot Nothing Then
                Return _ListObject.Name
            ElseIf _PivotTable IsNot Nothing Then
                ' For a pivot table this is the name Excel gives it, which is unique only within
                ' its sheet; IndexName adds the sheet name to it.
                Return PivotTable.Name
            End If
            Return Nothing
        End Get
    End Property

    Friend ReadOnly Property Range As Excel.Range
        Get
            If _ListObject IsNot Nothing Then
                Return _ListObject.Range
            ElseIf _PivotTable IsNot Nothing Then
                ' TableRange1 is the pivot body without its page-field area.
                Return _PivotTable.TableRange1
            End If
            Return Nothing
        End Get
    End Property

    Friend ReadOnly Property Worksheet As Excel.Worksheet
        Get
            If _ListObject IsNot Nothing Then
                Return CType(_ListObject.Parent, Excel.Worksheet)
            ElseIf _PivotTable IsNot Nothing Then
                Return CType(_PivotTable.Parent, Excel.Worksheet)
            End If
            Return Nothing
        End Get
    End Property

    Friend Shared Property DebugEvents As BooleanSwitch = New BooleanSwitch("DebugDbListObject", "Debug DbListObject")
    Friend Function DebugName() As String
        Dim sheet As Excel.Worksheet = Me.Worksheet
        ' Example result: "DbListObject(Book1.xlsx, Sheet1, Table1)". It reads the live worksheet,
        ' so the wrapped object must still exist.
        Return String.Format(CultureInfo.InvariantCulture, "DbListObject({0}, {1}, {2})",
            CType(sheet.Parent, Excel.Workbook).Name, sheet.Name, Me.Name)
    End Function

    Friend Sub New(ByVal lo As Excel.ListObject, ByVal dbWorkbook As DbWorkbook)
        MyBase.New(dbWorkbook)
        Me.CopyFromExcelListObject(lo)
    End Sub

    ''' <summary>
    ''' Copy constructor for a table placed from another connected object; unlike the pivot version,
    ''' it also computes editability from the change cache.
    ''' </summary>
    Friend Sub New(ByVal lo As Excel.ListObject, ByVal dbWorkbook As DbWorkbook, connectionInfo As DbConnectedObjectInfo, isCrossCopy As Boolean)
        MyBase.New(dbWorkbook)
        Me.CopyFromExcelListObject(lo)
        Me.CopyFromConnectedObject(connectionInfo, isCrossCopy)
        Me.UpdateIsEditable()
    End Sub

    Friend Sub New(ByVal pt As Excel.PivotTable, ByVal dbWorkbook As DbWorkbook)
        MyBase.New(dbWorkbook)
        Me.CopyFromExcelPivotTable(pt)
    End Sub


    Friend Sub New(ByVal pt As Excel.PivotTable, ByVal dbWorkbook As DbWorkbook, connectionInfo As DbConnectedObjectInfo, isCrossCopy As Boolean)
        MyBase.New(dbWorkbook)
        Me.CopyFromExcelPivotTable(pt)
        Me.CopyFromConnectedObject(connectionInfo, isCrossCopy)
    End Sub

    Private Sub CopyFromExcelListObject(ByVal lo As Excel.ListObject)
        Dim sheet As Excel.Worksheet = CType(lo.Parent, Excel.Worksheet)
        ' The backing fields are set directly rather than through the LastListObjectName and
        ' LastSheetName setters, so building the object triggers no rename or sheet-move side
        ' effects.
        Me.TableType = ExcelTableType.Table
        Me._ListObject = lo
        Me._Workbook = CType(sheet.Parent, Excel.Workbook)
        Me._LastListObjectName = lo.Name
        Me._LastSheetName = sheet.Name
        ' Stored as a relative A1 address, for example "B2:F20".
        Me._LastAddress = lo.Range.Address(
            False, False, Excel.XlReferenceStyle.xlA1, Type.Missing, Type.Missing)
        ' Snapshot of whether a database query is attached; CheckCommandTextChange later uses it
        ' to notice that the query was removed.
        Me.HasDatabaseQueryTableCurrent = Me.HasDatabaseQueryTable
        If Me.HasDatabaseQueryTableCurrent Then
            Dim connectionString As String = lo.QueryTable.Connection.ToString()
            Me.CommandText = CStr(lo.QueryTable.CommandText)
            Me.Connection.ExcelConnectionString = connectionString
            Me.SourceConnectionString = connectionString
        End If
    End Sub

    Private Sub CopyFromExcelPivotTable(ByVal pt As Excel.PivotTable)
        Dim sheet As Excel.Worksheet = CType(pt.Parent, Excel.Worksheet)
        Me.TableType = ExcelTableType.PivotTable
        Me._PivotTable = pt
        Me._Workbook = CType(sheet.Parent, Excel.Workbook)
        Dim Range As Excel.Range = pt.TableRange1
        Me._LastListObjectName = pt.Name
        Me._LastSheetName = sheet.Name
        Me._LastAddress = Range.Address(
            False, False, Excel.XlReferenceStyle.xlA1, Type.Missing, Type.Missing)
        ' Same capture as for a list object, but the connection and command text come from the
        ' pivot cache.
        Me.HasDatabaseQueryTableCurrent = Me.HasDatabaseQueryTable
        If Me.HasDatabaseQueryTableCurrent Then
            Dim pc As Excel.PivotCache = pt.PivotCache()
            Dim connectionString As String = pc.Connection.ToString()
            Me.CommandText = CStr(pc.CommandText)
            Me.Connection.ExcelConnectionString = connectionString
            Me.SourceConnectionString = connectionString
        End If
    End Sub

    ''' <summary>
    ''' Strips all save procedures and handlers so the object stays read-only. HandlersLoaded is set
    ''' after the list is cleared, so the handlers are treated as already loaded.
    ''' </summary>
    Friend Sub AddInRemoved()
        Me.InsertProcedure = Nothing
        Me.UpdateProcedure = Nothing
        Me.DeleteProcedure = Nothing
        Me.EditProcedureType = Nothing
        Me.InsertProcedureType.TypeName = Nothing
        Me.UpdateProcedureType.TypeName = Nothing
        Me.DeleteProcedureType.TypeName = Nothing
        Me.IsEditable = False
        _Handlers.Clear()
        Me.HandlersLoaded = True
    End Sub

#Region "Name management"
    Friend Shared Function GetIndexName(pt As Excel.PivotTable) As String
        Dim ws As Excel.Worksheet = CType(pt.Parent, Excel.Worksheet)
        Return GetIndexName(pt, ws.Name)
    End Function

    Friend Shared Function GetIndexName(pt As Excel.PivotTable, sheetName As String) As String
        ' Example: a pivot table "PivotTable1" on sheet "Sheet1" gives "Sheet1:PivotTable1".
        Return sheetName & ":" & pt.Name
    End Function

    Friend ReadOnly Property IndexName As String
        Get
            If _ListObject IsNot Nothing Then
                ' Table names are unique within a workbook, so the bare name is enough as a key
                ' here.
                Return _ListObject.Name
            ElseIf _PivotTable IsNot Nothing Then
                Return GetIndexName(_PivotTable, Worksheet.Name)
            End If
            Return Nothing
        End Get

    End Property

    ''' <summary>
    ''' Built only from stored names, so it stays usable after the Excel object has been renamed or
    ''' deleted.
    ''' </summary>
    Friend ReadOnly Property LastIndexName As String
        Get
            If IsPivotTable Then
                Return _LastSheetName & ":" & _LastListObjectName
            Else
                Return _LastListObjectName
            End If
        End Get
    End Property

    Friend Property LastListObjectName As String
        Get
            Return _LastListObjectName
        End Get
        Private Set(value As String)
            ' Side effects run only on a real change, and they run before the field is updated.
            ' The helpers receive the old name while _ListObject already carries the new one,
            ' which lets them find and rename their entries. The named-cell and task-pane renames
            ' are skipped for pivot tables and when there was no previous name.
            If Not String.Equals(_LastListObjectName, value) Then
                If _ListObject IsNot Nothing Then
                    If Not String.IsNullOrEmpty(_LastListObjectName) Then
                        DbNamedCells.RenameTableNames(_ListObject, _LastListObjectName, False)
                        TaskPaneManager.ListObjectRename(_ListObject, _LastListObjectName)
                    End If
                End If
                TableViews.DvApp.RenameListObject(_ListObject, _LastListObjectName)
                _LastListObjectName = value
            End If

        End Set
    End Property

    Private _LastListObjectName As String
    Private _LastSheetName As String
    Private _LastAddress As String

    Friend ReadOnly Property LastAddress As String
        Get
            Return _LastAddress
        End Get
    End Property

    Friend Property LastSheetName As String
        Get
            Return _LastSheetName
        End Get
        Private Set(value As String)
            ' When no sheet name is stored yet, this setter ignores the value. The first sheet
            ' name must therefore come from the Copy* methods, which write the field directly. A
            ' move is reported to the change cache only for editable objects, so saved edits
            ' follow the table to its new sheet.
            If Not String.IsNullOrEmpty(_LastSheetName) AndAlso Not String.Equals(_LastSheetName, value) Then
                If _IsEditable Then
                    DbChangeCache.ListObjectSheetMove(Me, _LastSheetName, value)
                End If
                _LastSheetName = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets the live object first so the setters below act on it, then routes the name and sheet
    ''' through their setters so renames and sheet moves are passed on.
    ''' </summary>
    Friend Sub UpdateListObjectData(lo As Excel.ListObject)
        _ListObject = lo
        Me.LastListObjectName = lo.Name
        _LastAddress = lo.Range.Address(
            False, False, Excel.XlReferenceStyle.xlA1, Type.Missing, Type.Missing)
        Me.LastSheetName = Me.Worksheet.Name
    End Sub

    Friend Sub UpdateListObjectData(pt As Excel.PivotTable)
        _PivotTable = pt
        Me.LastListObjectName = pt.Name
        _LastAddress = pt.TableRange1.Address(
            False, False, Excel.XlReferenceStyle.xlA1, Type.Missing, Type.Missing)
        Me.LastSheetName = Me.Worksheet.Name
    End Sub

    Friend Sub UpdateSheetName()
        Me.LastSheetName = Me.Worksheet.Name
    End Sub

    ''' <summary>
    ''' Unlike UpdateListObjectData, only the object and address are refreshed, with no rename or
    ''' move handling.
    ''' </summary>
    Friend Sub UpdateAddress(lo As Excel.ListObject)
        _ListObject = lo
        _LastAddress = lo.Range.Address(
            False, False, Excel.XlReferenceStyle.xlA1, Type.Missing, Type.Missing)
    End Sub

    Friend Sub UpdateAddress(pt As Excel.PivotTable)
        _PivotTable = pt
        _LastAddress = pt.TableRange1.Address(
            False, False, Excel.XlReferenceStyle.xlA1, Type.Missing, Type.Missing)
    End Sub

    ''' <summary>
    ''' Uses the stored last name because the Excel object may already be deleted when this runs.
    ''' </summary>
    Friend Sub ListObjectRemove()
        DbChangeCache.RemoveSavedData(Me)
        DbCursor.RemoveTableCursorByName(Workbook, _LastListObjectName)
        TaskPaneManager.RemoveListObject(Workbook, _LastListObjectName)
        TableViews.DvApp.RemoveListObject(Workbook, _LastListObjectName)
    End Sub

#End Region

    Friend ReadOnly Property IsAlive As Boolean
        Get
            ' Reading Name on a deleted Excel object raises a COM error, and On Error Resume Next
            ' keeps this getter from throwing.
            On Error Resume Next
            If _ListObject IsNot Nothing AndAlso _ListObject.Name IsNot Nothing Then Return True
            If _PivotTable IsNot Nothing AndAlso _PivotTable.Name IsNot Nothing Then Return True
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property ObjectSaveKey As String
        Get
            Dim key As String = MyBase.ObjectSaveKey
            ' A base key of "." is replaced by the table's last known name.
            If String.Equals(key, ".", StringComparison.Ordinal) Then
                key = _LastListObjectName
            End If
            Return key
        End Get
    End Property

    Private HasDatabaseQueryTableCurrent As Boolean

    Friend ReadOnly Property HasDatabaseQueryTable As Boolean
        Get
            If _ListObject IsNot Nothing Then
                Return _ListObject.HasDatabaseQueryTable
            Else
                Return _PivotTable IsNot Nothing AndAlso _PivotTable.HasDatabaseQueryTable()
            End If
        End Get
    End Property

    Private _IsEditable As Boolean

    Friend Sub UpdateIsEditable()
        ' Equivalent to: not a pivot table, and either saved changes exist in the change cache or
        ' the object is saved by merge.
        Me._IsEditable = Not (
            Me.IsPivotTable OrElse Not (DbChangeCache.HasData(Me) OrElse Me.IsSavedByMerge))
    End Sub

    Friend Property IsEditable As Boolean
        Get
            ' Reads the flag of ConnectedObject, so a pivot table reports the editability of its
            ' base table, while the setter always writes this object's own field.
            Return Me.ConnectedObject._IsEditable
        End Get
        Set(value As Boolean)
            Me._IsEditable = value
        End Set
    End Property

    Friend ReadOnly Property IsMergeable As Boolean
        Get
            ' AndAlso binds tighter than OrElse. The object must not be a pivot, and then it needs
            ' a database table, an insert procedure, or both a merge connection string and a merge
            ' object name.
            Return Not ConnectedObject.IsPivotTable AndAlso
                (Me.ObjectType.IsDbTable OrElse
                    Not String.IsNullOrEmpty(Me.InsertProcedure) OrElse
                    Not String.IsNullOrEmpty(Me.MergeConnectionString) AndAlso Not String.IsNullOrEmpty(Me.MergeObjectName))
        End Get
    End Property

    Friend ReadOnly Property IsConnectedTable As Boolean
        Get
            ' Checks this object's own connection; IsSaveToDbTable below checks the connection of
            ' the connected object instead.
            Return Me.Connection.Provider.Server.IsSaveToDB
        End Get
    End Property

    Friend ReadOnly Property IsSaveToDbTable As Boolean
        Get
            Return Me.ConnectedObject.Connection.Provider.Server.IsSaveToDB
        End Get
    End Property

    Private _ConnectedObjectCalculated As Boolean = False
    Private _ConnectedListObject As DbListObject

    Friend Sub ResetConnectedObject()
        _ConnectedListObject = Nothing
        _ConnectedObjectCalculated = False
    End Sub

    ''' <summary>
    ''' For a list object this returns itself. For a pivot table, the lookup of a DbListObject for
    ''' its base list object runs once and is cached, even when nothing is found, until
    ''' ResetConnectedObject is called; without a match the pivot returns itself.
    ''' </summary>
    Friend ReadOnly Property ConnectedObject As DbListObject
        Get
            If Not Me.IsPivotTable Then Return Me
            If Not _ConnectedObjectCalculated Then
                _ConnectedObjectCalculated = True
                Dim lo As Excel.ListObject = PivotTable.BaseListObject()
                If lo IsNot Nothing Then
                    _ConnectedListObject = DbListObjects.GetDbListObject(lo)
                End If
            End If
            If _ConnectedListObject IsNot Nothing Then Return _ConnectedListObject
            Return Me
        End Get
    End Property

    Friend Function HasChanges() As Boolean
        Return DbChangeCache.HasChanges(Me.ConnectedObject)
    End Function

    ''' <summary>
    ''' Context values are merged before the call, and the save targets ConnectedObject, so saving
    ''' from a pivot writes through its base table.
    ''' </summary>
    Friend Function SaveChanges(ByVal contextValues As IDictionary(Of String, Object), ByVal byMerge As Boolean) As Boolean
        Me.UpdateContextValues(contextValues)
        Return DbChangeCache.SaveChanges(Me.ConnectedObject, contextValues, byMerge)
    End Function

    Friend Function GetSaveChangesSQL(ByVal contextValues As IDictionary(Of String, Object), ByVal byMerge As Boolean) As String
        Me.UpdateContextValues(contextValues)
        Return DbChangeCache.GetSaveChangesSQL(Me.ConnectedObject, contextValues, byMerge)
    End Function

    Private Sub UpdateContextValues(ByVal contextValues As IDictionary(Of String, Object))
        With Me.ConnectedObject
            ' For routine, code, HTTP and text sources, the connected object's command values are
            ' copied into the context and overwrite caller entries with the same key.
            If .ObjectType.IsDbRoutine OrElse .ObjectType.IsDbCode OrElse .ObjectType.IsHttp _
                    OrElse .ObjectType.IsText Then
                For Each kvp As KeyValuePair(Of String, Object) In .CommandValues
                    contextValues(kvp.Key) = kvp.Value
                Next kvp
            End If
        End With
    End Sub

    Friend ReadOnly Property CanHasValidation As Boolean
        Get
            If Me.ObjectType.IsHttp OrElse Me.ObjectType.IsText Then Return False
            Return True
        End Get
    End Property

    Friend Property LastLoadFormatDate As Date

    Friend Property RowCount As Integer

    ''' <summary>
    ''' RowCount caches the row count from the previous check, so a larger ListRows.Count means rows
    ''' were added and a smaller one means rows were deleted. Only additions fill formula columns
    ''' down, and an unchanged count exits before the cursor is touched.
    ''' </summary>
    Friend Sub CheckRowAddDelete(target As Excel.Range)
        If _ListObject Is Nothing Then Return
        Dim dataRange As Excel.Range = Me.ListObject.DataBodyRange
        If dataRange Is Nothing Then dataRange = Me.ListObject.InsertRowRange
        Dim newRows As Integer = Me.ListObject.ListRows.Count
        Dim rowAdded As Boolean = False
        If Me.RowCount > newRows Then
            Me.RowCount = newRows
        ElseIf Me.RowCount < newRows Then
            Me.RowCount = newRows
            FillFormulas(Me, target)
            rowAdded = True
        Else
            Return
        End If
        CheckRowAddDeleteCursor(target, rowAdded)
    End Sub

    Friend Sub CheckTableRows()
        If _ListObject Is Nothing Then Return
        Dim newRows As Integer = Me.ListObject.ListRows.Count
        If Me.RowCount > newRows Then
            Me.RowCount = newRows
        ElseIf Me.RowCount < newRows Then
            Me.RowCount = newRows
        Else
            Return
        End If
        ' The cursor is clamped to the last row. When CursorRow already equals RowCount,
        ' UpdateCursorRow sees an unchanged row and returns at once.
        If Me.CursorRow >= Me.RowCount Then
            UpdateCursorRow(Me.RowCount)
        End If
    End Sub

    ''' <summary>
    ''' Fills each formula column down by selecting the column's data body and running an Excel
    ''' command-bar control. The control looked up depends on whether the edit started on the first
    ''' data row.
    ''' </summary>
    Private Shared Sub FillFormulas(sd As DbListObject, target As Excel.Range)
        'https://stackoverflow.com/questions/293482/fill-down-only-one-column-in-an-excel-table
        If sd.FormulaColumns.Count = 0 Then Return
        Dim lo As Excel.ListObject = sd.ListObject
        If lo Is Nothing Then Return
        Dim dataRange As Excel.Range = lo.DataBodyRange
        If dataRange Is Nothing Then Return
        Dim colNumbers As IDictionary(Of String, Integer) = lo.GetColumnNumbers
        Dim app As Excel.Application = lo.Application
        Dim ctrl As Office.CommandBarControl
        If target.Row = dataRange.Row Then
            ctrl = CType(app.CommandBars, Office.CommandBars).FindControl(Type.Missing, 867, Type.Missing, Type.Missing)
        Else
            ctrl = CType(app.CommandBars, Office.CommandBars).FindControl(Type.Missing, 372, Type.Missing, Type.Missing)
        End If
        ' Without the control nothing can be filled, so the method exits before changing any
        ' selection or application state.
        If ctrl Is Nothing Then Return
        Dim paused As Boolean = False
        Dim activeCell As Excel.Range = Nothing
        Dim selection As Excel.Range = Nothing
        Dim eventsEnabled As Boolean
        Dim screenUpdating As Boolean

        ' Errors from selecting or executing are skipped so that the saved selection and
        ' application state are still restored below.
        On Error Resume Next
        For Each colName As String In sd.FormulaColumns
            Dim colIndex As Integer
            If colNumbers.TryGetValue(colName, colIndex) Then
                Dim column As Excel.Range = CType(dataRange.Columns(colIndex), Excel.Range)
                ' Active cell, selection, events and screen updating are saved once, before the
                ' first column is selected, and restored only if a column was actually processed.
                If Not paused Then
                    paused = True
                    activeCell = app.ActiveCell
                    selection = CType(app.Selection, Excel.Range)
                    eventsEnabled = app.EnableEvents
                    screenUpdating = app.ScreenUpdating
                    If screenUpdating Then app.ScreenUpdatingLogged("FillFormulas", False)
                    If eventsEnabled Then app.EnableEvents = False
                End If
                column.Select()
                ctrl.Execute()
            End If
        Next
        If paused Then
            app.Goto(activeCell)
            If selection IsNot Nothing Then selection.Select()
            If eventsEnabled Then app.EnableEvents = eventsEnabled
            If screenUpdating Then app.ScreenUpdatingLogged("FillFormulas", screenUpdating)
        End If
    End Sub

    Friend Property CursorRow As Integer
    ''' <summary>
    ''' Starts at -1 so the first LoadCursorFields call loads, unless DbNamedCells.Version is itself
    ''' -1.
    ''' </summary>
    Private CursorDataVersion As Integer = -1
    Friend Property CursorCell As Excel.Range
    Private _CursorFieldNames As IList(Of String)
    Friend ReadOnly Property CursorFieldNames As IList(Of String)
        Get
            LoadCursorFields()
            Return _CursorFieldNames
        End Get
    End Property

    Private IsEmptyRow As Boolean

    ''' <summary>
    ''' The cursor cell and field names are reloaded only when the named-cell version has changed
    ''' since the last load.
    ''' </summary>
    Private Sub LoadCursorFields()
        If DbNamedCells.Version = CursorDataVersion Then Return
        CursorDataVersion = DbNamedCells.Version
        CursorCell = DbNamedCells.GetCursorCell(ListObject)
        _CursorFieldNames = DbNamedCells.GetListObjectFieldCellNames(ListObject)
    End Sub

    Friend Sub CheckRowAddDeleteCursor(target As Excel.Range, isInsert As Boolean)
        If _ListObject Is Nothing Then Return
        ' Converts a sheet row into a 1-based data row. Example: a table at row 5 with headers has
        ' its first data row at 6, so target row 8 gives 3.
        Dim dataBodyFirstRow As Integer = Me.ListObject.Range.Row + If(Me.ListObject.ShowHeaders, 1, 0)
        Dim targetRow As Integer = target.Row - dataBodyFirstRow + 1
        Dim newCursorRow As Integer = Me.CursorRow
        ' Rows changed below the cursor leave it as it is. Examples with targetRow 3 and 2 rows:
        ' inserting moves a cursor at 4 to 6. Deleting with the cursor at 4 gives 3+2=5>4, so the
        ' cursor lands on row 3. Deleting with the cursor at 6 gives 6-2=4.
        If Me.CursorRow >= targetRow Then
            If isInsert Then
                newCursorRow = Me.CursorRow + target.Rows.Count
            ElseIf Me.RowCount = 0 Then
                newCursorRow = 1
            ElseIf targetRow > Me.RowCount Then
                newCursorRow = Me.RowCount
            ElseIf targetRow + target.Rows.Count > Me.CursorRow Then
                newCursorRow = targetRow
            Else
                newCursorRow = Me.CursorRow - target.Rows.Count
            End If
        End If
        UpdateCursorRow(newCursorRow)
    End Sub

    Friend Sub UpdateCursorAfterReload(ByVal forceReloadDetails As Boolean)
        If _ListObject Is Nothing Then Return
        FindCursorCell()
        Dim cell As Excel.Range = Me.Application.ActiveCell
        Dim ListObject As Excel.ListObject = cell.ListObject
        Dim newRow As Integer
        If ListObject Is Nothing OrElse ListObject.Name <> Me.ListObject.Name Then
            newRow = 1
        Else
            ' With headers, a table starting at row 5 and an active cell at row 7 give data row 2.
            newRow = Application.ActiveCell.Row - Me.ListObject.Range.Row + If(Me.ListObject.ShowHeaders, 0, 1)
        End If
        ' Cleared first so UpdateCursorRow cannot return early just because the row number is
        ' unchanged.
        Me.CursorRow = 0
        Me.UpdateCursorRow(newRow, forceReloadDetails)
    End Sub

    Friend Function UpdateCursorRow(ByVal row As Integer) As Boolean
        Return UpdateCursorRow(row, False)
    End Function

    ''' <summary>
    ''' Returns False without changes when there is no table, the row is outside 1 to
    ''' ListRows.Count, or it equals the current cursor row. Otherwise it returns whether dependent
    ''' queries were reloaded.
    ''' </summary>
    Friend Function UpdateCursorRow(ByVal row As Integer, ByVal forceReloadDetails As Boolean) As Boolean
        If Me._ListObject Is Nothing Then Return False
        If row < 1 OrElse row > _ListObject.ListRows.Count Then Return False
        If Me.CursorRow = row Then Return False
        Me.CursorRow = row
        If Me.CursorCell IsNot Nothing Then
            ' Events are off during the write so setting the cursor cell does not trigger this
            ' add-in's own change handling. The Finally block turns them back on even after a
            ' failure.
            Me.Application.EnableEvents = False
            Try
                Me.CursorCell.Value = Me.CursorRow
            Catch e As COMException
                ' The named cursor cell may have moved or been deleted, so it is located again and
                ' the write is tried once more. A second failure drops the cell.
                Me.FindCursorCell()
                If Me.CursorCell IsNot Nothing Then
                    Try
                        Me.CursorCell.Value = Me.CursorRow
                    Catch e2 As COMException
                        Me.CursorCell = Nothing
                    End Try
                End If
            Finally
                Me.Application.EnableEvents = True
            End Try
            Me.UpdateCursorScreen()
        End If

        Return Me.ChangeCursorFields(forceReloadDetails)
    End Function

    Private Sub UpdateCursorScreen()
        ' An empty row is one with no data body, or with nothing in the first column of the cursor
        ' row.
        Dim newIsEmptyRow As Boolean = (Me.ListObject.DataBodyRange Is Nothing OrElse
            CType(Me.ListObject.ListRows(Me.CursorRow).Range.Columns(1), Excel.Range).Value Is Nothing)
        ' Acts only when the cursor row is, or was, empty. Screen updating is turned on briefly
        ' and put back to off if it was off before.
        If Me.IsEmptyRow OrElse newIsEmptyRow Then
            Me.IsEmptyRow = newIsEmptyRow
            Dim updatingScreen As Boolean = Me.Application.ScreenUpdating
            Try
                Me.Application.ScreenUpdating = True
            Catch e As COMException
            Finally
                If Not updatingScreen Then Me.Application.ScreenUpdating = updatingScreen
            End Try
        End If
    End Sub

    Friend Sub FindCursorCell()
        If Me._ListObject Is Nothing Then Return
        Me.CursorCell = DbNamedCells.GetCursorCell(Me.ListObject)
    End Sub

    Friend Function ChangeCursorFields(ByVal forceReloadDetails As Boolean) As Boolean
        If Me._ListObject Is Nothing Then Return False
        ' The dictionary is case-insensitive so field names from named cells match however they
        ' are cased. When no field value changed, no query reload is requested.
        If Me.CursorFieldNames.Count = 0 Then Return False
        Dim changedValues As IDictionary(Of String, Object) = _
            New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Me.ChangeCursorFields(changedValues, forceReloadDetails)
        If changedValues.Count = 0 Then Return False
        Dim lookupOnly As Boolean = False
        Return DbDataTable.ReloadParameterQueries(Me, changedValues, lookupOnly)
    End Function

    Private Function ChangeCursorFields(ByVal changedValues As IDictionary(Of String, Object), ByVal forceReloadDetails As Boolean) As Boolean
        Dim rowValues(,) As Object = GetRowValues(ListObject, Me.CursorRow)
        Dim allFields As Excel.Range = Nothing
        Const csNameStart As String = "field_"
        ' Field cell names follow "field_<table>_<column>". For table "Orders",
        ' "field_Orders_Amount" yields column "Amount", and names whose column is not in the table
        ' are skipped.
        Dim csPrefix As String = csNameStart & Me.ListObject.Name & "_"
        Dim colNumbers As IDictionary(Of String, Integer) = Me.ColumnNumbers
        ' In XE mode only the first 10 matched fields get real values. Later fields are written
        ' the text "Not licensed" and are left out of changedValues.
        Dim cursorLimit As Integer = If(DbConnectedObjectInfo.isXE, 10, Int32.MaxValue)
        Dim fieldCount As Integer = 0
        Dim app As Excel.Application = Application
        Dim enableEvents As Boolean = True
        Dim screenUpdating As Boolean = app.ScreenUpdating
        Try
            For Each fieldName As String In _CursorFieldNames
                Dim columnName As String = fieldName.Substring(csPrefix.Length)
                Dim iColumn As Integer
                If Not colNumbers.TryGetValue(columnName, iColumn) Then Continue For
                fieldCount += 1
                Try
                    Dim field As Excel.Range = app.Range(fieldName)
                    Dim newValue As Object
                    Dim value As Object = rowValues(1, iColumn)
                    newValue = field.Value
                    If fieldCount > cursorLimit Then
                        value = "Not licensed"
                    End If
                    ' Values are compared as strings. Unchanged fields are still reported when
                    ' forceReloadDetails is set, so detail queries reload anyway.
                    If CStr(newValue) = CStr(value) Then
                        ' No change of the cell, but if changed by action details we need to update the details
                        If forceReloadDetails Then
                            If allFields Is Nothing Then
                                allFields = field
                            Else
                                allFields = app.Union(allFields, field)
                            End If
                            changedValues(fieldName) = value
                        End If
                        Continue For
                    End If
                    ' Events and screen updating are switched off only once a field really has to
                    ' be written, and the Finally block restores them.
                    If enableEvents Then
                        enableEvents = False
                        app.EnableEvents = False
                        app.ScreenUpdating = False
                    End If
                    ' When a string with a line feed is written, the cell's earlier WrapText state
                    ' is read first and set back to False if it was off.
                    If value Is Nothing OrElse Not TypeOf value Is String OrElse CStr(value).IndexOf(ChrW(10)) = -1 Then
                        field.Value = value
                    Else
                        Dim wrapText = CBool(field.WrapText)
                        field.Value = value
                        If wrapText = False Then field.WrapText = False
                    End If
                    If fieldCount > cursorLimit Then Continue For
                    ' Seem to get first record on XE, but no more
                    If allFields Is Nothing Then
                        allFields = field
                    Else
                        allFields = app.Union(allFields, field)
                    End If
                    changedValues(fieldName) = value
                Catch e As COMException
                End Try
            Next fieldName
        Finally
            If Not enableEvents Then app.EnableEvents = True
            If Not enableEvents Then
                If screenUpdating Then app.ScreenUpdating = screenUpdating
            End If
        End Try
        If allFields Is Nothing Then Return False
        ' Not warnings or events, let excel do the record-changed
        ' Changes by Excel directly does not update cells in subtable
        ' so we update all cursor cells in details
        Dim allCells As IList(Of String) = DbNamedCells.GetCellNames(allFields)
        Dim cursorSheet As Excel.Worksheet = Me.Worksheet
        For Each cell As String In allCells
            If Not changedValues.ContainsKey(cell) Then
                changedValues(cell) = cursorSheet.Range(cell).Value
            End If
        Next cell
        Return True
    End Function

    Friend Shared Function GetRowValues(lo As Excel.ListObject, row As Integer) As Object(,)
        Dim dataBodyRange As Excel.Range = lo.DataBodyRange
        Dim rowValues(,) As Object
        ' A single cell's Value is a scalar, not an array, so it is wrapped in an array used from
        ' index 1 to match the 1-based arrays Excel returns for multi-cell ranges.
        If lo.ListColumns.Count = 1 Then
            rowValues = New Object(1, 1) {}
            If dataBodyRange IsNot Nothing Then
                rowValues(1, 1) = CType(dataBodyRange.Rows(row), Excel.Range).Value
            Else
                ' A table with no data body has no numbered data rows; the row under the header is
                ' read and the row argument is ignored.
                rowValues(1, 1) = CType(lo.Range.Rows(2), Excel.Range).Value
            End If
        ElseIf lo.DataBodyRange IsNot Nothing Then
            rowValues = CType(CType(dataBodyRange.Rows(row), Excel.Range).Value, Object(,))
        Else
            rowValues = CType(CType(lo.Range.Rows(2), Excel.Range).Value, Object(,))
        End If
        Return rowValues
    End Function

#Region "Check for images"
    Private HasImagesCount As Integer
    Private _HasImages As Boolean

    Friend Property HasImages As Boolean
        Get
            ' Seems refreshing the whole DB, with images, gets expensive, 
            ' so allow tables w/o images to recheck only 9 times
            HasImagesCount += 1
            ' The counter goes up before the test. After HasImages is set to False, reads 1 to 9
            ' return True and read 10 onward return False, until the setter resets the count.
            If Not Me._HasImages AndAlso Me.HasImagesCount >= 10 Then
                Return False
            End If
            Return True
        End Get
        Set(value As Boolean)
            Me._HasImages = value
            Me.HasImagesCount = 0
        End Set
    End Property

    Private _WebImageColumns As New List(Of String)

    Public ReadOnly Property WebImageColumns As List(Of String)
        Get
            Return _WebImageColumns
        End Get
    End Property
#End Region

    Private _ShowTaskPanesLoaded As Boolean = False
    Private _ShowTaskPanes As Boolean = True

    Public Property ShowTaskPanes As Boolean
        Get
            ' Loaded once: panes are shown unless the task-pane manager reports that all of this
            ' table's parts are closed. A set also counts as loaded.
            If Not Me._ShowTaskPanesLoaded Then
                Me._ShowTaskPanesLoaded = True
                Me._ShowTaskPanes = Not TaskPaneManager.AllPartsClosed(Me)
            End If
            Return Me._ShowTaskPanes
        End Get
        Set(value As Boolean)
            Me._ShowTaskPanesLoaded = True
            Me._ShowTaskPanes = value
        End Set
    End Property

    Private _ColumnNames As IList(Of String)
    Private _ColumnNumbers As IDictionary(Of String, Integer)

    Friend ReadOnly Property ColumnNames As IList(Of String)
        Get
            If Me._ColumnNames Is Nothing Then LoadColumnNumbers()
            Return Me._ColumnNames
        End Get
    End Property

    Friend ReadOnly Property ColumnNumbers As IDictionary(Of String, Integer)
        Get
            If Me._ColumnNumbers Is Nothing Then LoadColumnNumbers()
            Return Me._ColumnNumbers
        End Get
    End Property

    ''' <summary>
    ''' Builds a case-insensitive map from header names to 1-based column numbers. A repeated header
    ''' keeps the last column number. Translation values and space-free spellings are added as extra
    ''' keys for the same columns.
    ''' </summary>
    Friend Sub LoadColumnNumbers()
        Me._ColumnNames = New List(Of String)
        Me._ColumnNumbers = New Dictionary(Of String, Integer)(StringComparer.CurrentCultureIgnoreCase)
        Dim HeaderArray As Object(,) = ListObject.HeaderArray
        Dim iNameStart As Integer = 1
        Dim iNameEnd As Integer = HeaderArray.GetUpperBound(1)
        For i As Integer = iNameStart To iNameEnd
            Dim colName As String = CStr(HeaderArray(1, i))
            _ColumnNames.Add(colName)
            _ColumnNumbers(colName) = i
        Next

        Dim translations As IDictionary(Of String, String) = Me.HeaderTranslations
        Dim spaceTrimmed As String = Nothing

        Dim nameIndex As Integer
        For Each kvp As KeyValuePair(Of String, String) In translations
            ' A translation applies only when its key is an existing header; its value then maps
            ' to that header's column. _ColumnNumbers is already assigned, so reading
            ' ColumnNumbers here does not reload.
            If Not Me.ColumnNumbers.TryGetValue(kvp.Key, nameIndex) Then Continue For
            _ColumnNumbers(kvp.Value) = nameIndex
        Next kvp

        ' The loop walks a snapshot because adding keys to a Dictionary while enumerating it
        ' throws. Example: "Order Date" at column 3 also gets "OrderDate" mapped to 3, unless that
        ' key already exists.
        For Each kvp As KeyValuePair(Of String, Integer) In Me.ColumnNumbers.ToArray()
            If kvp.Key.IndexOf(" "c) >= 0 Then
                spaceTrimmed = kvp.Key.Replace(" ", "")
                If spaceTrimmed = kvp.Key Then Continue For
                If Me.ColumnNumbers.ContainsKey(spaceTrimmed) Then Continue For
                Me.ColumnNumbers.Add(spaceTrimmed, kvp.Value)
            End If
        Next
    End Sub

    Friend Shared WriteOnly Property UpdateRibbon() As UpdateRibbonDelegate
        Set(ByVal value As UpdateRibbonDelegate)
            WebAuthSecurity.Salt.AppendChar("X"c)
            WebAuthSecurity.IV.AppendChar("X"c)
            WebAuthSecurity.Password.AppendChar("X"c)
            _UpdateRibbon = value
        End Set
    End Property
    ''' <summary>
    ''' Callback invoked after each successful Excel refresh so the ribbon reflects the reloaded
    ''' table.
    ''' </summary>
    Private Shared _UpdateRibbon As UpdateRibbonDelegate

    Friend Shared Property IsUpdating As Boolean

    Friend Sub QueryTable_BeforeRefresh(ByRef Cancel As Boolean)
        ' While IsUpdating is set, refreshes started by the add-in itself skip this check.
        ' Otherwise pending changes must be handled first, and a False result cancels the Excel
        ' refresh.
        If DbListObject.IsUpdating Then Return
        If Not DbDataTable.CheckAndSaveChanges(Me) Then
            Cancel = True
        End If
    End Sub

    Friend Sub QueryTable_AfterRefresh(Success As Boolean)
        ' Runs only after a successful refresh that Excel started; the add-in then resyncs its
        ' data table and the ribbon.
        If Not Success Then Return
        If DbListObject.IsUpdating Then Return
        DbDataTable.UpdateAfterExcelRefresh(Me)
        DbListObject._UpdateRibbon.Invoke()
    End Sub

    Friend Property FormulaColumnsLoaded As Boolean = False

    Friend ReadOnly Property FormulaColumns As ISet(Of String)
        Get
            If Not Me.FormulaColumnsLoaded Then
                LoadFormulaColumns()
            End If
            Return _FormulaColumns
        End Get
    End Property

    Friend Shared Function IsFormula(value As Object) As Boolean
        If value Is Nothing Then Return False
        If Not TypeOf value Is String Then Return False
        If Not CStr(value).StartsWith("=", StringComparison.Ordinal) Then Return False
        If CStr(value).IndexOf("[@", 0, StringComparison.Ordinal) > 0 _
            OrElse (CStr(value).IndexOf("("c) > 0 AndAlso CStr(value).IndexOf(")"c) > 0) _
            OrElse (CStr(value).IndexOf("|"c) > 0 AndAlso CStr(value).IndexOf("!"c) > 0 AndAlso
                    CStr(value).IndexOf("|"c) < CStr(value).IndexOf("!"c)) Then
            Return True
        End If
        Return False
    End Function

    Private _FormulaColumns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Scans only the first data row. The loaded flag is set first, so reading FormulaColumns
    ''' inside the loop does not start the load again, and an empty table leaves the set empty.
    ''' </summary>
    Private Sub LoadFormulaColumns()
        On Error Resume Next
        Me.FormulaColumnsLoaded = True
        Dim lo As Excel.ListObject = Me.ListObject
        Dim dataBodyRange As Excel.Range = lo.DataBodyRange
        If dataBodyRange Is Nothing Then Return
        Dim columnName As String = Nothing
        Dim row As Excel.Range = CType(dataBodyRange.Rows.Item(1), Excel.Range)
        Dim index As Integer = 0
        For Each cell As Excel.Range In row
            index += 1
            Dim formula As Object = cell.Formula
            If formula Is Nothing Then Continue For
            If Not TypeOf formula Is String Then
                Continue For
            End If
            If CStr(formula).StartsWith("=", StringComparison.Ordinal) Then
                ' Only the "[@" and parenthesis tests from IsFormula are applied here.
                If CStr(formula).IndexOf("[@", 0, StringComparison.Ordinal) > 0 _
                    OrElse (CStr(formula).IndexOf("("c) > 0 AndAlso _
                            CStr(formula).IndexOf(")"c) > 0) Then
                    Dim headerName As String = lo.ListColumns.Item(index).Name
                    ' A header is mapped through the translations to its column name before the
                    ' field lookup, but the set stores the header as shown.
                    If Not Me.HeaderTranslations.TryGetValue(headerName, columnName) Then
                        columnName = headerName
                    End If
                    ' Test if parameter has formula
                    Dim fieldInfo As DbFieldInfo = Me.GetFieldByName(columnName)
                    If fieldInfo Is Nothing Then Continue For
                    ' A column is recorded when the object type takes no parameters, or when the
                    ' field itself is marked as a formula column.
                    If Not Me.ObjectType.IsParametersSupported OrElse fieldInfo.IsFormulaColumn Then
                        Me.FormulaColumns.Add(headerName)
                    End If
                End If
            End If
        Next
    End Sub

#Region "Header Translations"
    Friend Property HeaderTranslationsLoaded As Boolean = False
    Friend ReadOnly Property HeaderTranslations As IDictionary(Of String, String)
        Get
            If Not Me.HeaderTranslationsLoaded Then
                LoadHeaderTranslation()
            End If
            Return _HeaderTranslations
        End Get
    End Property

    Protected _HeaderTranslations As New Dictionary(Of String, String)

    Private Sub LoadHeaderTranslation()
        ' The flag is set before loading, so reads of HeaderTranslations during the load get the
        ' dictionary being filled instead of starting another load.
        Me.HeaderTranslationsLoaded = True
        DbSaver.LoadHeaderTranslations(Me)
    End Sub

    Friend Sub SaveHeaderTranslations()
        DbSaver.SaveHeaderTranslations(Me)
    End Sub
#End Region

    Friend Sub UpdateListObjectCommandText()
        ' Pushes the edited command text and its derived command type into the Excel query or
        ' pivot cache. The changed flag is cleared afterwards even when there was nothing to push.
        If Me.CommandTextChanged AndAlso Me.HasDatabaseQueryTable Then
            ' due to sync between tables, we should allow reload after change.
            If _ListObject IsNot Nothing Then
                _ListObject.QueryTable.CommandType =
                    ExcelFunctions.CommandTextToCommandType(Me.CommandText)
                _ListObject.QueryTable.CommandText = Me.CommandText
            ElseIf _PivotTable IsNot Nothing Then
                _PivotTable.PivotCache.CommandType =
                    ExcelFunctions.CommandTextToCommandType(Me.CommandText)
                _PivotTable.PivotCache.CommandText = Me.CommandText
            End If
        End If
        Me.CommandTextChanged = False
    End Sub

    ''' <summary>
    ''' Picks up connection and command text edits made in Excel. It returns True when the query
    ''' table was removed, or when the new command text points to a different query object, which
    ''' calls for updating the cursor fields.
    ''' </summary>
    Friend Function CheckCommandTextChange() As Boolean
        If Not Me.HasDatabaseQueryTableCurrent Then Return False
        If ListObject IsNot Nothing Then
            If Not ListObject.HasDatabaseQueryTable Then
                HasDatabaseQueryTableCurrent = False
                Return True
            End If
            Dim qt As Excel.QueryTable = ListObject.QueryTable
            Dim connectionString As String = qt.Connection.ToString()
            ' A changed connection only updates the stored strings; it does not make the method
            ' return True.
            If Not String.Equals(SourceConnectionString, connectionString, StringComparison.OrdinalIgnoreCase) Then
                SourceConnectionString = connectionString
                Connection.ExcelConnectionString = connectionString

            End If
            If Me.CommandText <> CStr(qt.CommandText) Then
                Dim prevQueryObject As String = Me.QueryObject
                Me.CommandText = CStr(qt.CommandText)
                ' Return true, list object changed, update cursor fields
                Return Not String.Equals(prevQueryObject, Me.QueryObject, StringComparison.OrdinalIgnoreCase)
            End If
        ElseIf PivotTable IsNot Nothing Then
            Dim pc As Excel.PivotCache = PivotTable.PivotCache()
            Dim connectionString As String = pc.Connection.ToString()
            If Not String.Equals(SourceConnectionString, connectionString, StringComparison.OrdinalIgnoreCase) Then
                SourceConnectionString = connectionString
                Connection.ExcelConnectionString = connectionString

            End If
            If Me.CommandText <> CStr(pc.CommandText) Then
                Dim prevQueryObject As String = Me.QueryObject
                Me.CommandText = CStr(pc.CommandText)
                ' Return true, list object changed, update cursor fields
                Return Not String.Equals(prevQueryObject, Me.QueryObject, StringComparison.OrdinalIgnoreCase)
            End If
        End If
        Return False
    End Function

    Friend Sub ChangeConnection(ByVal newConnection As DbObjectConnection)
        If Me.HasDatabaseQueryTable Then
            If ListObject IsNot Nothing Then
                ListObject.QueryTable.Connection = ExcelFunctions.StringToArray(newConnection.ExcelConnectionString)
            ElseIf PivotTable IsNot Nothing Then
                PivotTable.PivotCache.Connection = ExcelFunctions.StringToArray(newConnection.ExcelConnectionString)
            End If
        End If
        ' The new connection is recorded under both the object's save key and its query list
        ' before this object's own connection string is updated.
        DbSaver.ChangeObjectConnection(Me, Me.ObjectSaveKey, newConnection)
        DbSaver.ChangeObjectConnection(Me, Me.QueryList, newConnection)
        Connection.ExcelConnectionString = newConnection.ExcelConnectionString
    End Sub

End Class
End Namespace
