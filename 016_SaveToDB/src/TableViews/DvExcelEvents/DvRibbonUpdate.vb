' Keeps the table-views ribbon in step with the active worksheet by enabling, disabling and
' filling its controls according to the lists and pivot tables on that sheet. It stores the ribbon
' given to Startup and a shared state flag, and every other member reads that stored ribbon.
' Selection changes enter through UpdateRibbonOnSelectionChange, which calls UpdateRibbon or
' RibbonTurnOff only when the selected list or pivot differs from the ribbon's LastListObject.
' UpdateRibbon picks one list or pivot, records it as LastListObject and loads its views into the
' drop-down, while RibbonTurnOff clears it.
Imports Excel = Microsoft.Office.Interop.Excel
Imports Galtario

Namespace TableViews.DvExcelEvents

'/// <summary>
'/// Static class for handling events and providing access to Excel Object Model objects.
'/// </summary>
Public NotInheritable Class DvRibbonUpdate

    Private Shared MyRibbon As RibbonTableViews

    ''' <summary>
    ''' Holds the last state applied: UpdateRibbon sets Active, and RibbonTurnOff sets Inactive for
    ''' a worksheet without a current table or Disabled when there is no worksheet.
    ''' </summary>
    Private Shared RibbonState As RibbonStates = RibbonStates.Active
    Private Enum RibbonStates
        Active = 0
        Inactive = 1
        Disabled = 2
    End Enum

    Private Sub New()
        ' Hides default constructor
        ' Class must not be instantiated
    End Sub

#Region "Events"

    Friend Shared ReadOnly Property Application() As Excel.Application
        Get
            Return MyRibbon.Application
        End Get
    End Property

    ''' <summary>
    ''' Must run before any other member, because they all read MyRibbon and would fail while it is
    ''' Nothing.
    ''' </summary>
    Friend Shared Sub Startup(ByVal ribbon As RibbonTableViews)

        MyRibbon = ribbon

    End Sub

    '/// <summary>
    '/// It is called after options are set or changed.
    '/// </summary>
    Friend Shared Sub ReloadOptions()

        DvOptions.ExcelVersion = MyRibbon.Application.Version

        With MyRibbon
            ' The Data group is shown when its option is on, and also whenever IsTableViews is
            ' true, whatever the option says.
            .GroupData.Visible = (DvOptions.ShowGroupAtDataTab _
                                  OrElse .IsTableViews)
            .GroupView.Visible = DvOptions.ShowGroupAtViewTab
            .GroupDesign.Visible = DvOptions.ShowGroupAtDesignTab
        End With

    End Sub

    '/// <summary>
    '/// This event is needed for the editing state and for the selection state.
    '/// </summary>
    Friend Shared Sub UpdateRibbonOnSelectionChange(ByVal ws As Excel.Worksheet, _
                                                    ByVal target As Excel.Range)
        Dim DvList As Excel.ListObject = Nothing
        ' Reading ListObject can throw a COMException, and that case is treated as nothing to
        ' update.
        Try
            DvList = target.ListObject
        Catch ex As System.Runtime.InteropServices.COMException
            Return
        End Try

        ' Inside a list, the ribbon is rebuilt only when nothing is recorded, the recorded object
        ' has no list (for example a pivot was shown), or the list names differ.
        If DvList IsNot Nothing Then
            If MyRibbon.LastListObject Is Nothing _
                OrElse MyRibbon.LastListObject.ListObject Is Nothing _
                OrElse DvList.Name <> MyRibbon.LastListObject.Name Then
                UpdateRibbon(ws)
            End If
            Return
        End If

        Dim DvListsCount As Integer = ws.ListObjects.Count
        Dim DvPivotCount As Integer = 0
        Dim DvPivots As Excel.PivotTables = Nothing

        DvPivots = CType(ws.PivotTables(), Excel.PivotTables)
        DvPivotCount = CType(ws.PivotTables(), Excel.PivotTables).Count

        ' A sheet with no lists and no pivots leaves the ribbon in whatever state it already has.
        If DvListsCount = 0 AndAlso DvPivotCount = 0 Then Return

        ' With exactly one table, an Active ribbon already shows it, so a selection outside it
        ' changes nothing. With several lists and no pivots, a selection outside every list turns
        ' the ribbon off.
        If DvListsCount + DvPivotCount = 1 Then
            If RibbonState = RibbonStates.Active Then Return
        ElseIf DvPivotCount = 0 AndAlso MyRibbon.LastListObject IsNot Nothing Then
            RibbonTurnOff(ws)
            Return
        End If

        Dim app As Excel.Application = target.Application
        Dim DvPivot As Excel.PivotTable = Nothing

        ' Takes the first pivot whose TableRange2 overlaps the selection.
        For Each pt As Excel.PivotTable In DvPivots
            If app.Intersect(target, pt.TableRange2) IsNot Nothing Then
                DvPivot = pt
                Exit For
            End If
        Next

        ' Outside every pivot the ribbon is turned off only if something is shown. Inside a pivot
        ' it is rebuilt when nothing is shown, when a list is shown, or when the pivot names
        ' differ.
        If DvPivot Is Nothing Then
            If MyRibbon.LastListObject IsNot Nothing Then RibbonTurnOff(ws)
        ElseIf MyRibbon.LastListObject Is Nothing Then
            UpdateRibbon(ws)
        ElseIf MyRibbon.LastListObject.PivotTable Is Nothing Then
            UpdateRibbon(ws)
        ElseIf DvPivot.Name <> MyRibbon.LastListObject.Name Then
            UpdateRibbon(ws)
        End If
    End Sub

    Private Shared Sub RibbonTurnOff(ByVal ws As Excel.Worksheet)

        ' Just one event at time
        Dim NewState As RibbonStates
        If ws Is Nothing Then NewState = RibbonStates.Disabled _
                         Else NewState = RibbonStates.Inactive

        ' Repeated calls for the same kind of sheet return here, so the controls are reset only
        ' once per change of state.
        If RibbonState = NewState Then Return

        RibbonState = NewState

        MyRibbon.LastListObject = Nothing

        With MyRibbon
            .DropDownTableView.Items.Clear()
            .LabelTableView.Enabled = False
            .DropDownTableView.Enabled = False
            .ButtonSave.Enabled = False
            .ButtonShowAll.Enabled = False
            ' Copy-and-insert stays available as long as a worksheet is active.
            .ButtonCopyAndInsertRows.Enabled = (ws IsNot Nothing)
            .Invalidate()
        End With

    End Sub

    '/// <summary>
    '/// This method turns off the whole ribbon.
    '/// </summary>
    Friend Shared Sub DeactivateRibbon()

        With MyRibbon
            .ButtonTableViewsDialog.Enabled = False
            .ButtonOrganizeTableViews.Enabled = False
        End With

        ' Resetting to Active makes sure the switch to Disabled inside UpdateRibbon(Nothing) is
        ' not skipped by the same-state check.
        RibbonState = RibbonStates.Active  ' That is, reset state

        UpdateRibbon(Nothing)
    End Sub

    '/// <summary>
    '/// This method turns on the whole ribbon.
    '/// </summary>
    Friend Shared Sub UpdateRibbon()

        With MyRibbon
            .ButtonTableViewsDialog.Enabled = True
            .ButtonOrganizeTableViews.Enabled = True
        End With

        Dim ws As Excel.Worksheet = Nothing
        Dim activeSheet As Object = MyRibbon.Application.ActiveSheet

        ' When there is no active sheet or it is not a worksheet (a chart sheet, for example),
        ' Nothing is passed on and the ribbon becomes Disabled.
        If activeSheet Is Nothing Then
            ' Do nothing
        ElseIf ExcelCore.ExcelFunctions.GetSheetType(activeSheet) _
            <> Excel.XlSheetType.xlWorksheet Then
            ' Do nothing
        Else
            ws = activeSheet
        End If

        UpdateRibbon(ws)
    End Sub

    Friend Shared Sub UpdateRibbon(ByVal ws As Excel.Worksheet)
        If ws Is Nothing Then
            RibbonTurnOff(ws)
            Return
        End If

        Dim DvListsCount As Integer = ws.ListObjects.Count
        Dim DvPivotCount As Integer = 0

        DvPivotCount = CType(ws.PivotTables(), Excel.PivotTables).Count

        ' A single list or a single pivot is chosen no matter where the selection is. In every
        ' other mix the table under the active cell is used, so with two lists and the active cell
        ' outside both, the ribbon turns off.
        If DvListsCount = 0 AndAlso DvPivotCount = 0 Then
            RibbonTurnOff(ws)
            Return
        ElseIf DvListsCount = 1 AndAlso DvPivotCount = 0 Then
            MyRibbon.LastListObject = New DvListObject(ws.ListObjects(1))
        ElseIf DvListsCount = 0 AndAlso DvPivotCount = 1 Then
            MyRibbon.LastListObject = New DvListObject(CType(ws.PivotTables(), Excel.PivotTables).Item(1))
        Else
            MyRibbon.LastListObject = New DvListObject(ws.Application.ActiveCell)
            If MyRibbon.LastListObject.IsNothing Then
                MyRibbon.LastListObject = Nothing
                RibbonTurnOff(ws)
                Return
            End If
        End If

        RibbonState = RibbonStates.Active

        With MyRibbon
            .DropDownTableView.Items.Clear()
            .LabelTableView.Enabled = True
            .DropDownTableView.Enabled = True
            .ButtonSave.Enabled = True
            .ButtonShowAll.Enabled = True
            .ButtonCopyAndInsertRows.Enabled = True

            Dim my_views As IList(Of String) = _
                            DvApp.GetViews(MyRibbon.LastListObject)

            ' When there are no saved views, one default item is still added to the drop-down.
            If my_views.Count = 0 Then
                .DropDownTableView.Items.Add(New ExcelRibbon.MyRibbonItem)
            Else
                Dim last_view As String = DvApp.GetLastView(MyRibbon.LastListObject)

                For Each View As String In my_views
                    .DropDownTableView.Items.Add _
                        (New ExcelRibbon.MyRibbonItem(View))
                Next
                ' A last view that is empty or not in the list is placed at the top and selected.
                ' With views A and B and last view C, the list becomes C, A, B with index 0, while
                ' a last view of B selects index 1.
                If last_view Is Nothing Then last_view = String.Empty
                Dim i As Integer = my_views.IndexOf(last_view)
                If String.IsNullOrEmpty(last_view) OrElse i = -1 Then
                    .DropDownTableView.Items.Insert(0, _
                                New ExcelRibbon.MyRibbonItem(last_view))
                    .DropDownTableView.SelectedItemIndex = 0
                Else
                    .DropDownTableView.SelectedItemIndex = i
                End If
            End If

            .Invalidate()
        End With

    End Sub

#End Region  ' Events

End Class

End Namespace
