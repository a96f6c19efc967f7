' Routes Excel workbook, sheet and window events to the matching ExcelApp.DbApp handlers and
' refreshes the add-in ribbon through DbRibbonUpdate. Most handlers forward the event arguments
' and call UpdateRibbon only when the DbApp call returns True. Startup stores the ribbon in a
' shared field, then subscribes the handlers: most to the shared event wrapper, and the
' double-click and right-click handlers to the ribbon's Application object. Shutdown removes the
' same subscriptions, so Startup must run first and the stored ribbon must still be set.
' SheetChange holds the real logic: it sorts a change by its shape and by whether it lies in a
' table before choosing a DbApp call.
Imports Microsoft.Office.Interop
Imports Office = Microsoft.Office.Core
Imports Galtario.ConnectionWizard
Imports Galtario.Data
Imports SaveToDB.Utils
Imports SaveToDB.ExcelApp.DbWorksheet
Imports SaveToDB.ExcelApp.DbQueryTable
Imports SaveToDB.TableLayout

Namespace SaveToDB.DbExcelEvents
    Friend NotInheritable Class DbExcelEvents
        ''' <summary>
        ''' Set by Startup and never cleared. SheetChange reads its button states, and Startup and
        ''' Shutdown read its Application, so it must be set before any of these run.
        ''' </summary>
        Private Shared MyRibbon As RibbonSaveToDB = Nothing

        ''' <summary>
        ''' The class has only shared members, and the private constructor keeps it from being
        ''' instantiated.
        ''' </summary>
        Private Sub New()
        End Sub

#Region " Excel Events "
        ' Reacts of DoubleClick on Cells, Adds Child Rows in Tables created with the Dabase Model
        Private Shared Sub Application_SheetBeforeDoubleClick(ByVal Sh As Object, ByVal Target As Excel.Range, ByRef Cancel As Boolean)
            ' If an earlier handler already cancelled the double-click, DbApp is not asked to act
            ' on it.
            If Cancel Then
                Return
            End If

            ' Cancel goes ByRef, so DbApp can suppress Excel's default edit-in-cell. The Boolean
            ' result decides whether the ribbon is refreshed.
            If ExcelApp.DbApp.DoubleClick(Target, Cancel) Then
                DbRibbonUpdate.UpdateRibbon()
            End If
        End Sub


        ' Reacts on the Execution of a Ribbon with ID contextMenuButton
        Private Shared Sub ContextMenuButton_Click(ByVal Ctrl As Office.CommandBarButton, ByRef CancelDefault As Boolean)
            ' CancelDefault goes ByRef so DbApp can stop the button's built-in action. A True
            ' result means ribbon state may have changed.
            If ExcelApp.DbApp.ContextMenuClick(Ctrl, CancelDefault) Then
                DbRibbonUpdate.UpdateRibbon()
            End If
        End Sub


        ' The context menu items of the table's handlers run ContextMenuButton_Click.
        Private Shared Sub Application_SheetBeforeRightClick(ByVal Sh As Object, ByVal Target As Excel.Range, ByRef Cancel As Boolean)
            ' The ribbon is not refreshed here. A refresh can happen only later, when a menu item
            ' that DbApp added fires ContextMenuButton_Click.
            ExcelApp.DbApp.RightClick(Sh, Target, Cancel, AddressOf ContextMenuButton_Click)
        End Sub

        ' Data Table Header Sorting 
        Private Shared Sub ExcelEvent_SheetSelectionChange(ByVal sender As Object, ByVal e As Galtario.ExcelEvents.SheetSelectionChangeEventArgs)
            ' True refreshes both the main ribbon and the table-view ribbon. Otherwise only the
            ' lighter, selection-dependent update runs with the sheet and the selected range.
            If ExcelApp.DbApp.SheetSelectionChange(e.Target) Then
                DbRibbonUpdate.UpdateRibbon()
                TableViews.DvExcelEvents.DvRibbonUpdate.UpdateRibbon()
            Else
                DbRibbonUpdate.UpdateRibbonOnSelectionChange(e.Worksheet, e.Target)
            End If
        End Sub

        ' Reacts on PivotTable LayoutUpdates
        Private Shared Sub ExcelEvent_SheetPivotTableUpdate(ByVal sender As Object, ByVal e As Galtario.ExcelEvents.SheetPivotTableUpdateEventArgs)
            ' Passes the sheet and the pivot table to DbApp. The ribbon is refreshed only on a
            ' True result.
            If ExcelApp.DbApp.SheetPivotTableUpdate(e.Sh, e.Target) Then
                DbRibbonUpdate.UpdateRibbon()
            End If
        End Sub

        ''' <summary>
        ''' The branches are checked in order and only the first match runs. A change covering whole
        ''' rows is handled first, then whole columns, then sheets without tables, then cells
        ''' outside a table, and last changes inside a table.
        ''' </summary>
        Private Shared Sub ExcelEvent_SheetChange(ByVal sender As Object, ByVal e As Galtario.ExcelEvents.SheetChangeEventArgs)
            Dim Target = e.Target
            ' With no changed range there is nothing to classify.
            If Target Is Nothing Then Return

            Dim Sh As Excel.Worksheet
            Dim LO As Excel.ListObject
            ' A COM failure while reading the sheet or the range's table ends handling silently,
            ' so Sh is always set past this point.
            Try
                Sh = e.Sh
                LO = Target.ListObject
            Catch ex As Runtime.InteropServices.COMException
                Return
            End Try

            ' Deleting rows 5:6 gives a Target as wide as the sheet, so it lands here. A change to
            ' the whole sheet also lands here, never in the column branch below.
            If Target.Columns.Count = Sh.Columns.Count Then
                ' Changed Row(s) may result in Inserted or Deleted Row(s)
                If ExcelApp.DbApp.SheetChangeRowAddDelete(Target) Then
                    DbRibbonUpdate.UpdateRibbon(Sh)
                End If
            ElseIf Target.Rows.Count = Sh.Rows.Count Then
                ' Changed Column(s) may result in added or deleted Table Column(s)
                If ExcelApp.DbApp.CheckListObjectListChanges(Sh) Then
                    DbRibbonUpdate.UpdateRibbon(Sh)
                End If
            ElseIf Sh.ListObjects.Count = 0 Then
                ' No Table -> Maybe DataSource PivotTable created
                If ExcelApp.DbApp.SheetChangePivotTable(Sh, Target) Then
                    ' A True result means DbApp took the change as a pivot-table source, so the
                    ' table re-scan and ribbon refresh below are skipped.
                    Return
                End If
                ' The tables are re-scanned only while the load button is enabled. Unlike the
                ' column branch, the scan's result is ignored and the ribbon is always refreshed.
                If MyRibbon.ButtonDbLoad.Enabled Then
                    ExcelApp.DbApp.CheckListObjectListChanges(Sh)
                    DbRibbonUpdate.UpdateRibbon(Sh)
                End If
            ElseIf LO Is Nothing Then
                ' Cell Value Changed
                If ExcelApp.DbApp.SheetChangeNonListObjectCell(Target) Then
                    ' Reached only when the sheet has at least one table but the changed range is
                    ' outside every table.
                    DbRibbonUpdate.UpdateRibbon(Sh)
                End If
            Else
                ' rng covers the whole table, from header through any totals row. A change
                ' matching only its top-left cell does nothing, and so does a change starting on
                ' the header row (Target.Row = rng.Row).
                Dim rng = LO.Range
                ' Addresses are compared as strings, so this matches only a change covering
                ' exactly the whole table.
                If rng.Address = Target.Address Then
                    ' If we Update a Table, this event runs after the Ribbon Updating, so we need to revert the Loading Setup
                    If Not MyRibbon.ButtonDbLoadTable.Enabled Then
                        ' Refreshes the ribbon only while the load-table button is disabled, so
                        ' the ribbon leaves the loading state it was left in.
                        DbRibbonUpdate.UpdateRibbon(Sh)
                    End If
                ElseIf CType(rng.Cells(1, 1), Excel.Range).Address = Target.Address Then
                    ' Pasted the 1st Formula Cell -> do nothing
                ElseIf Target.Row = rng.Row Then
                Else
                    ' A change spanning every table column is treated as added or deleted table
                    ' rows. For a table in B2:E10, deleting row 5 inside it gives Target B5:E5:
                    ' four columns against four, so it comes here. The result is ignored and the
                    ' ribbon is not refreshed.
                    If Target.Columns.Count = rng.Columns.Count Then
                        ' One or more Table Rows deleted
                        ExcelApp.DbApp.SheetChangeRowAddDelete(Target)
                    Else
                        ' A table with no data rows has no cells for DbApp to process.
                        If LO.DataBodyRange Is Nothing Then Return
                        Try
                            ' HasFormula returns Null when only some cells hold formulas.
                            ' Converting that to Boolean raises InvalidCastException, which is
                            ' caught so that a mixed range goes on as an ordinary edit.
                            If Target.HasFormula Then
                                ' A formula filled down at least as many rows as the data body is
                                ' taken as a column formula, not a cell edit. With a 9-row body, a
                                ' 9-row fill returns here but a 3-row fill goes on.
                                If Target.Rows.Count >= LO.DataBodyRange.Rows.Count Then Return
                            End If
                        Catch ex As InvalidCastException
                        End Try
                        If LO.ShowTotals Then
                            ' Only Target's first row is compared, so an edit starting on the
                            ' totals row is ignored.
                            If LO.TotalsRowRange.Row = Target.Row Then Return
                        End If
                        ' LastRow in the List Object
                        ExcelApp.DbApp.SheetChangeListObjectCells(LO, Target)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Only names are passed, because the deleted sheet objects no longer exist when this runs.
        ''' </summary>
        Private Shared Sub ExcelEvent_SheetDelete(ByVal sender As Object, ByVal e As Galtario.ExcelEvents.SheetDeleteEventArgs)
            ExcelApp.DbApp.SheetDelete(e.Workbook, e.DeletedSheetNames)
        End Sub

        Private Shared Sub ExcelEvent_SheetRename(ByVal sender As Object, ByVal e As Galtario.ExcelEvents.SheetRenameEventArgs)
            ' Passes both the old and new sheet names along with the workbook.
            ExcelApp.DbApp.SheetRename(e.Workbook, e.SourceSheetName, e.NewSheetName)
        End Sub

        ' Reacts on a single or multiple Sheet Copy into the same Workbook
        '
        Private Shared Sub ExcelEvent_SheetCopy(ByVal sender As Object, ByVal e As Galtario.ExcelEvents.SheetCopyEventArgs)
            ' Passes the names of the new copies, not sheet objects.
            ExcelApp.DbApp.SheetCopy(e.Workbook, e.NewSheetNames)
        End Sub

        ' Reacts on a single or multiple Sheet Copy into different Workbooks
        '
        Private Shared Sub ExcelEvent_SheetCrossCopy(ByVal sender As Object, ByVal e As Galtario.ExcelEvents.SheetCrossCopyEventArgs)
            ' Unlike SheetCopy, this also passes the source workbook object along with the new
            ' sheet names.
            ExcelApp.DbApp.SheetCrossCopy(e.Workbook, e.NewSheetNames, e.SourceWorkbook)
        End Sub

        ' Reacts on a single or multiple Sheet CrossMove = Move into a different Workbook
        '
        Private Shared Sub ExcelEvent_SheetCrossMove(ByVal sender As Object, ByVal e As Galtario.ExcelEvents.SheetCrossMoveEventArgs)
            ' The source side is given by the workbook name and sheet names, not by objects.
            ExcelApp.DbApp.SheetCrossMove(e.Workbook, e.NewSheetNames, e.SourceWorkbookName, e.SourceSheetNames)
        End Sub

        Private Shared Sub ExcelEvent_SheetActivate(ByVal sender As Object, ByVal e As Galtario.ExcelEvents.SheetActivateEventArgs)
            ' DbApp handles the activated sheet before the ribbon refresh, so the refresh runs
            ' after DbApp's handling.
            ExcelApp.DbApp.SheetActivate(e.Sh)
            DbRibbonUpdate.UpdateRibbon()
        End Sub

        Private Shared Sub ExcelEvent_SheetDeactivate(ByVal sender As Object, ByVal e As Galtario.ExcelEvents.SheetDeactivateEventArgs)
            ' There is no ribbon refresh here. The handler for the sheet activated next does the
            ' refresh.
            ExcelApp.DbApp.SheetDeactivate(e.Sh)
        End Sub

        Private Shared Sub ExcelEvent_WindowActivate(ByVal sender As Object, ByVal e As Galtario.ExcelEvents.WindowActivateEventArgs)
            ' Only the ribbon is refreshed. DbApp is not told about window activation.
            DbRibbonUpdate.UpdateRibbon()
        End Sub

        Private Shared Sub ExcelEvent_WindowResize(ByVal sender As Object, ByVal e As Galtario.ExcelEvents.WindowResizeEventArgs)
            ' Passes both the workbook and the window that was resized.
            ExcelApp.DbApp.WindowResize(e.Wb, e.Wn)
        End Sub

        ''' <summary>
        ''' Empty, but still subscribed in Startup and removed in Shutdown like the others.
        ''' </summary>
        Private Shared Sub ExcelEvent_WindowDeactivate(ByVal sender As Object, ByVal e As Galtario.ExcelEvents.WindowDeactivateEventArgs)
        End Sub

        Private Shared Sub ExcelEvent_WorkbookOpen(ByVal sender As Object, ByVal e As Galtario.ExcelEvents.WorkbookOpenEventArgs)
            ExcelApp.DbApp.WorkbookOpen(e.Wb)
        End Sub

        Private Shared Sub ExcelEvent_WorkbookNew(ByVal sender As Object, ByVal e As Galtario.ExcelEvents.WorkbookNewEventArgs)
            ExcelApp.DbApp.WorkbookNew(e.Wb)
        End Sub

        Private Shared Sub ExcelEvent_WorkbookClose(ByVal sender As Object, ByVal e As Galtario.ExcelEvents.WorkbookCloseEventArgs)
            ' Only the name is passed, so DbApp cannot rely on the closing workbook object here.
            ExcelApp.DbApp.WorkbookClose(e.Name)
        End Sub

        Private Shared Sub ExcelEvent_WorkbookRename(ByVal sender As Object, ByVal e As Galtario.ExcelEvents.WorkbookRenameEventArgs)
            ExcelApp.DbApp.WorkbookRename(e.Wb, e.OldName)
        End Sub

        Private Shared Sub ExcelEvent_WorkbookBeforeSave(ByVal sender As Object, ByVal e As Galtario.ExcelEvents.WorkbookBeforeSaveEventArgs)
            ' DbApp gets the workbook before Excel saves it. The ribbon is not refreshed.
            ExcelApp.DbApp.WorkbookBeforeSave(e.Wb)
        End Sub

        Private Shared Sub ExcelEvent_WorkbookBeforeClose(ByVal sender As Object, ByVal e As Galtario.ExcelEvents.WorkbookBeforeCloseEventArgs)
            ' Passes the event's Cancel value along with the workbook.
            ExcelApp.DbApp.WorkbookBeforeClose(e.Wb, e.Cancel)
        End Sub

        Private Shared Sub ExcelEvent_WorkbookDeactivate(ByVal sender As Object, ByVal e As Galtario.ExcelEvents.WorkbookDeactivateEventArgs)
            ExcelApp.DbApp.WorkbookDeactivate(e.Wb)
            ' DbApp runs first, then the ribbon gets the deactivate path instead of the
            ' UpdateRibbon call used elsewhere.
            DbRibbonUpdate.DeactivateRibbon()
        End Sub

        Private Shared Sub ExcelEvent_WorkbookActivate(ByVal sender As Object, ByVal e As Galtario.ExcelEvents.WorkbookActivateEventArgs)
            ' Only refreshes the ribbon. DbApp gets no workbook-activate call.
            DbRibbonUpdate.UpdateRibbon()
        End Sub

#End Region ' Excel Events

        ''' <summary>
        ''' Attaches the handlers of this class to the Excel events; ThisAddIn calls it once at start.
        ''' </summary>
        Friend Shared Sub Startup(ByVal ribbon As RibbonSaveToDB)
            ' Must come before the AddHandler calls, because the last two read
            ' MyRibbon.Application.
            MyRibbon = ribbon
            AddHandler Galtario.ExcelEvents.ExcelEvents.SheetSelectionChange, AddressOf ExcelEvent_SheetSelectionChange
            AddHandler Galtario.ExcelEvents.ExcelEvents.SheetPivotTableUpdate, AddressOf ExcelEvent_SheetPivotTableUpdate
            AddHandler Galtario.ExcelEvents.ExcelEvents.SheetChange, AddressOf ExcelEvent_SheetChange
            AddHandler Galtario.ExcelEvents.ExcelEvents.SheetDelete, AddressOf ExcelEvent_SheetDelete
            AddHandler Galtario.ExcelEvents.ExcelEvents.SheetRename, AddressOf ExcelEvent_SheetRename
            AddHandler Galtario.ExcelEvents.ExcelEvents.SheetCopy, AddressOf ExcelEvent_SheetCopy
            AddHandler Galtario.ExcelEvents.ExcelEvents.SheetCrossCopy, AddressOf ExcelEvent_SheetCrossCopy
            AddHandler Galtario.ExcelEvents.ExcelEvents.SheetCrossMove, AddressOf ExcelEvent_SheetCrossMove
            AddHandler Galtario.ExcelEvents.ExcelEvents.SheetActivate, AddressOf ExcelEvent_SheetActivate
            AddHandler Galtario.ExcelEvents.ExcelEvents.SheetDeactivate, AddressOf ExcelEvent_SheetDeactivate
            AddHandler Galtario.ExcelEvents.ExcelEvents.WindowActivate, AddressOf ExcelEvent_WindowActivate
            AddHandler Galtario.ExcelEvents.ExcelEvents.WindowResize, AddressOf ExcelEvent_WindowResize
            AddHandler Galtario.ExcelEvents.ExcelEvents.WindowDeactivate, AddressOf ExcelEvent_WindowDeactivate
            AddHandler Galtario.ExcelEvents.ExcelEvents.WorkbookOpen, AddressOf ExcelEvent_WorkbookOpen
            AddHandler Galtario.ExcelEvents.ExcelEvents.WorkbookNew, AddressOf ExcelEvent_WorkbookNew
            AddHandler Galtario.ExcelEvents.ExcelEvents.WorkbookClose, AddressOf ExcelEvent_WorkbookClose
            AddHandler Galtario.ExcelEvents.ExcelEvents.WorkbookRename, AddressOf ExcelEvent_WorkbookRename
            AddHandler Galtario.ExcelEvents.ExcelEvents.WorkbookBeforeSave, AddressOf ExcelEvent_WorkbookBeforeSave
            AddHandler Galtario.ExcelEvents.ExcelEvents.WorkbookBeforeClose, AddressOf ExcelEvent_WorkbookBeforeClose
            AddHandler Galtario.ExcelEvents.ExcelEvents.WorkbookDeactivate, AddressOf ExcelEvent_WorkbookDeactivate
            AddHandler Galtario.ExcelEvents.ExcelEvents.WorkbookActivate, AddressOf ExcelEvent_WorkbookActivate
            ' These two handlers are attached to Excel's Application object itself, not the shared
            ' wrapper. Their signatures take a ByRef Cancel that the handlers pass on to DbApp.
            AddHandler MyRibbon.Application.SheetBeforeDoubleClick, AddressOf Application_SheetBeforeDoubleClick
            AddHandler MyRibbon.Application.SheetBeforeRightClick, AddressOf Application_SheetBeforeRightClick
        End Sub

        ''' <summary>
        ''' Mirrors Startup one for one, so each handler added there must also be removed here.
        ''' MyRibbon is read but not cleared, so it must still hold the ribbon given to Startup.
        ''' </summary>
        Friend Shared Sub Shutdown()
            RemoveHandler Galtario.ExcelEvents.ExcelEvents.SheetSelectionChange, AddressOf ExcelEvent_SheetSelectionChange
            RemoveHandler Galtario.ExcelEvents.ExcelEvents.SheetPivotTableUpdate, AddressOf ExcelEvent_SheetPivotTableUpdate
            RemoveHandler Galtario.ExcelEvents.ExcelEvents.SheetChange, AddressOf ExcelEvent_SheetChange
            RemoveHandler Galtario.ExcelEvents.ExcelEvents.SheetDelete, AddressOf ExcelEvent_SheetDelete
            RemoveHandler Galtario.ExcelEvents.ExcelEvents.SheetRename, AddressOf ExcelEvent_SheetRename
            RemoveHandler Galtario.ExcelEvents.ExcelEvents.SheetCopy, AddressOf ExcelEvent_SheetCopy
            RemoveHandler Galtario.ExcelEvents.ExcelEvents.SheetCrossCopy, AddressOf ExcelEvent_SheetCrossCopy
            RemoveHandler Galtario.ExcelEvents.ExcelEvents.SheetCrossMove, AddressOf ExcelEvent_SheetCrossMove
            RemoveHandler Galtario.ExcelEvents.ExcelEvents.SheetActivate, AddressOf ExcelEvent_SheetActivate
            RemoveHandler Galtario.ExcelEvents.ExcelEvents.SheetDeactivate, AddressOf ExcelEvent_SheetDeactivate
            RemoveHandler Galtario.ExcelEvents.ExcelEvents.WindowActivate, AddressOf ExcelEvent_WindowActivate
            RemoveHandler Galtario.ExcelEvents.ExcelEvents.WindowResize, AddressOf ExcelEvent_WindowResize
            RemoveHandler Galtario.ExcelEvents.ExcelEvents.WindowDeactivate, AddressOf ExcelEvent_WindowDeactivate
            RemoveHandler Galtario.ExcelEvents.ExcelEvents.WorkbookOpen, AddressOf ExcelEvent_WorkbookOpen
            RemoveHandler Galtario.ExcelEvents.ExcelEvents.WorkbookNew, AddressOf ExcelEvent_WorkbookNew
            RemoveHandler Galtario.ExcelEvents.ExcelEvents.WorkbookClose, AddressOf ExcelEvent_WorkbookClose
            RemoveHandler Galtario.ExcelEvents.ExcelEvents.WorkbookRename, AddressOf ExcelEvent_WorkbookRename
            RemoveHandler Galtario.ExcelEvents.ExcelEvents.WorkbookBeforeSave, AddressOf ExcelEvent_WorkbookBeforeSave
            RemoveHandler Galtario.ExcelEvents.ExcelEvents.WorkbookBeforeClose, AddressOf ExcelEvent_WorkbookBeforeClose
            RemoveHandler Galtario.ExcelEvents.ExcelEvents.WorkbookDeactivate, AddressOf ExcelEvent_WorkbookDeactivate
            RemoveHandler Galtario.ExcelEvents.ExcelEvents.WorkbookActivate, AddressOf ExcelEvent_WorkbookActivate
            ' Uses the same MyRibbon.Application as Startup, so the delegates are removed from the
            ' object they were attached to.
            RemoveHandler MyRibbon.Application.SheetBeforeDoubleClick, AddressOf Application_SheetBeforeDoubleClick
            RemoveHandler MyRibbon.Application.SheetBeforeRightClick, AddressOf Application_SheetBeforeRightClick
        End Sub

    End Class
End Namespace
