' Caches the workbook's single-cell defined names and uses that cache to read and write those
' cells in Excel. The cache is keyed by sheet name, with the empty string holding workbook-scope
' names. LoadWorkbook rebuilds it whenever the workbook's name count differs from the stored
' count, and most other methods call LoadWorkbook first, so callers need no separate load step.
' Methods that rename or delete names then call ClearWorkbookData, so the next LoadWorkbook
' rebuilds. Writers switch Excel events off around each write and set them back on in Finally. COM
' errors from names that no longer resolve are swallowed.
Imports System.Runtime.InteropServices
Imports Excel = Microsoft.Office.Interop.Excel

Namespace SaveToDB
Friend NotInheritable Class DbNamedCells

    ''' <summary>
    ''' Backing field for Version; LoadWorkbook raises it on every rebuild, and it is shared across
    ''' all workbooks.
    ''' </summary>
    Private Shared _Version As Integer

    ''' <summary>
    ''' The write happens only if the name is cached for this sheet or for the workbook scope.
    ''' Events are off so the write does not fire the add-in's own change handlers. Finally sets
    ''' EnableEvents to True whatever it was before the call.
    ''' </summary>
    Friend Shared Sub UpdateNamedCell(ByVal ws As Excel.Worksheet, ByVal name As String, ByVal value As Object)
        If Not HasNamedCell(ws, name) Then Return

        Dim app = ws.Application
        app.EnableEvents = False
        Try
            ws.Range(name).Value = value
        Catch ex As COMException
            'Continue - Name was out of scope - Enough to ignore safely
        Finally
            app.EnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Writes the eight fixed SaveToDB_ names inside one events-off block. Each name missing from
    ''' the cache is skipped quietly by UpdatePredefinedName.
    ''' </summary>
    Friend Shared Sub UpdatePredefinedNames(ByVal ws As Excel.Worksheet, ByVal queryName As String, ByVal translatedName As String, ByVal translatedDesc As String,
                                            ByVal translatedComment As String, ByVal commandText As String, ByVal connectionString As String,
                                            ByVal fileName As String, ByVal fullFileName As String)
        Dim app = ws.Application
        app.EnableEvents = False

        Try
            UpdatePredefinedName(ws, "SaveToDB_Object", queryName)
            UpdatePredefinedName(ws, "SaveToDB_Name", translatedName)
            UpdatePredefinedName(ws, "SaveToDB_Desc", translatedDesc)
            UpdatePredefinedName(ws, "SaveToDB_Comment", translatedComment)
            UpdatePredefinedName(ws, "SaveToDB_CommandText", commandText)
            UpdatePredefinedName(ws, "SaveToDB_ConnectionString", connectionString)
            UpdatePredefinedName(ws, "SaveToDB_FileName", fileName)
            UpdatePredefinedName(ws, "SaveToDB_FullFileName", fullFileName)
        Finally
            app.EnableEvents = True
        End Try

    End Sub

    ''' <summary>
    ''' Same as the longer overload, but updates only the command text and connection string cells.
    ''' </summary>
    Friend Shared Sub UpdatePredefinedNames(ByVal ws As Excel.Worksheet, ByVal commandText As String, ByVal connectionString As String)
        Dim app = ws.Application
        app.EnableEvents = False
        Try
            UpdatePredefinedName(ws, "SaveToDB_CommandText", commandText)
            UpdatePredefinedName(ws, "SaveToDB_ConnectionString", connectionString)
        Finally
            app.EnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Writes the value and scales the row height by the change in line count, where lines are the
    ''' Chr(10) count plus one. For example, old "a\nb" is 2 lines and new "x\ny\nz" is 3 lines, so
    ''' a 30pt row becomes 30 / 2 * 3 = 45pt. Every COM error in the body is ignored.
    ''' </summary>
    Private Shared Sub UpdatePredefinedName(ByVal ws As Excel.Worksheet, ByVal name As String, ByVal value As String)
        Try
            If Not HasNamedCell(ws, name) Then Return

            Dim rng As Excel.Range = ws.Range(name)
            ' Both counts default to 1, so an empty or non-text side counts as a single line.
            Dim realRows As Integer = 1
            Dim oldRows As Integer = 1

            Dim oldValue = rng.Value
            ' Nothing is written when both the old and the new value are empty.
            If oldValue Is Nothing And String.IsNullOrEmpty(value) Then Return

            If oldValue Is Nothing Then
                realRows = Len(value) - Len(value.Replace(Chr(10), "")) + 1
            Else
                ' The new value is empty, so realRows stays 1 and the row shrinks back to one
                ' line's height.
                If String.IsNullOrEmpty(value) Then
                    If TypeOf (oldValue) Is String Then
                        oldRows = Len(oldValue) - Len(CStr(oldValue).Replace(Chr(10), "")) + 1
                    End If
                Else
                    ' Identical text returns before any write, which also leaves the row height
                    ' untouched.
                    If oldValue.ToString = value Then Return
                    realRows = Len(value) - Len(value.Replace(Chr(10), "")) + 1
                    If TypeOf (oldValue) Is String Then
                        oldRows = Len(oldValue) - Len(CStr(oldValue).Replace(Chr(10), "")) + 1
                    End If
                End If
            End If

            rng.Value = value

            ' After the write, a cell in a hidden column keeps its column width at 0.08.
            If CBool(rng.EntireColumn.Hidden) AndAlso CDbl(rng.ColumnWidth) <> 0.08 Then
                rng.ColumnWidth = 0.08
            End If

            ' A row on a hidden sheet row is not resized, so it stays hidden.
            If oldRows = realRows Then Return
            If CBool(rng.EntireRow.Hidden) Then Return
            rng.RowHeight = CDbl(rng.RowHeight) / oldRows * realRows
        Catch ex As COMException
            'Continue - Name was out of scope - Enough to ignore safely
        End Try
    End Sub

    ''' <summary>
    ''' Resets the cached count to 0 and empties both maps, so the next LoadWorkbook rebuilds. When
    ''' the workbook has no names at all, the count already matches 0, and the empty maps stay as
    ''' the valid cache.
    ''' </summary>
    Friend Shared Sub ClearWorkbookData(ByVal wb As Excel.Workbook)
        If wb Is Nothing Then Return
        Dim dbWorkbook = DbApplication.GetDbWorkbook(wb)
        If dbWorkbook Is Nothing Then Return

        dbWorkbook.NamedCellsCount = 0
        dbWorkbook.NamedRanges.Clear()
        dbWorkbook.NamedCells.Clear()
    End Sub

    ''' <summary>
    ''' Drops the cache entries keyed by deleted sheet names. NamedRanges is cleaned only when
    ''' NamedCells had that sheet. The stored count is left unchanged.
    ''' </summary>
    Friend Shared Sub SheetDelete(ByVal wb As Excel.Workbook, ByVal names() As String)
        Dim dbWorkbook = DbApplication.GetDbWorkbook(wb)
        Dim name As String
        For Each name In names
            If dbWorkbook.NamedCells.Remove(name) Then
                dbWorkbook.NamedRanges.Remove(name)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Moves both cache entries to the new sheet name. An existing entry under newName is
    ''' overwritten.
    ''' </summary>
    Friend Shared Sub SheetRename(ByVal dbWorkbook As DbWorkbook, ByVal oldName As String, ByVal newName As String)
        If dbWorkbook.NamedCells.ContainsKey(oldName) Then
            dbWorkbook.NamedCells(newName) = dbWorkbook.NamedCells(oldName)
            dbWorkbook.NamedCells.Remove(oldName)
        End If
        If dbWorkbook.NamedRanges.ContainsKey(oldName) Then
            dbWorkbook.NamedRanges(newName) = dbWorkbook.NamedRanges(oldName)
            dbWorkbook.NamedRanges.Remove(oldName)
        End If
    End Sub

    ''' <summary>
    ''' Looks up "CursorRow_" plus the table name, so table "Orders" gives "CursorRow_Orders".
    ''' Workbook scope is tried first through Application.Range, then sheet scope. The method
    ''' returns Nothing when neither resolves.
    ''' </summary>
    Friend Shared Function GetCursorCell(ByVal lo As Excel.ListObject) As Excel.Range
        Dim ws = DirectCast(lo.Parent, Excel.Worksheet)
        Dim wb = DirectCast(ws.Parent, Excel.Workbook)
        Dim dbWorkbook = LoadWorkbook(wb)
        Dim name As String = "CursorRow_" & lo.Name
        Dim nSet As ISet(Of String) = Nothing
        If dbWorkbook.NamedCells.TryGetValue("", nSet) AndAlso nSet.Contains(name) Then
            Try
                Return wb.Application.Range(name)
            Catch ex As COMException
                'Continue - Name was out of scope
            End Try
        End If
        If dbWorkbook.NamedCells.TryGetValue(ws.Name, nSet) AndAlso nSet.Contains(name) Then
            Try
                Return ws.Range(name)
            Catch ex As COMException
                'Continue - Name was out of scope
            End Try
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Workbook-scope matches come first, then sheet-scope matches. The same name can appear twice
    ''' if it exists in both scopes.
    ''' </summary>
    Friend Shared Function GetListObjectFieldCellNames(ByVal lo As Excel.ListObject) As IList(Of String)
        Dim ws = DirectCast(lo.Parent, Excel.Worksheet)
        Dim wb = DirectCast(ws.Parent, Excel.Workbook)
        Dim dbWorkbook = LoadWorkbook(wb)
        Dim lst As New List(Of String)

        Dim loName = lo.Name
        GetListObjectFieldCellNames(dbWorkbook, "", loName, lst)
        GetListObjectFieldCellNames(dbWorkbook, ws.Name, loName, lst)

        Return lst
    End Function

    ''' <summary>
    ''' Matches names beginning with "field_&lt;table&gt;_", ignoring case. The name must be longer
    ''' than that prefix, so "field_Orders_Qty" matches but a bare "field_Orders_" does not.
    ''' </summary>
    Private Shared Sub GetListObjectFieldCellNames(ByVal dbWorkbook As DbWorkbook, ByVal sheetName As String, ByVal loName As String, ByVal list As IList(Of String))
        Dim header = "field_" & loName & "_"
        Dim nSet As ISet(Of String) = Nothing
        If dbWorkbook.NamedCells.TryGetValue(sheetName, nSet) Then
            For Each name In nSet
                If name.Length > header.Length AndAlso name.StartsWith(header, StringComparison.OrdinalIgnoreCase) Then
                    list.Add(name)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Renames every field name of the table by replacing "_" plus the old name with "_" plus the
    ''' new one. With old "Orders" and new "Sales", "field_Orders_Qty" becomes "field_Sales_Qty".
    ''' When onSheetOnly is True, workbook-scope names are left alone.
    ''' </summary>
    Friend Shared Sub RenameTableNames(ByVal lo As Excel.ListObject, ByVal oldName As String, ByVal onSheetOnly As Boolean)
        Dim ws = DirectCast(lo.Parent, Excel.Worksheet)
        Dim wb = DirectCast(ws.Parent, Excel.Workbook)
        Dim dbWorkbook = LoadWorkbook(wb)
        Dim oldPart = "_" & oldName
        Dim newPart = "_" & lo.Name
        Dim lst As New List(Of String)

        If Not onSheetOnly Then
            GetListObjectFieldCellNames(dbWorkbook, "", oldName, lst)
            For Each name In lst
                Try
                    Dim nm = wb.Names.Item(name)
                    nm.Name = name.Replace(oldPart, newPart)
                Catch ex As COMException
                    'Continue - Name was out of scope
                End Try
            Next
            ' The list is reused for the sheet-scope pass, so the workbook-scope names must not be
            ' renamed twice.
            lst.Clear()
        End If

        GetListObjectFieldCellNames(dbWorkbook, ws.Name, oldName, lst)
        For Each name In lst
            Try
                Dim nm = ws.Names.Item(name)
                nm.Name = name.Replace(oldPart, newPart)
            Catch ex As COMException
                'Continue - Name was out of scope
            End Try
        Next

        ' A rename keeps the name count the same, so the count check in LoadWorkbook would not
        ' notice it. The cache is reset explicitly here.
        ClearWorkbookData(wb)
    End Sub

    ''' <summary>
    ''' Deletes the Excel names of the table's field cells in both scopes. The loops walk the cached
    ''' sets and delete from Excel's Names, so the sets are not modified while they are enumerated.
    ''' </summary>
    Friend Shared Sub DeleteTableFields(ByVal lo As Excel.ListObject)
        Dim ws = DirectCast(lo.Parent, Excel.Worksheet)
        Dim wb = DirectCast(ws.Parent, Excel.Workbook)
        Dim dbWorkbook = LoadWorkbook(wb)
        Dim header = "field_" & lo.Name & "_"
        Dim nSet As ISet(Of String) = Nothing
        If dbWorkbook.NamedCells.TryGetValue("", nSet) Then
            For Each name In nSet
                If name.Length > header.Length AndAlso name.StartsWith(header, StringComparison.OrdinalIgnoreCase) Then
                    Try
                        wb.Names.Item(name).Delete()
                    Catch ex As COMException
                        'Continue - Name was out of scope
                    End Try
                End If
            Next
        End If
        If dbWorkbook.NamedCells.TryGetValue(ws.Name, nSet) Then
            For Each name In nSet
                If name.Length > header.Length AndAlso name.StartsWith(header, StringComparison.OrdinalIgnoreCase) Then
                    Try
                        ws.Names.Item(name).Delete()
                    Catch ex As COMException
                        'Continue - Name was out of scope
                    End Try
                End If
            Next
        End If
        ' The cache still lists the deleted names, so it is cleared to force a rebuild.
        ClearWorkbookData(wb)
    End Sub

    ''' <summary>
    ''' A name is broken when IsError flags its RefersToRange or when reading RefersToRange throws.
    ''' Broken names are collected first and deleted after the loop over wb.Names ends. The method
    ''' returns True if anything was removed.
    ''' </summary>
    Friend Shared Function CleanNamedCells(ByVal wb As Excel.Workbook) As Boolean
        Dim changed As Boolean = False
        Dim removeList = New List(Of Excel.Name)()
        For Each nm As Excel.Name In wb.Names
            Try
                If Not IsError(nm.RefersToRange) Then Continue For
                changed = True
                removeList.Add(nm)
            Catch ex As ExternalException
                changed = True
                removeList.Add(nm)
            End Try
        Next

        If changed Then
            For Each nm In removeList
                Try
                    nm.Delete()
                Catch ex As COMException
                    'Continue - Name was out of scope
                End Try
            Next
            ' Clearing and then loading rebuilds the cache at once from the remaining names.
            ClearWorkbookData(wb)
            LoadWorkbook(wb)
        End If
        Return changed
    End Function

    ''' <summary>
    ''' Collects the cached names for each cell of the range by matching the cell's Address against
    ''' the addresses LoadWorkbook stored. For example, A1:B2 checks four addresses.
    ''' </summary>
    Friend Shared Function GetCellNames(ByVal r As Excel.Range) As IList(Of String)
        Dim ws = r.Worksheet
        Dim wb = DirectCast(ws.Parent, Excel.Workbook)
        Dim dbWorkbook = LoadWorkbook(wb)
        Dim lst As IList(Of String) = Nothing
        Dim list As IDictionary(Of String, IList(Of String)) = Nothing
        Dim res As New List(Of String)
        If Not dbWorkbook.NamedRanges.TryGetValue(ws.Name, list) Then Return res

        For Each cl As Excel.Range In r.Cells
            If Not list.TryGetValue(cl.Address, lst) Then Continue For
            For Each name As String In lst
                res.Add(name)
            Next
        Next
        Return res
    End Function

    ''' <summary>
    ''' Sheet scope is checked before workbook scope. A name in either one counts.
    ''' </summary>
    Friend Shared Function HasNamedCell(ByVal ws As Excel.Worksheet, ByVal name As String) As Boolean
        Dim wb = DirectCast(ws.Parent, Excel.Workbook)
        Dim dbWorkbook = LoadWorkbook(wb)
        Dim lst As ISet(Of String) = Nothing
        If dbWorkbook.NamedCells.TryGetValue(ws.Name, lst) AndAlso lst.Contains(name) Then Return True
        If dbWorkbook.NamedCells.TryGetValue("", lst) AndAlso lst.Contains(name) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Unlike HasNamedCell, this ignores workbook-scope names.
    ''' </summary>
    Friend Shared Function HasWorksheetNamedCell(ByVal ws As Excel.Worksheet, ByVal name As String) As Boolean
        Dim wb = DirectCast(ws.Parent, Excel.Workbook)
        Dim dbWorkbook = LoadWorkbook(wb)
        Dim lst As ISet(Of String) = Nothing
        If dbWorkbook.NamedCells.TryGetValue(ws.Name, lst) AndAlso lst.Contains(name) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Builds a case-insensitive map of context values. The workbook name and path are set first,
    ''' then workbook-scope cells, then sheet-scope cells, which overwrite any same-named workbook
    ''' cell. The sheetname and datalanguage keys are set last and override any cells with those
    ''' names.
    ''' </summary>
    Friend Shared Function GetContextValues(ByVal ws As Excel.Worksheet) As IDictionary(Of String, Object)
        Dim wb = DirectCast(ws.Parent, Excel.Workbook)
        Dim app = ws.Application
        Dim dbWorkbook = LoadWorkbook(wb)
        Dim res = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        res("workbookname") = wb.Name
        res("workbookpath") = wb.Path
        Dim lst As ISet(Of String) = Nothing
        If dbWorkbook.NamedCells.TryGetValue("", lst) Then
            ' ToList takes a copy, because the Catch removes from the same set while the loop
            ' runs. A name that fails to read is dropped from the cache.
            For Each name As String In lst.ToList
                Try
                    res(name) = app.Range(name).Value
                Catch ex As ExternalException
                    'Remove not existing cell
                    lst.Remove(name)
                End Try
            Next
        End If
        If dbWorkbook.NamedCells.TryGetValue(ws.Name, lst) Then
            For Each name As String In lst.ToList
                Try
                    res(name) = ws.Range(name).Value
                Catch ex As ExternalException
                    'Remove not existing cell
                    lst.Remove(name)
                End Try
            Next
        End If
        res("sheetname") = ws.Name
        res("datalanguage") = dbWorkbook.DataLanguage
        Return res
    End Function

    ''' <summary>
    ''' Returns the values of named cells inside the range, keyed by name with case-sensitive keys.
    ''' A sheet with no sheet-level names returns an empty map at once.
    ''' </summary>
    Friend Shared Function GetRangeContextValues(ByVal r As Excel.Range) As IDictionary(Of String, Object)
        Dim res = New Dictionary(Of String, Object)
        Dim sh = r.Worksheet
        If sh.Names.Count = 0 Then Return res
        Dim lst = GetCellNames(r)
        For Each cellName In lst
            Try
                res.Item(cellName) = sh.Range(cellName).Value
            Catch ex As COMException
                'Continue - Name was out of scope - Enough to ignore safely
            End Try
        Next
        Return res
    End Function

    ''' <summary>
    ''' Lets callers tell whether the name cache has been rebuilt since they last read it.
    ''' </summary>
    Friend Shared Property Version As Integer
        Get
            Return _Version
        End Get
        Private Set(ByVal value As Integer)
            _Version = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the cached DbWorkbook and rebuilds it only when wb.Names.Count differs from the
    ''' stored count. Each rebuild raises Version.
    ''' </summary>
    Friend Shared Function LoadWorkbook(ByVal wb As Excel.Workbook) As DbWorkbook
        Dim dbWorkbook = DbApplication.GetDbWorkbook(wb)
        Dim nCount = wb.Names.Count

        If dbWorkbook.NamedCellsCount = nCount Then Return dbWorkbook

        Version = Version + 1
        dbWorkbook.NamedCellsCount = nCount
        dbWorkbook.NamedRanges.Clear()
        dbWorkbook.NamedCells.Clear()
        ' The workbook-scope set always exists after a rebuild, even when it is empty.
        dbWorkbook.NamedCells("") = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each nm As Excel.Name In wb.Names
            Try
                Dim name = nm.Name
                If name.StartsWith("_xlfn.", StringComparison.Ordinal) Then Continue For
                Dim r = nm.RefersToRange
                ' Only names referring to exactly one cell are cached. Names whose RefersToRange
                ' throws are skipped by the Catch.
                If r.Cells.Count <> 1 Then Continue For
                Dim sheetName = r.Worksheet.Name
                Dim pos = name.IndexOf("!"c)
                ' A name without "!" is workbook scope. Otherwise it is cached under the sheet its
                ' cell is on, with the sheet prefix removed.
                If pos < 0 Then
                    dbWorkbook.NamedCells("").Add(name)
                Else
                    If Not dbWorkbook.NamedCells.ContainsKey(sheetName) Then dbWorkbook.NamedCells.Add(sheetName, New HashSet(Of String)(StringComparer.OrdinalIgnoreCase))
                    If name.StartsWith(sheetName & "!", StringComparison.Ordinal) Then
                        name = name.Substring(sheetName.Length + 1)
                    ElseIf name.StartsWith("'" & sheetName & "'!", StringComparison.Ordinal) Then
                        ' The quoted form adds two quotes and "!". For example, "'My Sheet'!Total"
                        ' has sheet name length 8, so Substring(11) gives "Total".
                        name = name.Substring(sheetName.Length + 3)
                    End If
                    dbWorkbook.NamedCells(sheetName).Add(name)
                End If
                Dim adr = r.Address
                If Not dbWorkbook.NamedRanges.ContainsKey(sheetName) Then
                    ' A new sheet entry also gets the list for its first address straight away.
                    dbWorkbook.NamedRanges.Add(sheetName, New Dictionary(Of String, IList(Of String))(StringComparer.OrdinalIgnoreCase))
                    dbWorkbook.NamedRanges(sheetName)(adr) = New List(Of String)
                ElseIf Not dbWorkbook.NamedRanges(sheetName).ContainsKey(adr) Then
                    dbWorkbook.NamedRanges(sheetName)(adr) = New List(Of String)
                End If
                ' Sheet-scope names are stored in their stripped form, the same form the
                ' NamedCells sets hold.
                dbWorkbook.NamedRanges(sheetName)(adr).Add(name)
            Catch ex As ExternalException
                'Ignore such errors
            End Try

        Next
        Return dbWorkbook
    End Function

    ''' <summary>
    ''' The private constructor prevents instances; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

End Class
End Namespace
