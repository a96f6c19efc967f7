' Exposes table operations to COM callers, such as macros, through IAddInUtilities; with
' ClassInterfaceType.None, callers reach these members only through that interface. Each method
' resolves its target (the given object, or the active sheet or workbook when none is given) and
' passes it to DbDataTable, DbListObjects or DbApp. The ribbon is refreshed only after the
' operation reports success, so a False result leaves the ribbon as it was. Load methods first run
' CheckAndSaveChanges unless IgnoreChanges is set, then reload the query, and stop at the first
' step that fails.
Imports System.Runtime.InteropServices
Imports SaveToDB
Imports Excel = Microsoft.Office.Interop.Excel

Namespace SaveToDB
<Guid("CF0170F1-310E-421F-87DF-C177753EEDD6"), _
ComVisible(True), ClassInterface(ClassInterfaceType.None)> _
Public Class AddInUtilities
    Implements IAddInUtilities

    ''' <summary>
    ''' Resolves the DbListObject to act on: with no ListObject it takes the active table of the
    ''' active sheet, otherwise it looks up the given one; the result can be Nothing, so every
    ''' caller checks it.
    ''' </summary>
    Private Shared Function GetDbListObject(ByVal lo As Excel.ListObject) As DbListObject
        Dim sd As DbListObject = Nothing

        If lo Is Nothing Then
            Dim ws As Excel.Worksheet = ExcelApp.DbApp.Application.ActiveSheet
            sd = DbListObjects.GetActiveDbListObject(ws)
        Else
            sd = DbListObjects.GetDbListObject(lo)
        End If

        Return sd

    End Function

    Public Sub Save(Optional ByVal ListObject As Microsoft.Office.Interop.Excel.ListObject = Nothing) Implements IAddInUtilities.Save
        Dim sd As DbListObject = GetDbListObject(ListObject)

        ' No resolvable table makes the call a silent no-op.
        If sd Is Nothing Then Exit Sub

        If DbDataTable.SaveChanges(sd, True, False) Then
            DbExcelEvents.DbRibbonUpdate.UpdateRibbon()
        End If

    End Sub

    Public Sub SavePivotTable(ByVal PivotTable As Microsoft.Office.Interop.Excel.PivotTable) Implements IAddInUtilities.SavePivotTable
        If PivotTable Is Nothing Then Exit Sub

        Dim sd As DbListObject = DbListObjects.GetDbListObject(PivotTable)

        If DbDataTable.SaveChanges(sd, True, False) Then
            DbExcelEvents.DbRibbonUpdate.UpdateRibbon()
        End If
    End Sub

    ''' <summary>
    ''' Without a table the whole operation goes to DbApp.DbSaveByMerge; with a table SaveChanges is
    ''' called with its two flags reversed from Save.
    ''' </summary>
    Public Sub SaveByMerge(Optional ByVal ListObject As Microsoft.Office.Interop.Excel.ListObject = Nothing) Implements IAddInUtilities.SaveByMerge
        If ListObject Is Nothing Then
            If Not ExcelApp.DbApp.DbSaveByMerge() Then Exit Sub
        Else
            Dim sd As DbListObject = DbListObjects.GetDbListObject(ListObject)

            If Not DbDataTable.SaveChanges(sd, False, True) Then Exit Sub
        End If

        DbExcelEvents.DbRibbonUpdate.UpdateRibbon()

    End Sub

    Public Sub SaveAllSheetTables(Optional ByVal Worksheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing) Implements IAddInUtilities.SaveAllSheetTables
        ' The worksheet goes through as given, Nothing included, so DbSaveSheet chooses the sheet
        ' to use.
        If Not ExcelApp.DbApp.DbSaveSheet(Worksheet) Then Exit Sub

        DbExcelEvents.DbRibbonUpdate.UpdateRibbon()
    End Sub

    Public Sub SaveAllWorkbookTables(Optional ByVal Workbook As Microsoft.Office.Interop.Excel.Workbook = Nothing, _
                     Optional ByVal UseWizard As Boolean = True) Implements IAddInUtilities.SaveAllWorkbookTables
        ' With the wizard the form gets the workbook as given, possibly Nothing; only the direct
        ' path below defaults it to the active workbook.
        If UseWizard Then
            If Not ExcelApp.DbApp.RunFormSaveAll(Workbook) Then Exit Sub
        Else
            If Workbook Is Nothing Then Workbook = ExcelApp.DbApp.Application.ActiveWorkbook

            For Each sd As DbListObject In DbListObjects.GetListObjects(Workbook)
                ' Only editable tables are saved; the first failed save ends the loop and skips
                ' the ribbon refresh, while tables already saved stay saved.
                If sd.IsEditable Then
                    If Not DbDataTable.SaveChanges(sd, True, False) Then Exit Sub
                End If
            Next
        End If

        DbExcelEvents.DbRibbonUpdate.UpdateRibbon()

    End Sub

    Public Sub Load(Optional ByVal ListObject As Microsoft.Office.Interop.Excel.ListObject = Nothing, Optional ByVal ReloadMetadata As Boolean = False, Optional ByVal IgnoreChanges As Boolean = False) Implements IAddInUtilities.Load
        Dim sd As DbListObject = Nothing

        ' Same resolution as GetDbListObject, but the result is not checked for Nothing before the
        ' calls below.
        If ListObject Is Nothing Then
            Dim ws As Excel.Worksheet = ExcelApp.DbApp.Application.ActiveSheet
            sd = DbListObjects.GetActiveDbListObject(ws)
        Else
            sd = DbListObjects.GetDbListObject(ListObject)
        End If

        ' A False result from the pending-change check stops here, so the reload below does not
        ' run.
        If Not IgnoreChanges AndAlso Not DbDataTable.CheckAndSaveChanges(sd) Then Exit Sub

        If Not DbDataTable.ReloadQuery(sd, ReloadMetadata, False) Then Exit Sub

        DbExcelEvents.DbRibbonUpdate.UpdateRibbon()
    End Sub

    Public Sub LoadPivotTable(ByVal PivotTable As Microsoft.Office.Interop.Excel.PivotTable, Optional ByVal ReloadMetadata As Boolean = False, Optional ByVal IgnoreChanges As Boolean = False) Implements IAddInUtilities.LoadPivotTable
        If PivotTable Is Nothing Then Exit Sub

        Dim sd As DbListObject = DbListObjects.GetDbListObject(PivotTable)

        If Not IgnoreChanges AndAlso Not DbDataTable.CheckAndSaveChanges(sd) Then Exit Sub

        If Not DbDataTable.ReloadQuery(sd, ReloadMetadata, False) Then Exit Sub

        DbExcelEvents.DbRibbonUpdate.UpdateRibbon()

    End Sub

    Public Sub LoadAllSheetTables(Optional ByVal Worksheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing, Optional ByVal ReloadMetadata As Boolean = False, Optional ByVal IgnoreChanges As Boolean = False) Implements IAddInUtilities.LoadAllSheetTables
        If Worksheet Is Nothing Then Worksheet = ExcelApp.DbApp.Application.ActiveSheet

        ' Tables are processed in order, each checked and then reloaded; a failure stops the loop
        ' with earlier tables already reloaded and the ribbon not refreshed.
        For Each sd As DbListObject In DbListObjects.GetListObjects(Worksheet)
            If Not IgnoreChanges AndAlso Not DbDataTable.CheckAndSaveChanges(sd) Then Exit Sub

            If Not DbDataTable.ReloadQuery(sd, ReloadMetadata, False) Then Exit Sub
        Next

        DbExcelEvents.DbRibbonUpdate.UpdateRibbon()
    End Sub

    Public Sub LoadAllWorkbookTables(Optional ByVal Workbook As Microsoft.Office.Interop.Excel.Workbook = Nothing, Optional ByVal ReloadMetadata As Boolean = False, Optional ByVal IgnoreChanges As Boolean = False, Optional ByVal UseWizard As Boolean = True) Implements IAddInUtilities.LoadAllWorkbookTables
        If UseWizard Then
            If Not ExcelApp.DbApp.RunFormLoadAll(Workbook) Then Exit Sub
        Else
            If Workbook Is Nothing Then Workbook = ExcelApp.DbApp.Application.ActiveWorkbook

            ' Same per-table sequence as LoadAllSheetTables, applied to every table the workbook
            ' lookup returns.
            For Each sd As DbListObject In DbListObjects.GetListObjects(Workbook)
                If Not IgnoreChanges AndAlso Not DbDataTable.CheckAndSaveChanges(sd) Then Exit Sub

                If Not DbDataTable.ReloadQuery(sd, ReloadMetadata, False) Then Exit Sub
            Next
        End If

        DbExcelEvents.DbRibbonUpdate.UpdateRibbon()
    End Sub

    Public Sub RebuildCommandTextFromNamedCells(Optional ByVal Worksheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing) Implements IAddInUtilities.RebuildCommandTextFromNamedCells
        If Worksheet Is Nothing Then Worksheet = ExcelApp.DbApp.Application.ActiveSheet
        If Not DbDataTable.ReloadAllParameterQueries(Worksheet) Then Exit Sub

        DbExcelEvents.DbRibbonUpdate.UpdateRibbon()

    End Sub

    Public Sub RunCmd(ByVal command As String) Implements IAddInUtilities.RunCmd
        Dim Workbook As Excel.Workbook = ExcelApp.DbApp.Application.ActiveWorkbook
        Dim workingDirectory As String = Nothing
        ' The working directory is the active workbook's folder, or Nothing when no workbook is
        ' open.
        If Not Workbook Is Nothing Then workingDirectory = Workbook.Path

        Dim output As String = Nothing

        If Not Galtario.Core.ExecuteHelper.ExecuteCmd(command, workingDirectory, output) Then
            ' On failure the message shows the command, a blank line, then the captured output.
            MsgBox(command + ControlChars.Cr + ControlChars.Cr + output, MsgBoxStyle.Exclamation)
        End If
    End Sub

    Public Sub CopyAndInsertRows(Optional ByVal Range As Microsoft.Office.Interop.Excel.Range = Nothing) Implements IAddInUtilities.CopyAndInsertRows
        Dim app As Excel.Application = TableViews.DvExcelEvents.DvRibbonUpdate.Application

        ' Without a range the current selection is used; this method relies on the TableViews
        ' application and ribbon, not the Db ones.
        If Range Is Nothing Then Range = app.Selection

        TableViews.DvApp.CopyAndInsertRows(Range)

        TableViews.DvExcelEvents.DvRibbonUpdate.UpdateRibbon()

    End Sub

    Public Sub ActivateTab() Implements IAddInUtilities.ActivateTab
        DbExcelEvents.DbRibbonUpdate.ActivateTab()
    End Sub

    Public Sub MoveFirst(Optional ByVal ListObject As Microsoft.Office.Interop.Excel.ListObject = Nothing) Implements IAddInUtilities.MoveFirst
        Dim sd As DbListObject = GetDbListObject(ListObject)

        If sd Is Nothing Then Exit Sub

        ' Row 1 is the first data row of the table.
        If Not sd.UpdateCursorRow(1) Then Exit Sub

        DbExcelEvents.DbRibbonUpdate.UpdateRibbon()

    End Sub

    Public Sub MoveLast(Optional ByVal ListObject As Microsoft.Office.Interop.Excel.ListObject = Nothing) Implements IAddInUtilities.MoveLast
        Dim sd As DbListObject = GetDbListObject(ListObject)

        If sd Is Nothing Then Exit Sub

        ' An empty table has no DataBodyRange, so there is no last row to move to.
        If sd.ListObject.DataBodyRange Is Nothing Then Exit Sub

        ' The last row index equals the row count, e.g. 10 data rows move the cursor to row 10.
        If Not sd.UpdateCursorRow(sd.ListObject.ListRows.Count) Then Exit Sub

        DbExcelEvents.DbRibbonUpdate.UpdateRibbon()
    End Sub

    Public Function MoveNext(Optional ByVal ListObject As Microsoft.Office.Interop.Excel.ListObject = Nothing) As Boolean Implements IAddInUtilities.MoveNext
        Dim sd As DbListObject = GetDbListObject(ListObject)

        ' Exit Function returns the default False.
        If sd Is Nothing Then Exit Function

        ' The target row is not range-checked here: UpdateCursorRow leaves the cursor where it is
        ' outside the table. It returns True only when the move reloaded detail tables through the
        ' cursor fields (the ribbon is refreshed then), so the cursor row tells whether it moved.
        Dim row As Integer = sd.CursorRow
        If sd.UpdateCursorRow(row + 1) Then DbExcelEvents.DbRibbonUpdate.UpdateRibbon()

        ' Example: cursor at 5 and the move reaching 6 returns True; at the last row the cursor
        ' stays at 5 and False is returned.
        Return sd.CursorRow <> row
    End Function

    Public Function MovePrevious(Optional ByVal ListObject As Microsoft.Office.Interop.Excel.ListObject = Nothing) As Boolean Implements IAddInUtilities.MovePrevious
        Dim sd As DbListObject = GetDbListObject(ListObject)

        If sd Is Nothing Then Exit Function

        Dim row As Integer = sd.CursorRow
        ' Mirrors MoveNext: at row 1 the target 0 lies outside the table, so the cursor stays and
        ' False is returned.
        If sd.UpdateCursorRow(row - 1) Then DbExcelEvents.DbRibbonUpdate.UpdateRibbon()

        Return sd.CursorRow <> row
    End Function
End Class
End Namespace
