' Forwards Excel application events and window-hook notifications to DvApp, then refreshes the
' ribbon and taskbar state where needed. Startup stores the ribbon and attaches every handler;
' Shutdown detaches the same set, so the two lists must stay in step. The hook handlers and the
' double-click subscription reach Excel through the stored ribbon's Application, so Startup has to
' run before any of them fire. Most handlers call DvApp before the ribbon update, so the ribbon
' reflects what DvApp has just done.
Imports Microsoft.Office.Interop

Namespace TableViews.DvExcelEvents

Friend NotInheritable Class DvExcelEvents

    Private Sub New()

    End Sub
    ''' <summary>
    ''' Set by Startup and read by the hook handlers and by Shutdown to reach the Excel Application.
    ''' </summary>
    Private Shared MyRibbon As RibbonTableViews

    ''' <summary>
    ''' The call is skipped when Cancel already arrives True. Cancel is passed on ByRef, so DvApp
    ''' can set it to stop Excel's own double-click handling.
    ''' </summary>
    Private Shared Sub Application_SheetBeforeDoubleClick(ByVal Sh As Object, ByVal Target As Excel.Range, ByRef Cancel As Boolean)
        If Cancel = False Then
            DvApp.DoubleClick(Sh, Target, Cancel)
        End If
    End Sub

    Private Shared Sub ContextMenuButton_Click(Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean)
        ' The ribbon is refreshed only when DvApp returns True for the clicked context menu
        ' button.
        If DvApp.ContextMenuButton_Click(Ctrl, CancelDefault) Then
            DvRibbonUpdate.UpdateRibbon()
        End If
    End Sub

#Region "AutoFilter"
    ''' <summary>
    ''' Gets called when the Worksheet or the ListObject changes
    ''' </summary>
    Private Shared Sub ExcelEvent_SheetChange(sender As Object, e As Galtario.ExcelEvents.SheetChangeEventArgs)
        Dim Target As Excel.Range = e.Target
        If Target Is Nothing Then Exit Sub

        Dim WS As Excel.Worksheet
        Dim LO As Excel.ListObject
        ' Casting the sheet or reading ListObject can throw, for instance when the sheet is not a
        ' worksheet. Any such failure ends the handler with no action.
        Try
            WS = CType(e.Sh, Excel.Worksheet)
            LO = Target.ListObject
        Catch ex As Exception
            Exit Sub
        End Try

        ' A change outside any table goes to DvApp.AutoFilter with the worksheet and range. A
        ' change inside a table is only considered when it happens on the active sheet.
        If LO Is Nothing Then
            '-- AutoFilter row ------------------------------------------------------
            DvApp.AutoFilter(WS, Target)
        Else
            '-- ListObject cells changed --------------------------------------------
            If Not e.Sh Is WS.Application.ActiveSheet Then Exit Sub

            Dim Rng As Excel.Range = LO.Range
            ' Addresses are compared as text, so only a change covering exactly the whole table
            ' range refreshes the ribbon. With a table on A1:C10, a change to A1:C10 gives
            ' $A$1:$C$10 on both sides and refreshes; editing B5 gives $B$5 and does not.
            If Target.Address = Rng.Address Then
                DvRibbonUpdate.UpdateRibbon(WS)
            End If
        End If

    End Sub
#End Region

    Private Shared Sub ExcelEvent_SheetSelectionChange(sender As Object, e As Galtario.ExcelEvents.SheetSelectionChangeEventArgs)
        ' Any open calendar is closed on each selection change before the ribbon is updated for
        ' the new selection.
        DvApp.CloseCalendar()
        DvRibbonUpdate.UpdateRibbonOnSelectionChange(e.Worksheet, e.Target)
    End Sub

    Private Shared Sub ExcelEvent_SheetPivotTableUpdate(sender As Object, e As Galtario.ExcelEvents.SheetPivotTableUpdateEventArgs)
    End Sub

#Region "WindowEvents"
    Private Shared Sub ExcelEvent_WindowActivate(sender As Object, e As Galtario.ExcelEvents.WindowActivateEventArgs)
        ' DvApp handles the activation first, then the ribbon update and the taskbar fix run for
        ' the workbook.
        DvApp.WindowActivate(e.Wb, e.Wn)
        DvRibbonUpdate.UpdateRibbon()

        DvWindowTaskBarFix.FixShowWindowsInTaskbar(e.Wb)
    End Sub

    Private Shared Sub ExcelEvent_WindowDeactivate(sender As Object, e As Galtario.ExcelEvents.WindowDeactivateEventArgs)

    End Sub

    Private Shared Sub ExcelEvent_WindowResize(sender As Object, e As Galtario.ExcelEvents.WindowResizeEventArgs)
        ' While the hook reports that the application window itself is resizing, workbook window
        ' resizes are ignored. Otherwise the hook's WorkbookWindowMoveSizeClear runs before DvApp
        ' handles the resize.
        If Galtario.ExcelEvents.ExcelHook.AppWindowResizing = True Then
            Exit Sub
        End If
        Galtario.ExcelEvents.ExcelHook.WorkbookWindowMoveSizeClear()
        DvApp.WindowResize(e.Wb, e.Wn)
    End Sub

    '-- WINDOW EVENTS Excel56 via MDIFrameWindow -----------------------------------
    '    http://www.quepublishing.com/articles/article.aspx?p=28191&seqNum=5
    Private Shared Sub ExcelHook_WorkbookWindowMoveSize(sender As Object, e As Galtario.ExcelEvents.ExcelHookWindowResizeEventArgs)
        ' The Application comes from MyRibbon, so a move or size message arriving before Startup
        ' would find MyRibbon Nothing.
        Dim App As Excel.Application = MyRibbon.Application
        DvApp.WorkbookWindowMoveSize(App)
    End Sub

    Private Shared Sub ExcelHook_AppWindowMoveSize(sender As Object, e As Galtario.ExcelEvents.ExcelHookWindowResizeEventArgs)
        ' Same Application lookup as the workbook window handler, here for moves and resizes of
        ' the main Excel window.
        Dim App As Excel.Application = MyRibbon.Application
        DvApp.AppWindowMoveSize(App)
    End Sub

#End Region

#Region "Workbook Events"
    Private Shared Sub ExcelEvent_WorkbookOpen(sender As Object, e As Galtario.ExcelEvents.WorkbookOpenEventArgs)

        DvApp.WorkbookOpen(e.Wb)
    End Sub

    Private Shared Sub ExcelEvent_WorkbookNew(sender As Object, e As Galtario.ExcelEvents.WorkbookNewEventArgs)
        '-- new Workbook
        DvApp.WorkbookNew(e.Wb)
    End Sub

    ''' <summary>
    ''' Only the closing workbook's name reaches DvApp, not a workbook object.
    ''' </summary>
    Private Shared Sub ExcelEvent_WorkbookClose(sender As Object, e As Galtario.ExcelEvents.WorkbookCloseEventArgs)
        '-- delete Workbook 
        DvApp.WorkbookClose(e.Name)
    End Sub
    '-- before saving as XLSX/M/B, XLS
    Private Shared Sub ExcelEvent_WorkbookBeforeSave(sender As Object, e As Galtario.ExcelEvents.WorkbookBeforeSaveEventArgs)
        DvApp.WorkbookBeforeSave(e.Wb)
    End Sub

    Private Shared Sub ExcelEvent_WorkbookRename(sender As Object, e As Galtario.ExcelEvents.WorkbookRenameEventArgs)
        '-- rename Workbook
        DvApp.WorkbookRename(e.Wb, e.OldName)
    End Sub

    Private Shared Sub ExcelEvent_WorkbookDeactivate(sender As Object, e As Galtario.ExcelEvents.WorkbookDeactivateEventArgs)
        ' DvApp processes the deactivation before DvRibbonUpdate.DeactivateRibbon runs.
        DvApp.WorkbookDeactivate(e.Wb)
        DvRibbonUpdate.DeactivateRibbon()

    End Sub
    Private Shared Sub ExcelEvent_WorkbookActivate(sender As Object, e As Galtario.ExcelEvents.WorkbookActivateEventArgs)
        Dim wb As Excel.Workbook = e.Wb
        DvApp.WorkbookActivate(wb)
        DvRibbonUpdate.UpdateRibbon()

        ' Same taskbar fix as in WindowActivate, run after the ribbon update.
        DvWindowTaskBarFix.FixShowWindowsInTaskbar(e.Wb)
    End Sub

#End Region

#Region "WorkSheetEvents"
    ''' <summary>
    ''' Sheet activation refreshes the ribbon after DvApp sees the new sheet. Delete and rename only
    ''' reach DvApp, with the workbook and sheet names, and cause no ribbon update.
    ''' </summary>
    Private Shared Sub ExcelEvent_SheetActivate(sender As Object, e As Galtario.ExcelEvents.SheetActivateEventArgs)
        DvApp.SheetActivate(e.Sh)
        DvRibbonUpdate.UpdateRibbon()
    End Sub
    Private Shared Sub ExcelEvent_SheetDelete(sender As Object, e As Galtario.ExcelEvents.SheetDeleteEventArgs)
        DvApp.SheetDelete(e.Workbook, e.DeletedSheetNames)
    End Sub
    Private Shared Sub ExcelEvent_SheetRename(sender As Object, e As Galtario.ExcelEvents.SheetRenameEventArgs)
        DvApp.SheetRename(e.Workbook, e.SourceSheetName, e.NewSheetName)
    End Sub
#End Region

    Private Shared Sub ExcelHook_AppForegroundIdle(sender As Object, e As Galtario.ExcelEvents.ExcelHookEventArgs)
        Dim App As Excel.Application = MyRibbon.Application
        Dim wb As Excel.Workbook = App.ActiveWorkbook
        ' With no active workbook there is nothing to pass on, so the idle notification is
        ' ignored.
        If wb Is Nothing Then
            Return
        End If

        ' The FixShowWindows idle subscription is switched off before the on-idle taskbar fix
        ' runs. Child window visibility is then updated for the whole application.
        Galtario.ExcelEvents.ExcelHook.IdleSubcription("FixShowWindows") = False
        DvWindowTaskBarFix.FixShowWindowsInTaskbarOnIdle(wb)

        DvWindowTaskBar.ShowHideChildWindows(App)
    End Sub


    ''' <summary>
    ''' Attaches the handlers of this class to the Excel events; ThisAddIn calls it once at start.
    ''' </summary>
    Friend Shared Sub Startup(ByVal ribbon As RibbonTableViews)
        ' MyRibbon is assigned before any handler is attached because the hook handlers read
        ' MyRibbon.Application.
        MyRibbon = ribbon
        AddHandler Galtario.ExcelEvents.ExcelEvents.SheetChange, AddressOf ExcelEvent_SheetChange
        AddHandler Galtario.ExcelEvents.ExcelEvents.SheetSelectionChange, AddressOf ExcelEvent_SheetSelectionChange
        AddHandler Galtario.ExcelEvents.ExcelEvents.SheetPivotTableUpdate, AddressOf ExcelEvent_SheetPivotTableUpdate
        AddHandler Galtario.ExcelEvents.ExcelEvents.WindowActivate, AddressOf ExcelEvent_WindowActivate
        AddHandler Galtario.ExcelEvents.ExcelEvents.WindowDeactivate, AddressOf ExcelEvent_WindowDeactivate
        AddHandler Galtario.ExcelEvents.ExcelEvents.WindowResize, AddressOf ExcelEvent_WindowResize
        AddHandler Galtario.ExcelEvents.ExcelEvents.WorkbookOpen, AddressOf ExcelEvent_WorkbookOpen
        AddHandler Galtario.ExcelEvents.ExcelEvents.WorkbookNew, AddressOf ExcelEvent_WorkbookNew
        AddHandler Galtario.ExcelEvents.ExcelEvents.WorkbookClose, AddressOf ExcelEvent_WorkbookClose
        AddHandler Galtario.ExcelEvents.ExcelEvents.WorkbookBeforeSave, AddressOf ExcelEvent_WorkbookBeforeSave
        AddHandler Galtario.ExcelEvents.ExcelEvents.WorkbookRename, AddressOf ExcelEvent_WorkbookRename
        AddHandler Galtario.ExcelEvents.ExcelEvents.WorkbookDeactivate, AddressOf ExcelEvent_WorkbookDeactivate
        AddHandler Galtario.ExcelEvents.ExcelEvents.WorkbookActivate, AddressOf ExcelEvent_WorkbookActivate
        AddHandler Galtario.ExcelEvents.ExcelEvents.SheetActivate, AddressOf ExcelEvent_SheetActivate
        AddHandler Galtario.ExcelEvents.ExcelEvents.SheetDelete, AddressOf ExcelEvent_SheetDelete
        AddHandler Galtario.ExcelEvents.ExcelEvents.SheetRename, AddressOf ExcelEvent_SheetRename
        AddHandler Galtario.ExcelEvents.ExcelHook.WorkbookWindowMoveSize, AddressOf ExcelHook_WorkbookWindowMoveSize
        AddHandler Galtario.ExcelEvents.ExcelHook.AppWindowMoveSize, AddressOf ExcelHook_AppWindowMoveSize
        AddHandler Galtario.ExcelEvents.ExcelHook.AppForegroundIdle, AddressOf ExcelHook_AppForegroundIdle
        ' SheetBeforeDoubleClick is taken straight from the Excel Application instead of the
        ' Galtario event source. Its ByRef Cancel lets the handler stop Excel's default action.
        AddHandler MyRibbon.Application.SheetBeforeDoubleClick, AddressOf Application_SheetBeforeDoubleClick
    End Sub

    ''' <summary>
    ''' Detaches each handler attached in Startup. RemoveHandler matches a delegate to the same
    ''' shared method, so a handler left out here keeps firing after shutdown. MyRibbon must still
    ''' be set for the last removal.
    ''' </summary>
    Friend Shared Sub Shutdown()
        RemoveHandler Galtario.ExcelEvents.ExcelEvents.SheetChange, AddressOf ExcelEvent_SheetChange
        RemoveHandler Galtario.ExcelEvents.ExcelEvents.SheetSelectionChange, AddressOf ExcelEvent_SheetSelectionChange
        RemoveHandler Galtario.ExcelEvents.ExcelEvents.SheetPivotTableUpdate, AddressOf ExcelEvent_SheetPivotTableUpdate
        RemoveHandler Galtario.ExcelEvents.ExcelEvents.WindowActivate, AddressOf ExcelEvent_WindowActivate
        RemoveHandler Galtario.ExcelEvents.ExcelEvents.WindowDeactivate, AddressOf ExcelEvent_WindowDeactivate
        RemoveHandler Galtario.ExcelEvents.ExcelEvents.WindowResize, AddressOf ExcelEvent_WindowResize
        RemoveHandler Galtario.ExcelEvents.ExcelEvents.WorkbookOpen, AddressOf ExcelEvent_WorkbookOpen
        RemoveHandler Galtario.ExcelEvents.ExcelEvents.WorkbookNew, AddressOf ExcelEvent_WorkbookNew
        RemoveHandler Galtario.ExcelEvents.ExcelEvents.WorkbookClose, AddressOf ExcelEvent_WorkbookClose
        RemoveHandler Galtario.ExcelEvents.ExcelEvents.WorkbookBeforeSave, AddressOf ExcelEvent_WorkbookBeforeSave
        RemoveHandler Galtario.ExcelEvents.ExcelEvents.WorkbookRename, AddressOf ExcelEvent_WorkbookRename
        RemoveHandler Galtario.ExcelEvents.ExcelEvents.WorkbookDeactivate, AddressOf ExcelEvent_WorkbookDeactivate
        RemoveHandler Galtario.ExcelEvents.ExcelEvents.WorkbookActivate, AddressOf ExcelEvent_WorkbookActivate
        RemoveHandler Galtario.ExcelEvents.ExcelEvents.SheetActivate, AddressOf ExcelEvent_SheetActivate
        RemoveHandler Galtario.ExcelEvents.ExcelEvents.SheetDelete, AddressOf ExcelEvent_SheetDelete
        RemoveHandler Galtario.ExcelEvents.ExcelEvents.SheetRename, AddressOf ExcelEvent_SheetRename
        RemoveHandler Galtario.ExcelEvents.ExcelHook.WorkbookWindowMoveSize, AddressOf ExcelHook_WorkbookWindowMoveSize
        RemoveHandler Galtario.ExcelEvents.ExcelHook.AppWindowMoveSize, AddressOf ExcelHook_AppWindowMoveSize
        RemoveHandler Galtario.ExcelEvents.ExcelHook.AppForegroundIdle, AddressOf ExcelHook_AppForegroundIdle
        RemoveHandler MyRibbon.Application.SheetBeforeDoubleClick, AddressOf Application_SheetBeforeDoubleClick
    End Sub

End Class
End Namespace
