Imports Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel

Namespace SaveToDB
''' <summary>
''' Runs the event handlers that the database defines for a table (DbHandlerInfo): on selection
''' change, cell change, double click, from the context menu and from the Actions menu. The
''' values of the table row and the sheet's named cells are the handler's parameters.
''' </summary>
Friend NotInheritable Class DbHandlers
    ''' <summary>
    ''' The constructor is private and every member is Shared. The context menu state below is
    ''' therefore one set for the whole process, shared by all workbooks.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Prefix of each context menu button's Tag; the number appended to it is the button's index in
    ''' ContextMenuHandlers. Example: the third button gets the tag SaveToDB_Handler2.
    ''' </summary>
    Private Const ContextMenuTag As String = "SaveToDB_Handler"
    ''' <summary>
    ''' Keeps the added buttons so ClearContextMenu can delete them from the Cell bar.
    ''' </summary>
    Private Shared ReadOnly ContextMenuButtons As New List(Of CommandBarButton)
    ''' <summary>
    ''' Parallel to ContextMenuButtons: entry i belongs to the button whose Tag ends in i. Both
    ''' lists are cleared together.
    ''' </summary>
    Private Shared ReadOnly ContextMenuHandlers As New List(Of KeyValuePair(Of DbListObject, DbHandlerInfo))
    ''' <summary>
    ''' The range of the last right-click; its row supplies the values when a context item is
    ''' clicked later. ClearContextMenu does not reset it.
    ''' </summary>
    Private Shared ContextMenuRange As Excel.Range

    ''' <summary>
    ''' A handler matches when its event type matches, it is IsCorrect, and it either has no column
    ''' name (so it applies to every column) or its column name matches case-insensitively. A
    ''' Nothing columnName therefore matches only handlers without a column.
    ''' </summary>
    Private Shared Function GetHandlers(ByVal dlo As DbListObject, ByVal eventType As DbHandlerInfo.DbEventType, ByVal columnName As String) As IList(Of DbHandlerInfo)
        Return dlo.Handlers.Where(Function(h) h.EventType = eventType AndAlso h.IsCorrect AndAlso
            (String.IsNullOrEmpty(h.ColumnName) OrElse String.Equals(h.ColumnName, columnName, StringComparison.OrdinalIgnoreCase))).ToList()
    End Function

    Private Shared Function ColumnName(ByVal dlo As DbListObject, ByVal cell As Excel.Range) As String
        ' Offset from the table's first column. Example: a table starting in column C (3) and a
        ' cell in column E (5) give n = 2, the third column name. An offset outside the list
        ' returns Nothing.
        Dim n As Integer = cell.Column - dlo.ListObject.Range.Column
        If n < 0 OrElse n >= dlo.ColumnNames.Count Then Return Nothing
        Return FieldName(dlo, n)
    End Function

    ''' <summary>
    ''' The database name of the column: a translated header gives its field.
    ''' </summary>
    Private Shared Function FieldName(ByVal dlo As DbListObject, ByVal n As Integer) As String
        Dim field As String = Nothing
        If dlo.HeaderTranslations.TryGetValue(dlo.ColumnNames(n), field) Then Return field
        Return dlo.ColumnNames(n)
    End Function

    ''' <summary>
    ''' The sheet's context values with the values of the table row on top.
    ''' </summary>
    Private Shared Function RowValues(ByVal dlo As DbListObject, ByVal cell As Excel.Range) As IDictionary(Of String, Object)
        ' Copies the context values into a new case-insensitive dictionary, so writes do not touch
        ' the source. Row fields then overwrite named-cell values that have the same name.
        Dim values As New Dictionary(Of String, Object)(DbNamedCells.GetContextValues(dlo.Worksheet), StringComparer.OrdinalIgnoreCase)
        ' Offset from the table range's first row. Example: a range starting at row 4 and a cell
        ' in row 6 give row 2. Offsets below 1 or beyond ListRows.Count return only the context
        ' values.
        Dim row As Integer = cell.Row - dlo.ListObject.Range.Row
        If row < 1 OrElse row > dlo.ListObject.ListRows.Count Then Return values
        Dim data As Object(,) = DbListObject.GetRowValues(dlo.ListObject, row)
        ' Indexes data from 1, and Math.Min caps the loop at the column count, so extra values are
        ' ignored. Index i maps to column i-1.
        For i As Integer = 1 To Math.Min(data.GetUpperBound(1), dlo.ColumnNames.Count)
            values(FieldName(dlo, i - 1)) = data(1, i)
        Next
        Return values
    End Function

    ''' <summary>
    ''' Runs the handler with the values and shows its result where TargetOutput says. Returns
    ''' False when the handler did not run.
    ''' </summary>
    Private Shared Function RunHandler(ByVal dlo As DbListObject, ByVal h As DbHandlerInfo, ByVal values As IDictionary(Of String, Object), ByVal force As Boolean, ByRef needReload As Boolean) As Boolean
        ' Separator, refresh, command and macro handlers are decided before the connected object
        ' is needed. A refresh only sets needReload and leaves the reload to the caller.
        If h.HandlerType.IsMenuSeparator Then Return False
        If h.HandlerType.IsRunRefresh Then
            needReload = True
            Return True
        End If
        If h.HandlerType.IsRunCmd Then Return DbApp.RunTool(h.HandlerCode)
        If h.HandlerType.IsRunMacro Then
            ' Application.Run is called late-bound, with the handler name as the macro name.
            CObj(dlo.Application).Run(h.HandlerName)
            Return True
        End If
        Dim ci As DbConnectedObjectInfo = h.HandlerConnectedObject
        If ci Is Nothing Then Return False
        ' The handler object's fields and parameters come from the database on its first run.
        If Not ci.HasLoadedMetaData AndAlso Not DbLoader.LoadObjectInformation(ci) Then
            DbLoader.ShowLastMessage()
            Return False
        End If
        ' The values are applied before the repeat check below, so CommandText reflects the
        ' current row.
        ci.SetCommandValues(values)
        If h.IsConfirmParameters AndAlso Not ci.EditParameters(False) Then Return False
        ' Without force, a selection change whose command text equals the last run is skipped.
        ' Example: moving to another cell that yields the same text does not query again.
        If Not force AndAlso h.EventType = DbHandlerInfo.DbEventType.SelectionChange AndAlso ci.CommandText = h.LastCommandText Then Return False
        ' The text is stored before the output step, so a later failure still counts as the last
        ' run for the repeat check.
        h.LastCommandText = ci.CommandText
        Dim caption As String = If(String.IsNullOrEmpty(h.TranslatedHandlerName), h.HandlerName, h.TranslatedHandlerName)
        Select Case h.TargetOutput
            Case DbHandlerInfo.DbTargetOutput.TaskPane
                Dim dt As New DataTable()
                If Not DbLoader.LoadDataToDataTable(ci, dt) Then Return False
                TaskPaneManager.AddTable(dlo.ListObject, h.HandlerQueryObject, caption, dt, h.TargetTranspose)
            Case DbHandlerInfo.DbTargetOutput.Popup
                Dim f As New Forms.FormAsyncQuery() With {.ConnectionInfo = ci, .Text = caption}
                f.Show()
            Case DbHandlerInfo.DbTargetOutput.Browser
                ' The command text itself is the address handed to the process start.
                Return DbApp.StartProcess(ci.CommandText)
            Case DbHandlerInfo.DbTargetOutput.Worksheet
                Dim wb As Excel.Workbook = dlo.Workbook
                ' The sheet is named after TargetWorkSheetName, else after the caption; a missing
                ' sheet is added after the table's sheet.
                Dim sheetName As String = If(String.IsNullOrEmpty(h.TargetWorkSheetName), caption, h.TargetWorkSheetName)
                Dim ws As Excel.Worksheet
                If AddInGlobal.WorksheetExists(wb, sheetName) Then
                    ws = CType(wb.Sheets(sheetName), Excel.Worksheet)
                Else
                    ws = CType(wb.Worksheets.Add(After:=dlo.Worksheet), Excel.Worksheet)
                    ws.Name = sheetName
                End If
                Dim target As DbListObject = DbListObjects.GetAnyListObject(ws)
                ' An existing table with the same schema, name and type is reloaded with the
                ' values; otherwise a new table is inserted at B3.
                If target IsNot Nothing AndAlso DbObjectInfo.EqualSchemaNameType(target, ci) Then
                    target.SetCommandValues(values)
                    DbDataTable.ReloadQuery(target, False, False)
                Else
                    DbDataTable.InsertListObject(ws, "B3", ci)
                End If
                ws.Activate()
            Case Else
                ' Any other target output runs the command as a non-query. A failure shows the
                ' last message and returns False.
                If Not DbLoader.ExecuteNonQuery(ci.Connection, ci.CommandText, Nothing) Then
                    DbLoader.ShowLastMessage()
                    Return False
                End If
                ' OrElse keeps a True that an earlier handler set.
                needReload = needReload OrElse h.TargetOutput = DbHandlerInfo.DbTargetOutput.Reload
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Runs the selection change handlers of the active cell's column. Returns True when the
    ''' ribbon is to be updated.
    ''' </summary>
    Friend Shared Function SelectionChange(ByVal c As ListObjectContext, ByVal force As Boolean) As Boolean
        Dim dlo As DbListObject = c.DbListObject
        If dlo Is Nothing OrElse Not dlo.HasHandlersOfSelectionChange OrElse Not dlo.ShowTaskPanes Then Return False
        Dim needReload As Boolean = False
        Dim values As IDictionary(Of String, Object) = Nothing
        ' The row values are built only on the first handler that runs, then shared by the later
        ' ones.
        For Each h As DbHandlerInfo In GetHandlers(dlo, DbHandlerInfo.DbEventType.SelectionChange, c.ListObjectCellColumnName)
            ' A task pane handler whose pane is closed is skipped before any values are built.
            If h.IsTaskPane AndAlso TaskPaneManager.IsTaskPartClosed(c, h.HandlerQueryObject) Then Continue For
            If values Is Nothing Then values = RowValues(dlo, c.Cell)
            RunHandler(dlo, h, values, force, needReload)
        Next
        Return False
    End Function

    Friend Shared Sub CellChanged(ByVal dlo As DbListObject, ByVal target As Excel.Range, ByRef needReload As Boolean)
        If Not dlo.HasHandlersOfSheetChange Then Return
        ' Each changed cell gets its own row values and its own column's handlers. force is True,
        ' so the repeat check does not apply.
        For Each cell As Excel.Range In target.Cells
            For Each h As DbHandlerInfo In GetHandlers(dlo, DbHandlerInfo.DbEventType.Change, ColumnName(dlo, cell))
                RunHandler(dlo, h, RowValues(dlo, cell), True, needReload)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Runs the first double click handler of the cell's column; a run cancels Excel's in-cell
    ''' edit. Returns True when the table was reloaded.
    ''' </summary>
    Friend Shared Function DoubleClick(ByVal cell As Excel.Range, ByRef cancel As Boolean) As Boolean
        Dim dlo As DbListObject = DbListObjects.GetDbListObject(cell.ListObject)
        If dlo Is Nothing OrElse Not dlo.HasHandlersOfDoubleClick Then Return False
        ' Only the first matching handler runs.
        Dim h As DbHandlerInfo = GetHandlers(dlo, DbHandlerInfo.DbEventType.DoubleClick, ColumnName(dlo, cell)).FirstOrDefault()
        If h Is Nothing Then Return False
        Dim needReload As Boolean = False
        ' cancel becomes True only when the handler ran.
        cancel = RunHandler(dlo, h, RowValues(dlo, cell), True, needReload)
        ' When the handler asked for a reload, the reload's result is returned.
        If needReload Then Return DbDataTable.ReloadQuery(dlo, False, False)
        Return False
    End Function

    ''' <summary>
    ''' The handlers of the Actions menu, in menu order.
    ''' </summary>
    Friend Shared Function GetActionHandlers(ByVal dlo As DbListObject, ByVal r As Excel.Range) As IList(Of DbHandlerInfo)
        If dlo Is Nothing OrElse Not dlo.HasHandlersOfActionsMenu Then Return New List(Of DbHandlerInfo)
        ' A Nothing column means only handlers without a column name are listed, sorted by
        ' MenuOrder.
        Return GetHandlers(dlo, DbHandlerInfo.DbEventType.Actions, Nothing).OrderBy(Function(h) h.MenuOrder).ToList()
    End Function

    Friend Shared Function ActionsButton_Click(ByVal dlo As DbListObject, ByVal h As DbHandlerInfo, ByVal r As Excel.Range, ByRef needReload As Boolean) As Boolean
        If dlo Is Nothing OrElse h Is Nothing Then Return False
        Return RunHandler(dlo, h, RowValues(dlo, r), True, needReload)
    End Function

    ''' <summary>
    ''' Adds the context menu handlers of the clicked column to the cell menu; each item runs the
    ''' given click handler.
    ''' </summary>
    Friend Shared Sub RightClick(ByVal sh As Object, ByVal target As Excel.Range, ByRef cancel As Boolean, ByVal handler As _CommandBarButtonEvents_ClickEventHandler)
        ' The previous items are removed first, so buttons do not build up across right-clicks.
        ClearContextMenu(sh)
        Dim dlo As DbListObject = DbListObjects.GetDbListObject(target.ListObject)
        If dlo Is Nothing OrElse Not dlo.HasHandlersOfContextMenu Then Return
        Dim bar As CommandBar = CType(target.Application.CommandBars, CommandBars)("Cell")
        ContextMenuRange = target
        For Each h As DbHandlerInfo In GetHandlers(dlo, DbHandlerInfo.DbEventType.ContextMenu, ColumnName(dlo, target))
            ' Temporary:=True lets Office discard the buttons when the application closes, even if
            ' they are never deleted here.
            Dim button As CommandBarButton = CType(bar.Controls.Add(MsoControlType.msoControlButton, Temporary:=True), CommandBarButton)
            button.Caption = If(String.IsNullOrEmpty(h.TranslatedHandlerName), h.HandlerName, h.TranslatedHandlerName)
            button.Tag = ContextMenuTag & ContextMenuHandlers.Count
            ' Only the first added button begins a group, which sets it apart from the built-in
            ' items.
            button.BeginGroup = ContextMenuHandlers.Count = 0
            ' Every button gets the same click handler; ContextMenuButton_Click tells them apart
            ' by Tag.
            AddHandler button.Click, handler
            ContextMenuButtons.Add(button)
            ContextMenuHandlers.Add(New KeyValuePair(Of DbListObject, DbHandlerInfo)(dlo, h))
        Next
    End Sub

    Friend Shared Sub ClearContextMenu(ByVal sh As Object)
        For Each button As CommandBarButton In ContextMenuButtons
            button.Delete()
        Next
        ContextMenuButtons.Clear()
        ContextMenuHandlers.Clear()
    End Sub

    Friend Shared Function ContextMenuButton_Click(ByVal ctrl As CommandBarButton, ByRef needReload As Boolean) As Boolean
        ' A button whose Tag lacks the prefix belongs to something else and returns False.
        If ctrl.Tag Is Nothing OrElse Not ctrl.Tag.StartsWith(ContextMenuTag, StringComparison.Ordinal) Then Return False
        Dim i As Integer = Integer.Parse(ctrl.Tag.Substring(ContextMenuTag.Length), Globalization.CultureInfo.InvariantCulture)
        ' An index beyond the list, for example after the menu was cleared, returns False.
        If i >= ContextMenuHandlers.Count Then Return False
        Dim p As KeyValuePair(Of DbListObject, DbHandlerInfo) = ContextMenuHandlers(i)
        ' The row values come from the last right-clicked range, not from the current selection.
        Return RunHandler(p.Key, p.Value, RowValues(p.Key, ContextMenuRange), True, needReload)
    End Function

End Class
End Namespace
