Imports Microsoft.Office.Interop

Namespace SaveToDB
''' <summary>
''' The DbListObject of every table and pivot table of a workbook, kept in DbWorkbook.DbListObjects
''' under IndexName and stored in the SaveToDB_Data sheet by DbSaver.
''' </summary>
Friend NotInheritable Class DbListObjects
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Workbooks whose save was asked for while IsDelayedSave was True. SaveInWorkbook adds each
    ''' workbook once at most, the IsDelayedSave setter empties the list and saves them, and Save
    ''' takes a workbook out so it is not written a second time.
    ''' </summary>
    Private Shared ReadOnly PendingSaves As New List(Of Excel.Workbook)
    Private Shared _IsDelayedSave As Boolean

    ''' <summary>
    ''' While True, SaveInWorkbook waits; setting it False saves what waited.
    ''' </summary>
    Friend Shared Property IsDelayedSave As Boolean
        Get
            Return _IsDelayedSave
        End Get
        Set(value As Boolean)
            ' Setting True only raises the flag. Setting False continues below and saves each
            ' queued workbook once.
            _IsDelayedSave = value
            If value Then Return
            ' The queue is copied and cleared before the loop so the loop walks a fixed snapshot.
            ' Because the flag is already False, SaveInWorkbook writes directly and adds nothing
            ' back to the queue.
            Dim list As Excel.Workbook() = PendingSaves.ToArray()
            PendingSaves.Clear()
            For Each wb As Excel.Workbook In list
                SaveInWorkbook(wb)
            Next
        End Set
    End Property

    ''' <summary>
    ''' Loads lazily, once per workbook. The first call scans every worksheet and adds an entry with
    ''' default settings for each table and pivot table. DbSaver.LoadDbListObjects then applies what
    ''' is stored in the workbook. Later calls return the same dictionary.
    ''' </summary>
    Private Shared Function GetList(ByVal wb As Excel.Workbook) As IDictionary(Of String, DbListObject)
        Dim dwb As DbWorkbook = DbApplication.GetDbWorkbook(wb)
        If Not dwb.DbListObjectsLoaded Then
            ' The flag is set before the scan, so a GetList call made during the scan returns the
            ' partly filled dictionary instead of starting the scan again.
            dwb.DbListObjectsLoaded = True
            For Each ws As Excel.Worksheet In wb.Worksheets
                AddSheetObjects(dwb, ws, Nothing)
            Next
            DbSaver.LoadDbListObjects(wb, dwb.DbListObjects)
        End If
        Return dwb.DbListObjects
    End Function

    ''' <summary>
    ''' Adds the tables of the sheet not known yet; a source workbook gives the objects whose
    ''' settings the copies take.
    ''' </summary>
    Private Shared Sub AddSheetObjects(ByVal dwb As DbWorkbook, ByVal ws As Excel.Worksheet, ByVal source As IDictionary(Of String, DbListObject))
        Dim list As IDictionary(Of String, DbListObject) = dwb.DbListObjects
        ' Reused across iterations; TryGetValue overwrites it on each lookup.
        Dim sourceObject As DbListObject = Nothing
        For Each lo As Excel.ListObject In ws.ListObjects
            ' Existing entries keep their settings and only unknown names are added, so calling
            ' this again for the same sheet changes nothing.
            If list.ContainsKey(lo.Name) Then Continue For
            If source IsNot Nothing AndAlso source.TryGetValue(lo.Name, sourceObject) Then
                ' The new entry is built from the source entry with the same name; without a match
                ' it gets default settings.
                list(lo.Name) = New DbListObject(lo, dwb, sourceObject, True)
            Else
                list(lo.Name) = New DbListObject(lo, dwb)
            End If
        Next
        For Each pt As Excel.PivotTable In CType(ws.PivotTables(), Excel.PivotTables)
            ' Pivot tables are keyed by GetIndexName with the sheet name, while tables use lo.Name
            ' directly.
            Dim name As String = DbListObject.GetIndexName(pt, ws.Name)
            If list.ContainsKey(name) Then Continue For
            If source IsNot Nothing AndAlso source.TryGetValue(name, sourceObject) Then
                list(name) = New DbListObject(pt, dwb, sourceObject, True)
            Else
                list(name) = New DbListObject(pt, dwb)
            End If
        Next
    End Sub

    Friend Shared Function GetDbListObject(ByVal lo As Excel.ListObject) As DbListObject
        If lo Is Nothing Then Return Nothing
        ' The workbook is reached through ListObject.Parent (the worksheet) and then that
        ' worksheet's Parent.
        Dim wb As Excel.Workbook = CType(CType(lo.Parent, Excel.Worksheet).Parent, Excel.Workbook)
        Dim list As IDictionary(Of String, DbListObject) = GetList(wb)
        Dim dlo As DbListObject = Nothing
        ' A table missing from the dictionary, such as one created after the last scan, is added
        ' on demand with default settings. It is not saved to the workbook here.
        If Not list.TryGetValue(lo.Name, dlo) Then
            dlo = New DbListObject(lo, DbApplication.GetDbWorkbook(wb))
            list(lo.Name) = dlo
        End If
        Return dlo
    End Function

    Friend Shared Function GetDbListObject(ByVal pt As Excel.PivotTable) As DbListObject
        If pt Is Nothing Then Return Nothing
        Dim wb As Excel.Workbook = CType(CType(pt.Parent, Excel.Worksheet).Parent, Excel.Workbook)
        Dim list As IDictionary(Of String, DbListObject) = GetList(wb)
        Dim dlo As DbListObject = Nothing
        ' The key comes from GetIndexName(pt), computed here and again when the entry is stored.
        If Not list.TryGetValue(DbListObject.GetIndexName(pt), dlo) Then
            dlo = New DbListObject(pt, DbApplication.GetDbWorkbook(wb))
            list(DbListObject.GetIndexName(pt)) = dlo
        End If
        Return dlo
    End Function

    Friend Shared Function GetDbListObjectByName(ByVal wb As Excel.Workbook, ByVal name As String) As DbListObject
        Dim dlo As DbListObject = Nothing
        ' Invalid requests return Nothing before GetList, so they never trigger the first workbook
        ' scan.
        If wb Is Nothing OrElse String.IsNullOrEmpty(name) Then Return Nothing
        GetList(wb).TryGetValue(name, dlo)
        Return dlo
    End Function

    ''' <summary>
    ''' The table or pivot table at the active cell of the sheet, else the sheet's default
    ''' connected object.
    ''' </summary>
    Friend Shared Function GetActiveDbListObject(ByVal ws As Excel.Worksheet) As DbListObject
        If ws Is Nothing Then Return Nothing
        Dim app As Excel.Application = ws.Application
        ' The active cell counts only when this sheet is the application's active sheet; otherwise
        ' the code falls back to the first connected object.
        If app.ActiveSheet Is ws Then
            Dim cell As Excel.Range = app.ActiveCell
            If cell IsNot Nothing Then
                ' A cell inside a table wins over a pivot table at the same cell.
                If cell.ListObject IsNot Nothing Then Return GetDbListObject(cell.ListObject)
                Dim pt As Excel.PivotTable = cell.GetPivotTable()
                If pt IsNot Nothing Then Return GetDbListObject(pt)
            End If
        End If
        Return GetAnyListObject(ws)
    End Function

    Friend Shared Function GetActiveDbListObject(ByVal wc As WorksheetContext) As DbListObject
        Return GetActiveDbListObject(wc.Worksheet)
    End Function

    ''' <summary>
    ''' Every table and pivot table of the sheet.
    ''' </summary>
    Friend Shared Function GetAllListObjects(ByVal ws As Excel.Worksheet) As IList(Of DbListObject)
        ' Tables come first, then pivot tables, each in the order of the sheet's collection. Each
        ' goes through GetDbListObject, so objects not yet known are registered on the way.
        Dim result As New List(Of DbListObject)
        For Each lo As Excel.ListObject In ws.ListObjects
            result.Add(GetDbListObject(lo))
        Next
        For Each pt As Excel.PivotTable In CType(ws.PivotTables(), Excel.PivotTables)
            result.Add(GetDbListObject(pt))
        Next
        Return result
    End Function

    ''' <summary>
    ''' The tables and pivot tables of the sheet that are connected to a data source.
    ''' </summary>
    Friend Shared Function GetListObjects(ByVal ws As Excel.Worksheet) As IList(Of DbListObject)
        ' Only the objects that ConnectionWizardHelper.WithConnection keeps are returned.
        Return ConnectionWizardHelper.WithConnection(GetAllListObjects(ws)).ToList()
    End Function

    Friend Shared Function GetListObjects(ByVal wb As Excel.Workbook) As IList(Of DbListObject)
        Dim result As New List(Of DbListObject)
        For Each ws As Excel.Worksheet In wb.Worksheets
            result.AddRange(GetListObjects(ws))
        Next
        Return result
    End Function

    Friend Shared Function GetAnyListObject(ByVal ws As Excel.Worksheet) As DbListObject
        ' "First" follows GetAllListObjects, so a connected table is returned before any connected
        ' pivot table. Returns Nothing when there is none.
        Return GetListObjects(ws).FirstOrDefault()
    End Function

    Friend Shared Function GetDefaultListObjectName(ByVal wc As WorksheetContext) As String
        Dim dlo As DbListObject = GetAnyListObject(wc.Worksheet)
        If dlo Is Nothing Then Return Nothing
        ' Side effect: records the name as the sheet's default in DbWorkbook.DefaultListObjects.
        ' That setting is not saved here.
        wc.DbWorkbook.DefaultListObjects(wc.WorksheetName) = dlo.IndexName
        Return dlo.IndexName
    End Function

    Friend Shared Sub AddListObject(ByVal dlo As DbListObject)
        ' Replaces any entry with the same IndexName, then saves the workbook, or queues it while
        ' saving is delayed.
        GetList(dlo.Workbook)(dlo.IndexName) = dlo
        SaveInWorkbook(dlo.Workbook)
    End Sub

    Friend Shared Sub RemoveListObject(ByVal lo As Excel.ListObject, ByVal saveInWorkbook As Boolean)
        Dim wb As Excel.Workbook = CType(CType(lo.Parent, Excel.Worksheet).Parent, Excel.Workbook)
        ' Removes by lo.Name; a missing key is ignored by Remove.
        GetList(wb).Remove(lo.Name)
        ' Qualified with the class name because the Boolean parameter has the same name as the
        ' method.
        If saveInWorkbook Then DbListObjects.SaveInWorkbook(wb)
    End Sub

    ''' <summary>
    ''' Returns True when tables of the sheet were added, removed or renamed since the last check.
    ''' </summary>
    Friend Shared Function CheckListObjectListChanges(ByVal ws As Excel.Worksheet) As Boolean
        Dim wb As Excel.Workbook = CType(ws.Parent, Excel.Workbook)
        Dim dwb As DbWorkbook = DbApplication.GetDbWorkbook(wb)
        Dim list As IDictionary(Of String, DbListObject) = GetList(wb)
        Dim changed As Boolean = False
        ' ToArray gives a snapshot, because the loop removes and re-adds keys in the dictionary.
        For Each p In list.ToArray()
            Dim dlo As DbListObject = p.Value
            ' A dead entry is dropped only when it was last seen on this sheet. Dead entries of
            ' other sheets wait until their own sheet is checked.
            If Not dlo.IsAlive Then
                If dlo.LastSheetName = ws.Name Then
                    dlo.ListObjectRemove()
                    list.Remove(p.Key)
                    changed = True
                End If
            ElseIf dlo.IndexName <> p.Key Then
                list.Remove(p.Key)
                list(dlo.IndexName) = dlo
                If dlo.ListObject IsNot Nothing Then dlo.UpdateListObjectData(dlo.ListObject) Else dlo.UpdateListObjectData(dlo.PivotTable)
                changed = True
            End If
        Next
        ' For example, 2 tables and 1 pivot table give 3. If 3 is already stored, no rescan
        ' happens, so adding one table and removing another between checks goes unseen here.
        Dim count As Integer = ws.ListObjects.Count + CType(ws.PivotTables(), Excel.PivotTables).Count
        Dim lastCount As Integer = -1
        ' Rescans the sheet when no count is stored for it or the count differs. The new count is
        ' stored first.
        If Not dwb.ListObjectCounts.TryGetValue(ws.Name, lastCount) OrElse lastCount <> count Then
            dwb.ListObjectCounts(ws.Name) = count
            AddSheetObjects(dwb, ws, Nothing)
            changed = changed OrElse lastCount >= 0
        End If
        ' The workbook is written only when something changed.
        If changed Then SaveInWorkbook(wb)
        Return changed
    End Function

    Friend Shared Function CheckListObjectListChanges(ByVal wc As WorksheetContext) As Boolean
        Return CheckListObjectListChanges(wc.Worksheet)
    End Function

    Friend Shared Sub SaveInWorkbook(ByVal wb As Excel.Workbook)
        If wb Is Nothing Then Return
        If IsDelayedSave Then
            ' Queued once per workbook; the IsDelayedSave setter saves it later.
            If Not PendingSaves.Contains(wb) Then PendingSaves.Add(wb)
            Return
        End If
        DbSaver.SaveDbListObjects(wb, GetList(wb))
    End Sub

    Friend Shared Sub Save(ByVal wb As Excel.Workbook)
        ' Writes at once, regardless of IsDelayedSave. The workbook is dropped from the queue so a
        ' later flush does not write it again.
        PendingSaves.Remove(wb)
        DbSaver.SaveDbListObjects(wb, GetList(wb))
    End Sub

    Friend Shared Sub AddInRemoved(ByVal wb As Excel.Workbook)
        For Each dlo As DbListObject In GetList(wb).Values
            dlo.AddInRemoved()
        Next
    End Sub

    Friend Shared Sub SheetDelete(ByVal wb As Excel.Workbook, ByVal names As String())
        Dim list As IDictionary(Of String, DbListObject) = GetList(wb)
        For Each p In list.ToArray()
            ' The deleted sheets no longer exist, so entries are matched on the sheet name they
            ' were last seen on.
            If names.Contains(p.Value.LastSheetName) Then
                p.Value.ListObjectRemove()
                list.Remove(p.Key)
            End If
        Next
        SaveInWorkbook(wb)
    End Sub

    Friend Shared Sub SheetRename(ByVal dwb As DbWorkbook, ByVal oldName As String, ByVal newName As String)
        Dim list As IDictionary(Of String, DbListObject) = GetList(dwb.Workbook)
        For Each p In list.ToArray()
            If p.Value.LastSheetName <> oldName Then Continue For
            ' Updating the sheet name can change IndexName; when it no longer matches the key, the
            ' entry is moved to the new key.
            p.Value.UpdateSheetName()
            If p.Key <> p.Value.IndexName Then
                list.Remove(p.Key)
                list(p.Value.IndexName) = p.Value
            End If
        Next
        ' Moves the stored object count to the new name, so the next CheckListObjectListChanges
        ' does not treat the renamed sheet as never checked.
        If dwb.ListObjectCounts.ContainsKey(oldName) Then
            dwb.ListObjectCounts(newName) = dwb.ListObjectCounts(oldName)
            dwb.ListObjectCounts.Remove(oldName)
        End If
        SaveInWorkbook(dwb.Workbook)
    End Sub

    Friend Shared Sub SheetCopy(ByVal wb As Excel.Workbook, ByVal newSheets As String())
        ' Copy within one workbook: there is no source dictionary, so objects on the new sheets
        ' get default settings.
        SheetCrossCopy(wb, newSheets, Nothing)
    End Sub

    Friend Shared Sub SheetCrossCopy(ByVal wb As Excel.Workbook, ByVal newSheets As String(), ByVal sourceWorkbook As Excel.Workbook)
        Dim dwb As DbWorkbook = DbApplication.GetDbWorkbook(wb)
        ' Loading the source workbook's list lets copies take the settings of same-named objects
        ' there.
        Dim source As IDictionary(Of String, DbListObject) = If(sourceWorkbook Is Nothing, Nothing, GetList(sourceWorkbook))
        ' Called only for its side effect. The target's list is loaded before new sheets are
        ' added, so a later first GetList does not scan and load stored data after them.
        GetList(wb)
        For Each name As String In newSheets
            ' TryCast skips sheets that are not worksheets, such as chart sheets.
            Dim ws As Excel.Worksheet = TryCast(wb.Sheets(name), Excel.Worksheet)
            If ws IsNot Nothing Then AddSheetObjects(dwb, ws, source)
        Next
        SaveInWorkbook(wb)
    End Sub

    Friend Shared Sub SheetCrossMove(ByVal wb As Excel.Workbook, ByVal newSheets As String(), ByVal sourceWorkbookName As String, ByVal sourceSheets As String())
        Dim sourceDwb As DbWorkbook = DbApplication.GetDbWorkbook(wb.Application, sourceWorkbookName)
        ' Uses the source's dictionary as it is, without GetList, so an unloaded source is not
        ' loaded now. It is Nothing when the source workbook has no DbWorkbook.
        Dim source As IDictionary(Of String, DbListObject) = If(sourceDwb Is Nothing, Nothing, sourceDwb.DbListObjects)
        Dim dwb As DbWorkbook = DbApplication.GetDbWorkbook(wb)
        GetList(wb)
        For Each name As String In newSheets
            Dim ws As Excel.Worksheet = TryCast(wb.Sheets(name), Excel.Worksheet)
            If ws IsNot Nothing Then AddSheetObjects(dwb, ws, source)
        Next
        If source IsNot Nothing Then
            For Each p In source.ToArray()
                ' Entries of the moved sheets leave the source list, and the source workbook is
                ' then saved without them.
                If sourceSheets.Contains(p.Value.LastSheetName) Then source.Remove(p.Key)
            Next
            SaveInWorkbook(sourceDwb.Workbook)
        End If
        SaveInWorkbook(wb)
    End Sub

End Class
End Namespace
