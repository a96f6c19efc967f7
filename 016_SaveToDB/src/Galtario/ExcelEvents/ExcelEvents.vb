Imports Microsoft.Office.Interop

Namespace Galtario.ExcelEvents

''' <summary>
''' Turns the events of the Excel application into shared events. Excel has no events for a
''' sheet delete, rename or copy, a workbook rename or a workbook close; they are found by
''' comparing the sheet names of a workbook with those seen before (CheckSheets).
''' </summary>
Friend NotInheritable Class ExcelEvents
    ''' <summary>
    ''' Only shared members exist; the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Every event is raised with Nothing as sender; the workbook or sheet travels in the event
    ''' arguments.
    ''' </summary>
    Friend Shared Event WindowActivate As EventHandler(Of WindowActivateEventArgs)
    Friend Shared Event WindowDeactivate As EventHandler(Of WindowDeactivateEventArgs)
    Friend Shared Event WindowResize As EventHandler(Of WindowResizeEventArgs)
    Friend Shared Event WorkbookOpen As EventHandler(Of WorkbookOpenEventArgs)
    Friend Shared Event WorkbookNew As EventHandler(Of WorkbookNewEventArgs)
    Friend Shared Event WorkbookBeforeSave As EventHandler(Of WorkbookBeforeSaveEventArgs)
    Friend Shared Event WorkbookAfterSave As EventHandler(Of WorkbookAfterSaveEventArgs)
    Friend Shared Event WorkbookBeforeClose As EventHandler(Of WorkbookBeforeCloseEventArgs)
    Friend Shared Event WorkbookClose As EventHandler(Of WorkbookCloseEventArgs)
    Friend Shared Event WorkbookActivate As EventHandler(Of WorkbookActivateEventArgs)
    Friend Shared Event WorkbookDeactivate As EventHandler(Of WorkbookDeactivateEventArgs)
    Friend Shared Event WorkbookRename As EventHandler(Of WorkbookRenameEventArgs)
    Friend Shared Event WorkbookNewSheet As EventHandler(Of WorkbookNewSheetEventArgs)
    Friend Shared Event SheetActivate As EventHandler(Of SheetActivateEventArgs)
    Friend Shared Event SheetDeactivate As EventHandler(Of SheetDeactivateEventArgs)
    Friend Shared Event SheetChange As EventHandler(Of SheetChangeEventArgs)
    Friend Shared Event SheetSelectionChange As EventHandler(Of SheetSelectionChangeEventArgs)
    Friend Shared Event SheetPivotTableUpdate As EventHandler(Of SheetPivotTableUpdateEventArgs)
    ''' <summary>
    ''' SheetDelete, SheetRename, SheetCopy, SheetCrossCopy, SheetCrossMove, WorkbookRename and
    ''' WorkbookClose have no Excel event behind them; only CheckSheets and App_WorkbookBeforeClose
    ''' raise them.
    ''' </summary>
    Friend Shared Event SheetDelete As EventHandler(Of SheetDeleteEventArgs)
    Friend Shared Event SheetRename As EventHandler(Of SheetRenameEventArgs)
    Friend Shared Event SheetCopy As EventHandler(Of SheetCopyEventArgs)
    Friend Shared Event SheetCrossCopy As EventHandler(Of SheetCrossCopyEventArgs)
    Friend Shared Event SheetCrossMove As EventHandler(Of SheetCrossMoveEventArgs)

    ' Workbook name and sheet names as last seen, per open workbook.
    Private Shared ReadOnly Books As New Dictionary(Of Excel.Workbook, KeyValuePair(Of String, List(Of String)))

    ''' <summary>
    ''' Excel's NewWorkbook is passed on as WorkbookNew; each handler added here is removed in
    ''' Shutdown with the same method, and a handler added here without its removal there would keep
    ''' receiving events.
    ''' </summary>
    Friend Shared Sub Startup(ByVal app As Excel.Application)
        AddHandler app.WindowActivate, AddressOf App_WindowActivate
        AddHandler app.WindowDeactivate, AddressOf App_WindowDeactivate
        AddHandler app.WindowResize, AddressOf App_WindowResize
        AddHandler app.WorkbookOpen, AddressOf App_WorkbookOpen
        AddHandler app.NewWorkbook, AddressOf App_NewWorkbook
        AddHandler app.WorkbookBeforeSave, AddressOf App_WorkbookBeforeSave
        AddHandler app.WorkbookAfterSave, AddressOf App_WorkbookAfterSave
        AddHandler app.WorkbookBeforeClose, AddressOf App_WorkbookBeforeClose
        AddHandler app.WorkbookActivate, AddressOf App_WorkbookActivate
        AddHandler app.WorkbookDeactivate, AddressOf App_WorkbookDeactivate
        AddHandler app.WorkbookNewSheet, AddressOf App_WorkbookNewSheet
        AddHandler app.SheetActivate, AddressOf App_SheetActivate
        AddHandler app.SheetDeactivate, AddressOf App_SheetDeactivate
        AddHandler app.SheetChange, AddressOf App_SheetChange
        AddHandler app.SheetSelectionChange, AddressOf App_SheetSelectionChange
        AddHandler app.SheetPivotTableUpdate, AddressOf App_SheetPivotTableUpdate
    End Sub

    Friend Shared Sub Shutdown(ByVal app As Excel.Application)
        RemoveHandler app.WindowActivate, AddressOf App_WindowActivate
        RemoveHandler app.WindowDeactivate, AddressOf App_WindowDeactivate
        RemoveHandler app.WindowResize, AddressOf App_WindowResize
        RemoveHandler app.WorkbookOpen, AddressOf App_WorkbookOpen
        RemoveHandler app.NewWorkbook, AddressOf App_NewWorkbook
        RemoveHandler app.WorkbookBeforeSave, AddressOf App_WorkbookBeforeSave
        RemoveHandler app.WorkbookAfterSave, AddressOf App_WorkbookAfterSave
        RemoveHandler app.WorkbookBeforeClose, AddressOf App_WorkbookBeforeClose
        RemoveHandler app.WorkbookActivate, AddressOf App_WorkbookActivate
        RemoveHandler app.WorkbookDeactivate, AddressOf App_WorkbookDeactivate
        RemoveHandler app.WorkbookNewSheet, AddressOf App_WorkbookNewSheet
        RemoveHandler app.SheetActivate, AddressOf App_SheetActivate
        RemoveHandler app.SheetDeactivate, AddressOf App_SheetDeactivate
        RemoveHandler app.SheetChange, AddressOf App_SheetChange
        RemoveHandler app.SheetSelectionChange, AddressOf App_SheetSelectionChange
        RemoveHandler app.SheetPivotTableUpdate, AddressOf App_SheetPivotTableUpdate
        ' Clearing Books means a later Startup begins without snapshots, and the first check of
        ' each workbook then only records it.
        Books.Clear()
    End Sub

    ''' <summary>
    ''' Workbooks opened before the add-in started raise WorkbookOpen now; the active one is then
    ''' activated.
    ''' </summary>
    Friend Shared Sub LoadWorkbooksAtStartup(ByVal app As Excel.Application)
        ' Workbooks already in Books are skipped, so a second call does not raise WorkbookOpen for
        ' them again.
        For Each wb As Excel.Workbook In app.Workbooks
            If Not Books.ContainsKey(wb) Then App_WorkbookOpen(wb)
        Next
        Dim active As Excel.Workbook = app.ActiveWorkbook
        ' Activation runs CheckSheets on the active workbook, which finds no change for one just
        ' recorded.
        If active IsNot Nothing Then App_WorkbookActivate(active)
    End Sub

    Friend Shared Function SheetExists(ByVal wb As Excel.Workbook, ByVal sheetName As String) As Boolean
        If wb Is Nothing Then Return False
        For Each sh As Object In wb.Sheets
            ' Names compare ignoring case, and a Nothing workbook gives False; Name is read
            ' late-bound because wb.Sheets holds chart sheets as well as worksheets.
            If String.Equals(CStr(sh.Name), sheetName, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Private Shared Function SheetNames(ByVal wb As Excel.Workbook) As List(Of String)
        Dim names As New List(Of String)
        For Each sh As Object In wb.Sheets
            names.Add(CStr(sh.Name))
        Next
        Return names
    End Function

    Private Shared Sub Remember(ByVal wb As Excel.Workbook)
        ' Overwrites the snapshot with the current workbook name and the sheet names in workbook
        ' order.
        Books(wb) = New KeyValuePair(Of String, List(Of String))(wb.Name, SheetNames(wb))
    End Sub

    ''' <summary>
    ''' Raises WorkbookRename, SheetRename, SheetDelete, SheetCopy, SheetCrossCopy and SheetCrossMove
    ''' for what changed in the workbook since it was seen last.
    ''' </summary>
    Friend Shared Sub CheckSheets(ByVal wb As Excel.Workbook)
        If wb Is Nothing Then Return
        Dim known As KeyValuePair(Of String, List(Of String)) = Nothing
        ' A workbook seen for the first time is only recorded, and nothing is raised for it.
        If Not Books.TryGetValue(wb, known) Then
            Remember(wb)
            Return
        End If
        ' The snapshot is renewed before any event is raised, so a handler that sets off another
        ' check sees no change and the same difference is not reported twice.
        Remember(wb)
        If known.Key <> wb.Name Then RaiseEvent WorkbookRename(Nothing, New WorkbookRenameEventArgs(wb, known.Key))
        Dim now As List(Of String) = Books(wb).Value
        ' Example: known {Sheet1, Data} and now {Sheet1, Totals} give removed {Data} and added
        ' {Totals}, which is reported as a rename of Data to Totals.
        Dim removed As String() = known.Value.Except(now).ToArray()
        Dim added As String() = now.Except(known.Value).ToArray()
        ' Exactly one name gone and one name new is read as a rename, even when one sheet was
        ' deleted and another added between two checks.
        If removed.Length = 1 AndAlso added.Length = 1 Then
            RaiseEvent SheetRename(Nothing, New SheetRenameEventArgs(wb, removed(0), added(0)))
            Return
        End If
        ' All removed names go into one SheetDelete; when names were also added, the search for
        ' their source below still runs.
        If removed.Length > 0 Then RaiseEvent SheetDelete(Nothing, New SheetDeleteEventArgs(wb, removed))
        If added.Length = 0 Then Return
        ' A sheet that left another open workbook was moved; one that another workbook still holds
        ' under the same name was copied from there.
        For Each other As Excel.Workbook In Books.Keys.ToArray()
            If other Is wb Then Continue For
            Dim otherNow As List(Of String) = SheetNames(other)
            ' Names that left the other workbook since its snapshot and turned up here count as
            ' moved. The other workbook is recorded again so that its own next check does not
            ' report them as deleted. Both name arrays of the event get the same moved names.
            Dim moved As String() = Books(other).Value.Except(otherNow).Intersect(added).ToArray()
            If moved.Length > 0 Then
                Remember(other)
                RaiseEvent SheetCrossMove(Nothing, New SheetCrossMoveEventArgs(wb, other.Name, moved, moved))
                ' The first other workbook that matches ends the check, and the workbooks after it
                ' are not examined.
                Return
            End If
            Dim copied As String() = added.Intersect(otherNow).ToArray()
            If copied.Length > 0 Then
                ' A cross copy reports all added names, not only those that the other workbook
                ' holds.
                RaiseEvent SheetCrossCopy(Nothing, New SheetCrossCopyEventArgs(wb, other, added))
                Return
            End If
        Next
        ' When no other open workbook accounts for the new names, they count as copies made within
        ' this workbook.
        RaiseEvent SheetCopy(Nothing, New SheetCopyEventArgs(wb, added))
    End Sub

    Private Shared Function BookOf(ByVal sh As Object) As Excel.Workbook
        ' A sheet whose Parent is not a Workbook yields Nothing, and CheckSheets ignores Nothing.
        Return TryCast(sh.Parent, Excel.Workbook)
    End Function

    Private Shared Sub App_WindowActivate(ByVal wb As Excel.Workbook, ByVal wn As Excel.Window)
        ' The check runs before the event is raised, so derived events such as SheetRename reach
        ' handlers ahead of the event that revealed them.
        CheckSheets(wb)
        RaiseEvent WindowActivate(Nothing, New WindowActivateEventArgs(wb, wn))
    End Sub

    Private Shared Sub App_WindowDeactivate(ByVal wb As Excel.Workbook, ByVal wn As Excel.Window)
        ' Deactivation and resize pass straight through without a check.
        RaiseEvent WindowDeactivate(Nothing, New WindowDeactivateEventArgs(wb, wn))
    End Sub

    Private Shared Sub App_WindowResize(ByVal wb As Excel.Workbook, ByVal wn As Excel.Window)
        RaiseEvent WindowResize(Nothing, New WindowResizeEventArgs(wb, wn))
    End Sub

    Private Shared Sub App_WorkbookOpen(ByVal wb As Excel.Workbook)
        Remember(wb)
        RaiseEvent WorkbookOpen(Nothing, New WorkbookOpenEventArgs(wb))
    End Sub

    Private Shared Sub App_NewWorkbook(ByVal wb As Excel.Workbook)
        Remember(wb)
        RaiseEvent WorkbookNew(Nothing, New WorkbookNewEventArgs(wb))
    End Sub

    Private Shared Sub App_WorkbookBeforeSave(ByVal wb As Excel.Workbook, ByVal saveAsUI As Boolean, ByRef cancel As Boolean)
        ' Excel's cancel value goes in, and whatever the handlers leave in e.Cancel goes back to
        ' Excel.
        Dim e As New WorkbookBeforeSaveEventArgs(wb, saveAsUI, cancel)
        RaiseEvent WorkbookBeforeSave(Nothing, e)
        cancel = e.Cancel
    End Sub

    Private Shared Sub App_WorkbookAfterSave(ByVal wb As Excel.Workbook, ByVal success As Boolean)
        ' A WorkbookRename found by the check that follows is raised after WorkbookAfterSave, not
        ' before it.
        RaiseEvent WorkbookAfterSave(Nothing, New WorkbookAfterSaveEventArgs(wb, success))
        ' A Save As gives the workbook a new name.
        CheckSheets(wb)
    End Sub

    ''' <summary>
    ''' WorkbookClose follows at once when no handler cancels the close.
    ''' </summary>
    Private Shared Sub App_WorkbookBeforeClose(ByVal wb As Excel.Workbook, ByRef cancel As Boolean)
        Dim e As New WorkbookBeforeCloseEventArgs(wb, cancel)
        RaiseEvent WorkbookBeforeClose(Nothing, e)
        cancel = e.Cancel
        If cancel Then Return
        ' The snapshot is dropped only when the close goes ahead. WorkbookClose carries only the
        ' name, and a later check of this workbook would record it afresh.
        Books.Remove(wb)
        RaiseEvent WorkbookClose(Nothing, New WorkbookCloseEventArgs(wb.Name))
    End Sub

    Private Shared Sub App_WorkbookActivate(ByVal wb As Excel.Workbook)
        CheckSheets(wb)
        RaiseEvent WorkbookActivate(Nothing, New WorkbookActivateEventArgs(wb))
    End Sub

    Private Shared Sub App_WorkbookDeactivate(ByVal wb As Excel.Workbook)
        RaiseEvent WorkbookDeactivate(Nothing, New WorkbookDeactivateEventArgs(wb))
    End Sub

    Private Shared Sub App_WorkbookNewSheet(ByVal wb As Excel.Workbook, ByVal sh As Object)
        ' A new sheet is not a copy, so it is remembered before the next check.
        Remember(wb)
        RaiseEvent WorkbookNewSheet(Nothing, New WorkbookNewSheetEventArgs(wb, sh))
    End Sub

    Private Shared Sub App_SheetActivate(ByVal sh As Object)
        ' Sheet activation, change and selection change all run the check, so a structural change
        ' is reported at the latest with the next of these events.
        CheckSheets(BookOf(sh))
        RaiseEvent SheetActivate(Nothing, New SheetActivateEventArgs(sh))
    End Sub

    Private Shared Sub App_SheetDeactivate(ByVal sh As Object)
        RaiseEvent SheetDeactivate(Nothing, New SheetDeactivateEventArgs(sh))
    End Sub

    Private Shared Sub App_SheetChange(ByVal sh As Object, ByVal target As Excel.Range)
        CheckSheets(BookOf(sh))
        RaiseEvent SheetChange(Nothing, New SheetChangeEventArgs(sh, target))
    End Sub

    Private Shared Sub App_SheetSelectionChange(ByVal sh As Object, ByVal target As Excel.Range)
        CheckSheets(BookOf(sh))
        RaiseEvent SheetSelectionChange(Nothing, New SheetSelectionChangeEventArgs(sh, target))
    End Sub

    Private Shared Sub App_SheetPivotTableUpdate(ByVal sh As Object, ByVal target As Excel.PivotTable)
        ' Pivot table updates also pass through without a check.
        RaiseEvent SheetPivotTableUpdate(Nothing, New SheetPivotTableUpdateEventArgs(sh, target))
    End Sub

End Class

End Namespace
