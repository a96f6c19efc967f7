' Routes Excel events and ribbon commands to the add-in's database-table layer. Workbook, sheet,
' selection and click events arrive here and are passed on to the list-object wrappers, the change
' cache, named cells, pivot handling and task panes. Startup must run first: it stores the Excel
' application in the shared Application field, which most methods read to find the active sheet or
' cell, and it installs the callbacks the libraries use to reach back into this class. Most
' commands find the active database table, save its pending changes through
' DbDataTable.CheckAndSaveChanges, and reload only when that save succeeds. A little shared state
' lives across events, namely the connection-opened flag and the last task-pane row, and
' deactivation, save and close end the open-connection period.
Imports System.Globalization
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports System.Resources
Imports Microsoft.Office.Tools.Ribbon
Imports System.Text
Imports Galtario.Core.LocalizationManager
Imports Path = System.IO.Path
Imports CultureInfo = System.Globalization.CultureInfo
Imports Galtario.ExcelCore.ExcelFunctions
Imports Galtario.Data
Imports Galtario.Data.DbConst
Imports Galtario.Data.DbDataType
Imports Galtario.Data.DbObjectInfo
Imports Galtario.Data.DbSqlConnect
Imports Galtario.Data.DbSqlHelper
Imports System.IO
Imports Galtario.ConnectionWizard
Imports Galtario.WinAPI
Imports SaveToDB.Forms.ConnectionWizards
Imports Galtario.WebData
Imports SaveToDB.Operations
Imports System.Reflection
Imports System.ComponentModel
Imports Galtario.WebAuth
Imports Microsoft.Office.Core
Imports System.Linq.Expressions
Imports System.Xml
Imports Galtario.Core

Namespace SaveToDB.ExcelApp
    ''' <summary>Implements actions of application.</summary>
    ''' <remarks>May be called from different interfaces.</remarks>
    Friend NotInheritable Class DbApp
        ''' <summary>
        ''' The private constructor leaves only Shared members, so the class is used without
        ''' instances.
        ''' </summary>
        Private Sub New()
        End Sub

#Region "Startup"
        ''' <summary>
        ''' Set once by Startup; every method that reads ActiveSheet, ActiveCell, ActiveWorkbook or
        ''' ScreenUpdating through this field needs Startup to have run.
        ''' </summary>
        Friend Shared Application As Excel.Application

        ''' <summary>
        ''' Installs delegates so that library types call back into the add-in, then copies
        ''' environment and registry settings into library statics; LoadOptions runs last, after the
        ''' delegates are in place.
        ''' </summary>
        Friend Shared Sub Startup(ByVal app As Excel.Application)
            Application = app

            ' DbConnectedObjectInfo has no direct dependency on DbSaver; these delegates let it
            ' load stored fields and parameters through DbSaver.
            DbConnectedObjectInfo.StorageLoadFields = AddressOf DbSaver.LoadFields
            DbConnectedObjectInfo.StorageLoadParameters = AddressOf DbSaver.LoadParameters
            ' ExcelTableFormat asks GetHeaderTranslations for column captions, which may return
            ' Nothing for tables with no database wrapper.
            Galtario.ExcelFormats.ExcelTableFormat.ColumnTranslationFunction = AddressOf GetHeaderTranslations
            ' The Options form calls CleanDataSheets through this delegate when it needs the
            ' add-in's data sheets reset.
            Forms.FormOptions.CleanDataSheets = AddressOf CleanDataSheets

            ' Reads Application.Path, so it must follow the assignment of Application above.
            DbSqlConnect.ExecutablePath = Application.Path
            DbSqlHelper.AppCultureInfo = AddInGlobal.ExcelCultureInfo

            ' The current caption is used as the lookup key and replaced by its localized text, so
            ' a second Startup would look up text that is already translated.
            DbLoader.ErrorDialogCaption = LocalizationManager.GetString(DbLoader.ErrorDialogCaption)

            LoadOptions()
        End Sub

        ''' <summary>
        ''' Called from Startup and again after the Options dialog closes with OK, so timeouts and
        ''' the parameter history limit follow the registry without a restart.
        ''' </summary>
        Friend Shared Sub LoadOptions()
            ' Each call appends one more character to the shared Salt and IV secure strings, so
            ' their content depends on how many times and in what order LoadOptions, LoadLanguage
            ' and SetUpdateRibbonProcedure run.
            If Not AddInGlobal.DataComplete Then
                Galtario.WebAuth.WebAuthSecurity.Salt.AppendChar("f"c)
                Galtario.WebAuth.WebAuthSecurity.IV.AppendChar("3"c)
            End If

            DbSqlConnect.ConnectionTimeout = AppReg.DbRegistry.ConnectionTimeout
            DbSqlConnect.CommandTimeout = AppReg.DbRegistry.CommandTimeout
            DbFieldBaseInfo.ParameterHistoryLimit = AppReg.DbRegistry.ParameterHistoryLimit
        End Sub

        ''' <summary>
        ''' Appends to Salt and IV unconditionally on every call, adding to the characters left by
        ''' the other setup methods.
        ''' </summary>
        Friend Shared Sub LoadLanguage()
            Galtario.WebAuth.WebAuthSecurity.Salt.AppendChar("Y"c)
            Galtario.WebAuth.WebAuthSecurity.IV.AppendChar("A"c)
        End Sub

        ''' <summary>
        ''' Besides storing the ribbon-refresh delegate, this also appends to Salt, IV and Password,
        ''' so calling it more than once changes those strings again.
        ''' </summary>
        Friend Shared Sub SetUpdateRibbonProcedure(ByVal value As UpdateRibbonDelegate)
            Galtario.WebAuth.WebAuthSecurity.Salt.AppendChar("C"c)
            Galtario.WebAuth.WebAuthSecurity.IV.AppendChar("7"c)
            Galtario.WebAuth.WebAuthSecurity.Password.AppendChar("C"c)

            ' DbListObject calls this shared delegate when it needs the ribbon refreshed.
            DbListObject.UpdateRibbon = value
        End Sub

        ''' <summary>
        ''' Returns Nothing when the Excel table has no database wrapper, so callers must accept a
        ''' missing dictionary.
        ''' </summary>
        Friend Shared Function GetHeaderTranslations(ByVal lo As Excel.ListObject) As IDictionary(Of String, String)
            Dim dlo As DbListObject = DbListObjects.GetDbListObject(lo)
            If dlo Is Nothing Then
                Return Nothing
            End If

            Return dlo.HeaderTranslations
        End Function
#End Region

#Region "Sheet handlers"
        ''' <summary>
        ''' A change inside a table clears row numbers on the inserted rows and lets that table's
        ''' wrapper reconcile its rows. Outside any table, whole-row inserts or deletes may have
        ''' moved or removed tables, so the sheet's table list is rechecked and each wrapper checks
        ''' its rows. The result is True only when the table list changed, which can happen only in
        ''' the second branch.
        ''' </summary>
        Friend Shared Function SheetChangeRowAddDelete(ByVal target As Excel.Range) As Boolean
            Dim isListObjectListChanged As Boolean = False

            Dim lo As Excel.ListObject = target.ListObject
            If lo IsNot Nothing Then
                DbClearRowNumber.ClearRowNumber(lo, target) ' clear row number of inserted rows
                Dim dlo As DbListObject = DbListObjects.GetDbListObject(lo)
                dlo.CheckRowAddDelete(target)
            Else
                Dim ws As Excel.Worksheet = target.Worksheet
                isListObjectListChanged = DbListObjects.CheckListObjectListChanges(ws)
                For Each dlo As DbListObject In DbListObjects.GetAllListObjects(ws)
                    dlo.CheckTableRows()
                Next dlo
            End If

            Return isListObjectListChanged
        End Function

        ''' <summary>
        ''' Order matters here: the table list is refreshed first, then the cell editor is shown,
        ''' then a pivot-table change may end processing early. Only after that are named-cell
        ''' values pushed into table fields and parameter queries reloaded. The result is True when
        ''' the table list changed or a parameter state changed, and also when the pivot handler
        ''' reports the change as handled.
        ''' </summary>
        Friend Shared Function SheetChangeNonListObjectCell(ByVal target As Excel.Range) _
            As Boolean

            Dim ws As WorksheetContext = New WorksheetContext(target)
            Dim isListObjectListChanged As Boolean = False

            ' The sheet's table list is rechecked only when more than one row changed; a
            ' single-row edit skips that scan.
            If target.Rows.Count > 1 Then
                isListObjectListChanged = DbListObjects.CheckListObjectListChanges(ws)
            End If

            For Each dlo As DbListObject In DbListObjects.GetAllListObjects(ws.Worksheet)
                dlo.CheckTableRows()
            Next dlo

            ShowCellEditor(target)

            ' Pivot handling is tried only when the table list did not change; when it reports the
            ' change as handled, field and parameter updates are skipped.
            If Not isListObjectListChanged Then
                If dbPivotTable.SheetChangePivotTable(ws, target) Then
                    Return True
                End If
            End If

            ' The names of the named cells touched by target map to their values, and both
            ' ChangeFields and ReloadParameterQueries work from this one map.
            Dim values As IDictionary(Of String, Object) = DbNamedCells.GetRangeContextValues(target)
            ChangeFields(ws, values)

            Dim parameterStateChanged As Boolean = DbDataTable.ReloadParameterQueries(target, values)

            Return (isListObjectListChanged OrElse parameterStateChanged)
        End Function

        ''' <summary>
        ''' Handles names of the form field_&lt;table&gt;_&lt;column&gt; created by
        ''' RunAddFormFields, writing each value into the table's current cursor row. Because table
        ''' names may contain underscores, two splits are tried. For "field_Sales_Q1_Amount" the
        ''' first try gives table "Sales" and column "Q1_Amount". If no table "Sales" exists, the
        ''' second gives table "Sales_Q1" and column "Amount". No further underscores are tried.
        ''' </summary>
        Private Shared Sub ChangeFields(ByVal wc As WorksheetContext, ByVal values As IDictionary(Of String, Object))
            For Each kvp As KeyValuePair(Of String, Object) In values
                If Not kvp.Key.StartsWith("field_", StringComparison.OrdinalIgnoreCase) Then Continue For

                ' The search starts at index 7, one past the "field_" prefix, so the table part
                ' has at least one character.
                Dim n As Integer = kvp.Key.IndexOf("_"c, 7)
                If n < 0 Then
                    Continue For
                End If

                ' The table part runs from index 6, just after the prefix, up to the underscore;
                ' the rest after the underscore is the column name.
                Dim loName As String = kvp.Key.Substring(6, n - 6)
                Dim columnName As String = kvp.Key.Substring(n + 1)

                Dim dlo As DbListObject = DbListObjects.GetDbListObjectByName(wc.Workbook, loName)
                If dlo Is Nothing Then
                    ' The next underscore is tried only when the first split names no known table;
                    ' a key with no second underscore is skipped.
                    n = kvp.Key.IndexOf("_"c, n + 1)
                    If n < 0 Then
                        Continue For
                    End If

                    loName = kvp.Key.Substring(6, n - 6)
                    columnName = kvp.Key.Substring(n + 1)

                    dlo = DbListObjects.GetDbListObjectByName(wc.Workbook, loName)
                End If
                If dlo Is Nothing Then
                    Continue For
                End If

                Dim columnNumber As Integer
                ' Names whose column part is not among the table's columns are skipped without
                ' error.
                If Not dlo.ColumnNumbers.TryGetValue(columnName, columnNumber) Then
                    Continue For
                End If

                ' A value is written only when the cursor row lies within the current data rows,
                ' so a cursor of 0 or one past a shrunk table writes nothing.
                If dlo.CursorRow >= 1 AndAlso dlo.CursorRow <= dlo.ListObject.ListRows.Count Then
                    CType(dlo.ListObject.DataBodyRange.Cells(dlo.CursorRow, columnNumber), Excel.Range).Value = kvp.Value
                End If
            Next kvp
        End Sub

        ''' <summary>
        ''' Narrows a pasted or filled range to its visible cells, so hidden rows are left
        ''' untouched. This happens only when the range has at least three rows, some of them
        ''' hidden, and at least one AutoFilter field on the table is active. Otherwise, or when any
        ''' COM call fails, the original target is returned.
        ''' </summary>
        Private Shared Function GetChangedRange(ByVal lo As Excel.ListObject, ByVal target As Excel.Range) As Excel.Range
            Dim app As Excel.Application = lo.Application
            ' While screen updating is off, the range is returned as is; the surrounding comment
            ' notes that the event is processed again later.
            If Not app.ScreenUpdating Then
                ' skip next steps on screen updating - we will get into this again later
                Return target
            End If

            Try
                Dim rowCount As Integer = target.Rows.Count
                ' One- and two-row changes are never narrowed.
                If rowCount < 3 Then
                    Return target
                End If

                ' SpecialCells raises a COMException when no visible cells exist; the Catch below
                ' then returns target.
                Dim cellsVisible As Excel.Range = target.SpecialCells(Excel.XlCellType.xlCellTypeVisible)
                If cellsVisible.Rows.Count = rowCount Then
                    Return target
                End If

                ' selection contains hidden rows
                Dim filtered As Boolean = False
                ' Hidden rows without an active filter, such as manually hidden rows, do not
                ' narrow the range.
                Dim loAutoFilter As Excel.AutoFilter = lo.AutoFilter
                If loAutoFilter IsNot Nothing Then
                    For Each f As Excel.Filter In loAutoFilter.Filters
                        If f.On Then
                            filtered = True
                            Exit For
                        End If
                    Next f
                End If

                ' if any filter field is on then skip next block
                ' it will get into it later again
                If Not filtered Then
                    Return target
                End If

                ' Passing only visible cells keeps ClearRowNumber, the change cache and cell
                ' handlers away from rows hidden by the filter.
                Return cellsVisible ' should not change cell content in hidden rows

            Catch e As COMException
                Return target
            End Try
        End Function

        ''' <summary>
        ''' The cell editor is shown first for any table cell. Further work happens only for
        ''' editable tables or tables with sheet-change handlers: the range is narrowed, row numbers
        ''' in it are cleared, edits are recorded, and then handlers run.
        ''' </summary>
        Friend Shared Sub SheetChangeListObjectCells(ByVal lo As Excel.ListObject, ByVal target As Excel.Range)

            ShowCellEditor(target)

            Dim dlo As DbListObject = DbListObjects.GetDbListObject(lo)
            ' Tables that are neither editable nor handled get no row-number clearing, caching or
            ' handler calls.
            If dlo.IsEditable OrElse dlo.HasHandlersOfSheetChange Then
                target = GetChangedRange(lo, target)

                ' очищаем номера строк в этом районе
                DbClearRowNumber.ClearRowNumber(lo, target)

                If dlo.IsEditable Then
                    ' Only editable tables record edits in DbChangeCache, which DbSave and the
                    ' change filters read later.
                    DbChangeCache.Update(lo, target)
                End If

                Dim needReload As Boolean = False
                ' A handler sets needReload through ByRef when the table should be refreshed after
                ' the change.
                DbHandlers.CellChanged(dlo, target, needReload)

                If needReload Then
                    ' Pending changes are saved first, and the reload happens only when that save
                    ' succeeds, so unsaved edits are not overwritten.
                    If DbDataTable.CheckAndSaveChanges(dlo) Then
                        DbDataTable.ReloadQuery(dlo, False, False)
                    End If
                End If
            End If
        End Sub

        Friend Shared Function CheckListObjectListChanges(ByVal ws As Excel.Worksheet) As Boolean
            Return DbListObjects.CheckListObjectListChanges(ws)
        End Function

        Friend Shared Function SheetPivotTableUpdate(ByVal sh As Object,
            ByVal pt As Excel.PivotTable) As Boolean

            Return dbPivotTable.SheetPivotTableUpdate(sh, pt)
        End Function

        ''' <summary>
        ''' The context is built from target, so the ws argument is not read.
        ''' </summary>
        Friend Shared Function SheetChangePivotTable(ByVal ws As Excel.Worksheet,
            ByVal target As Excel.Range) As Boolean

            Dim wc As WorksheetContext = New WorksheetContext(target)
            Return dbPivotTable.SheetChangePivotTable(wc, target)
        End Function

        ''' <summary>
        ''' A multi-cell selection ends the open-connection period and shows the cell editor only
        ''' for a single merged cell. A single cell outside a table or on its header row also ends
        ''' it. A data cell shows pictures, starts the open-connection period, runs selection-change
        ''' handlers and moves the table cursor. The result ORs what the handlers and
        ''' UpdateCursorRow return.
        ''' </summary>
        Friend Shared Function SheetSelectionChange(ByVal r As Excel.Range) As Boolean
            Dim c As ListObjectContext = New ListObjectContext(r)
            ' With screen updating off nothing is done, and False is returned.
            If Not c.ScreenUpdating Then
                Return False
            End If

            ' For a merged single cell, only its top-left cell is passed to the cell editor.
            If Not c.IsOneCell Then
                CloseOpenedConnection()

                If c.IsOneMergedCell Then
                    ShowCellEditor(CType(r.Cells(1, 1), Excel.Range))
                Else
                    TaskPaneManager.HideCellEditor()
                End If
                Return False
            End If

            ' A single cell shows the cell editor even when it lies outside any table.
            ShowCellEditor(r)

            If c.ListObject Is Nothing Then
                CloseOpenedConnection()
                Return False
            End If

            ' Row numbers below 1 mean the header row, where there is no data row to select.
            If c.ListObjectCellRow < 1 Then
                CloseOpenedConnection()
                Return False
            End If

            ' Pictures are refreshed before the handlers run, and ShowPictures skips the work when
            ' the same row of the same table is already shown.
            ShowPictures(c)

            ' Starting the open-connection period keeps the loader's connection open and makes
            ' saves delayed while the user moves between rows.
            OpenOpenedConnection()

            ' Handlers run before the cursor row is updated; their result is combined with the
            ' cursor update below.
            Dim result As Boolean = DbHandlers.SelectionChange(c, False)
            ' The Finally always turns screen updating back on; if UpdateCursorRow throws, the
            ' opened state is closed as well.
            Try
                result = result Or c.DbListObject.UpdateCursorRow(c.ListObjectCellRow)
            Catch
                CloseOpenedConnection()
                Throw
            Finally
                If Not Application.ScreenUpdating Then
                    Application.ScreenUpdating = True
                End If
            End Try

            ' GetKeyState sets bit 32768 while a key is down; 40 and 38 are the Windows
            ' virtual-key codes for Down and Up. The connection is kept open only while either
            ' arrow is held, so fast row-by-row movement reuses one open period, and any other
            ' selection closes it at once.
            If ((NativeMethods.GetKeyState(40) And 32768) = 0) AndAlso
                ((NativeMethods.GetKeyState(38) And 32768) = 0) Then
                CloseOpenedConnection()
            End If

            Return result
        End Function

        ''' <summary>
        ''' Guards OpenOpenedConnection and CloseOpenedConnection, so repeated calls from many
        ''' events change the flags only on a real state change.
        ''' </summary>
        Private Shared ConnectionOpened As Boolean

        ''' <summary>
        ''' While True, DbLoader keeps its database connection open between calls.
        ''' </summary>
        Friend Shared Property KeepConnectionOpened As Boolean

        ''' <summary>
        ''' KeepConnectionOpened and DbListObjects.IsDelayedSave are always switched together with
        ''' ConnectionOpened, and CloseOpenedConnection reverses all three.
        ''' </summary>
        Private Shared Sub OpenOpenedConnection()
            If ConnectionOpened Then
                Return
            End If

            ConnectionOpened = True
            KeepConnectionOpened = True
            DbListObjects.IsDelayedSave = True
        End Sub

        ''' <summary>
        ''' Called on sheet and workbook deactivation, before save and before close, so delayed
        ''' saves and the kept connection end at those points.
        ''' </summary>
        Private Shared Sub CloseOpenedConnection()
            If Not ConnectionOpened Then
                Return
            End If

            ConnectionOpened = False
            KeepConnectionOpened = False
            DbListObjects.IsDelayedSave = False
        End Sub

        ''' <summary>
        ''' Runs only for a window in normal state, in a workbook with a single window, whose active
        ''' cell lies in a table. It then reruns the selection-change handlers with the second
        ''' argument True.
        ''' </summary>
        Friend Shared Sub WindowResize(ByVal wb As Excel.Workbook, ByVal wn As Excel.Window)
            If wn.WindowState <> Excel.XlWindowState.xlNormal Then
                Exit Sub
            End If

            If wb.Windows.Count > 1 Then
                Exit Sub
            End If

            Dim c As ListObjectContext = New ListObjectContext(wn.ActiveCell)
            If c.ListObject Is Nothing Then
                Exit Sub
            End If

            DbHandlers.SelectionChange(c, True)
        End Sub

        ''' <summary>
        ''' Double-clicks in a table go to the table's handlers; any other cell is offered to the
        ''' pivot-table handler.
        ''' </summary>
        Friend Shared Function DoubleClick(ByVal cell As Excel.Range,
            ByRef cancel As Boolean) As Boolean
            Dim lo As Excel.ListObject = cell.ListObject
            If lo IsNot Nothing Then
                Return DbHandlers.DoubleClick(cell, cancel)
            Else
                Return dbPivotTable.TryPivotTableDoubleClick(cell, cancel)
            End If
        End Function

        Friend Shared Sub RightClick(ByVal sh As Object, ByVal target As Excel.Range,
            ByRef cancel As Boolean,
            ByVal handler As _CommandBarButtonEvents_ClickEventHandler)

            DbHandlers.RightClick(sh, target, cancel, handler)
        End Sub

        Friend Shared Sub ClearContextMenu(ByVal sh As Object)
            DbHandlers.ClearContextMenu(sh)
        End Sub

        ''' <summary>
        ''' If another handler already cancelled the default action, the click is ignored and False
        ''' is returned. Otherwise this method claims the click by setting cancelDefault to True
        ''' before it does anything else.
        ''' </summary>
        Friend Shared Function ContextMenuClick(ByVal ctrl As CommandBarButton,
            ByRef cancelDefault As Boolean) As Boolean

            If cancelDefault Then
                Return False
            End If
            cancelDefault = True

            Dim needReload As Boolean
            Dim result As Boolean
            Dim dlo As DbListObject
            Dim ws As Excel.Worksheet

            ' The Refresh item saves pending changes first and reloads only when the save
            ' succeeds.
            If ctrl.Tag = "SaveToDB_Refresh" Then
                ws = CType(Application.ActiveSheet, Excel.Worksheet)
                dlo = DbListObjects.GetActiveDbListObject(ws)
                If Not DbDataTable.CheckAndSaveChanges(dlo) Then
                    Return False
                End If
                Return DbDataTable.ReloadQuery(dlo, False, False)
            End If

            ' Other items go to the handler buttons; a reload is done only when the handler
            ' requests one, and it passes True as the third argument, unlike Refresh.
            needReload = False
            result = DbHandlers.ContextMenuButton_Click(ctrl, needReload)
            If Not needReload Then
                Return result
            End If

            ws = CType(Application.ActiveSheet, Excel.Worksheet)
            dlo = DbListObjects.GetActiveDbListObject(ws)
            Return DbDataTable.ReloadQuery(dlo, False, True)
        End Function

        ''' <summary>
        ''' MyTag must be the DbHandlerInfo that GetRibbonData stored in the action's MyTag; the
        ''' CType cast fails for any other object.
        ''' </summary>
        Friend Shared Function ActionsMenuClick(ByVal MyTag As Object) As Boolean
            Dim ws As Excel.Worksheet = CType(Application.ActiveSheet, Excel.Worksheet)
            Dim dlo As DbListObject = DbListObjects.GetActiveDbListObject(ws)
            Dim r As Excel.Range = Application.ActiveCell
            Dim needReload As Boolean = False
            Dim result As Boolean = DbHandlers.ActionsButton_Click(dlo, CType(MyTag, DbHandlerInfo), r, needReload)
            If Not needReload Then
                Return result
            End If
            Return DbDataTable.ReloadQuery(dlo, False, True)
        End Function

        ''' <summary>
        ''' Returns True only for non-formula text that contains a line feed after its first
        ''' character; value then holds that text. For formulas, empty text or Nothing, value keeps
        ''' what FormulaLocal returned. For other text and non-string results it is replaced by
        ''' r.Value. For example, "a" &amp; Lf &amp; "b" gives True, "=A1" gives False with "=A1",
        ''' and a numeric cell gives False with its number.
        ''' </summary>
        Private Shared Function GetCellEditorValue(ByVal r As Excel.Range, ByRef value As Object) As Boolean
            ' If FormulaLocal cannot be read, the cell's Value is used instead.
            Try
                value = r.FormulaLocal
            Catch ex As COMException
                value = r.Value
            End Try

            If value Is Nothing Then
                Return False
            End If

            ' Non-string results, such as arrays from multi-cell ranges, fall back to Value and
            ' are not shown by default.
            If Not TypeOf value Is String Then
                value = r.Value
                Return False
            End If

            ' A line feed at index 0 alone does not count, because the check below requires an
            ' index greater than 0.
            Dim text As String = CStr(value)
            If String.IsNullOrEmpty(text) Then
                Return False
            End If

            ' formulas are not shown in the cell editor
            If text(0) = "="c Then
                Return False
            End If

            ' multiline text is shown in the cell editor
            If text.IndexOf(ControlChars.Lf) > 0 Then
                Return True
            End If

            ' Single-line text is replaced by the cell's typed Value, and False is returned.
            value = r.Value
            Return False
        End Function

        ''' <summary>
        ''' When the editor is hidden, it opens only for multiline text. When it is floating, it
        ''' hides for anything else. When it is docked and visible, it is always updated with
        ''' whatever value was read. CStr turns Nothing into an empty string.
        ''' </summary>
        Friend Shared Sub ShowCellEditor(ByVal r As Excel.Range)
            If Not TableViews.DvOptions.ShowCellEditor Then
                Return
            End If

            Dim value As Object = Nothing
            ' The three branches differ only in what happens when GetCellEditorValue returns
            ' False.
            If Not TaskPaneManager.CellEditorVisible Then
                If Not GetCellEditorValue(r, value) Then
                    Return
                End If
            ElseIf TaskPaneManager.CellEditorFloated Then
                If Not GetCellEditorValue(r, value) Then
                    TaskPaneManager.HideCellEditor()
                    Return
                End If
            Else
                ' The docked editor ignores the result and shows the value read, so it also
                ' follows formulas and single-line cells.
                GetCellEditorValue(r, value)
            End If

            TaskPaneManager.ShowCellEditor(CStr(value))
        End Sub

        ''' <summary>
        ''' Together with LastTaskPaneRow, this remembers which table row the task panes last
        ''' showed, so reselecting cells in that row does no work.
        ''' </summary>
        Private Shared LastTaskPaneLoName As String
        Private Shared LastTaskPaneRow As Integer
        ''' <summary>
        ''' Each image task part is named by this prefix plus its column name; the names are kept in
        ''' the table's WebImageColumns.
        ''' </summary>
        Private Const WebImagePrefix As String = "WebImage_"
        ''' <summary>
        ''' The default string comparer is case-sensitive, so an extension such as ".JPG" does not
        ''' match.
        ''' </summary>
        Private Shared PictureExtensions As HashSet(Of String) = New HashSet(Of String) From {".jpg", ".jpeg", ".png", ".gif"}

        ''' <summary>
        ''' Shows a web-image task part for each cell in the current row that holds an http or https
        ''' picture link. Parts for columns that no longer hold a picture are removed. For tables
        ''' not yet marked HasImages, only the active cell is tested first, so tables without images
        ''' never read the whole row.
        ''' </summary>
        Friend Shared Sub ShowPictures(ByVal context As ListObjectContext)
            If Not context.DbListObject.ShowTaskPanes Then
                Return
            End If

            ' The row used in the cache key is the sheet row from context.CellRow, not the row
            ' inside the table.
            Dim loName As String = context.ListObjectName
            Dim row As Integer = context.CellRow

            ' the same row of the same table is already shown
            If Not String.IsNullOrEmpty(LastTaskPaneLoName) AndAlso
                String.Equals(LastTaskPaneLoName, loName, StringComparison.Ordinal) AndAlso
                LastTaskPaneRow = row Then
                Return
            End If

            ' The cache is updated before the checks below, so a row without pictures is also not
            ' scanned again on reselection.
            LastTaskPaneLoName = loName
            LastTaskPaneRow = row

            ' The first picture link found in the active cell switches HasImages on; after that,
            ' every new row is scanned in full.
            If Not context.DbListObject.HasImages Then
                Dim cellValue As Object = context.CellValue
                If cellValue Is Nothing OrElse Not TypeOf cellValue Is String OrElse Not IsPicture(CStr(cellValue)) Then
                    Return
                End If
                context.DbListObject.HasImages = True
            End If

            ' The row's values come back as a one-row, 1-based array, so the loop uses row index 1
            ' and runs columns 1 to the upper bound.
            Dim values(,) As Object = context.ListObjectCellRowValues
            If values Is Nothing Then
                Return
            End If

            ' Starts as a copy of the previous image parts; each column found again is removed,
            ' and whatever is left is cleared at the end.
            Dim oldColumns As HashSet(Of String) = New HashSet(Of String)(context.DbListObject.WebImageColumns)

            For i As Integer = 1 To values.GetUpperBound(1)
                Dim value As Object = values(1, i)
                If value IsNot Nothing AndAlso TypeOf value Is String AndAlso IsPicture(CStr(value)) Then
                    Dim columnName As String = context.ListObject.ListColumns(i).Name
                    Dim partName As String = WebImagePrefix & columnName
                    ' A part the user closed is skipped before the Remove call, so its name stays
                    ' in oldColumns and is passed to ClearTaskParts.
                    If TaskPaneManager.IsTaskPartClosed(context, partName) Then
                        Continue For
                    End If
                    context.DbListObject.WebImageColumns.Add(partName)
                    oldColumns.Remove(partName)
                    TaskPaneManager.AddWebImage(context.ListObject, partName, columnName, CStr(value))
                    context.DbListObject.HasImages = True
                End If
            Next i

            ' Clears the task parts for image columns from earlier rows that had no picture in
            ' this row.
            TaskPaneManager.ClearTaskParts(context, oldColumns.ToArray())
        End Sub

        Private Shared Function IsPicture(ByVal value As String) As Boolean
            Dim n As Integer = value.LastIndexOf("."c)
            If n < 0 Then
                Return False
            End If

            ' The extension runs from the last dot to the end of the string.
            Dim extension As String = value.Substring(n)
            If Not PictureExtensions.Contains(extension) Then
                Return False
            End If

            ' The prefix check is case-sensitive, so an upper-case scheme is not accepted.
            For Each prefix As String In {"http://", "https://"}
                If value.StartsWith(prefix, StringComparison.Ordinal) Then
                    Return True
                End If
            Next prefix

            Return False
        End Function

        Friend Shared Sub SheetActivate(ByVal sh As Object)
            TaskPaneManager.SheetActivate(sh)
        End Sub

        Friend Shared Sub SheetDeactivate(ByVal sh As Object)
            CloseOpenedConnection()
        End Sub

        ''' <summary>
        ''' If the add-in's SaveToDB_Data sheet is among the deleted names, the workbook's change
        ''' cache and table list are reset once. The change cache, table list and named cells then
        ''' each drop what they held for the deleted sheets.
        ''' </summary>
        Friend Shared Sub SheetDelete(ByVal wb As Excel.Workbook, ByVal names() As String)
            For Each name As String In names
                ' When sheet with data is deleted or sheet is deleted with data
                If String.Equals(name, "SaveToDB_Data") Then
                    DbChangeCache.AddInRemoved(wb)
                    DbListObjects.AddInRemoved(wb)
                    Exit For
                End If
            Next name

            ' These per-sheet removals run in every case, including after the SaveToDB_Data reset.
            DbChangeCache.SheetDelete(wb, names)
            DbListObjects.SheetDelete(wb, names)
            DbNamedCells.SheetDelete(wb, names)
        End Sub

        ''' <summary>
        ''' The change cache is keyed by the Excel workbook; the table list, named cells and task
        ''' panes receive the DbWorkbook wrapper.
        ''' </summary>
        Friend Shared Sub SheetRename(ByVal wb As Excel.Workbook,
            ByVal oldName As String, ByVal newName As String)
            DbChangeCache.SheetRename(wb, oldName, newName)
            Dim dwb As DbWorkbook = DbApplication.GetDbWorkbook(wb)
            DbListObjects.SheetRename(dwb, oldName, newName)
            DbNamedCells.SheetRename(dwb, oldName, newName)
            TaskPaneManager.SheetRename(dwb, oldName, newName)
        End Sub

        ''' <summary>
        ''' After a copy within the workbook, the table list takes the new sheets and the workbook's
        ''' named-cell data is cleared.
        ''' </summary>
        Friend Shared Sub SheetCopy(ByVal wb As Excel.Workbook, ByVal newSheets() As String)
            DbListObjects.SheetCopy(wb, newSheets)
            DbNamedCells.ClearWorkbookData(wb)
        End Sub

        Friend Shared Sub SheetCrossCopy(ByVal wb As Excel.Workbook, ByVal newSheets() As String,
            ByVal sourceWorkbook As Excel.Workbook)

            DbListObjects.SheetCrossCopy(wb, newSheets, sourceWorkbook)
            DbNamedCells.ClearWorkbookData(wb)
        End Sub

        ''' <summary>
        ''' The source workbook is looked up by name before the move, and its named-cell data is
        ''' cleared as well as the target's.
        ''' </summary>
        Friend Shared Sub SheetCrossMove(ByVal wb As Excel.Workbook, ByVal newSheets() As String,
            ByVal sourceWorkbookName As String, ByVal sourceSheets() As String)

            Dim app As Excel.Application = wb.Application
            Dim sourceWorkbook As Excel.Workbook = FindWorkbook(app, sourceWorkbookName)

            DbListObjects.SheetCrossMove(wb, newSheets, sourceWorkbookName, sourceSheets)
            DbNamedCells.ClearWorkbookData(wb)

            ' source workbook could be opened for process like database object scripts
            DbNamedCells.ClearWorkbookData(sourceWorkbook)
        End Sub

#End Region

#Region "Workbook handlers"

        ''' <summary>
        ''' Opening and creating a workbook both register it with DbApplication in the same way.
        ''' </summary>
        Friend Shared Sub WorkbookOpen(ByVal wb As Excel.Workbook)
            DbApplication.WorkbookAdd(wb)
        End Sub

        Friend Shared Sub WorkbookNew(ByVal wb As Excel.Workbook)
            DbApplication.WorkbookAdd(wb)
        End Sub

        ''' <summary>
        ''' Leaving a workbook ends the open-connection period before the task panes react.
        ''' </summary>
        Friend Shared Sub WorkbookDeactivate(ByVal wb As Excel.Workbook)
            CloseOpenedConnection()
            TaskPaneManager.WorkbookDeactivate(wb)
        End Sub

        Friend Shared Sub WorkbookClose(ByVal name As String)
            TaskPaneManager.WorkbookClose(Application, name)
            DbApplication.WorkbookRemove(name)
        End Sub

        Friend Shared Sub WorkbookRename(ByVal wb As Excel.Workbook, ByVal oldName As String)
            DbApplication.WorkbookRename(wb, oldName)
        End Sub

        ''' <summary>
        ''' Runs before Excel writes the file: the open-connection period ends first, then values,
        ''' the change cache, task panes and the table list are written into the workbook so they
        ''' are saved with it.
        ''' </summary>
        Friend Shared Sub WorkbookBeforeSave(ByVal wb As Excel.Workbook)
            CloseOpenedConnection() ' close before SaveToDB_Values is saved
            DbValues.Save(wb)
            DbChangeCache.SaveCache(wb)
            TaskPaneManager.SaveTaskPanes(wb)
            DbListObjects.Save(wb)
        End Sub

        ''' <summary>
        ''' DbLoader.ClearCache empties its static cache on every workbook close, not just for this
        ''' workbook; Cancel is never changed.
        ''' </summary>
        Friend Shared Sub WorkbookBeforeClose(ByVal wb As Excel.Workbook, ByRef Cancel As Boolean)
            CloseOpenedConnection()
            DbNamedCells.ClearWorkbookData(wb)

            ' clear static database information loaded by DbLoader
            DbLoader.ClearCache()
        End Sub

#End Region

        ''' <summary>
        ''' Filters the active table on its first column. With only isNew set, it shows rows whose
        ''' first column is blank. With isChanged set, it shows rows listed as changed in the cache,
        ''' plus blanks when isNew is also set. With both False, it only clears existing filtering.
        ''' Example: changed rows 3 and 7 with isNew gives criteria "3", "7", "=".
        ''' </summary>
        Friend Shared Sub DbFilterChanges(ByVal isNew As Boolean, ByVal isChanged As Boolean)
            Dim ws As Excel.Worksheet = CType(Application.ActiveSheet, Excel.Worksheet)
            Dim dlo As DbListObject = DbListObjects.GetActiveDbListObject(ws)

            Try
                ' Screen updating is switched off while the filter is rebuilt, and the Finally
                ' sets it back to True even if it was off before.
                dlo.Application.ScreenUpdating = False

                ' Clearing the filter can raise a COMException when nothing is filtered; that
                ' error is ignored.
                Try
                    Dim a As Excel.AutoFilter = dlo.ListObject.AutoFilter
                    If a IsNot Nothing Then
                        a.ShowAllData()
                    End If
                Catch e As COMException
                    ' no AutoFilter is allocated so does not need to clear it
                End Try

                Dim rangeFilter As Excel.Range = dlo.Range

                ' Criterion "=" matches blank cells in the first column.
                If isNew AndAlso Not isChanged Then
                    rangeFilter.AutoFilter(1, "=", Excel.XlAutoFilterOperator.xlAnd, Missing.Value, Missing.Value)

                ElseIf isNew OrElse isChanged Then

                    ' GetChangedRows may return Nothing, which yields no changed-row criteria.
                    Dim linesChanged As ISet(Of Integer) = DbChangeCache.GetChangedRows(dlo)
                    Dim array As List(Of String) = New List(Of String)()

                    If linesChanged IsNot Nothing Then
                        For Each changedLine As Integer In linesChanged
                            ' The "G" format with invariant culture gives plain digits, without
                            ' grouping separators, to match the cell text.
                            array.Add(changedLine.ToString("G", CultureInfo.InvariantCulture))
                        Next changedLine
                    End If
                    If isNew Then
                        array.Add("=") ' include blank records 
                    End If
                    ' no filter items - no items are returned
                    If array.Count = 0 Then
                        array.Add("-1")
                    End If

                    ' xlFilterValues treats the array as a list of allowed values for field 1.
                    rangeFilter.AutoFilter(1, array.ToArray(), Excel.XlAutoFilterOperator.xlFilterValues, Missing.Value, Missing.Value)

                End If

            Finally
                dlo.Application.ScreenUpdating = True
            End Try
        End Sub

        ''' <summary>
        ''' False asks for the ordinary save SQL; DbShowSaveByMergeSQL passes True for the merge
        ''' form.
        ''' </summary>
        Friend Shared Sub DbShowSaveSQL()
            Dim ws As Excel.Worksheet = CType(Application.ActiveSheet, Excel.Worksheet)
            Dim dlo As DbListObject = DbListObjects.GetActiveDbListObject(ws)
            DbDataTable.ShowSaveChangesSQL(dlo, False)
        End Sub

        ''' <summary>
        ''' Uses the same table choice as DbSaveByMerge, so the shown SQL matches what a merge save
        ''' would run.
        ''' </summary>
        Friend Shared Sub DbShowSaveByMergeSQL()
            Dim dlo As DbListObject = GetDbListObjectForMerge()
            DbDataTable.ShowSaveChangesSQL(dlo, True)
        End Sub

        ''' <summary>Saves changes of a list object in workbook database
        ''' (without reloading data and synchronizing sheet).</summary>
        ''' <remarks>If record to save is not suitable for query
        ''' then it is just removed from the list.</remarks>
        ''' <returns>If False then there are unsaved records.</returns>
        Friend Shared Function DbSave() As Boolean
            ' The debug sheet named SaveToDB_SQLDebug is saved through DbCache, and False is
            ' returned.
            Dim ws As Excel.Worksheet = CType(Application.ActiveSheet, Excel.Worksheet)
            If ws.Name = "SaveToDB_SQLDebug" Then
                DbCache.SaveToDb(ws)
                Return False
            End If

            ' The result of SaveChanges is not passed on; this path always returns True.
            Dim dlo As DbListObject = DbListObjects.GetActiveDbListObject(ws)
            DbDataTable.SaveChanges(dlo, True, False)

            Return True
        End Function

        ''' <summary>Saves changes of a list object in workbook database
        ''' (without reloading data and synchronizing sheet) as merge of all accepted changes.</summary>
        ''' <returns>If False then there are unsaved records.</returns>
        Friend Shared Function DbSaveByMerge() As Boolean
            Dim dlo As DbListObject = GetDbListObjectForMerge()
            DbDataTable.SaveChanges(dlo, True, True)
            Return True
        End Function

        ''' <summary>
        ''' Picks the table under the active cell, or the sheet's only table when the active cell is
        ''' in none. If that table is mergeable or a SaveToDB table it is returned at once.
        ''' Otherwise its wrapper is still returned. The sheet's active database table is used only
        ''' when neither rule finds a table.
        ''' </summary>
        Private Shared Function GetDbListObjectForMerge() As DbListObject
            Dim ws As Excel.Worksheet = CType(Application.ActiveSheet, Excel.Worksheet)

            Dim dlo As DbListObject = Nothing
            Dim lo As Excel.ListObject = Application.ActiveCell.ListObject
            ' The single-table rule applies only when the sheet holds exactly one table.
            If lo Is Nothing AndAlso ws.ListObjects.Count = 1 Then
                lo = ws.ListObjects(1)
            End If

            If lo IsNot Nothing Then
                dlo = DbListObjects.GetDbListObject(lo)
                ' The wrapper is used here without a Nothing check, so GetDbListObject must return
                ' one for any table.
                If dlo.IsMergeable OrElse dlo.IsSaveToDbTable Then
                    Return dlo
                End If
            End If

            ' Reached with dlo still Nothing only when no table was found by the active cell or
            ' the single-table rule.
            If dlo Is Nothing Then
                dlo = DbListObjects.GetActiveDbListObject(ws)
            End If

            Return dlo
        End Function

        ''' <summary>
        ''' Saves each editable table on the sheet in order and stops at the first save that fails;
        ''' tables before it stay saved. A Nothing worksheet means the active sheet. Both paths
        ''' return True.
        ''' </summary>
        Friend Shared Function DbSaveSheet(ByVal ws As Excel.Worksheet) As Boolean
            If ws Is Nothing Then
                ws = CType(Application.ActiveSheet, Excel.Worksheet)
            End If
            For Each dlo As DbListObject In DbListObjects.GetListObjects(ws)
                If dlo.IsEditable AndAlso Not DbDataTable.SaveChanges(dlo, True, False) Then
                    Return True
                End If
            Next dlo

            Return True
        End Function

        ''' <summary>
        ''' No active database table returns True with no action; a failed save returns False
        ''' without reloading.
        ''' </summary>
        Friend Shared Function DbLoad(ByVal reloadObjectInformation As Boolean) As Boolean
            Dim ws As Excel.Worksheet = CType(Application.ActiveSheet, Excel.Worksheet)
            Dim dlo As DbListObject = DbListObjects.GetActiveDbListObject(ws)
            If dlo Is Nothing Then
                Return True
            End If

            If Not DbDataTable.CheckAndSaveChanges(dlo) Then
                Return False
            End If

            Return DbDataTable.ReloadQuery(dlo, reloadObjectInformation, False)
        End Function

        ''' <summary>
        ''' Each table is saved and then reloaded with its object information before the next table
        ''' is processed. The first failure returns False, leaving earlier tables already reloaded.
        ''' </summary>
        Friend Shared Function DbLoadSheet() As Boolean
            Dim ws As Excel.Worksheet = CType(Application.ActiveSheet, Excel.Worksheet)

            For Each dlo As DbListObject In DbListObjects.GetListObjects(ws)
                If Not DbDataTable.CheckAndSaveChanges(dlo) Then
                    Return False
                End If
                If Not DbDataTable.ReloadQuery(dlo, True, False) Then
                    Return False
                End If
            Next dlo

            Return True
        End Function

        ''' <summary>
        ''' Rebuilds the query list for the active table's workbook, connection and query-list
        ''' setting.
        ''' </summary>
        Friend Shared Function ReloadQueryList() As Boolean
            Dim ws As Excel.Worksheet = CType(Application.ActiveSheet, Excel.Worksheet)
            Dim dlo As DbListObject = DbListObjects.GetActiveDbListObject(ws)
            DbQueryList.ReloadQueryList(dlo.Workbook, dlo.Connection, dlo.QueryList)
            Return True
        End Function

        ''' <summary>
        ''' An empty name returns False. A failed save returns True without changing the table.
        ''' Otherwise the active table is replaced by the chosen query's object.
        ''' </summary>
        Friend Shared Function ChangeQuery(ByVal queryObject As String) As Boolean
            If String.IsNullOrEmpty(queryObject) Then
                Return False
            End If

            Dim ws As Excel.Worksheet = CType(Application.ActiveSheet, Excel.Worksheet)
            Dim wb As Excel.Workbook = CType(ws.Parent, Excel.Workbook)
            Dim dlo As DbListObject = DbListObjects.GetActiveDbListObject(ws)
            ' Pending edits must be saved before the table's query is replaced.
            If Not DbDataTable.CheckAndSaveChanges(dlo) Then
                Return True
            End If
            ' The object is looked up by name in the same list that GetRibbonData builds for the
            ' ribbon drop-down.
            Dim objectInfo As DbObjectInfo = DbQueryList.GetObjectInfo(wb, dlo.Connection,
                dlo.QueryList, queryObject)
            DbDataTable.InsertListObjectFromQueryList(dlo, objectInfo)
            Return True
        End Function

        ''' <summary>
        ''' Applies a ribbon parameter value to the table's connected object and reloads it. On
        ''' success, ribbonValue keeps the new value. When the save is declined or the reload fails,
        ''' ribbonValue is set back to the old value so the ribbon box reverts. In edit mode, or
        ''' when the value fails format validation, ribbonValue is left as entered.
        ''' </summary>
        Friend Shared Function ChangeParameter(ByVal parameterName As String,
            ByRef ribbonValue As String) As Boolean

            Dim ws As Excel.Worksheet = CType(Application.ActiveSheet, Excel.Worksheet)
            Dim wb As Excel.Workbook = CType(ws.Parent, Excel.Workbook)
            Dim dlo As DbListObject = DbListObjects.GetActiveDbListObject(ws)
            Dim connectedObject As DbListObject = dlo.ConnectedObject

            ' The old value is read before any change so that both failure paths below can restore
            ' it.
            Dim oldRibbonValue As String = connectedObject.CommandRibbonValue(parameterName)
            ' While a cell is being edited in Excel, the parameter change is ignored.
            If AppInEditMode(Application) Then
                Return True
            End If

            ' Validation runs before pending changes are saved, so a badly formatted value never
            ' triggers a save.
            If Not connectedObject.CheckCommandRibbonValue(parameterName, ribbonValue) Then
                Dim dataTypeName As String = connectedObject.GetCommandValueDataType(parameterName)
                MsgBox(LocalizationManager.GetString("The value is not match {0} format", dataTypeName),
                       MsgBoxStyle.Exclamation)
                Return True
            End If

            If Not DbDataTable.CheckAndSaveChanges(connectedObject) Then
                ' value is not changed, so update ribbon box value
                GoTo Proc_exit
            End If

            ' The new value is stored before the reload so that the reload uses it; the Else
            ' branch restores the old value if the reload fails.
            connectedObject.CommandRibbonValue(parameterName) = ribbonValue

            ' The name and worksheet are taken before the reload, because the wrapper is looked up
            ' again afterwards by this name.
            Dim loName As String = connectedObject.LastListObjectName
            ws = connectedObject.Worksheet

            ' After a successful reload, the wrapper is fetched again by name; the earlier one is
            ' kept only if the lookup finds nothing.
            If DbDataTable.ReloadQuery(connectedObject, False, False) Then
                ' parameter is changed and query is reloaded
                Dim lo As DbListObject = DbListObjects.GetDbListObjectByName(wb, loName)
                If lo IsNot Nothing Then
                    connectedObject = lo
                End If

                ' update named cell
                Dim newValue As Object = connectedObject(parameterName)
                DbNamedCells.UpdateNamedCell(ws, parameterName, newValue)

                ' A pivot table connected to the table is refreshed too; a COM failure is only
                ' written to the trace output.
                If dlo.IsPivotTable AndAlso dlo.ListObject IsNot Nothing Then
                    Try
                        dlo.PivotTable.RefreshTable()
                    Catch ex As COMException
                        Trace.WriteLine(ex.Message & vbCrLf & ex.StackTrace)
                    End Try
                End If
                Return True

            Else
                ' значение параметра не было изменено
                connectedObject.CommandRibbonValue(parameterName) = oldRibbonValue
                connectedObject.RemoveRibbonValue(parameterName, ribbonValue)
            End If

Proc_exit:
            ' Both the declined save and the failed reload end here, handing the old value back to
            ' the ribbon.
            ribbonValue = oldRibbonValue
            Return True
        End Function

#Region "Project ribbon"

        ''' <summary>Check if context worksheet has any default listobject.</summary>
        ''' <returns>True if current worksheet has table or pivot table connected to database.</returns>
        Friend Shared Function HasDefaultDbListObject(ByVal wc As WorksheetContext) As Boolean
            Return Not String.IsNullOrEmpty(DbListObjects.GetDefaultListObjectName(wc))
        End Function

        ''' <summary>
        ''' Fills the ByRef outputs and the supplied lists with ribbon state for the active sheet.
        ''' Only isActive is reset at the start, and isSheetSaveable is only ever set to True, so
        ''' callers must initialise the other flags. The lists are only added to, and queryListKey
        ''' on input is compared against the new key to decide whether queryList needs rebuilding.
        ''' </summary>
        Friend Shared Sub GetRibbonData(ByVal wc As WorksheetContext,
            ByRef name As String, ByRef isActive As Boolean, ByRef isPivotTable As Boolean,
            ByRef isRoutine As Boolean, ByRef isEditable As Boolean,
            ByRef isMergeable As Boolean, ByRef isSheetReloadable As Boolean,
            ByRef isSheetSaveable As Boolean, ByRef isShowImages As Boolean,
            ByRef isShowFilterNew As Boolean, ByRef isShowFilterChanged As Boolean,
            ByRef queryLocked As Boolean, ByRef queryListKey As String,
            ByVal queryList As IList(Of KeyValuePair(Of String, String)),
            ByRef queryListItemIndex As Integer,
            ByVal parameters As IList(Of DbRibbonParameterInfo),
            ByVal actions As IList(Of DbRibbonActionInfo))

#Region "sheet variables"

            ' isActive stays False unless a database table is found as the active object.
            isActive = False
            Dim ws As Excel.Worksheet = wc.Worksheet

            ' The sheet can be reloaded when it has any database table at all, and saved when at
            ' least one of them is editable.
            Dim sheetDataInfo As IList(Of DbListObject) = DbListObjects.GetListObjects(ws)
            isSheetReloadable = sheetDataInfo.Count > 0

            For Each dlo As DbListObject In sheetDataInfo
                If dlo.IsEditable() Then
                    isSheetSaveable = True
                    Exit For
                End If
            Next dlo

            Dim r As Excel.Range = Application.ActiveCell

            ' The active database table is looked up only when the sheet has database tables.
            Dim activeObject As DbListObject = Nothing
            If sheetDataInfo.Count > 0 Then
                activeObject = DbListObjects.GetActiveDbListObject(wc)
            End If
            ' With no active database table, the table under the active cell, or the sheet's only
            ' table, still sets isMergeable and isShowImages. The method then exits, leaving name
            ' empty and isActive False.
            If activeObject Is Nothing Then
                Dim lo As Excel.ListObject = r.ListObject
                If lo Is Nothing AndAlso wc.ListObjectsCount = 1 Then
                    lo = wc.ListObjects(1)
                End If
                If lo IsNot Nothing Then
                    activeObject = DbListObjects.GetDbListObject(lo)
                    isMergeable = activeObject.IsMergeable
                    isShowImages = activeObject.ShowTaskPanes
                    Exit Sub
                End If
            End If

            ' A sheet with neither a database table nor a suitable Excel table leaves all other
            ' outputs unchanged.
            If activeObject Is Nothing Then
                Exit Sub
            End If

            name = activeObject.Name
            isActive = True

            isPivotTable = activeObject.IsPivotTable
            isRoutine = activeObject.ObjectType.IsParametersSupported
            isEditable = activeObject.IsEditable
            isShowImages = activeObject.ShowTaskPanes
            ' Pivot tables never offer the New or Changed filters. Other tables offer Changed only
            ' when editable and not saved by merge, and New only when they have row numbers.
            If isPivotTable Then
                isShowFilterNew = False
                isShowFilterChanged = False
            Else
                isShowFilterChanged = isEditable AndAlso Not activeObject.IsSavedByMerge
                isShowFilterNew = ListObjectExtensions.HasRowNumbers(activeObject.ListObject)
            End If
            isMergeable = activeObject.IsMergeable
            ' Pivot tables always lock the query choice.
            queryLocked = activeObject.QueryLocked OrElse activeObject.IsPivotTable

#End Region

            ' Parameters, actions and the query list all come from the connected object, not
            ' directly from the active table.
            Dim connectedObject As DbConnectedObjectInfo = activeObject.ConnectedObject

            ' Complex selects get no parameters, actions or query-list entries.
            If connectedObject.ObjectType.IsDbComplexSelect Then
                Exit Sub
            End If

            ' Objects that support parameters list their non-context input parameters whose data
            ' type suits a WHERE clause. Other objects list the fields that have a command value.
            If connectedObject.ObjectType.IsParametersSupported Then
                Dim pr As DbRibbonParameterInfo
                For Each prm As DbParameterInfo In connectedObject.Parameters
                    ' All three conditions must hold for a parameter to appear on the ribbon.
                    If (Not prm.IsContextParameter) AndAlso
                        prm.IsInputParameter AndAlso
                        prm.DataTypeProperties.IsWhereSuitable Then
                        pr = New DbRibbonParameterInfo(prm, connectedObject.CommandRibbonValue(prm.Name))
                        parameters.Add(pr)
                    End If
                Next prm
            Else
                Dim pr As DbRibbonParameterInfo
                ' Only fields already present in CommandValues become ribbon boxes.
                For Each f As DbFieldInfo In connectedObject.Fields
                    If connectedObject.CommandValues.ContainsKey(f.Name) Then
                        pr = New DbRibbonParameterInfo(f, connectedObject.CommandRibbonValue(f.Name))
                        parameters.Add(pr)
                    End If
                Next f
            End If

            ' Handlers are chosen for the active table and the active cell, so the action menu can
            ' differ from cell to cell.
            Dim handlers As IList(Of DbHandlerInfo) = DbHandlers.GetActionHandlers(activeObject, r)

            If handlers IsNot Nothing AndAlso handlers.Count > 0 Then
                For Each hi As DbHandlerInfo In handlers
                    Dim action As DbRibbonActionInfo = New DbRibbonActionInfo
                    With action
                        ' Separators carry no label or tag and are added in the handlers' order.
                        If hi.HandlerType.IsMenuSeparator Then
                            action.IsSeparator = True
                        Else
                            .Label = hi.TranslatedHandlerName
                            .ScreenTip = hi.TranslatedHandlerDescription
                            .SuperTip = hi.TranslatedHandlerComment
                            ' ActionsMenuClick reads this tag back as DbHandlerInfo when the
                            ' action is chosen.
                            .MyTag = hi
                            .ImageMso = hi.ImageMso
                        End If
                    End With
                    actions.Add(action)
                Next hi
            End If

            ' An empty query object clears queryListKey, so the next call with a query rebuilds
            ' the list in full.
            Dim queryObject As String = connectedObject.QueryObject
            If String.IsNullOrEmpty(queryObject) Then
                queryListKey = Nothing
                Exit Sub
            End If

            ' A pivot table's list holds only its own query, named by its translated name.
            If activeObject.IsPivotTable Then
                queryList.Add(New KeyValuePair(Of String, String)(queryObject, activeObject.TranslatedName))
                queryListItemIndex = queryList.Count - 1
                queryListKey = queryObject
                Exit Sub
            End If

            ' The available objects come sorted by key; the selected index is the query's position
            ' among those keys.
            Dim dbObjectList As SortedList(Of String, DbObjectInfo) =
                DbQueryList.GetObjectList(activeObject.Workbook, activeObject.Connection, activeObject.QueryList)
            ' IndexOfKey returns -1 when the table's query is not in the list, which is handled
            ' next.
            queryListItemIndex = dbObjectList.IndexOfKey(queryObject)

            If queryListItemIndex < 0 Then
                ' раскрывающийся список запросов не содержит запроса для этой таблицы
                queryList.Add(New KeyValuePair(Of String, String)(queryObject, activeObject.TranslatedName))
                queryListItemIndex = queryList.Count - 1
                queryListKey = queryObject
                Exit Sub
            End If

            ' проверяем, не изменился ли формат раскрывающегося списка запросов
            Dim keyNew As String = String.Format(CultureInfo.InvariantCulture, "{0} {1} {2} {3}",
                activeObject.Workbook.Name, activeObject.Connection.ServerKey, activeObject.Connection.DatabaseKey, activeObject.QueryList)

            ' The key joins the workbook name, server key, database key and query-list setting.
            ' When it matches the previous key, the caller's existing list is left as is and no
            ' entries are added.
            If String.Equals(queryListKey, keyNew, StringComparison.OrdinalIgnoreCase) Then
                ' if formatting was not changed
                Exit Sub
            End If

            ' The new key is returned so the next call can detect an unchanged list.
            queryListKey = keyNew
            ' Holds both translated names and raw keys, so a label is never shown twice.
            Dim usedNames As HashSet(Of String) = New HashSet(Of String)

            ' The first object with a given translated name is shown by that name. A later object
            ' with the same translated name is shown by its raw key. If that key is also already
            ' used, the object is left out. Example: two objects both translated "Orders" appear
            ' as "Orders" and as the second one's key.
            For Each kvp As KeyValuePair(Of String, DbObjectInfo) In dbObjectList
                Dim objectKey As String = kvp.Key
                Dim o As DbObjectInfo = kvp.Value
                If Not usedNames.Contains(o.TranslatedName) Then
                    ' add table name which is not added before
                    usedNames.Add(o.TranslatedName)
                    queryList.Add(New KeyValuePair(Of String, String)(objectKey, o.TranslatedName))
                ElseIf Not usedNames.Contains(objectKey) Then
                    ' add query name which is not added before
                    usedNames.Add(objectKey)
                    queryList.Add(New KeyValuePair(Of String, String)(objectKey, objectKey))
                End If
                o = Nothing
            Next kvp

        End Sub

#End Region

#Region "Run form"

        ''' <summary>
        ''' Opens the save dialog modally for the given workbook, or for the active one when wb is
        ''' Nothing; it always returns False.
        ''' </summary>
        Friend Shared Function RunFormSaveAll(ByVal wb As Excel.Workbook) As Boolean
            Using f As New Forms.FormSaveLoad()
                f.DialogMode = Forms.FormSaveLoad.FormSaveLoadMode.Save
                f.Workbook = If(wb Is Nothing, Application.ActiveWorkbook, wb)
                f.ShowDialog()
            End Using
            Return False
        End Function

        Friend Shared Function RunFormLoadAll(ByVal wb As Excel.Workbook) As Boolean
            Using f As New Forms.FormSaveLoad
                f.DialogMode = Forms.FormSaveLoad.FormSaveLoadMode.Load
                f.Workbook = If(wb Is Nothing, Application.ActiveWorkbook, wb)
                f.ShowDialog()
            End Using
            Return False
        End Function

        ''' <summary>
        ''' Saves pending changes, loads object metadata when needed, and opens the parameter
        ''' editor. The table is reloaded only when the edit changed the command text. A failed save
        ''' returns False; a metadata failure shows the loader's message.
        ''' </summary>
        Friend Shared Function RunFormParameters() As Boolean
            Dim ws As Excel.Worksheet = CType(Application.ActiveSheet, Excel.Worksheet)
            Dim dlo As DbListObject = DbListObjects.GetActiveDbListObject(ws)
            If Not DbDataTable.CheckAndSaveChanges(dlo) Then
                Return False
            End If

            ' The metadata is loaded only when the table requires it and is not already available.
            If dlo.MetaDataRequired AndAlso Not DbLoader.LoadObjectInformation(dlo) Then
                MsgBox(DbLoader.LastMessage, MsgBoxStyle.Exclamation, "SaveToDB Reload Query")
                Return True
            End If

            ' Cancelling the parameter editor ends here without a reload.
            If Not dlo.EditParameters(False) Then
                Return True
            End If

            If dlo.CommandTextChanged Then
                DbDataTable.ReloadQuery(dlo, False, False)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Chooses what to export. If there is no database table and no table at the active cell,
        ''' the sheet's only table is used, if there is one. If only one of the two exists, that one
        ''' is exported. If both exist, the database wrapper is used when it wraps the same table,
        ''' and the plain Excel table otherwise.
        ''' </summary>
        Friend Shared Function RunFormSaveTableDataAs() As Boolean
            Dim ws As Excel.Worksheet = CType(Application.ActiveSheet, Excel.Worksheet)
            Dim dlo As DbListObject = DbListObjects.GetActiveDbListObject(ws)
            Dim lo As Excel.ListObject = Application.ActiveCell.ListObject
            If dlo Is Nothing AndAlso lo Is Nothing Then
                If ws.ListObjects.Count = 1 Then
                    lo = ws.ListObjects(1)
                    DbSaveAs.SaveTableDataAs(lo)
                End If
            ElseIf lo Is Nothing Then
                DbSaveAs.SaveTableDataAs(dlo)
            ElseIf dlo Is Nothing Then
                DbSaveAs.SaveTableDataAs(lo)
            Else
                ' Tables are matched by name; a different name means the active cell lies in
                ' another table than the active database table.
                If dlo.ListObject.Name = lo.Name Then
                    DbSaveAs.SaveTableDataAs(dlo)
                Else
                    DbSaveAs.SaveTableDataAs(lo)
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Exports the active table's query data to a file. When the export succeeds and a file
        ''' name is known, that name is stored on the table and the workbook's table list is saved.
        ''' </summary>
        Friend Shared Function RunFormSaveQueryDataAs() As Boolean
            Dim ws As Excel.Worksheet = CType(Application.ActiveSheet, Excel.Worksheet)
            Dim dlo As DbListObject = DbListObjects.GetActiveDbListObject(ws)
            Dim fileName As String = dlo.SaveAsFileName
            If Not DbSaveAs.SaveQueryDataAs(dlo, fileName) Then
                Return False
            End If
            ' An empty file name leaves the stored name and the workbook data unchanged.
            If Not String.IsNullOrEmpty(fileName) Then
                dlo.SaveAsFileName = fileName
                DbListObjects.SaveInWorkbook(dlo.Workbook)
            End If
            Return False
        End Function

        ''' <summary>
        ''' Each wizard method below differs only in the dialog mode passed to the shared connection
        ''' wizard.
        ''' </summary>
        Friend Shared Function RunConnectionWizard() As Boolean
            Return Forms.DbConnectionWizard.RunConnectionWizard(Application, ConnectDialogMode.ConnectDB)
        End Function

        Friend Shared Function RunPivotConnectionWizard() As Boolean
            Return Forms.DbConnectionWizard.RunConnectionWizard(Application, ConnectDialogMode.ConnectPivotDB)
        End Function

        Friend Shared Function RunConfigureQueryWizard() As Boolean
            Return Forms.DbConnectionWizard.RunConnectionWizard(Application, ConnectDialogMode.ConfigureQuery)
        End Function

        Friend Shared Function RunConfigureQueryListWizard() As Boolean
            Return Forms.DbConnectionWizard.RunConnectionWizard(Application, ConnectDialogMode.ConfigureQueryList)
        End Function

        Friend Shared Function RunPublishWizard() As Boolean
            Return Forms.DbConnectionWizard.RunConnectionWizard(Application, ConnectDialogMode.PublishWizard)
        End Function

        Friend Shared Function RunMergeWizard() As Boolean
            Return Forms.DbConnectionWizard.RunConnectionWizard(Application, ConnectDialogMode.MergeWizard)
        End Function

        Friend Shared Function RunChangeConnectionWizard() As Boolean
            Return Forms.DbConnectionWizard.RunConnectionWizard(Application, ConnectDialogMode.ChangeConnection)
        End Function

        Friend Shared Function RunManageFrameworkWizard() As Boolean
            Return Forms.DbConnectionWizard.RunConnectionWizard(Application, ConnectDialogMode.ManageFramework)
        End Function

        Friend Shared Function RunMakeFrameworkWorkbook() As Boolean
            Return Forms.DbConnectionWizard.RunConnectionWizard(Application, ConnectDialogMode.MakeFrameworkWorkbook)
        End Function

        ''' <summary>
        ''' Picks a launch method from the tool text. A "cmd " prefix runs a command, ".exe" at the
        ''' end or followed by a space starts a program with arguments, ".chm" opens a help file
        ''' found for the current culture, and ".xltx" or ".xlsx" opens a workbook found as a
        ''' localized resource. Other text is ignored. All branches return False.
        ''' </summary>
        Friend Shared Function RunTool(ByVal tool As String) As Boolean

            If String.IsNullOrEmpty(tool) Then
                Return False
            End If

            ' Command and program paths are resolved against the add-in assembly's folder, taken
            ' from its CodeBase URI as a local path.
            If tool.StartsWith("cmd ", StringComparison.OrdinalIgnoreCase) Then
                ' run cmd window
                Dim assemblyUri As Uri = New Uri(Assembly.GetExecutingAssembly.CodeBase)
                Dim startPath As String = Path.GetDirectoryName(assemblyUri.LocalPath)
                Dim message As String = Nothing
                If Not ExecuteHelper.ExecuteCmd(tool, startPath, message) Then
                    MsgBox(tool & vbCr & vbCr & message, MsgBoxStyle.Exclamation)
                End If
            ElseIf _
                tool.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) OrElse
                tool.IndexOf(".exe ", StringComparison.OrdinalIgnoreCase) > 0 Then
                ' run exe files
                Dim assemblyUri As Uri = New Uri(Assembly.GetExecutingAssembly.CodeBase)
                Dim startPath As String = Path.GetDirectoryName(assemblyUri.LocalPath)
                Dim message As String = Nothing
                If Not ExecuteHelper.StartProcess(tool, startPath, message) Then
                    MsgBox(tool & vbCr & vbCr & message, MsgBoxStyle.Exclamation)
                End If
            ElseIf tool.EndsWith(".chm", StringComparison.OrdinalIgnoreCase) Then
                'run help

                Dim assemblyUri As Uri = New Uri(Assembly.GetExecutingAssembly.CodeBase)
                Dim startPath As String = Path.GetDirectoryName(assemblyUri.LocalPath)
                ' AppHelp searches the assembly folder for a help file matching the current UI
                ' culture; an empty result shows a message instead.
                Dim filePath = AppHelp.FindHelpFile(startPath, tool, LocalizationManager.CultureInfo)
                If String.IsNullOrEmpty(filePath) Then
                    MsgBox(GetString("File {0} does not exist", tool),
                           MsgBoxStyle.Exclamation)
                    Return False
                End If
                ' the file to show must be .CHM
                StartProcess(filePath)
            ElseIf tool.EndsWith(".xltx", StringComparison.OrdinalIgnoreCase) OrElse
                tool.EndsWith(".xlsx", StringComparison.OrdinalIgnoreCase) Then
                ' run workbook to create report
                Dim workbookFileName As String = FindResourceFile(tool, LocalizationManager.CultureInfo.TwoLetterISOLanguageName)

                ' open workbook only if it is not open yet
                For Each w As Excel.Workbook In Application.Workbooks
                    ' A workbook whose full path already matches the resource file is not opened
                    ' again.
                    If w.FullName = workbookFileName Then
                        Return False
                    End If
                Next w
                ' Workbooks.Add with a file name creates a new workbook based on that file.
                Application.Workbooks.Add(workbookFileName)
            End If
            Return False
        End Function

        ''' <summary>
        ''' The options are applied again only when the dialog closes with OK, which is also the
        ''' only case that returns True.
        ''' </summary>
        Friend Shared Function RunFormOptions(ByVal startTab As Integer) As Boolean
            Dim wb As Excel.Workbook = Application.ActiveWorkbook

            Using fo As New Forms.FormOptions()
                fo.Application = Application
                If wb IsNot Nothing Then
                    fo.ActiveDbWorkbook = DbApplication.GetDbWorkbook(wb)
                    fo.StartTab = startTab
                End If

                ' Without an active workbook the dialog opens without a workbook and without
                ' choosing a start tab.
                If fo.ShowDialog() = DialogResult.OK Then
                    LoadOptions()
                    Return True
                End If
            End Using

            Return False
        End Function

        Friend Shared Function RunFormTableFormats() As Boolean
            Using fot As New Forms.FormTableFormats()
                fot.Application = Application
                fot.ShowDialog()
            End Using
            Return False
        End Function

        ''' <summary>
        ''' Holds the most recent modeless workbook-info window; each call creates a new window and
        ''' replaces this reference.
        ''' </summary>
        Private Shared formWorkbookInfo As Forms.FormWorkbookInfo = Nothing

        Friend Shared Function RunFormWorkbookInfo() As Boolean
            ' Show instead of ShowDialog leaves the window open alongside Excel.
            formWorkbookInfo = New Forms.FormWorkbookInfo()
            formWorkbookInfo.Application = Application
            formWorkbookInfo.Show() ' this is not dialog - toolbox
            Return False
        End Function

        ''' <summary>
        ''' Starts RegisterProduct.exe from the assembly folder. The product name is passed,
        ''' followed by the assembly's Major.Minor version only when the product is SaveToDB in any
        ''' letter case. Launch errors are shown, and True is returned.
        ''' </summary>
        Friend Shared Function RunFormRegister(ByVal product As String) As Boolean
            ' register product
            Dim fileName As String = "RegisterProduct.exe"
            Dim arguments As String =
                product &
                If(String.Equals(product, "SaveToDB", StringComparison.OrdinalIgnoreCase),
                   " " & GetAssemblyVersion(System.Reflection.Assembly.GetExecutingAssembly()),
                   "")
            Dim startPath As String = ExecuteHelper.GetExecutingAssemblyDirectory()
            Dim message As String = Nothing
            If Not ExecuteHelper.StartProcess(fileName, arguments, startPath, message) Then
                MsgBox(message, MsgBoxStyle.Exclamation)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Runs the command-line registrar with the .reg file only when both files exist next to
        ''' the assembly; otherwise it returns silently, and the launch result is not checked.
        ''' </summary>
        Friend Shared Sub RunAutoRegister()
            Dim startPath As String = ExecuteHelper.GetExecutingAssemblyDirectory()

            Dim registryFileName As String = "savetodb_reg.reg"

            If Not File.Exists(Path.Combine(startPath, registryFileName)) Then
                Return
            End If
            If Not File.Exists(Path.Combine(startPath, "RegisterProductCmd.exe")) Then
                Return
            End If

            ' register product
            Dim fileName As String = "RegisterProductCmd.exe"
            Dim arguments As String = "savetodb " & registryFileName
            Dim message As String = Nothing

            ExecuteHelper.StartProcess(fileName, arguments, startPath, message)
        End Sub

        Friend Shared Function RunFormRate() As Boolean
            Using f As New Forms.FormRate
                f.ShowDialog()
            End Using
            Return False
        End Function

        Friend Shared Function RunFormAbout() As Boolean
            Using f As New Forms.FormAbout()
                f.ShowDialog()
            End Using
            Return False
        End Function

        ''' <summary>
        ''' Opens the localized recommendation e-mail file through the shell and shows a notice when
        ''' no program could open it.
        ''' </summary>
        Friend Shared Function RunFormRecommend() As Boolean

            If Not StartProcess(FindResourceFile("\Resources\savetodb-rec-en.eml", LocalizationManager.CultureInfo.TwoLetterISOLanguageName)) Then
                MsgBox(GetString("Thank you!\r\nUnfortunately e-mail program can't be started automatically.\r\nYou welcome to use your favouite e-mail program started manually."),
                    MsgBoxStyle.Exclamation)
            End If
            Return False
        End Function

        ''' <summary>
        ''' Looks for a localized file. Example: "\Resources\savetodb-rec-en.eml" with language "de"
        ''' drops the leading backslash and strips the title's trailing "en". It then tries
        ''' savetodb-rec-de.eml, savetodb-rec-en.eml and savetodb-rec-.eml, first in the Resources
        ''' folder under the assembly folder, then in the assembly folder itself. The first existing
        ''' path wins, and Nothing means none exists.
        ''' </summary>
        Friend Shared Function FindResourceFile(ByVal fileName As String, ByVal language As String) As String
            If String.IsNullOrEmpty(fileName) Then
                Return Nothing
            End If
            ' The leading backslash is removed so Path.Combine treats the name as relative to the
            ' assembly folder.
            If fileName.StartsWith("\", StringComparison.Ordinal) Then
                fileName = fileName.Substring(1)
            End If
            Dim assemblyUri As Uri = New Uri(Assembly.GetExecutingAssembly.CodeBase)
            Dim startPath As String = Path.GetDirectoryName(assemblyUri.LocalPath)
            ' For a bare file name this folder equals the assembly folder, and the loop below then
            ' searches it only once.
            Dim languageSupported As String = Path.GetDirectoryName(Path.Combine(startPath, fileName))
            Dim fileTitle As String = Path.GetFileNameWithoutExtension(fileName)
            ' The trailing "en" is stripped without regard to case and whether or not it is a
            ' language suffix, so a title such as "Green" becomes "Gre".
            Dim fileTitleWithoutLanguage As String =
                If(
                    fileTitle.EndsWith("en", StringComparison.OrdinalIgnoreCase),
                    fileTitle.Substring(0, fileTitle.Length - 2),
                    fileTitle)
            Dim extension As String = Path.GetExtension(fileName)

            For Each startKey As String In {languageSupported, startPath}
                Dim suffixKey As String
                ' The order is the requested language, then English, then the name with no
                ' language suffix.
                For Each suffixKey In {language, "en", ""}
                    Dim resourceFileName As String = startKey & "\" & fileTitleWithoutLanguage & suffixKey & extension
                    If File.Exists(resourceFileName) Then
                        Return resourceFileName
                    End If
                Next suffixKey
                ' Stops after the first pass when both folders are the same, so no path is checked
                ' twice.
                If startKey = startPath AndAlso languageSupported = startPath Then
                    Exit For
                End If
            Next startKey

            Return Nothing
        End Function
        ''' <summary>
        ''' Opens the file through the shell. Empty names, Win32Exception and FileNotFoundException
        ''' give False; other exceptions propagate to the caller.
        ''' </summary>
        Friend Shared Function StartProcess(fileName As String) As Boolean
            If String.IsNullOrEmpty(fileName) Then
                Return False
            End If

            Try
                Process.Start(fileName)
                Return True
            Catch ex As Win32Exception
            Catch ex As FileNotFoundException
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Only major and minor parts are kept, formatted invariantly as "Major.Minor".
        ''' </summary>
        Friend Shared Function GetAssemblyVersion(asm As Assembly) As String
            Dim asmVersion As Version = asm.GetName().Version
            Return String.Format(CultureInfo.InvariantCulture, "{0}.{1}", asmVersion.Major, asmVersion.Minor)
        End Function

        ''' <summary>
        ''' Finds the table under the active cell, or else the sheet's active database table, and
        ''' switches its task panes on or off. Turning them on resets the parts and clears stored
        ''' command text of selection-change handlers. Pictures and handlers are refreshed only when
        ''' the active cell is inside a table.
        ''' </summary>
        Friend Shared Function ChangeOptionShowTaskPanes(ByVal state As Boolean) As Boolean
            Dim r As Excel.Range = Application.ActiveCell
            Dim wc As ListObjectContext
            Dim dlo As DbListObject
            Dim lo As Excel.ListObject = r.ListObject
            ' For the active-cell case the context comes from the cell, so ShowPictures and the
            ' handlers below see the selected row.
            If lo IsNot Nothing Then
                wc = New ListObjectContext(Application.ActiveCell)
                dlo = wc.DbListObject
            Else
                ' Without a table at the active cell, the context is built from the whole table,
                ' and only the task parts are reset.
                dlo = DbListObjects.GetActiveDbListObject(r.Worksheet)
                If dlo Is Nothing Then
                    Return False ' no object to change
                End If
                wc = New ListObjectContext(dlo.ListObject)
            End If
            If dlo Is Nothing Then
                Return False ' no object to change
            End If

            ' The property is read back after setting, so the branch follows whatever state the
            ' table actually keeps.
            dlo.ShowTaskPanes = state
            If dlo.ShowTaskPanes Then
                TaskPaneManager.ResetListObjectTaskParts(wc)

                ' reset range filtering when parameters are changed
                ' to recover last values
                For Each h As DbHandlerInfo In dlo.Handlers
                    ' Only selection-change handlers have their LastCommandText cleared.
                    If h.EventType = DbHandlerInfo.DbEventType.SelectionChange Then
                        h.LastCommandText = Nothing
                    End If
                Next h

                ' The handlers get True as the second argument, as in WindowResize.
                If lo IsNot Nothing Then
                    ShowPictures(wc)
                    DbHandlers.SelectionChange(wc, True)
                End If
            Else
                TaskPaneManager.CloseListObjectTaskParts(wc)
            End If
            Return False ' ribbon is not changed on taskpane state alteration
        End Function

        ''' <summary>
        ''' Shows or hides the editor for the active cell according to the option just changed.
        ''' </summary>
        Friend Shared Function ChangeOptionShowCellEditor() As Boolean
            If TableViews.DvOptions.ShowCellEditor Then
                Dim r As Excel.Range = Application.ActiveCell
                ShowCellEditor(r)
            Else
                TaskPaneManager.HideCellEditor()
            End If
            Return False ' ribbon is not changed on taskpane state alteration
        End Function

#End Region

        ''' <summary>
        ''' Returns the table under the active cell, else the sheet's first table, or Nothing when
        ''' the sheet has none. Unlike other lookups here, it takes the first table even when there
        ''' are several.
        ''' </summary>
        Private Shared Function GetActiveListObject() As Excel.ListObject
            Dim lo As Excel.ListObject = Application.ActiveCell.ListObject
            If lo IsNot Nothing Then
                Return lo
            End If
            Dim ws As Excel.Worksheet = CType(Application.ActiveSheet, Excel.Worksheet)
            If ws.ListObjects.Count = 0 Then
                Return Nothing
            End If
            lo = ws.ListObjects(1)
            Return lo
        End Function
        ''' <summary>
        ''' A cursor row of 0 counts as unset; only then, and only for a single active cell, is it
        ''' set from the active cell's table row.
        ''' </summary>
        Friend Shared Sub CheckActiveCellCursor(ByVal lo As Excel.ListObject)
            Dim dlo As DbListObject = DbListObjects.GetDbListObject(lo)
            If dlo.CursorRow <> 0 Then
                Return
            End If
            Dim application As Excel.Application = lo.Application
            ' The context comes from the application's active cell, not from lo.
            Dim co As ListObjectContext = New ListObjectContext(application.ActiveCell)
            If Not co.IsOneCell Then
                Return
            End If

            dlo.UpdateCursorRow(co.ListObjectCellRow)
        End Sub
        ''' <summary>
        ''' Asks for a cell and builds a label-and-value form for each column of the table, from the
        ''' cursor row. Each value cell is named field_&lt;table&gt;_&lt;column&gt;, the format
        ''' ChangeFields reads back. The prompt repeats until the chosen area is clear of tables,
        ''' and cancelling returns False. Existing field names are skipped, and the two form columns
        ''' are auto-fitted.
        ''' </summary>
        Friend Shared Function RunAddFormFields() As Boolean
            Dim lo As Excel.ListObject = GetActiveListObject()
            If lo Is Nothing Then
                Return False
            End If
            CheckActiveCellCursor(lo)
            Dim ws As Excel.Worksheet = CType(lo.Parent, Excel.Worksheet)
            Dim app As Excel.Application = lo.Application
            ' The default answer is on the header row, two empty columns to the right of the
            ' table: a three-column table starting at A1 proposes F1.
            Dim address As String = CType(lo.Range.Cells(1, 1), Excel.Range).Offset(0, lo.ListColumns.Count + 2).Address
            Dim insertRange As Excel.Range = Nothing
            ' Loops until a cell whose surrounding area is free of tables is chosen; each retry
            ' proposes the last address entered.
            While insertRange Is Nothing
                Dim o As Object =
                    app.InputBox(GetString("Select a cell to insert table fields"), Type:=8,
                        Default:=address)
                ' InputBox with Type 8 returns a Range for a cell reference and False on cancel,
                ' so any non-reference answer ends the command.
                If Not IsReference(o) Then
                    Return False
                End If

                insertRange = CType(o, Excel.Range)
                address = insertRange.Address
                ' The checked area starts one row above and one column left of the chosen cell,
                ' clamped at row and column 1. It extends as many rows down as the table has
                ' columns and two columns right. It is rejected when its ListObject property is
                ' not Nothing.
                Dim excludedRange As Excel.Range =
                    ws.Range(
                        insertRange.Offset(If(insertRange.Row = 1, 0, -1), If(insertRange.Column = 1, 0, -1)),
                        insertRange.Offset(lo.ListColumns.Count, 2))
                If excludedRange.ListObject IsNot Nothing Then
                    MsgBox(GetString("Select a region that not intersects with any table."), MsgBoxStyle.Critical)
                    insertRange = Nothing
                Else
                    insertRange = CType(insertRange.Cells(1, 1), Excel.Range)
                End If
            End While
            ' A cursor row below 1 is set to the first data row, both here and in the wrapper.
            Dim dlo As DbListObject = DbListObjects.GetDbListObject(lo)
            Dim headerTranslations As IDictionary(Of String, String) = dlo.HeaderTranslations
            Dim cursorRow As Integer = dlo.CursorRow
            If cursorRow < 1 Then
                cursorRow = 1
                dlo.UpdateCursorRow(1)
            End If
            ' Names already on the sheet are loaded case-insensitively so that existing fields are
            ' not added again.
            Dim fieldNames As IList(Of String) = DbNamedCells.GetListObjectFieldCellNames(lo)
            Dim names As HashSet(Of String) = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each fieldName As String In fieldNames
                names.Add(fieldName)
            Next fieldName
            Dim values(,) As Object
            ' A single cell's Value is a scalar, not an array, so a 0-based two-by-two array is
            ' built and only element (1, 1) is filled. It takes the table's first data row,
            ' whatever the cursor row is.
            If lo.ListColumns.Count = 1 Then
                values = New Object(1, 1) {}
                values(1, 1) = CType(lo.Range.Cells(2, 1), Excel.Range).Value
            ElseIf lo.DataBodyRange IsNot Nothing Then
                ' For several columns the cursor row's values come back as a 1-based one-row
                ' array.
                values = CType(CType(lo.DataBodyRange.Rows(cursorRow), Excel.Range).Value, Object(,))
            Else
                ' An empty table has no data body, so the row under the header is read instead.
                values = CType(CType(lo.Range.Rows(2), Excel.Range).Value, Object(,))
            End If
            Dim index As Integer = 0
            Dim loName As String = lo.Name
            ' Despite their names, top holds the chosen column and left the chosen row; labels go
            ' in column top and values in column top + 1.
            Dim top As Integer = insertRange.Column
            Dim left As Integer = insertRange.Row
            For Each lc As Excel.ListColumn In lo.ListColumns
                index += 1
                ' A leading row-number column gets no form field; index still counts it, so values
                ' stay aligned with columns.
                If index = 1 AndAlso ListObjectExtensions.HasRowNumbers(lo) Then
                    Continue For
                End If
                Dim translatedName As String = Nothing
                If Not headerTranslations.TryGetValue(lc.Name, translatedName) Then
                    translatedName = lc.Name
                End If
                ' Spaces are removed from the translated caption so the name is valid and matches
                ' what ChangeFields reads.
                translatedName = translatedName.Replace(" ", "")

                Dim val As String = "field_" & loName & "_" & translatedName

                ' A field whose name already exists is skipped, and no row is used for it.
                If names.Contains(val) Then
                    Continue For
                End If
                names.Add(val)

                Try
                    ' find empty cell to place value and name
                    Dim valueCell As Excel.Range = CType(ws.Cells(left, top + 1), Excel.Range)
                    ' The value cell moves down past any cells that already carry a name, so
                    ' existing fields are not overwritten.
                    While DbNamedCells.GetCellNames(valueCell).Count > 0
                        left += 1
                        valueCell = CType(ws.Cells(left, top + 1), Excel.Range)
                    End While
                    ' The label shows the column's real name, not the translated one used in the
                    ' defined name.
                    Dim nameCell As Excel.Range = CType(ws.Cells(left, top + 0), Excel.Range)
                    nameCell.Value = lc.Name
                    valueCell.Value = values(1, index)
                    ws.Names.Add(val, valueCell, Type.Missing, Type.Missing, Type.Missing,
                        Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                        Type.Missing, Type.Missing)
                Catch ex As COMException
                    ' skip failed names
                End Try
                ' The row advances after every attempted field, including ones that failed with a
                ' COMException.
                left += 1
            Next lc
            Dim wb As Excel.Workbook = CType(ws.Parent, Excel.Workbook)
            ' The workbook's cached named-cell data is cleared after the new names are added.
            DbNamedCells.ClearWorkbookData(wb)
            ' fit the columns
            For count As Integer = 0 To 1
                ' Auto-fit is applied to the label and value columns in turn.
                Dim r As Excel.Range = CType(ws.Columns(top + count), Excel.Range)
                r.AutoFit()
                ' Auto-fitting long values could make a column very wide, so its width is capped
                ' at 500.
                If CDbl(r.ColumnWidth) > 500 Then
                    r.ColumnWidth = 500
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' Removes the table's field cells; with no return statement, the function yields False.
        ''' </summary>
        Friend Shared Function RunRemoveFormFields() As Boolean
            Dim lo As Excel.ListObject = GetActiveListObject()
            If lo Is Nothing Then
                Return False
            End If
            DbNamedCells.DeleteTableFields(lo)
        End Function

        ''' <summary>
        ''' Cleans the active workbook's named cells and, with no return statement, yields False.
        ''' </summary>
        Friend Shared Function RunCleanNamedCells() As Boolean
            Dim wb As Excel.Workbook = Application.ActiveWorkbook
            DbNamedCells.CleanNamedCells(wb)
        End Function

        ''' <summary>
        ''' The cursor row is initialised from the active cell if unset, then the cursor is added at
        ''' that row and the wrapper looks up its cursor cell again.
        ''' </summary>
        Friend Shared Function RunAddTableCursor() As Boolean
            Dim lo As Excel.ListObject = GetActiveListObject()
            If lo Is Nothing Then
                Return False
            End If
            CheckActiveCellCursor(lo)
            Dim dlo As DbListObject = DbListObjects.GetDbListObject(lo)
            DbCursor.AddTableCursor(lo, dlo.CursorRow)
            ' After adding or removing a cursor, FindCursorCell updates the wrapper's cursor cell.
            dlo.FindCursorCell()
            Return False
        End Function

        Friend Shared Function RunRemoveTableCursor() As Boolean
            Dim lo As Excel.ListObject = GetActiveListObject()
            If lo Is Nothing Then
                Return False
            End If
            DbCursor.RemoveTableCursor(lo)
            Dim dlo As DbListObject = DbListObjects.GetDbListObject(lo)
            dlo.FindCursorCell()
            Return False
        End Function

        ''' <summary>
        ''' Only ordinary worksheets are processed; chart sheets and other sheet types return False.
        ''' </summary>
        Friend Shared Function RunCleanPivotItems() As Boolean
            Dim o As Object = Application.ActiveSheet
            If o Is Nothing OrElse
                GetSheetType(o) <> Excel.XlSheetType.xlWorksheet Then
                Return False
            End If

            Dim ws As Excel.Worksheet = CType(o, Excel.Worksheet)
            Return dbPivotTable.CleanPivotItems(ws)
        End Function

        ' Delegated procedure
        Friend Shared Sub CleanDataSheets(ByVal wb As Excel.Workbook)
            ' When "SaveToDB_Data" sheet is deleted or sheet is deleted with "SaveToDB_Data" sheet
            DbChangeCache.AddInRemoved(wb)
            ' Installed in Startup as the Options form's CleanDataSheets delegate. It resets the
            ' change cache and the table list for the workbook, then writes the emptied table list
            ' back into the workbook.
            DbListObjects.AddInRemoved(wb)
            DbListObjects.SaveInWorkbook(wb)
        End Sub

    End Class
End Namespace
