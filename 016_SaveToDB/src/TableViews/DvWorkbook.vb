' Keeps the named views saved for the tables and pivot tables of one workbook. Each view is a
' stored format under the key "listName - viewName", and the view names of each list are kept as
' an array under a "Views of [listName]" header on the TableViews_Data sheet, through
' WorkbookAsDB. Every operation first turns a table or pivot table into a list name with
' GetListName, whose prefix (table:, sheet:, query:, pivottable: or pivotquery:) records how the
' object was identified. ViewsList caches each list's view names after the first read, and
' LastViews remembers the last view saved or loaded per worksheet and list; Reload empties both.
' The rename and delete handlers rewrite or clear the stored headers that embed a table or sheet
' name, and rekey both caches to match.
Imports Galtario.ExcelStorage
Imports Galtario.ExcelFormats
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports Excel = Microsoft.Office.Interop.Excel

Namespace TableViews
    ''' <summary>
    ''' State is per instance: the view-name cache and the last-view map live only in memory, while
    ''' view lists, formats and the Queries list live on the data sheet of the wrapped workbook.
    ''' </summary>
    Friend Class DvWorkbook
        ''' <summary>
        ''' Every stored list in this class is read from or written to the sheet of this name.
        ''' Methods that only read exit early when the sheet is absent, while SaveView creates it
        ''' first.
        ''' </summary>
        Friend Const DataSheetName As String = "TableViews_Data"

        Private _Workbook As Excel.Workbook
        Friend Property Workbook As Excel.Workbook
            Get
                Return _Workbook
            End Get
            Set(ByVal value As Excel.Workbook)
                _Workbook = value
            End Set
        End Property

        ''' <summary>
        ''' Maps a list name such as "query:Orders" to its view names and is filled lazily by
        ''' GetViews. Entries are moved or dropped when tables or sheets are renamed or removed, so
        ''' the cache follows the stored headers.
        ''' </summary>
        Private ViewsList As Dictionary(Of String, IList(Of String))
        ''' <summary>
        ''' Maps "worksheetName listName" to the view last saved or loaded, for example "Data
        ''' sheet:Data" to "Monthly". Nothing in this class writes it to the sheet, so it lasts
        ''' until Reload or until the instance is dropped.
        ''' </summary>
        Private LastViews As Dictionary(Of String, String)
        Friend Sub New(ByVal wb As Excel.Workbook)
            Me.Workbook = wb
            ' Both dictionaries compare keys with OrdinalIgnoreCase, so names that differ only in
            ' letter case share one entry.
            ViewsList = New Dictionary(Of String, IList(Of String))(StringComparer.OrdinalIgnoreCase)
            LastViews = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        End Sub
        ''' <summary>
        ''' Emptying both caches forces the next GetViews to read the data sheet again and forgets
        ''' all remembered last views.
        ''' </summary>
        Friend Sub Reload()
            ViewsList.Clear()
            LastViews.Clear()
        End Sub

        ''' <summary>
        ''' Builds the same "worksheet list" key that SaveView and LoadView write. Returns Nothing
        ''' when no view has been saved or loaded for that table while this instance has held it.
        ''' </summary>
        Friend Function GetLastView(ByVal lo As DvListObject) As String
            Dim listName As String = GetListName(lo)
            Dim viewName As String = Nothing
            If Not LastViews.TryGetValue(lo.WorksheetName & " " & listName, viewName) Then viewName = Nothing
            Return viewName
        End Function
        ''' <summary>
        ''' Overwrites any earlier entry; passing Nothing stores Nothing rather than removing the
        ''' key.
        ''' </summary>
        Friend Sub SetLastView(ByVal lo As DvListObject, ByVal lastView As String)
            Dim listName As String = GetListName(lo)
            LastViews(lo.WorksheetName & " " & listName) = lastView
        End Sub

        ''' <summary>
        ''' Resolves the table or pivot table to its list name, then shares the cached list with the
        ''' string overload.
        ''' </summary>
        Friend Function GetViews(ByVal lo As DvListObject) As IList(Of String)
            Dim listName As String = GetListName(lo)
            Return GetViews(listName)
        End Function
        ''' <summary>
        ''' The list is added to the cache before it is filled, so a list with no stored views is
        ''' cached empty and the sheet is not read again until Reload. Callers receive the cached
        ''' instance itself, so their changes affect later calls, and SaveView relies on this.
        ''' </summary>
        Friend Function GetViews(ByVal listName As String) As IList(Of String)
            Dim vl As IList(Of String) = Nothing
            If Not ViewsList.TryGetValue(listName, vl) Then
                vl = New List(Of String)
                ViewsList.Add(listName, vl)
                LoadViewList(listName, vl)
            End If
            Return vl
        End Function

        ''' <summary>
        ''' Reads the first column of the range stored under "Views of [listName]". When nothing is
        ''' stored under that header, it tries the name returned by GetBugQueryListName; when both
        ''' are missing, the list stays empty.
        ''' </summary>
        Private Sub LoadViewList(ByVal listName As String, ByVal list As IList(Of String))
            If Not SheetExists(Workbook, DataSheetName) Then Exit Sub
            Dim rng As Excel.Range = WorkbookAsDB.LoadRange(Workbook, DataSheetName, _
                                    String.Format(CultureInfo.InvariantCulture, ViewListHeader, listName), 2)
            If rng Is Nothing Then
                Dim bugListName As String = GetBugQueryListName(listName)
                If Not String.Equals(listName, bugListName, StringComparison.OrdinalIgnoreCase) Then
                    rng = WorkbookAsDB.LoadRange(Workbook, DataSheetName, _
                                    String.Format(CultureInfo.InvariantCulture, ViewListHeader, bugListName), 2)
                End If
            End If
            If rng IsNot Nothing Then
                ' Range.Value returns a 1-based two-dimensional array, so rows run from 1 to the
                ' upper bound of dimension 0, and column 1 holds the view names.
                Dim values As Object(,) = CType(rng.Value, Object(,))
                For i As Integer = 1 To values.GetUpperBound(0)
                    list.Add(CType(values(i, 1), String))
                Next
            End If
        End Sub
        ''' <summary>
        ''' Returns another name under which views of the same object may be stored. Callers compare
        ''' the result with the input and only retry when the two differ.
        ''' </summary>
        Private Function GetBugQueryListName(ByVal listName As String) As String
            'Fixing a bug in 1.835
            If listName.StartsWith(TableKey1, StringComparison.Ordinal) Then
                ' For example, "table:Orders" becomes "query:Orders". Replace changes every
                ' occurrence of the prefix text, not only the leading one.
                Return listName.Replace(TableKey1, QueryKey1)
            ElseIf listName.StartsWith(SheetKey1, StringComparison.Ordinal) _
                AndAlso listName.Length > SheetKey1.Length Then
                ' The length check keeps a bare "sheet:" from producing an empty sheet name.
                Dim sheetName As String = listName.Substring(SheetKey1.Length)
                If WorksheetExists(Workbook, sheetName) Then
                    Dim sh As Excel.Worksheet = Workbook.Worksheets(sheetName)
                    If sh.ListObjects.Count <> 0 Then
                        ' For example, "sheet:Data" on a worksheet whose first table is Orders
                        ' becomes "query:Orders". A missing sheet, or a sheet with no tables,
                        ' leaves the name unchanged.
                        Return QueryKey1 & sh.ListObjects(1).Name
                    End If
                End If
            End If
            Return listName
        End Function

        ''' <summary>
        ''' Stores the current format of the table or pivot table as a view, adds name to the list's
        ''' views when it is new, and records it as the last view. showMessage is set to True when
        ''' the view limit is reached, lo has no ListObject and DbConnectedObjectInfo.isXE is set.
        ''' </summary>
        Friend Sub SaveView(ByVal lo As DvListObject, ByVal name As String, ByRef showMessage As Boolean)
            Dim listName As String = GetListName(lo)
            Dim views As IList(Of String) = GetViews(listName)


            Dim isXE As Boolean = SaveToDB.DbConnectedObjectInfo.isXE
            ' A name already in the list is treated as an overwrite, so the limit check below only
            ' blocks adding a new name.
            Dim newView As Boolean = views.IndexOf(name) < 0
            ' AndAlso binds tighter than OrElse. The limit is reached either when ten views are
            ' stored and a new name would make eleven, or when more than ten are already stored.
            ' Objects with a ListObject are never limited.
            If (newView AndAlso views.Count = MaxNumberOfViews OrElse views.Count > MaxNumberOfViews) AndAlso lo.ListObject Is Nothing Then
                If isXE Then
                    showMessage = True
                End If
            End If
            ' The data sheet must exist before SaveFormat and SaveArray write into it.
            WorkbookAsDB.InsertSheet(Workbook, DataSheetName)
            ' The format key joins the list name and the view name: "sheet:Data" and "Monthly"
            ' give "sheet:Data - Monthly". LoadView, DeleteView and RenameView rebuild the same
            ' key.
            Dim viewName As String = listName & " - " & name
            If lo.ListObject IsNot Nothing Then
                ExcelTableFormat.SaveFormat(lo.ListObject, viewName, DataSheetName, True, True, False)
            ElseIf lo.PivotTable IsNot Nothing Then
                ' With the limit reached and isXE set, the pivot format is not saved, and the view
                ' list and the last view are left unchanged.
                If (newView AndAlso views.Count = MaxNumberOfViews OrElse views.Count > MaxNumberOfViews) Then
                    If isXE Then
                        Exit Sub
                    End If
                End If
                ExcelTableFormat.SaveFormat(lo.PivotTable, viewName, DataSheetName)
                ' When showMessage is True at this point, the format has been written, but the
                ' view name is not added and the last view is not updated.
                If showMessage Then
                    Exit Sub
                End If
            End If
            ' Existing names keep their position. Only a new name is appended, and the whole list
            ' is then written back under its header.
            If newView Then
                views.Add(name)
                WorkbookAsDB.SaveArray(Workbook, DataSheetName, _
                    String.Format(CultureInfo.InvariantCulture, ViewListHeader, listName), views.ToArray())

                '1.824: Extra table modificado para guardar las queries
                If listName.StartsWith(QueryKey1, StringComparison.Ordinal) Then
                    ' Query-based lists are also recorded by query name in the Queries list,
                    ' without the six-character "query:" prefix; Mid from position 7 turns
                    ' "query:Orders" into "Orders".
                    Dim queries As Excel.Range = WorkbookAsDB.LoadRange(Workbook, DataSheetName, QueryListHeader, 2)
                    If queries IsNot Nothing Then
                        Dim values As Object(,) = CType(queries.Value, Object(,))
                        Dim find As Boolean = False
                        Dim queryName As String = Mid(listName, 7)
                        For i As Integer = 1 To values.GetUpperBound(0)
                            ' The search stops at the first matching row, so a query name that is
                            ' already stored is not added again.
                            If CStr(values(i, 1)) = queryName Then
                                find = True
                                Exit For
                            End If
                        Next
                        If Not find Then
                            ' Builds an array one row longer than the stored one and puts the new
                            ' name in its last row before writing it back over the Queries list.
                            Dim newValues As Object(,) = New Object(values.GetLength(0), 1) {}
                            Array.Copy(values, newValues, values.Length)
                            newValues(newValues.GetLength(0) - 1, 0) = queryName
                            WorkbookAsDB.SaveArray(Workbook, DataSheetName, QueryListHeader, newValues)
                        End If
                    Else
                        ' When no Queries list is stored yet, a single-row array holding this
                        ' query name creates it.
                        Dim newValues As Object(,) = New Object(0, 1) {}
                        newValues(0, 0) = Mid(listName, 7)
                        WorkbookAsDB.SaveArray(Workbook, DataSheetName, QueryListHeader, newValues)
                    End If
                End If
            End If
            ' Recorded after the writes, so GetLastView returns the saved view; the early exits
            ' above skip this step.
            LastViews(lo.WorksheetName & " " & listName) = name
        End Sub
        ''' <summary>
        ''' Applies a stored format to the table or pivot table, and records name as the last view
        ''' even when no format was found.
        ''' </summary>
        Friend Sub LoadView(ByVal lo As DvListObject, ByVal name As String)
            Dim listName As String = GetListName(lo)
            Dim viewName As String = listName & " - " & name
            If lo.ListObject IsNot Nothing Then
                ' For tables, LoadFormat returning False triggers one retry under the key built
                ' from the name given by GetBugQueryListName. Pivot tables get no retry.
                If Not ExcelTableFormat.LoadFormat(lo.ListObject, viewName, DataSheetName, True, True, Nothing) Then
                    Dim bugListName As String = GetBugQueryListName(listName)
                    If Not String.Equals(listName, bugListName) Then
                        viewName = bugListName & " - " & name
                        ExcelTableFormat.LoadFormat(lo.ListObject, viewName, DataSheetName, True, True, Nothing)
                    End If
                End If
            ElseIf lo.PivotTable IsNot Nothing Then
                ExcelTableFormat.LoadFormat(lo.PivotTable, viewName, DataSheetName)
            End If
            LastViews(lo.WorksheetName & " " & listName) = name
        End Sub
        ''' <summary>
        ''' Returns the list names of all stored view lists by taking the bracketed part of each
        ''' "Views of [" header. With no data sheet, the result is empty.
        ''' </summary>
        Friend Function GetListNames() As IList(Of String)
            Dim list As New List(Of String)
            If Not SheetExists(Workbook, DataSheetName) Then Return list
            For Each item As String In WorkbookAsDB.GetListNameList(Workbook, DataSheetName, ViewListHeaderKey)
                list.Add(GetHeaderListName(item))
            Next
            Return list
        End Function
        ''' <summary>
        ''' An empty list deletes the whole data sheet, removing every stored view and format.
        ''' Otherwise only the Queries list is rebuilt, from the names that carry the "query:"
        ''' prefix.
        ''' </summary>
        Friend Sub SetListNames(ByVal list As IList(Of String))
            If list.Count = 0 Then
                WorkbookAsDB.DeleteSheet(Workbook, DataSheetName)
            Else

                '1.824: Extra table modificado para guardar las queries
                Dim queries(list.Count) As String
                Dim c As Integer = 0
                For Each item As String In list
                    If item.StartsWith(QueryKey1, StringComparison.Ordinal) Then
                        ' Substring(6) drops the "query:" prefix. c counts the query names, so
                        ' only the first c slots are passed to SaveArray.
                        queries(c) = item.Substring(6)
                        c += 1
                    End If
                Next
                If c = 0 Then
                    ' When no query lists are left, the stored Queries list is cleared instead of
                    ' being written empty.
                    WorkbookAsDB.ClearData(Workbook, DataSheetName, QueryListHeader)
                Else
                    WorkbookAsDB.SaveArray(Workbook, DataSheetName, QueryListHeader, queries, c)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Replaces the stored view names of one list with list. An empty list clears the data
        ''' under the header instead of writing an empty array.
        ''' </summary>
        Friend Sub SetViews(ByVal listName As String, ByVal list As IList(Of String))
            If list.Count = 0 Then
                WorkbookAsDB.ClearData(Workbook, DataSheetName, String.Format(CultureInfo.InvariantCulture, ViewListHeader, listName))
                Exit Sub
            End If
            WorkbookAsDB.SaveArray(Workbook, DataSheetName, _
                String.Format(CultureInfo.InvariantCulture, ViewListHeader, listName), list.ToArray())
        End Sub
        ''' <summary>
        ''' Clears the stored format of one view and forgets it as the last view on every worksheet
        ''' that had it. The list of view names on the sheet is not rewritten here.
        ''' </summary>
        Friend Sub DeleteView(ByVal listName As String, ByVal name As String)
            Dim viewName As String = listName & " - " & name
            ExcelTableFormat.ClearFormat(Workbook, viewName, DataSheetName)
            ' Matching keys are collected first and removed afterwards, because removing from
            ' LastViews inside the For Each over it would throw.
            Dim keys As New List(Of String)
            For Each item As KeyValuePair(Of String, String) In LastViews
                ' Keys have the form "worksheet listName". A match at position 0 is rejected, so
                ' the list name must follow a space, and the remembered view must also equal the
                ' deleted one.
                If item.Key.IndexOf(" " & listName, StringComparison.Ordinal) > 0 AndAlso item.Value = name Then
                    keys.Add(item.Key)
                End If
            Next
            For Each item As String In keys
                LastViews.Remove(item)
            Next
        End Sub
        ''' <summary>
        ''' Renames the stored column-properties list of one view from "listName - oldName" to
        ''' "listName - newName" and points last-view entries at the new name. The view-name list
        ''' itself is not changed here.
        ''' </summary>
        Friend Sub RenameView(ByVal listName As String, ByVal oldName As String, ByVal newName As String)
            Dim viewName As String = listName & " - " & oldName
            Dim newViewName As String = listName & " - " & newName
            WorkbookAsDB.ChangeListName(Workbook, DataSheetName, _
                String.Format(CultureInfo.InvariantCulture, ColumnPropertiesHeader, viewName), _
                String.Format(CultureInfo.InvariantCulture, ColumnPropertiesHeader, newViewName))

            Dim keys As New List(Of String)
            For Each item As KeyValuePair(Of String, String) In LastViews
                ' Uses the same key test as DeleteView: the list name must appear after a space,
                ' and the remembered view must be oldName.
                If item.Key.IndexOf(" " & listName, StringComparison.Ordinal) > 0 AndAlso item.Value = oldName Then
                    keys.Add(item.Key)
                End If
            Next
            For Each item As String In keys
                LastViews(item) = newName
            Next
        End Sub

        ''' <summary>
        ''' Returns the text between the first "[" and the first "]": "Views of [sheet:Data]" gives
        ''' "sheet:Data". The header is first cut before "]" and then after "[".
        ''' </summary>
        Private Shared Function GetHeaderListName(ByVal header As String) As String
            Return header.Substring(0, header.IndexOf("]", StringComparison.Ordinal)). _
                Substring(header.IndexOf("[", StringComparison.Ordinal) + 1)
        End Function

        ''' <summary>
        ''' Dispatches on whichever object lo holds, and returns Nothing when it holds neither a
        ''' table nor a pivot table.
        ''' </summary>
        Friend Shared Function GetListName(ByVal lo As DvListObject) As String
            If lo.ListObject IsNot Nothing Then
                Return GetListName(lo.ListObject)
            ElseIf lo.PivotTable IsNot Nothing Then
                Return GetListName(lo.PivotTable)
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Prefixes of the list names built by GetListName. The rename and delete handlers search
        ''' the stored headers by them.
        ''' </summary>
        Private Const TableKey1 As String = "table:"
        Private Const SheetKey1 As String = "sheet:"
        Private Const QueryKey1 As String = "query:"
        ''' <summary>
        ''' Chooses the list name in this order: an explicit save key gives "query:key"; an ODBC or
        ''' OLE DB query table gives "query:" plus the object parsed from its command text; the
        ''' first table on its worksheet gives "sheet:SheetName"; any other table gives
        ''' "table:TableName".
        ''' </summary>
        Private Shared Function GetListName(ByVal lo As Excel.ListObject) As String
            Dim queryKey As String = SaveToDB.AddInGlobal.GetTableViewSaveKey(lo)
            If Not String.IsNullOrEmpty(queryKey) Then
                Return QueryKey1 & queryKey
            ElseIf lo.SourceType = Excel.XlListObjectSourceType.xlSrcQuery Then
                Select Case lo.QueryTable.QueryType
                    Case Excel.XlQueryType.xlODBCQuery, Excel.XlQueryType.xlOLEDBQuery
                        Return QueryKey1 & GetQueryObject(CStr(lo.QueryTable.CommandText))
                End Select
            End If
            Dim ws As Excel.Worksheet = CType(lo.Parent, Excel.Worksheet)
            ' Keying the first table by its sheet name keeps its views when the table itself is
            ' renamed, while SheetRename moves them when the sheet is renamed.
            If ws.ListObjects.Item(1).Name = lo.Name Then
                Return SheetKey1 & ws.Name
            End If
            Return TableKey1 & lo.Name
        End Function


        ''' <summary>
        ''' Prefix for pivot tables whose key comes from an explicit save key or a query object.
        ''' </summary>
        Private Const PivotTableQueryKey As String = "pivotquery:"
        ''' <summary>
        ''' Mirrors the table version for pivot tables. It tries the save key, then an external ODBC
        ''' or OLE DB source, then a worksheet source given by name, and otherwise builds
        ''' "pivottable:Sheet:Pivot" from PivotTableKey.
        ''' </summary>
        Private Shared Function GetListName(ByVal pt As Excel.PivotTable) As String
            'Si se ha grabado con una key impuesta, se usa esa.
            Dim queryKey As String = SaveToDB.AddInGlobal.GetTableViewSaveKey(pt)
            If Not String.IsNullOrEmpty(queryKey) Then
                Return PivotTableQueryKey & queryKey
            End If

            'Seleccionar el tipo de key en función del origen de datos
            Dim pc As Excel.PivotCache = pt.PivotCache()
            Select Case pc.SourceType
                Case Excel.XlPivotTableSourceType.xlExternal
                    Select Case pc.QueryType
                        Case Excel.XlQueryType.xlODBCQuery, Excel.XlQueryType.xlOLEDBQuery
                            Dim queryObject As String = GetQueryObject(CStr(pc.CommandText))
                            Return PivotTableQueryKey & queryObject
                        Case Excel.XlQueryType.xlWebQuery
                            'Nothing to do
                    End Select
                Case Excel.XlPivotTableSourceType.xlConsolidation
                    'Nothing to do
                Case Excel.XlPivotTableSourceType.xlDatabase
                    Dim sourceData As String = CStr(pc.SourceData)
                    ' A source with neither "!" nor ":" is not a cell address such as
                    ' "Sheet1!A1:C9", so it is resolved as a name through Application.Range.
                    If sourceData.IndexOfAny(New Char() {"!"c, ":"c}) < 0 Then
                        'Is a defined name
                        Dim app As Excel.Application = pt.Application
                        Dim rng As Excel.Range = Nothing
                        Try
                            rng = app.Range(sourceData)
                        Catch ex As COMException
                            Return PivotTableKey1 & sourceData
                        End Try
                        ' When the name resolves to a range inside a table, the key follows that
                        ' table: its query object for an ODBC or OLE DB query table, otherwise
                        ' "pivottable:TableName". Ranges outside tables fall through to the
                        ' sheet-and-pivot key.
                        Dim lo As Excel.ListObject = rng.ListObject
                        If lo IsNot Nothing Then
                            If lo.SourceType = Excel.XlListObjectSourceType.xlSrcQuery Then
                                Select Case lo.QueryTable.QueryType
                                    Case Excel.XlQueryType.xlODBCQuery, Excel.XlQueryType.xlOLEDBQuery
                                        Dim queryObject As String = GetQueryObject(CStr(lo.QueryTable.CommandText))
                                        Return PivotTableQueryKey & queryObject
                                End Select
                            End If
                            Return PivotTableKey1 & lo.Name
                        End If
                    End If

                Case Excel.XlPivotTableSourceType.xlPivotTable
                    'Nothing to do
                Case Excel.XlPivotTableSourceType.xlScenario
                    'Nothing to do
            End Select

            'Otherwise, the ws.name + pt.name is returned
            Dim ws As Excel.Worksheet = CType(pt.Parent(), Excel.Worksheet)
            ' For example, pivot table PivotTable1 on sheet Report gives
            ' "pivottable:Report:PivotTable1", which SheetRename and SheetDelete find by the
            ' "pivottable:Report:" prefix.
            Return String.Format(CultureInfo.InvariantCulture, PivotTableKey, ws.Name, pt.Name)
        End Function

        ''' <summary>
        ''' Checks worksheets only, so the Worksheets lookup in GetBugQueryListName gets a worksheet
        ''' whenever this returns True.
        ''' </summary>
        Friend Shared Function WorksheetExists(ByVal wb As Excel.Workbook, ByVal sheetName As String) As Boolean
            For Each item As Excel.Worksheet In wb.Worksheets
                If item.Name = sheetName Then
                    Return True
                End If
            Next
            Return False
        End Function
        ''' <summary>
        ''' Unlike WorksheetExists, this also matches chart sheets, since a sheet of either kind can
        ''' hold the data sheet name.
        ''' </summary>
        Friend Shared Function SheetExists(ByVal wb As Excel.Workbook, ByVal sheetName As String) As Boolean
            For Each item As Excel.Worksheet In wb.Worksheets
                If item.Name = sheetName Then
                    Return True
                End If
            Next
            For Each item As Excel.Chart In wb.Charts
                If item.Name = sheetName Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Extracts the table, view or procedure name from query text for use in list names.
        ''' Returns Nothing for empty text, and for SELECT statements that contain GROUP BY or any
        ''' JOIN or that lack FROM.
        ''' </summary>
        Friend Shared Function GetQueryObject(ByVal commandText As String) As String
            If String.IsNullOrEmpty(commandText) Then Return Nothing
            Dim query As String = Trim(commandText)
            ' Text without spaces is taken as a bare object name, cut before the first "/" when
            ' one appears after the first character: "dbo.Orders/Sales" gives "dbo.Orders".
            If query.IndexOf(" ", StringComparison.Ordinal) < 0 Then
                If query.IndexOf("/", StringComparison.Ordinal) > 0 Then
                    Return query.Substring(0, query.IndexOf("/", StringComparison.Ordinal))
                Else
                    Return query
                End If
            End If
            ' Line breaks become spaces, so the space-delimited keyword searches below also match
            ' across lines. InStr with CompareMethod.Text ignores case.
            query = query.Replace(ChrW(13) & ChrW(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")
            If query.StartsWith("SELECT ", StringComparison.OrdinalIgnoreCase) Then
                If InStr(query, " GROUP BY ", CompareMethod.Text) > 0 Then
                    Return Nothing
                ElseIf InStr(query, "JOIN", CompareMethod.Text) > 0 Then
                    Return Nothing
                ElseIf InStr(query, " FROM ", CompareMethod.Text) > 0 Then
                    ' Keeps the text after " FROM " and cuts it before " WHERE" and " ORDER BY ":
                    ' "SELECT * FROM [dbo].[Orders] WHERE Id = 1" leaves "[dbo].[Orders]".
                    query = Trim(Mid(query, InStr(query, " FROM ", CompareMethod.Text) + 6))
                    If InStr(query, " WHERE", CompareMethod.Text) > 0 Then
                        query = Trim(Left(query, InStr(query, " WHERE", CompareMethod.Text) - 1))
                    End If
                    If InStr(query, " ORDER BY ", CompareMethod.Text) > 0 Then
                        query = Trim(Left(query, InStr(query, " ORDER BY ", CompareMethod.Text) - 1))
                    End If
                Else
                    Return Nothing
                End If
            ElseIf query.StartsWith("EXEC", StringComparison.OrdinalIgnoreCase) Then
                ' Drops the EXEC word and cuts before the first parameter: "EXEC dbo.usp_Orders
                ' @Id = 1" gives "dbo.usp_Orders".
                query = Trim(Mid(query, InStr(query, " ", CompareMethod.Text) + 1))
                If InStr(query, "@", CompareMethod.Text) > 0 Then
                    query = Trim(Left(query, InStr(query, "@", CompareMethod.Text) - 1))
                End If
            ElseIf query.StartsWith("BEGIN ", StringComparison.OrdinalIgnoreCase) Then
                ' Drops BEGIN and cuts before "(", or before END when there is no "(": "BEGIN
                ' dbo.p(1); END;" gives "dbo.p".
                query = Trim(Mid(query, InStr(query, " ", CompareMethod.Text) + 1))
                If InStr(query, "(", CompareMethod.Text) > 0 Then
                    query = Trim(Left(query, InStr(query, "(", CompareMethod.Text) - 1))
                Else
                    query = Trim(Left(query, InStr(query, "END", CompareMethod.Text) - 1))
                End If
            ElseIf query.StartsWith("CALL", StringComparison.OrdinalIgnoreCase) Then
                ' Drops CALL and cuts before "(" or ";": "CALL dbo.p(1)" gives "dbo.p". The {CALL
                ' form below cuts before "(" or "}" instead.
                query = Trim(Mid(query, InStr(query, " ", CompareMethod.Text) + 1))
                If InStr(query, "(", CompareMethod.Text) > 0 Then
                    query = Trim(Left(query, InStr(query, "(", CompareMethod.Text) - 1))
                ElseIf InStr(query, ";", CompareMethod.Text) > 0 Then
                    query = Trim(Left(query, InStr(query, ";", CompareMethod.Text) - 1))
                End If
            ElseIf query.StartsWith("{CALL", StringComparison.OrdinalIgnoreCase) Then
                query = Trim(Mid(query, InStr(query, " ", CompareMethod.Text) + 1))
                If InStr(query, "(", CompareMethod.Text) > 0 Then
                    query = Trim(Left(query, InStr(query, "(", CompareMethod.Text) - 1))
                ElseIf InStr(query, "}", CompareMethod.Text) > 0 Then
                    query = Trim(Left(query, InStr(query, "}", CompareMethod.Text) - 1))
                End If
            End If
            ' With two or more dots, everything through the first dot is dropped, so
            ' "db.dbo.Orders" becomes "dbo.Orders" while "dbo.Orders" keeps its schema.
            If query.IndexOf("."c) <> query.LastIndexOf("."c) Then
                query = query.Substring(query.IndexOf("."c) + 1)
            End If
            ' Removing brackets and double quotes makes "[dbo].[Orders]" and "dbo.Orders" give the
            ' same name.
            Return query.Replace("[", "").Replace("]", "").Replace(ChrW(34), "")
        End Function


        ''' <summary>
        ''' Handles a table rename by moving four families of stored headers from oldName to
        ''' newName: the column properties of "table:" and "pivottable:" views, and the view lists
        ''' of both. For each view list moved, it then rekeys ViewsList and LastViews.
        ''' </summary>
        Friend Sub ListObjectRename(ByVal oldName As String, ByVal newName As String)
            If Not SheetExists(Workbook, DataSheetName) Then Exit Sub
            Dim listNames As IList(Of String)
            For Each item As String() In New String()() { _
                    New String() {String.Format(CultureInfo.InvariantCulture, ColumnPropertiesKey & TableKey1 & "{0} - ", oldName),
                                  String.Format(CultureInfo.InvariantCulture, ColumnPropertiesKey & TableKey1 & "{0} - ", newName)}, _
                    New String() {String.Format(CultureInfo.InvariantCulture, ColumnPropertiesKey & PivotTableKey1 & "{0} - ", oldName),
                                  String.Format(CultureInfo.InvariantCulture, ColumnPropertiesKey & PivotTableKey1 & "{0} - ", newName)}, _
                    New String() {String.Format(CultureInfo.InvariantCulture, ViewListHeader, TableKey1 & oldName),
                                  String.Format(CultureInfo.InvariantCulture, ViewListHeader, TableKey1 & newName)}, _
                    New String() {String.Format(CultureInfo.InvariantCulture, ViewListHeader, PivotTableKey1 & oldName),
                                  String.Format(CultureInfo.InvariantCulture, ViewListHeader, PivotTableKey1 & newName)} _
                        }
                ' GetListNameList returns the stored headers that start with the old prefix.
                ' ChangeListName is given the prefix pair, not the single header found.
                listNames = WorkbookAsDB.GetListNameList(Workbook, DataSheetName, item(0))
                For Each listName As String In listNames
                    'Cambiar el nombre de la lista
                    WorkbookAsDB.ChangeListName(Workbook, DataSheetName, item(0), item(1))

                    'Cambiar el nombre en la lista de vistas
                    If item(0).StartsWith(ViewListKey, StringComparison.Ordinal) Then
                        Dim views As IList(Of String) = Nothing
                        ' The new cache key is the new prefix plus whatever followed the old
                        ' prefix in the found header, cut to its bracketed part: "Views of
                        ' [table:T1]" renamed to T2 gives "table:T2".
                        Dim oldViewname As String = GetHeaderListName(listName)
                        If ViewsList.TryGetValue(oldViewname, views) Then
                            Dim newViewName As String = GetHeaderListName(item(1) & _
                                If(listName.Length = item(0).Length, "", listName.Substring(item(0).Length)))
                            ViewsList(newViewName) = views
                            ViewsList.Remove(oldViewname)
                            ' Keys are copied to an array first, so LastViews can be changed
                            ' inside the loop; "Data table:T1" becomes "Data table:T2".
                            For Each lastView As String In LastViews.Keys.ToArray()
                                If lastView.EndsWith(" " & oldViewname, StringComparison.Ordinal) Then
                                    Dim newLastView As String = lastView.Substring(0, lastView.Length - oldViewname.Length) & newViewName
                                    LastViews(newLastView) = LastViews(lastView)
                                    LastViews.Remove(lastView)
                                End If
                            Next
                        End If
                    End If
                Next
            Next
        End Sub
        ''' <summary>
        ''' Clears the stored column properties of every "table:name - " view and the "table:name"
        ''' view list. It then drops the matching ViewsList entry and every LastViews key that ends
        ''' in that list name.
        ''' </summary>
        Friend Sub ListObjectRemove(ByVal name As String)
            If Not SheetExists(Workbook, DataSheetName) Then Exit Sub
            Dim listNames As IList(Of String)
            For Each item As String In New String() { _
                    String.Format(CultureInfo.InvariantCulture, ColumnPropertiesKey & TableKey1 & "{0} - ", name), _
                    String.Format(CultureInfo.InvariantCulture, ViewListHeader, TableKey1 & name)}
                listNames = WorkbookAsDB.GetListNameList(Workbook, DataSheetName, item)
                For Each listName As String In listNames
                    WorkbookAsDB.ClearData(Workbook, DataSheetName, listName)
                    If item.StartsWith(ViewListKey, StringComparison.Ordinal) Then
                        Dim viewName As String = GetHeaderListName(listName)
                        ViewsList.Remove(viewName)
                        For Each lastView As String In LastViews.Keys.ToArray()
                            If lastView.EndsWith(" " & viewName, StringComparison.Ordinal) Then
                                LastViews.Remove(lastView)
                            End If
                        Next
                    End If
                Next
            Next
        End Sub
        ''' <summary>
        ''' Handles a sheet rename. It moves the "sheet:" column properties and view list and the
        ''' "pivottable:Sheet:" column properties and view lists, updates ViewsList, and then rekeys
        ''' LastViews, whose keys start with the worksheet name.
        ''' </summary>
        Friend Sub SheetRename(ByVal oldName As String, ByVal newName As String)
            If Not SheetExists(Workbook, DataSheetName) Then Exit Sub
            Dim listNames As IList(Of String)
            ' The last pair uses the open prefix "Views of [pivottable:Sheet:", so the view lists
            ' of every pivot table on the sheet match.
            For Each item As String() In New String()() { _
                    New String() {String.Format(CultureInfo.InvariantCulture, ColumnPropertiesKey & SheetKey1 & "{0} - ", oldName), _
                                  String.Format(CultureInfo.InvariantCulture, ColumnPropertiesKey & SheetKey1 & "{0} - ", newName)}, _
                    New String() {String.Format(CultureInfo.InvariantCulture, ColumnPropertiesKey & PivotTableKey1 & "{0}" & PivotTableWsLoKeyLink, oldName), _
                                  String.Format(CultureInfo.InvariantCulture, ColumnPropertiesKey & PivotTableKey1 & "{0}" & PivotTableWsLoKeyLink, newName)}, _
                    New String() {String.Format(CultureInfo.InvariantCulture, ViewListHeader, SheetKey1 & oldName), _
                                  String.Format(CultureInfo.InvariantCulture, ViewListHeader, SheetKey1 & newName)}, _
                    New String() {String.Format(CultureInfo.InvariantCulture, ViewListHeaderKey & PivotTableKey1 & "{0}" & PivotTableWsLoKeyLink, oldName), _
                                  String.Format(CultureInfo.InvariantCulture, ViewListHeaderKey & PivotTableKey1 & "{0}" & PivotTableWsLoKeyLink, newName)} _
                        }
                listNames = WorkbookAsDB.GetListNameList(Workbook, DataSheetName, item(0))
                For Each listName As String In listNames
                    'Cambiar el nombre de la lista
                    WorkbookAsDB.ChangeListName(Workbook, DataSheetName, item(0), item(1))

                    'Cambiar el nombre en la lista de vistas
                    If item(0).StartsWith(ViewListKey, StringComparison.Ordinal) Then
                        Dim views As IList(Of String) = Nothing
                        Dim oldViewname As String = GetHeaderListName(listName)
                        If ViewsList.TryGetValue(oldViewname, views) Then
                            Dim newViewName As String = GetHeaderListName(item(1) & _
                                If(listName.Length = item(0).Length, "", listName.Substring(item(0).Length)))
                            ViewsList(newViewName) = views
                            ViewsList.Remove(oldViewname)
                            'No hay que actualizar LastView porque el valor se usará en la siguiente carga
                        End If
                    End If
                Next

            Next


            ' Keys start with "worksheet ", so every entry of the renamed sheet is moved and keeps
            ' its value.
            For Each lastView As String In LastViews.Keys.ToArray()
                If lastView.StartsWith(oldName & " ", StringComparison.Ordinal) Then
                    Dim newLastView As String
                    ' For the sheet's own list, the name appears twice. With old "Data" and new
                    ' "Sales", the prefix "Data sheet:Data" is 2 × 4 + 7 = 15 characters (the
                    ' space and "sheet:" make 7) and becomes "Sales sheet:Sales". Other keys only
                    ' change their leading worksheet name, so "Data table:T1" becomes "Sales
                    ' table:T1".
                    If lastView.StartsWith(oldName & " " & SheetKey1 & oldName, StringComparison.Ordinal) Then
                        newLastView = newName & " " & SheetKey1 & newName & lastView.Substring(oldName.Length * 2 + 7)
                    Else
                        newLastView = newName & lastView.Substring(oldName.Length)
                    End If
                    LastViews(newLastView) = LastViews(lastView)
                    LastViews.Remove(lastView)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Clears the same four families of headers that SheetRename moves, drops the matching
        ''' ViewsList entries, and forgets every last view of the deleted worksheet.
        ''' </summary>
        Friend Sub SheetDelete(ByVal name As String)
            If Not SheetExists(Workbook, DataSheetName) Then Exit Sub
            Dim listNames As IList(Of String)
            For Each item As String In New String() { _
                    String.Format(CultureInfo.InvariantCulture, ColumnPropertiesKey & SheetKey1 & "{0} - ", name), _
                    String.Format(CultureInfo.InvariantCulture, ColumnPropertiesKey & PivotTableKey1 & "{0}" & PivotTableWsLoKeyLink, name), _
                    String.Format(CultureInfo.InvariantCulture, ViewListHeader, SheetKey1 & name), _
                    String.Format(CultureInfo.InvariantCulture, ViewListHeaderKey & PivotTableKey1 & "{0}" & PivotTableWsLoKeyLink, name)}

                listNames = WorkbookAsDB.GetListNameList(Workbook, DataSheetName, item)
                For Each listName As String In listNames
                    WorkbookAsDB.ClearData(Workbook, DataSheetName, listName)
                    If item.StartsWith(ViewListKey, StringComparison.Ordinal) Then
                        Dim viewName As String = GetHeaderListName(listName)
                        ViewsList.Remove(viewName)
                    End If
                Next

            Next

            For Each lastView As String In LastViews.Keys.ToArray()
                ' The trailing space keeps a sheet named "Data" from matching the keys of a sheet
                ' named "Data2".
                If lastView.StartsWith(name & " ", StringComparison.Ordinal) Then
                    LastViews.Remove(lastView)
                End If
            Next
        End Sub


        ''' <summary>
        ''' Created with each instance and exposed read-only; nothing else in this class uses it.
        ''' </summary>
        Private _WindowLayoutManager As New DvWindowLayoutManager
        Friend ReadOnly Property WindowLayoutManager() As DvWindowLayoutManager
            Get
                Return _WindowLayoutManager
            End Get
        End Property

        ''' <summary>
        ''' PivotTableKey is formatted with the worksheet name and the pivot table name, joined by
        ''' PivotTableWsLoKeyLink.
        ''' </summary>
        Private Const PivotTableKey1 As String = "pivottable:"
        Private Const PivotTableWsLoKeyLink As String = ":"
        Private Const PivotTableKey As String = PivotTableKey1 & "{0}" & PivotTableWsLoKeyLink & "{1}"
        ''' <summary>
        ''' ColumnPropertiesKey and ViewListHeaderKey are the open prefixes of their headers and are
        ''' used for prefix searches. ViewListKey "Views" tells view-list headers apart from
        ''' column-properties headers in the rename and delete loops.
        ''' </summary>
        Private Const ColumnPropertiesKey As String = "Column Properties of object ["
        Private Const ColumnPropertiesHeader As String = "Column Properties of object [{0}]"
        Private Const ViewListKey As String = "Views"
        Private Const ViewListHeaderKey As String = "Views of ["
        Private Const ViewListHeader As String = "Views of [{0}]"
        Private Const QueryListHeader As String = "Queries"
        ''' <summary>
        ''' The limit that SaveView checks before adding a view to a list whose object has no
        ''' ListObject.
        ''' </summary>
        Private Const MaxNumberOfViews As Integer = 10

    End Class
End Namespace
