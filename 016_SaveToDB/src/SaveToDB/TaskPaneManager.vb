Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools

Namespace SaveToDB
''' <summary>
''' Keeps one task pane of task parts per workbook and one cell editor pane. A part is known by
''' its workbook, table and name (TaskPartInfo.ID); Closed marks a part the user closed.
''' </summary>
Friend NotInheritable Class TaskPaneManager
    ''' <summary>
    ''' Private constructor: all state is shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' One task pane per workbook, keyed by the workbook's name at the time the pane was created.
    ''' Panes are created lazily by GetPane.
    ''' </summary>
    Private Shared ReadOnly Panes As New Dictionary(Of String, TaskPaneControl)
    ''' <summary>
    ''' Part infos keyed by workbook, table and part name. Because the workbook name comes first,
    ''' WorkbookInfos can select one workbook's parts by prefix.
    ''' </summary>
    Private Shared ReadOnly Infos As New Dictionary(Of String, TaskPartInfo)
    ''' <summary>
    ''' The single cell editor pane, shared by all workbooks and created on the first
    ''' ShowCellEditor. It is not in Panes, so WorkbookClose never removes it.
    ''' </summary>
    Private Shared Editor As TaskPaneControl

    ''' <summary>
    ''' Creates the control and registers it as a custom task pane with the given title. The pane is
    ''' docked at the position number kept in DbRegistry, cast to MsoCTPDockPosition.
    ''' </summary>
    Private Shared Function CreatePane(ByVal app As Excel.Application, ByVal title As String) As TaskPaneControl
        Dim control As New TaskPaneControl()
        control.Application = app
        control.CustomTaskPane = Globals.ThisAddIn.CustomTaskPanes.Add(control, title)
        control.CustomTaskPane.DockPosition = CType(SaveToDB.AppReg.DbRegistry.TaskPaneDockPosition, MsoCTPDockPosition)
        Return control
    End Function

    Private Shared Function GetPane(ByVal wb As Excel.Workbook) As TaskPaneControl
        Dim control As TaskPaneControl = Nothing
        ' A workbook's pane is created the first time a part is added for it.
        If Not Panes.TryGetValue(wb.Name, control) Then
            control = CreatePane(wb.Application, "SaveToDB")
            Panes.Add(wb.Name, control)
        End If
        Return control
    End Function

    ''' <summary>
    ''' NUL separators keep the names apart; for example, ("A", "BC", "p") and ("AB", "C", "p") give
    ''' different keys.
    ''' </summary>
    Private Shared Function Key(ByVal wbName As String, ByVal loName As String, ByVal name As String) As String
        Return wbName & vbNullChar & loName & vbNullChar & name
    End Function

    Private Shared Function GetInfo(ByVal lo As Excel.ListObject, ByVal name As String, ByVal create As Boolean) As TaskPartInfo
        ' A table's parent is its worksheet, and the worksheet's parent is its workbook. The sheet
        ' name goes into the info and the workbook name into the key.
        Dim ws As Excel.Worksheet = CType(lo.Parent, Excel.Worksheet)
        Dim wb As Excel.Workbook = CType(ws.Parent, Excel.Workbook)
        Dim info As TaskPartInfo = Nothing
        ' With create False, a missing part gives Nothing, and every caller that passes False
        ' checks for it. With True, a new info starts with the part name as its caption and is
        ' bound to the workbook's pane.
        If Not Infos.TryGetValue(Key(wb.Name, lo.Name, name), info) AndAlso create Then
            info = New TaskPartInfo() With {.WorksheetName = ws.Name, .ListObjectName = lo.Name, .Name = name, .Caption = name}
            info.TaskPane = GetPane(wb).CustomTaskPane
            Infos.Add(Key(wb.Name, lo.Name, name), info)
        End If
        Return info
    End Function

    Private Shared Function WorkbookInfos(ByVal wbName As String) As List(Of KeyValuePair(Of String, TaskPartInfo))
        ' The separator is part of the prefix, so "Book1" does not pick up the parts of "Book10".
        ' ToList returns a copy, so callers may remove entries from Infos while looping over the
        ' result.
        Return Infos.Where(Function(p) p.Key.StartsWith(wbName & vbNullChar, StringComparison.Ordinal)).ToList()
    End Function

    Private Shared Function ListObjectInfos(ByVal lo As Excel.ListObject) As List(Of TaskPartInfo)
        Dim wb As Excel.Workbook = CType(CType(lo.Parent, Excel.Worksheet).Parent, Excel.Workbook)
        ' Filters the workbook's parts by table name only; table names are unique within a
        ' workbook, so the sheet need not be compared.
        Return WorkbookInfos(wb.Name).Select(Function(p) p.Value).Where(Function(i) i.ListObjectName = lo.Name).ToList()
    End Function

    Private Shared Sub UpdateVisible(ByVal control As TaskPaneControl)
        ' The pane is shown exactly when the control reports at least one visible part, and hidden
        ' otherwise.
        control.CustomTaskPane.Visible = control.VisibleTaskPartCount > 0
    End Sub

    Friend Shared Sub AddWebImage(ByVal lo As Excel.ListObject, ByVal partName As String, ByVal columnName As String, ByVal url As String)
        ' Unlike AddTable, this adds the picture even to a part the user closed, and it uses the
        ' column name as the caption.
        Dim info As TaskPartInfo = GetInfo(lo, partName, True)
        info.Caption = columnName
        info.Control.AddPicture(info, url)
        UpdateVisible(info.Control)
    End Sub

    Friend Shared Sub AddTable(ByVal lo As Excel.ListObject, ByVal partName As String, ByVal caption As String, ByVal data As DataTable, ByVal transpose As FormGrid.ShowDataMode)
        Dim info As TaskPartInfo = GetInfo(lo, partName, True)
        ' A part the user closed stays closed and gets no new data until ResetListObjectTaskParts
        ' clears its Closed flag.
        If info.Closed Then Return
        info.Caption = caption
        info.Control.AddTable(info, data, transpose)
        UpdateVisible(info.Control)
    End Sub

    Friend Shared Function IsTaskPartClosed(ByVal context As ListObjectContext, ByVal partName As String) As Boolean
        ' Creates no info; a part that was never added counts as open.
        Dim info As TaskPartInfo = GetInfo(context.ListObject, partName, False)
        Return info IsNot Nothing AndAlso info.Closed
    End Function

    Friend Shared Sub ClearTaskParts(ByVal context As ListObjectContext, ByVal partNames As String())
        For Each name As String In partNames
            Dim info As TaskPartInfo = GetInfo(context.ListObject, name, False)
            ' Clears only the content. The info, its Closed flag and the pane's visibility stay as
            ' they are.
            If info IsNot Nothing Then info.Control.ClearTaskPart(info)
        Next
    End Sub

    Friend Shared Function AllPartsClosed(ByVal dlo As DbListObject) As Boolean
        If dlo.ListObject Is Nothing Then Return False ' a pivot table has no task parts
        Dim list As List(Of TaskPartInfo) = ListObjectInfos(dlo.ListObject)
        ' A table with no parts gives False, so "all closed" needs at least one part.
        Return list.Count > 0 AndAlso list.All(Function(i) i.Closed)
    End Function

    Friend Shared Sub RemoveTaskPart(ByVal dlo As DbListObject, ByVal partName As String)
        Dim info As TaskPartInfo = GetInfo(dlo.ListObject, partName, False)
        If info Is Nothing Then Return
        info.Control.RemoveTaskPart(info)
        UpdateVisible(info.Control)
        ' The key is found by matching this same info object. GetInfo has just returned it from
        ' Infos, so First always finds a match.
        Infos.Remove(Infos.First(Function(p) p.Value Is info).Key)
    End Sub

    Friend Shared Sub RemoveListObject(ByVal wb As Excel.Workbook, ByVal loName As String)
        ' WorkbookInfos returns a copy, which allows removing entries from Infos inside the loop.
        For Each p In WorkbookInfos(wb.Name).Where(Function(i) i.Value.ListObjectName = loName)
            p.Value.Control.RemoveTaskPart(p.Value)
            Infos.Remove(p.Key)
        Next
    End Sub

    Friend Shared Sub ListObjectRename(ByVal lo As Excel.ListObject, ByVal oldName As String)
        Dim wb As Excel.Workbook = CType(CType(lo.Parent, Excel.Worksheet).Parent, Excel.Workbook)
        For Each p In WorkbookInfos(wb.Name).Where(Function(i) i.Value.ListObjectName = oldName)
            ' The ID is read before and after the table name changes, so the control can move the
            ' part from its old ID to the new one.
            Dim oldID As String = p.Value.ID
            p.Value.ListObjectName = lo.Name
            p.Value.Control.ListObjectRename(p.Value.ID, oldID)
            Infos.Remove(p.Key)
            ' The entry is re-added under the key with the new table name, so later lookups by the
            ' renamed table find it.
            Infos(Key(wb.Name, lo.Name, p.Value.Name)) = p.Value
        Next
    End Sub

    ''' <summary>
    ''' Opens again the parts of the table that the user closed.
    ''' </summary>
    Friend Shared Sub ResetListObjectTaskParts(ByVal context As ListObjectContext)
        ' Only the flags are cleared; the parts show content again when AddTable next fills them.
        For Each info As TaskPartInfo In ListObjectInfos(context.ListObject)
            info.Closed = False
        Next
    End Sub

    Friend Shared Sub CloseListObjectTaskParts(ByVal context As ListObjectContext)
        For Each info As TaskPartInfo In ListObjectInfos(context.ListObject)
            ' Each part is closed in its control and marked, so AddTable will skip it and
            ' AllPartsClosed counts it.
            info.Control.CloseTaskPart(info)
            info.Closed = True
            UpdateVisible(info.Control)
        Next
    End Sub

    ''' <summary>
    ''' Parts of tables on other sheets are hidden.
    ''' </summary>
    Friend Shared Sub SheetActivate(ByVal sh As Object)
        Dim ws As Excel.Worksheet = TryCast(sh, Excel.Worksheet)
        If ws Is Nothing Then Return
        Dim wb As Excel.Workbook = CType(ws.Parent, Excel.Workbook)
        Dim control As TaskPaneControl = Nothing
        ' A workbook without a pane has no parts to hide.
        If Not Panes.TryGetValue(wb.Name, control) Then Return
        For Each p In WorkbookInfos(wb.Name)
            ' Parts of the active sheet are not reopened here. Closed is not set for the others,
            ' so AddTable can fill and show them again later.
            If p.Value.WorksheetName <> ws.Name Then control.CloseTaskPart(p.Value)
        Next
        UpdateVisible(control)
    End Sub

    Friend Shared Sub SheetRename(ByVal dwb As DbWorkbook, ByVal oldName As String, ByVal newName As String)
        ' Only the stored sheet name changes. Keys contain no sheet name, so they stay valid.
        For Each p In WorkbookInfos(dwb.Workbook.Name).Where(Function(i) i.Value.WorksheetName = oldName)
            p.Value.WorksheetName = newName
        Next
    End Sub

    Friend Shared Sub WorkbookDeactivate(ByVal wb As Excel.Workbook)
        Dim control As TaskPaneControl = Nothing
        ' Hides the pane but keeps it and its part infos; UpdateVisible shows it again when a part
        ' changes.
        If Panes.TryGetValue(wb.Name, control) Then control.CustomTaskPane.Visible = False
    End Sub

    ''' <summary>
    ''' Drops the workbook's part infos and its pane, and removes the task pane from the add-in. A
    ''' workbook without a pane has no infos, because GetInfo creates the pane along with the first
    ''' info.
    ''' </summary>
    Friend Shared Sub WorkbookClose(ByVal app As Excel.Application, ByVal name As String)
        Dim control As TaskPaneControl = Nothing
        If Not Panes.TryGetValue(name, control) Then Return
        For Each p In WorkbookInfos(name)
            Infos.Remove(p.Key)
        Next
        Panes.Remove(name)
        Globals.ThisAddIn.CustomTaskPanes.Remove(control.CustomTaskPane)
    End Sub

    ''' <summary>
    ''' Keeps the column layouts of the workbook's parts in their TaskPartInfo.
    ''' </summary>
    Friend Shared Sub SaveTaskPanes(ByVal wb As Excel.Workbook)
        ' Each part's control writes its current state back into the info; nothing is written to
        ' the workbook here.
        For Each p In WorkbookInfos(wb.Name)
            p.Value.Control.UpdateTaskPartInfo(p.Value)
        Next
    End Sub

    Friend Shared ReadOnly Property CellEditorVisible As Boolean
        Get
            ' False while the editor has not been created yet.
            Return Editor IsNot Nothing AndAlso Editor.CustomTaskPane.Visible
        End Get
    End Property

    Friend Shared ReadOnly Property CellEditorFloated As Boolean
        Get
            ' Also False before the editor exists, whatever position is stored in the registry.
            Return Editor IsNot Nothing AndAlso Editor.CustomTaskPane.DockPosition = MsoCTPDockPosition.msoCTPDockPositionFloating
        End Get
    End Property

    ''' <summary>
    ''' Later calls reuse the same pane; they only replace its text and show it.
    ''' </summary>
    Friend Shared Sub ShowCellEditor(ByVal text As String)
        If Editor Is Nothing Then
            Editor = CreatePane(Globals.ThisAddIn.Application, "SaveToDB Editor")
            ' The size kept is the floating editor's (TaskPaneControl); a docked pane takes only its width or height.
            If Editor.CustomTaskPane.DockPosition = MsoCTPDockPosition.msoCTPDockPositionFloating Then
                Editor.CustomTaskPane.Height = SaveToDB.AppReg.DbRegistry.CellEditorHeight
                Editor.CustomTaskPane.Width = SaveToDB.AppReg.DbRegistry.CellEditorWidth
            End If
        End If
        Editor.SetCellEditorText(text)
        Editor.CustomTaskPane.Visible = True
    End Sub

    Friend Shared Sub HideCellEditor()
        ' Hides the editor without removing it, so its position and size stay for the next
        ' ShowCellEditor.
        If Editor IsNot Nothing Then Editor.CustomTaskPane.Visible = False
    End Sub

End Class
End Namespace
