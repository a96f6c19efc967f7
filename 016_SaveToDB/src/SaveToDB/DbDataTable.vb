' Creates, reloads, post-processes and saves Excel tables and pivot tables that are bound to
' database or HTTP queries. InsertListObject is the central path: it fetches data into an array or
' through an Excel query table, removes any existing table at the address after stashing its
' formulas, and builds a new table or pivot. It then reapplies formulas, formats, change tracking,
' named cells and column translations. ReloadQuery refreshes an existing query table or pivot
' cache in place, and falls back to InsertListObject for tables without a query table. Parameter
' edits flow through ReloadParameterQueries, which validates values, offers to save pending edits
' and queues reloads in the shared ObjectsToReload list.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Reflection
Imports System.Text
Imports Galtario.Core
Imports Galtario.Data
Imports Galtario.ExcelCore
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Namespace SaveToDB
''' <summary>
''' Holds only Shared members; the private constructor prevents instances, so the only state kept
''' between calls is ObjectsToReload.
''' </summary>
Friend NotInheritable Class DbDataTable
  Private Sub New()
  End Sub

#Region "Create"

  ''' <summary>
  ''' Names of tables waiting for reload, shared across calls. ReloadParameterQueries appends to it,
  ''' and only the call that found it empty drains it. Nested reloads started while it drains
  ''' therefore just enqueue. InsertListObject skips auto-scrolling while the list is not empty.
  ''' </summary>
  Private Shared ObjectsToReload As New List(Of String)()

  ''' <summary>
  ''' Resets the command text before merging the context values from the named cells on ws, so those
  ''' values build a fresh command. It then delegates to the message-box wrapper of
  ''' InsertListObject.
  ''' </summary>
  Friend Shared Function InsertListObjectFromConnectDialog(ws As Worksheet, address As String, connectionInfo As DbConnectedObjectInfo) As DbListObject
    Dim values As IDictionary(Of String, Object) = DbNamedCells.GetContextValues(ws)
    connectionInfo.ResetCommandText()
    connectionInfo.MergeCommandValues(values)

    Return InsertListObject(ws, address, connectionInfo)
  End Function

  ''' <summary>
  ''' Builds a new connection info from an item picked in sd's query list, reusing sd's connection
  ''' string and query list, and inserts it at sd's top-left cell so that it replaces sd. Returns
  ''' Nothing if loading the object information fails, in which case the loader message is shown.
  ''' Also returns Nothing if the user cancels the parameter editor for a function import.
  ''' </summary>
  Friend Shared Function InsertListObjectFromQueryList(sd As DbListObject, objectInfo As DbObjectInfo) As DbListObject
    Dim values As IDictionary(Of String, Object) = DbNamedCells.GetContextValues(sd.Worksheet)
    Dim connectionInfo As New DbConnectedObjectInfo(sd.DbWorkbook)

    With connectionInfo
      .Connection.ExcelConnectionString = sd.Connection.ExcelConnectionString
      .CopyFromObjectInfo(objectInfo)
      .QueryList = sd.QueryList

      ' Context values from the named cells seed the command parameters before the object
      ' information is loaded.
      .SetCommandValues(values)
    End With

    If Not DbLoader.LoadObjectInformation(connectionInfo) Then
      DbLoader.ShowLastMessage()

      Return Nothing
    End If

    ' The last used parameters are loaded after the object information, so they take precedence
    ' over the context values. Function imports then open the parameter editor, and cancelling it
    ' aborts the insert.
    connectionInfo.LoadLastParameters()
    If connectionInfo.ObjectType.IsODataFunctionImport Then
      If Not connectionInfo.EditParameters(True) Then
        Return Nothing
      End If
    End If

    ' Top-left cell of the existing table in A1 style with absolute markers, e.g. $B$3, so the new
    ' object lands exactly where the old one starts.
    Dim address As String = sd.ListObject.Range(1, 1).Address(, , XlReferenceStyle.xlA1)

    Return InsertListObject(sd.Worksheet, address, connectionInfo)
  End Function

  ''' <summary>
  ''' Calls the full overload without forcing a detail reload. Any returned message is shown only
  ''' when Excel alerts are enabled; the result may still be Nothing.
  ''' </summary>
  Friend Shared Function InsertListObject(ws As Worksheet, address As [String], connectionInfo As DbConnectedObjectInfo) As DbListObject
    Dim message As String = Nothing
    Dim sd As DbListObject = DbDataTable.InsertListObject(ws, address, connectionInfo, False, message)
    If Not String.IsNullOrEmpty(message) AndAlso ws.Application.DisplayAlerts Then
      MsgBox(message, MsgBoxStyle.Exclamation, "SaveToDB InsertListObject")
    End If

    Return sd
  End Function

  ''' <summary>
  ''' Inserts or replaces a table or pivot at address. Data is either fetched into fieldValues up
  ''' front (NotUseQueryTable) or pulled by an Excel query table. iStep records the last stage
  ''' reached and is appended to error messages as "Finished step". On success it returns the new
  ''' registered DbListObject. A handled failure returns Nothing with message set, and the Finally
  ''' block restores events and screen updating on every path.
  ''' </summary>
  Friend Shared Function InsertListObject(ws As Worksheet, address As String, connectionInfo As DbConnectedObjectInfo, forceReloadDetails As Boolean, ByRef message As String) As DbListObject
    Dim xlApp As Application
    ' A 1x1 placeholder that LoadDataToArray replaces. Later, column 0 of each first-dimension
    ' entry is read as a field name.
    Dim fieldValues(0, 0) As Object
    Dim iStep As Integer = 0
    Dim reloadDetails As DbListObject
    Dim screenUpdating As Boolean
    Dim xlBook As Workbook
    Dim requiredColumnNames As IList(Of String)
    Dim firstCell As Range
    Dim formatLoaded As Boolean
    Dim updateIfChanged As Boolean
    Dim loSource As ListObject
    Dim sourceIsSaveToDbTable As Boolean
    Dim pt As PivotTable
    Dim sd As DbListObject
    Dim loadedColumnNames As ISet(Of String)
    Dim requiredFieldNames As ISet(Of String)

    ' Array loading happens before any sheet change, so a failed or empty query leaves the
    ' existing table untouched.
    If connectionInfo.NotUseQueryTable Then
      If Not DbLoader.LoadDataToArray(connectionInfo, fieldValues) Then
        message = DbLoader.LastMessage()

        Return Nothing
      End If

      ' A Nothing array after a successful load means the query returned no data. This is reported
      ' in message and no table is built.
      If fieldValues Is Nothing Then
        message = String.Format(CultureInfo.InvariantCulture, "{0}{1}{2} ({3})", LocalizationManager.GetString("The query returns no data"), vbCrLf, connectionInfo.QueryObject, connectionInfo.ObjectType.TypeName)

        Return Nothing
      End If
    End If

    xlApp = ws.Application
    xlBook = CType(ws.Parent, Workbook)
    iStep = 0
    ' Save screen updating default value
    screenUpdating = xlApp.ScreenUpdating
    ' Screen updating is switched off only when it was on; the saved value is restored in Finally.
    If screenUpdating Then
      'reduce screen flickering
      xlApp.ScreenUpdatingLogged("DbDataTable.InsertListObject", False)
    End If

    Try
      ' For versions reported below "14.0", the active cell moves one row above and one column
      ' right of the target, provided a row above exists. The reference is then released. This
      ' happens before the table is touched.
      If xlApp.Version < "14.0" Then
        firstCell = ws.Range(address)
        If firstCell.Row > 1 Then
          xlApp.Goto(ws.Cells(firstCell.Row - 1, firstCell.Column + 1))
        End If
        firstCell = Nothing
      End If
      iStep = 1
      ' An existing table at the address becomes the replacement source; its format, formulas and
      ' column layout are carried over below.
      loSource = ws.Range(address).ListObject
      requiredColumnNames = New List(Of String)()
      ' Case-insensitive sets, so header and field names match regardless of casing.
      requiredFieldNames = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
      loadedColumnNames = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
      formatLoaded = False
      sourceIsSaveToDbTable = False
      If loSource IsNot Nothing Then
        sd = DbListObjects.GetDbListObject(loSource)
        iStep = 2
        ' Preservation steps run only for add-in-managed tables in a workbook where the add-in is
        ' enabled. Other tables are simply removed and replaced.
        If sd.IsSaveToDbTable AndAlso AddInGlobal.AddInEnabled(xlBook) Then
          Dim requiredFieldInfoList As String = Nothing
          Dim loadedFieldInfoList As String = Nothing
          ' For HTTP sources with the same base address, the new data must still contain every
          ' field referenced by the current table's first-row formulas. Otherwise the insert stops
          ' before the old table is removed, and the message lists the loaded and required fields,
          ' or reports empty data when no field names were loaded.
          If Not CheckReloadHttpQuery(sd, connectionInfo, fieldValues, requiredFieldInfoList, loadedFieldInfoList) Then
            If String.IsNullOrEmpty(loadedFieldInfoList) Then
              message = String.Format(CultureInfo.InvariantCulture, LocalizationManager.GetString("{1}{0}{0}returns empty data"), vbCrLf, connectionInfo.CommandText)
            Else
              message = String.Format(CultureInfo.InvariantCulture, LocalizationManager.GetString("{1}{0}{0}returns the following fields:{0}{0}{2}{0}{0}The current table contains required fields that not matched:{0}{0}{3}{0}{0}You may remove formula columns that use absent data columns."), vbCrLf, connectionInfo.CommandText, loadedFieldInfoList, requiredFieldInfoList)
            End If

            Return Nothing
          End If
          iStep = 3
          ' Headers are switched back to their untranslated names before the format is saved, so
          ' the saved format refers to source column names. TranslateAndCommentColumns applies the
          ' translation again later.
          DbColumnTranslation.RestoreTranslatedColumns(sd)

          iStep = 4
          'Save format
          If sd.LastLoadFormatDate > DateTime.MinValue AndAlso Now().Subtract(sd.LastLoadFormatDate).TotalMilliseconds < 5000 Then
          Else
            DbTableFormat.SaveFormat(sd)
          End If

          iStep = 5
          ' For editable tables, cached edit data is discarded because the rows are about to be
          ' replaced.
          updateIfChanged = sd.IsEditable
          If updateIfChanged Then
            DbChangeCache.RemoveSavedData(sd)
          End If

          ' When the new object has the same schema, name and type as the current table, the
          ' current header order and formula columns are kept. This applies only to array loads,
          ' so the rebuilt table keeps the user's layout.
          sourceIsSaveToDbTable = DbObjectInfo.EqualSchemaNameType(sd, connectionInfo)
          If connectionInfo.NotUseQueryTable AndAlso sourceIsSaveToDbTable Then
            requiredColumnNames = loSource.HeaderList()
            requiredFieldNames = loSource.GetFormulaColumnSet()
          End If
        End If
      End If
      iStep = 6
      If connectionInfo.NotUseQueryTable Then
        ' With no columns taken from an existing table, the saved format supplies the column order
        ' and formula fields.
        If requiredColumnNames Is Nothing OrElse requiredColumnNames.Count = 0 Then
          'Get sorted column names
          DbTableFormat.GetFormatColumns(connectionInfo, requiredColumnNames, requiredFieldNames)
        End If
      End If

      iStep = 7
      Dim tempRange As Range = Nothing
      If loSource IsNot Nothing Then
        ' The old table is unregistered and deleted before the new one is created at the same
        ' address.
        DbListObjects.RemoveListObject(loSource, False)
        iStep = 8
        'Save current formulas
        tempRange = DbDataTableInsert.CommentFormulas(loSource)
      End If

      iStep = 10
      ' Inner Try: a COM failure while building the object becomes a message, but execution
      ' continues. The code below still checks whether a table or pivot ended up at the address.
      Try
        If connectionInfo.IsPivotTable Then
          iStep = 11
          With connectionInfo
            If .NotUseQueryTable Then
              DbDataTableInsert.CreateNonQueryPivotTable(ws, address, fieldValues)
            Else
              DbDataTableInsert.CreateQueryPivotTable(ws, address, .Connection.ExcelConnectionString, .CommandText)
            End If
          End With
        Else
          If connectionInfo.NotUseQueryTable Then
            Dim loadedRowCount As Integer
            ' Collects the loaded field names from column 0 of each first-dimension entry. For
            ' routines, these are passed to SaveFixedFields later.
            For loadedRowCount = 0 To fieldValues.GetLength(0) - 1
              loadedColumnNames.Add(CType(fieldValues(loadedRowCount, 0), String))
            Next
            iStep = 12
            ' formatLoaded is passed ByRef, so the builder reports whether it already restored the
            ' format.
            DbDataTableInsert.CreateNonQueryDataTable(ws, address, fieldValues, requiredColumnNames, requiredFieldNames, formatLoaded, sourceIsSaveToDbTable)

            If sourceIsSaveToDbTable Then
              'Format was restored and formula columns were enabled
            Else
              ' Clearing the flag for a different source makes the later step load the new
              ' object's stored format in full, instead of formulas only.
              formatLoaded = False
            End If
          Else
            ' Query tables are created only for database object types. Other types leave message
            ' set and create nothing, which the lookup after the Try then detects.
            If connectionInfo.ObjectType.IsDb Then
              iStep = 13
              With connectionInfo
                DbDataTableInsert.CreateQueryDataTable(ws, address, .Connection.ExcelConnectionString, .CommandText)
              End With
            Else
              message = LocalizationManager.GetString("Unknown object type to insert: {0}", connectionInfo.ObjectType.TypeName)
            End If
          End If
        End If
      Catch commEx As System.Runtime.InteropServices.COMException
        If ws.Application.DisplayAlerts Then
          ' Only when alerts are on is the message filled. A failure while creating a query table
          ' for a stored routine also gets a hint about procedure messages, placed before the COM
          ' text and stack trace.
          If iStep = 13 AndAlso connectionInfo.ObjectType.IsDbRoutine Then
            message = LocalizationManager.GetString("Do not print messages from the stored procedures.\r\nFor Microsoft SQL Server add the SET NOCOUNT ON statement after the AS keyword.") + vbCrLf + vbCrLf + commEx.Message + vbCrLf + vbCrLf + commEx.StackTrace
            message += vbCrLf + String.Format(CultureInfo.InvariantCulture, "Finished step: {0}", iStep)
          Else
            message = commEx.Message + vbCrLf + vbCrLf + commEx.StackTrace
            message += vbCrLf + String.Format(CultureInfo.InvariantCulture, "Finished step: {0}", iStep)
          End If
        End If
      End Try

      iStep = 15
      pt = Nothing
      ' The new object is found again by address because the create calls above return nothing.
      If connectionInfo.IsPivotTable Then
        loSource = Nothing
        pt = ws.Range(address).GetPivotTable()
      Else
        loSource = ws.Range(address).ListObject
      End If

      ' Nothing was created. The workbook's object list is saved because the old table has already
      ' been removed, and Nothing is returned with any message from the inner catch.
      If loSource Is Nothing AndAlso pt Is Nothing Then
        DbListObjects.SaveInWorkbook(xlBook)

        Return Nothing
      End If

      If pt IsNot Nothing Then
        iStep = 17
        ' The new wrapper is bound to the pivot and the connection info, then registered in the
        ' workbook's object list.
        reloadDetails = New DbListObject(pt, connectionInfo.DbWorkbook, connectionInfo, False)
        iStep = 18
        DbListObjects.AddListObject(reloadDetails)
      Else
        iStep = 16
        ' Date and numeric-text format fixes and wrap text are applied before formulas are
        ' restored.
        FixWrapTextAndFormats(loSource)
        iStep = 17
        reloadDetails = New DbListObject(loSource, connectionInfo.DbWorkbook, connectionInfo, False)
        iStep = 18
        DbListObjects.AddListObject(reloadDetails)
        ' No array was read for query-table loads, so the header row of the new table supplies the
        ' loaded names.
        If loadedColumnNames.Count = 0 Then
          loadedColumnNames = loSource.HeaderSet()
        End If

        iStep = 19
        'Fix formulas
        FixFormulas(reloadDetails)
      End If

      iStep = 20
      ' For routines, the loaded field names and the formula columns found by FixFormulas are
      ' passed to SaveFixedFields.
      If reloadDetails.ObjectType.IsDbRoutine Then
        DbSaver.SaveFixedFields(reloadDetails, loadedColumnNames, reloadDetails.FormulaColumns)
      End If

      iStep = 25
      ' If the builder did not restore a format, the full stored format is loaded; otherwise only
      ' stored formulas are applied on top. The result decides whether defaults are applied at
      ' step 29.
      If formatLoaded = False Then
        formatLoaded = DbTableFormat.LoadFormat(reloadDetails)
      Else
        formatLoaded = DbTableFormat.LoadFormulasOnly(reloadDetails)
      End If

      iStep = 26
      ' Change tracking is primed with the new data and may append to message.
      DbChangeCache.Reload(reloadDetails, message)

      iStep = 27
      UpdateNamedCell(reloadDetails)

      iStep = 28
      ' Headers are translated and commented after the format is loaded, reversing the
      ' RestoreTranslatedColumns step done before the save.
      DbColumnTranslation.TranslateAndCommentColumns(reloadDetails)

      iStep = 29
      ' Default formatting applies only when no stored format was loaded. Otherwise the load time
      ' is stamped, which lets the 5000 ms check skip a redundant format save on an immediate
      ' re-insert.
      If formatLoaded = False Then
        DbTableFormat.LoadDefaultFormat(reloadDetails)
      Else
        reloadDetails.LastLoadFormatDate = Now()
      End If

      If loSource IsNot Nothing Then
        iStep = 30
        loSource.Range.EntireRow.AutoFit()
      End If

      iStep = 35
      ' Scrolls only for a top-level insert, with no queued reloads, on the visible active sheet,
      ' and only when the table lies entirely outside the visible range.
      If ObjectsToReload.Count = 0 AndAlso ws.Visible = XlSheetVisibility.xlSheetVisible AndAlso ws.Name = ExcelFunctions.GetSheetName(xlApp.ActiveSheet) AndAlso xlApp.Intersect(reloadDetails.Range, xlApp.ActiveWindow.VisibleRange) Is Nothing Then
        ' The second argument scrolls up by the first visible row number. For example, a window
        ' starting at row 120 scrolls up 120 lines, back to the top.
        xlApp.ActiveWindow.SmallScroll(Missing.Value, xlApp.ActiveWindow.VisibleRange.Row)
      End If

      iStep = 36
      With connectionInfo
        ' Workbook names are refreshed with the query object, the translated texts, the command
        ' text and the connection details.
        DbNamedCells.UpdatePredefinedNames(ws, .QueryObject, .TranslatedName, .TranslatedDescription, .TranslatedComment, .CommandText, .Connection.ExcelConnectionString, .Connection.FileName, .Connection.FullFileName)
      End With

      iStep = 37
      ' Formulas stashed before the old table was removed are restored now that the new table
      ' exists. tempRange is Nothing when there was no old table.
      DbDataTableInsert.UncommentFormulas(tempRange)

      iStep = 40
      reloadDetails.UpdateCursorAfterReload(forceReloadDetails)

      iStep = 41
      ' Reapplies the existing autofilter so its criteria apply to the new rows.
      If reloadDetails.ListObject IsNot Nothing AndAlso reloadDetails.ListObject.AutoFilter IsNot Nothing Then
        reloadDetails.ListObject.AutoFilter.ApplyFilter()
      End If

      iStep = 42
      Return reloadDetails
    Catch commEx As System.Runtime.InteropServices.COMException
      message = commEx.Message + vbCrLf + vbCrLf + commEx.StackTrace
      message += vbCrLf + String.Format(CultureInfo.InvariantCulture, "Finished step: {0}", iStep)
    Catch oooEx As OutOfMemoryException
      message = oooEx.Message + vbCrLf + vbCrLf + oooEx.StackTrace
      message += vbCrLf + String.Format(CultureInfo.InvariantCulture, "Finished step: {0}", iStep)
    Finally
      ' Restore Excel default values
      xlApp.EnableEvents = True
      ' Events are switched on regardless of their earlier state, while screen updating returns to
      ' its saved value.
      xlApp.ScreenUpdatingLogged("DbDataTable.InsertListObject", screenUpdating)
    End Try

    Return Nothing
  End Function

  ''' <summary>
  ''' Returns False only when an HTTP reload of the same base address would lose fields used by the
  ''' current table's first data row. Addresses are compared up to the first "?" and
  ''' case-insensitively, so "a/b?x=1" and "A/B?x=2" count as the same source. Both name lists are
  ''' returned ByRef as comma-separated text for the error message.
  ''' </summary>
  Private Shared Function CheckReloadHttpQuery(sd As DbListObject, connectionInfo As DbConnectedObjectInfo, arr(,) As Object, ByRef requiredColumnNames As String, ByRef loadedColumnNames As String) As Boolean
    If Not connectionInfo.ObjectType.IsHttp Then
      Return True
    End If

    Dim oldCommandText As String = sd.CommandText
    Dim newCommandText As String = connectionInfo.CommandText

    If oldCommandText.Contains("?") Then
      oldCommandText = oldCommandText.Substring(0, oldCommandText.IndexOf("?"c))
    End If
    If newCommandText.Contains("?") Then
      newCommandText = newCommandText.Substring(0, newCommandText.IndexOf("?"c))
    End If

    If Not String.Equals(oldCommandText, newCommandText, StringComparison.OrdinalIgnoreCase) Then
      Return True
    End If

    Dim firstRow As Range = sd.ListObject.DataBodyRange
    ' A table with no data rows has no row formulas that could depend on fields.
    If firstRow Is Nothing Then
      Return True
    End If

    firstRow = firstRow.Rows(1)

    ' Upper bounds of the zero-based array. If either dimension holds a single entry, e.g. a 1x1
    ' array, the data counts as insufficient and False is returned with both lists left unset.
    Dim loadedColumnCount As Integer = arr.GetLength(1) - 1
    Dim loadedRowCount As Integer = arr.GetLength(0) - 1
    If loadedColumnCount = 0 OrElse loadedRowCount = 0 Then
      Return False
    End If

    Dim rangeNames As Range = Nothing
    Try
      ' DirectPrecedents raises a COM error when the row has no precedents, which is treated as
      ' having no dependencies.
      rangeNames = firstRow.DirectPrecedents
    Catch ex As System.Runtime.InteropServices.COMException
      rangeNames = Nothing
    End Try
    If rangeNames Is Nothing OrElse rangeNames.Count = 0 Then
      Return True
    End If

    Dim xlApp As Application = firstRow.Application
    Dim requiredNames As New List(Of String)()

    ' Only precedent cells inside the first data row count. Cells holding formulas are skipped,
    ' and each remaining name is read from the cell one row above, the header.
    For Each rng As Range In rangeNames
      If xlApp.Intersect(rng, firstRow) Is Nothing Then
        Continue For
      End If

      Dim formula As Object = rng.Formula
      If formula IsNot Nothing AndAlso CStr(formula).StartsWith("=", StringComparison.Ordinal) Then
        Continue For
      End If

      Dim headerCell As Range = rng.Offset(-1, 0)
      Dim fieldName As String = CType(headerCell.Value, String)
      requiredNames.Add(fieldName)
    Next

    Dim availableNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Dim loadedNames As New System.Text.StringBuilder()

    ' Iterates the first dimension and reads column 0 as the field name. Nothing, non-string and
    ' empty entries are ignored.
    For loadedColumnNumber As Integer = 0 To loadedRowCount
      Dim value As Object = arr(loadedColumnNumber, 0)
      If value Is Nothing Then
        Continue For
      End If
      If Not TypeOf value Is String Then
        Continue For
      End If
      If CType(value, String).Length = 0 Then
        Continue For
      End If

      availableNames.Add(CType(value, String))
      ' Each name is prefixed with ", ", and the first two characters are stripped afterwards, so
      ' ", id, name" becomes "id, name".
      loadedNames.Append(", ")
      loadedNames.Append(CType(value, String))
    Next

    requiredColumnNames = String.Join(", ", requiredNames.ToArray())
    loadedColumnNames = If(loadedNames.Length > 0, loadedNames.ToString().Substring(2), String.Empty)

    ' A single missing required field rejects the reload; matching is case-insensitive.
    For Each requiredName As String In requiredNames
      If Not availableNames.Contains(requiredName) Then
        Return False
      End If
    Next

    Return True
  End Function

  ''' <summary>
  ''' Writes current values back to the sheet's named cells. Objects that support parameters write
  ''' every parameter; otherwise only fields shown on the ribbon are written. Values are read
  ''' through sd's default indexer by name.
  ''' </summary>
  Friend Shared Sub UpdateNamedCell(sd As DbListObject)
    Dim ws As Worksheet = sd.Worksheet

    If sd.ObjectType.IsParametersSupported Then
      For Each par As DbParameterInfo In sd.Parameters
        DbNamedCells.UpdateNamedCell(ws, par.Name, sd(par.Name))
      Next

    Else
      For Each field As DbFieldInfo In sd.Fields
        If Not field.IsOnRibbon Then
          Continue For
        End If

        DbNamedCells.UpdateNamedCell(ws, field.Name, sd(field.Name))
      Next
    End If
  End Sub
#End Region

#Region "Reload"
  ''' <summary>
  ''' Returns False for Nothing. The message is shown only when alerts are enabled.
  ''' </summary>
  Friend Shared Function ReloadQuery(sd As DbListObject, reloadObjectInformation As Boolean, forceReloadDetails As Boolean) As Boolean
    If sd Is Nothing Then
      Return False
    End If

    Dim message As String = Nothing
    Dim result As Boolean = ReloadQuery(sd, reloadObjectInformation, forceReloadDetails, message)
    If Not String.IsNullOrEmpty(message) AndAlso sd.Application.DisplayAlerts Then
      MsgBox(message, MsgBoxStyle.Exclamation, "SaveToDB Reload Query")
    End If

    Return result
  End Function

  ''' <summary>
  ''' Refreshes the object connected to sd in one of four ways: a query-table refresh, a rebuild
  ''' through InsertListObject, a pivot cache refresh for database-backed pivots, or recordset
  ''' replacement for other pivots. reloadObjectInformation also reloads metadata and copies
  ''' parameter values from named cells. Failures set message and return False.
  ''' </summary>
  Friend Shared Function ReloadQuery(sd As DbListObject, reloadObjectInformation As Boolean, forceReloadDetails As Boolean, ByRef message As String) As Boolean
    Dim sourceSheet As DbListObject = sd
    ' The work targets the connected object. When the caller passed a pivot based on another
    ' object, that pivot is refreshed at the end.
    sd = sd.ConnectedObject
    Dim updateSourcePivotTable As Boolean = sourceSheet.IsPivotTable AndAlso Not ([Object].ReferenceEquals(sd, sourceSheet))
    Dim xlApp As Application = sd.Application
    Dim screenUpdating As Boolean = xlApp.ScreenUpdating
    If screenUpdating Then
      xlApp.ScreenUpdatingLogged("DbDataTable.ReloadQuery", False)
    End If

    Try
      Dim reloadObjects As IDictionary(Of String, Object)

      If sd.ObjectType.IsCommandValuesSupported Then
        If reloadObjectInformation Then
          ' Only context values whose names are existing command parameters are copied into sd;
          ' the rest are ignored.
          reloadObjects = DbNamedCells.GetContextValues(sd.Worksheet)
          Dim parameters As IDictionary(Of String, Object) = sd.CommandValues
          For Each columnName As String In reloadObjects.Keys
            If parameters.ContainsKey(columnName) Then
              sd(columnName) = reloadObjects(columnName)
            End If
          Next
        Else
          ' Without a metadata reload, only the data language is refreshed from the workbook.
          sd("datalanguage") = sd.DbWorkbook.DataLanguage
        End If
      End If

      ' Collects task-pane handler queries present before the metadata reload. Those still present
      ' afterwards are removed from the set, and task parts are removed for the ones left over.
      Dim oldTaskPanelQueries As New HashSet(Of String)()
      If reloadObjectInformation OrElse sd.MetaDataRequired Then
        For Each handler As DbHandlerInfo In sd.Handlers
          If Not handler.IsTaskPane Then
            Continue For
          End If

          oldTaskPanelQueries.Add(handler.HandlerQueryObject)
        Next

        ' On success the updated object list is persisted in the workbook; on failure the loader
        ' message is returned.
        If DbLoader.LoadObjectInformation(sd) Then
          DbListObjects.SaveInWorkbook(sd.Workbook)
          For Each handler As DbHandlerInfo In sd.Handlers
            If Not handler.IsTaskPane Then
              Continue For
            End If

            oldTaskPanelQueries.Remove(handler.HandlerQueryObject)
          Next

          If oldTaskPanelQueries.Count > 0 Then
            For Each taskPartId As String In oldTaskPanelQueries
              TaskPaneManager.RemoveTaskPart(sd, taskPartId)
            Next
          End If
        Else
          message = DbLoader.LastMessage()

          Return False
        End If
      End If

      ' When metadata was not reloaded but the command text changed, the values are loaded again
      ' before refreshing.
      If Not reloadObjectInformation AndAlso sd.CommandTextChanged Then
        If Not DbLoader.LoadValues(sd, True) Then
          message = DbLoader.LastMessage()

          Return False
        End If
      End If
      Dim loSource As ListObject = sd.ListObject
      If loSource IsNot Nothing AndAlso loSource.HasQueryTable() Then
        Dim qt As QueryTable = loSource.QueryTable
        ' The original command text and type are kept so they can be restored if the refresh
        ' ultimately fails.
        Dim commandText As String = qt.CommandText
        Dim commandType As XlCmdType = qt.CommandType

        sd.UpdateListObjectCommandText()

        Dim hasRetried As Boolean = False

        ' Refresh loop with at most one retry. For objects that are not complex selects, a COM
        ' error with code &H800A03EC resets the command text, writes it to the query table and
        ' retries once. Any other failure, or a second one, restores the saved command and
        ' rethrows to the outer catch. IsUpdating is set only around each refresh attempt.
        Do
          DbListObject.IsUpdating = True
          Try
            qt.Refresh(BackgroundQuery:=False)

            Exit Do
          Catch commEx As System.Runtime.InteropServices.COMException
            If Not hasRetried AndAlso Not sd.ObjectType.IsDbComplexSelect AndAlso commEx.ErrorCode = &H800A03EC Then
              sd.ResetCommandText()
              sd.UpdateListObjectCommandText()
              hasRetried = True
            Else
              qt.CommandType = commandType
              qt.CommandText = commandText

              Throw
            End If
          Finally
            DbListObject.IsUpdating = False
          End Try
        Loop

        ' After a query-table refresh, the same completion steps as an insert run: formats,
        ' formulas, fixed fields, change cache, names and translation.
        FixWrapTextAndFormats(loSource)
        FixFormulas(sd)

        If sd.ObjectType.IsDbRoutine Then
          DbSaver.SaveFixedFields(sd, loSource.HeaderSet(), sd.FormulaColumns)
        End If
        DbChangeCache.Reload(sd, message)
        If reloadObjectInformation Then
          With sd
            DbNamedCells.UpdatePredefinedNames(.Worksheet, .QueryObject, .TranslatedName, .TranslatedDescription, .TranslatedComment, _
                .CommandText, .Connection.ExcelConnectionString, .Connection.FileName, .Connection.FullFileName)
          End With
        Else
          ' Without a metadata reload, only the names for command text and connection string are
          ' updated.
          DbNamedCells.UpdatePredefinedNames(sd.Worksheet, sd.CommandText, sd.Connection.ExcelConnectionString)
        End If

        UpdateNamedCell(sd)
        DbColumnTranslation.TranslateAndCommentColumns(sd)
        sd.LoadColumnNumbers()
        sd.UpdateCursorAfterReload(forceReloadDetails)
      ElseIf loSource IsNot Nothing Then
        ' A table without a query table holds array-loaded data, so it is rebuilt at its top-left
        ' address. From here on sd refers to the new wrapper.
        Dim address As String = loSource.Range(1, 1).Address(, , XlReferenceStyle.xlA1)
        sd = InsertListObject(sd.Worksheet, address, sd, forceReloadDetails, message)
        If sd Is Nothing Then
          If String.IsNullOrEmpty(message) Then
            message = DbLoader.LastMessage()
          End If

          Return False
        End If
      ElseIf sd.PivotTable IsNot Nothing AndAlso sd.PivotTable.HasDatabaseQueryTable() Then
        Dim pt As PivotTable = sd.PivotTable
        Dim ptcache As PivotCache = pt.PivotCache()
        Dim isManualUpdate As Boolean = pt.ManualUpdate
        If Not isManualUpdate Then
          pt.ManualUpdate = True
        End If
        Dim commandText As String = ptcache.CommandText
        Dim commandType As XlCmdType = ptcache.CommandType

        sd.UpdateListObjectCommandText()

        Dim hasRetried As Boolean = False

        Do
          DbListObject.IsUpdating = True
          Try
            ptcache.Refresh()
            pt.RefreshTable()

            Exit Do
          Catch commEx As System.Runtime.InteropServices.COMException
            If Not hasRetried AndAlso Not sd.ObjectType.IsDbComplexSelect AndAlso commEx.ErrorCode = &H800A03EC Then
              sd.ResetCommandText()
              sd.UpdateListObjectCommandText()
              hasRetried = True
            Else
              ptcache.CommandType = commandType
              ptcache.CommandText = commandText

              Throw
            End If
          Finally
            DbListObject.IsUpdating = False
          End Try
        Loop

        ' The flag is restored only when it was originally off, since it was changed only in that
        ' case.
        If Not isManualUpdate Then
          pt.ManualUpdate = isManualUpdate
        End If
        If reloadObjectInformation Then
          With sd
            DbNamedCells.UpdatePredefinedNames(.Worksheet, .QueryObject, .TranslatedName, .TranslatedDescription, .TranslatedComment, _
                .CommandText, .Connection.ExcelConnectionString, .Connection.FileName, .Connection.FullFileName)
          End With
        Else
          DbNamedCells.UpdatePredefinedNames(sd.Worksheet, sd.CommandText, sd.Connection.ExcelConnectionString)
        End If

      ElseIf sd.PivotTable IsNot Nothing Then
        ' Other pivots are fed from an array converted to a recordset; an empty result is reported
        ' as an error.
        Dim fieldValues(0, 0) As Object
        If Not DbLoader.LoadDataToArray(sd, fieldValues) Then
          message = DbLoader.LastMessage()

          Return False
        End If

        If fieldValues Is Nothing Then
          message = String.Format(CultureInfo.InvariantCulture, "{0}{1}{2} ({3})", LocalizationManager.GetString("The query returns no data"), vbCrLf, sd.QueryObject, sd.ObjectType.TypeName)

          Return False
        End If

        Dim pt As PivotTable = sd.PivotTable
        Dim ptc As PivotCache = pt.PivotCache()
        Dim isManualUpdate As Boolean = pt.ManualUpdate
        If Not isManualUpdate Then
          pt.ManualUpdate = True
        End If

        ' ManualUpdate is forced off before RefreshTable so the pivot recalculates, then set back
        ' on if it was on before.
        ptc.Recordset = DbDataTableInsert.GetRecordSet(fieldValues)

        pt.ManualUpdate = False
        pt.RefreshTable()
        If isManualUpdate Then
          pt.ManualUpdate = isManualUpdate
        End If
      End If

      ' The caller's pivot is refreshed after the object it is based on has been reloaded.
      If updateSourcePivotTable Then
        sourceSheet.PivotTable.RefreshTable()
      End If

      Return True
    Catch COMEx As System.Runtime.InteropServices.COMException
      message = COMEx.Message
    Finally
      ' Screen updating is restored only if it was originally on.
      If screenUpdating Then
        xlApp.ScreenUpdatingLogged("DbDataTable.ReloadQuery", screenUpdating)
      End If
    End Try

    Return False
  End Function
#End Region

#Region "Complete"
  ''' <summary>
  ''' Uses the first data row's values to fix column formats. Date columns become General when dates
  ''' are out of range or cannot be read. Columns whose first value is numeric text and whose format
  ''' is General become Text ("@"). Columns whose first data cell wraps text then get wrap text for
  ''' the whole column.
  ''' </summary>
  Friend Shared Sub FixWrapTextAndFormats(lo As ListObject)
    Dim loDataRange As Range = lo.DataBodyRange
    If loDataRange Is Nothing Then
      Return
    End If

    Dim xlApp As Application = loDataRange.Application
    Dim headerRow As Range = loDataRange.Rows(1)
    Dim fieldValue As Object = Nothing
    Dim showErrors As Boolean = False

    Try
      fieldValue = headerRow.Value
      If fieldValue Is Nothing Then
        Return
      End If

      ' A one-cell row returns a scalar, not an array, so a single-column table skips the format
      ' scan.
      If Not TypeOf fieldValue Is Object(,) Then
        Return
      End If

      Dim arr(,) As Object = CType(fieldValue, Object(,))

      ' Range value arrays are 1-based, so indices 1 to the upper bound map directly onto
      ' loDataRange.Columns.
      For i As Integer = 1 To arr.GetUpperBound(1)
        Dim val As Object = arr(1, i)
        If val Is Nothing Then
          Continue For
        End If

        If TypeOf val Is DateTime Then
          Dim dateVal As Date = CType(val, Date)
          'worksheet version has different limits on date
          If dateVal <= New Date(1899, 12, 30) OrElse dateVal > New Date(9999, 12, 31) Then
            'Replacing invalid values with General format
            Dim invalidColumn As Range = loDataRange.Columns(i)
            invalidColumn.NumberFormat = "General"
          ElseIf dateVal > New Date(1900, 1, 2) AndAlso dateVal < New Date(1970, 1, 1) OrElse _
              dateVal > New Date(2050, 1, 1) Then
            ' AndAlso binds tighter than OrElse, so this branch covers dates after 1900-01-02 and
            ' before 1970-01-01, or after 2050-01-01. The whole column is read, and a COM error
            ' while reading sets it to General.
            Dim rng As Range = loDataRange.Columns(i)

            Try
              fieldValue = rng.Value
            Catch commEx As System.Runtime.InteropServices.COMException
              'Replacing invalid values with General format
              rng.NumberFormat = "General"
            End Try
          End If
        ElseIf TypeOf val Is String Then
          Dim txtValue As String = CType(val, String)
          ' Text that passes IsNumeric, e.g. "00123", turns a General column into Text ("@");
          ' non-numeric text is left alone.
          If Not IsNumeric(txtValue) Then
            Continue For
          End If

          Dim rng As Range = loDataRange.Columns(i)
          Dim rngFormat As Object = rng.NumberFormat
          If TypeOf rngFormat Is String AndAlso String.Equals(CType(rngFormat, String), "General", StringComparison.Ordinal) Then
            rng.NumberFormat = "@"
          End If
        End If
      Next
    Catch commEx As System.Runtime.InteropServices.COMException
      ' A COM error during the scan enables per-cell read checks in the loop below.
      showErrors = True
    End Try

    Dim hintRange As Range = Nothing
    Dim columnNumber As Integer = 0
    ' columnNumber is the 1-based position of each first-row cell, matching the indexing of
    ' loDataRange.Columns.
    For Each rng As Range In headerRow.Cells
      columnNumber += 1
      Try
        Dim wrapText As Object = rng.WrapText
        ' A DBNull WrapText is skipped. Wrapping columns are collected with Union so wrap text is
        ' set in a single call at the end.
        If Not TypeOf wrapText Is DBNull AndAlso CType(rng.WrapText, Boolean) Then
          If hintRange Is Nothing Then
            hintRange = loDataRange.Columns(columnNumber)
          Else
            hintRange = xlApp.Union(hintRange, loDataRange.Columns(columnNumber))
          End If
        End If
      Catch commEx As System.Runtime.InteropServices.COMException
        ' Alignment format is not important
      End Try

      If showErrors Then
        Try
          ' After a failed scan, each first-row cell is read on its own, and a column whose read
          ' throws is set to General.
          fieldValue = rng.Value
        Catch commEx As System.Runtime.InteropServices.COMException
          loDataRange.Columns(columnNumber).NumberFormat = "General"
        End Try
      End If
    Next

    If hintRange IsNot Nothing Then
      Try
        hintRange.WrapText = True
      Catch commEx As System.Runtime.InteropServices.COMException
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Restores formula columns after data loads. A first-row text starting with "=" that contains
  ''' "[@", a "(" and ")" pair, or "|" before "!" is written back as a formula. FormulaColumns is
  ''' rebuilt from the columns that received a whole-column formula, and RowCount is updated. Events
  ''' are off during the writes and switched back on in Finally.
  ''' </summary>
  Private Shared Sub FixFormulas(sd As DbListObject)
    sd.FormulaColumnsLoaded = True
    sd.FormulaColumns.Clear()

    Dim loSource As ListObject = sd.ListObject
    ' Tables with fewer than two columns return early; FormulaColumns stays empty but is marked as
    ' loaded.
    If loSource.ListColumns.Count < 2 Then
      Return
    End If

    Dim loDataRange As Range = loSource.DataBodyRange
    If loDataRange Is Nothing Then
      Return
    End If

    Dim RowCount As Integer = loDataRange.Rows.Count
    ' Value2 of a row with two or more cells is a 1-based 2D array, and the check above guarantees
    ' at least two columns.
    Dim fieldValues(,) As Object = CType(loDataRange.Rows(1).Value2, Object(,))
    Dim xlApp As Application = loDataRange.Application
    xlApp.EnableEvents = False

    Try
      For i As Integer = 1 To fieldValues.GetUpperBound(1)
        Dim formulaValue As Object = fieldValues(1, i)
        If formulaValue Is Nothing Then
          Continue For
        End If

        If Not TypeOf formulaValue Is String Then
          Continue For
        End If

        If Not CType(formulaValue, String).StartsWith("=", StringComparison.Ordinal) Then
          Continue For
        End If

        ' Example: "=[@Qty]*[@Price]" matches on "[@" and "=SUM(A1:A3)" on the parentheses, while
        ' "=A1" matches nothing and stays text. Every marker counts only at a position above 0,
        ' which the leading "=" ensures.
        If CType(formulaValue, String).IndexOf("[@", 0, StringComparison.Ordinal) > 0 OrElse _
            CType(formulaValue, String).IndexOf("("c) > 0 AndAlso CType(formulaValue, String).IndexOf(")"c) > 0 OrElse _
            CType(formulaValue, String).IndexOf("|"c) > 0 AndAlso CType(formulaValue, String).IndexOf("!"c) > 0 AndAlso CType(formulaValue, String).IndexOf("|"c) < CType(formulaValue, String).IndexOf("!"c) Then
          Dim lc As ListColumn = loSource.ListColumns(i)
          Dim columnRange As Range = lc.DataBodyRange

          Dim InputMethods(,) As Object = Nothing
          Dim formulaAssigned As Boolean = False
          Dim InputMethod As Integer = 0
          ' Cells are written one by one when the formula has "|" before "!", or when the second
          ' row's text differs from the first row, i.e. rows carry different formulas. This path
          ' continues to the next column without adding the name to FormulaColumns.
          If CType(formulaValue, String).IndexOf("|"c) > 0 AndAlso CType(formulaValue, String).IndexOf("!"c) > 0 AndAlso CType(formulaValue, String).IndexOf("|"c) < CType(formulaValue, String).IndexOf("!"c) OrElse RowCount > 1 AndAlso _
              Not String.Equals(CType(columnRange.Cells(2, 1).Value, String), CType(formulaValue, String), StringComparison.Ordinal) Then

            InputMethods = columnRange.GetRangeValueArray()
            For j As Integer = 1 To RowCount
              Dim cell As Range = columnRange.Cells(j, 1)

              InputMethod = 0
              formulaAssigned = False

              ' Each cell value is tried as an R1C1, A1, local R1C1 and local A1 formula, in that
              ' order, until one write succeeds. If all four fail, the remaining cells of that
              ' column are left untouched.
              While InputMethod < 4 AndAlso formulaAssigned = False
                Try
                  Select Case InputMethod
                    Case 0
                      cell.FormulaR1C1 = InputMethods(j, 1)
                      formulaAssigned = True
                    Case 1
                      cell.Formula = InputMethods(j, 1)
                      formulaAssigned = True
                    Case 2
                      cell.FormulaR1C1Local = InputMethods(j, 1)
                      formulaAssigned = True
                    Case 3
                      cell.FormulaLocal = InputMethods(j, 1)
                      formulaAssigned = True
                  End Select
                Catch commEx As System.Runtime.InteropServices.COMException
                End Try
                InputMethod += 1
              End While
              If Not formulaAssigned Then
                Exit For
              End If
            Next
            Continue For
          End If

          ' The same fallback order is applied to the whole column with the first row's formula;
          ' only a successful assignment registers the column name.
          While InputMethod < 4 AndAlso formulaAssigned = False
            Try
              Select Case InputMethod
                Case 0
                  columnRange.FormulaR1C1 = formulaValue
                  formulaAssigned = True
                Case 1
                  columnRange.Formula = formulaValue
                  formulaAssigned = True
                Case 2
                  columnRange.FormulaR1C1Local = formulaValue
                  formulaAssigned = True
                Case 3
                  columnRange.FormulaLocal = formulaValue
                  formulaAssigned = True
              End Select
            Catch commEx As System.Runtime.InteropServices.COMException
            End Try
            InputMethod += 1
          End While

          If formulaAssigned Then
            sd.FormulaColumns.Add(lc.Name)
          End If
        End If
      Next
    Finally
      xlApp.EnableEvents = True
    End Try

    sd.RowCount = loSource.ListRows.Count
  End Sub

  ''' <summary>
  ''' Completion run after Excel refreshed a query table by itself. Formats and formulas are fixed
  ''' for any table. For managed tables, loaded metadata or a changed command is also persisted, and
  ''' the change cache and translations are refreshed. Messages are shown after screen updating is
  ''' restored.
  ''' </summary>
  Friend Shared Sub UpdateAfterExcelRefresh(sd As DbListObject)
    FixWrapTextAndFormats(sd.ListObject)
    FixFormulas(sd)

    If Not sd.IsSaveToDbTable Then
      Return
    End If

    Dim xlApp As Application = sd.Application
    Dim screenUpdating As Boolean = xlApp.ScreenUpdating
    ' Screen updating is switched off only when the column translation reports that it needs it.
    If screenUpdating AndAlso DbColumnTranslation.RequiredScreenUpdatingOff(sd) Then
      xlApp.ScreenUpdatingLogged("DbDataTable.UpdateAfterExcelRefresh", False)
    End If

    Dim message As String = Nothing
    Try
      If sd.MetaDataRequired Then
        If DbLoader.LoadObjectInformation(sd) Then
          DbListObjects.SaveInWorkbook(sd.Workbook)
          With sd
            DbNamedCells.UpdatePredefinedNames(.Worksheet, .QueryObject, .TranslatedName, .TranslatedDescription, .TranslatedComment, _
                .CommandText, .Connection.ExcelConnectionString, .Connection.FileName, .Connection.FullFileName)
          End With
        End If
        ' The flag is set whether or not loading the object information succeeded.
        sd.HasLoadedMetaData = True
      ElseIf sd.CheckCommandTextChange() Then
        DbListObjects.SaveInWorkbook(sd.Workbook)
      End If
      DbChangeCache.Reload(sd, message)
      DbColumnTranslation.TranslateAndCommentColumns(sd)
      sd.LoadColumnNumbers()
    Finally
      If screenUpdating Then
        xlApp.ScreenUpdatingLogged("DbDataTable.UpdateAfterExcelRefresh", screenUpdating)
      End If
    End Try

    If Not String.IsNullOrEmpty(message) AndAlso sd.Application.DisplayAlerts Then
      MsgBox(message, MsgBoxStyle.Exclamation)
    End If
  End Sub
#End Region

#Region "Save changes"
  ''' <summary>
  ''' Returns True when the add-in is disabled, there are no changes, the user answers No, or the
  ''' save succeeds. Returns False on Cancel or a failed save; ReloadParameterQueries treats False
  ''' as a signal to undo the edit.
  ''' </summary>
  Friend Shared Function CheckAndSaveChanges(sd As DbListObject) As Boolean
    If sd Is Nothing OrElse Not AddInGlobal.AddInEnabled(sd.Workbook) Then
      Return True
    End If

    If Not sd.HasChanges() Then
      Return True
    End If

    Select Case MsgBox(LocalizationManager.GetString("Do you want to save the changes you made to\r\n'{0}'?", sd.ConnectedObject.TranslatedName), _
        MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Exclamation)
      Case MsgBoxResult.No
        Return True
      Case MsgBoxResult.Cancel
        Return False
      Case Else
        Return SaveChanges(sd, False, False)
    End Select
  End Function

  ''' <summary>
  ''' Shows any message whether or not alerts are enabled, unlike the reload wrappers.
  ''' </summary>
  Friend Shared Function SaveChanges(sd As DbListObject, reload As Boolean, byMerge As Boolean) As Boolean
    If sd Is Nothing Then
      Return False
    End If

    Dim message As String = Nothing
    Dim result As Boolean = SaveChanges(sd, reload, byMerge, message)
    If Not String.IsNullOrEmpty(message) Then
      MsgBox(message, MsgBoxStyle.Exclamation, "SaveToDB Save Changes")
    End If

    Return result
  End Function

  ''' <summary>
  ''' Saves using context values from named cells. A reload follows only when requested and only for
  ''' a managed table. It then runs for merge saves, and otherwise when neither the
  ''' cache-with-SQL-server case nor IsSavedByMerge applies. A failed reload still returns True,
  ''' passing its message back.
  ''' </summary>
  Friend Shared Function SaveChanges(sd As DbListObject, reload As Boolean, byMerge As Boolean, ByRef message As String) As Boolean
    Dim xlApp As Application = sd.Application
    Dim screenUpdating As Boolean = xlApp.ScreenUpdating
    If screenUpdating Then
      xlApp.ScreenUpdatingLogged("DbDataTable.SaveChanges", False)
    End If

    Try
      Dim cellValues As IDictionary(Of String, Object) = DbNamedCells.GetContextValues(sd.Worksheet)

      If Not sd.SaveChanges(cellValues, byMerge) Then
        message = DbLoader.LastMessage()
        Return False
      End If

      If Not reload Then
      ElseIf Not sd.IsSaveToDbTable Then
      ElseIf byMerge Then
        ReloadQuery(sd, False, False, message)
      ElseIf DbCache.CacheUsed(sd.Workbook) AndAlso sd.ConnectedObject.Connection.Provider.Server.IsSqlDB Then
      ElseIf sd.ConnectedObject.IsSavedByMerge Then
      Else
        ReloadQuery(sd, False, False, message)
      End If

      Return True
    Catch COMEx As System.Runtime.InteropServices.COMException
      message = COMEx.Message
      Return False
    Finally
      If screenUpdating Then
        xlApp.ScreenUpdatingLogged("DbDataTable.SaveChanges", screenUpdating)
      End If
    End Try
  End Function

  ''' <summary>
  ''' Builds the save SQL without running it and shows it in an HTML form. An empty result is
  ''' reported as no changes, and a COM error is shown with its stack trace.
  ''' </summary>
  Friend Shared Sub ShowSaveChangesSQL(sd As DbListObject, byMerge As Boolean)
    Dim sql As String = Nothing
    Try
      If sd IsNot Nothing Then
        Dim cellValues As IDictionary(Of String, Object) = DbNamedCells.GetContextValues(sd.Worksheet)

        sql = sd.GetSaveChangesSQL(cellValues, byMerge)
      End If
    Catch ex As System.Runtime.InteropServices.COMException
      MsgBox(ex.Message + Chr(13) + Chr(10) + Chr(13) + Chr(10) + ex.StackTrace, MsgBoxStyle.Exclamation, "SaveToDB Save Changes")

      Return
    End Try
    If String.IsNullOrEmpty(sql) Then
      MsgBox(LocalizationManager.GetString("There are no changes in the table."), MsgBoxStyle.Information)

      Return
    End If

    Using frm As New FormHtml()
      frm.Text = LocalizationManager.GetString("Save Change SQL")
      frm.HtmlText = sql
      frm.ShowDialog()
    End Using
  End Sub
#End Region

#Region "ReloadParameterQueries"
  ''' <summary>
  ''' Edits covering more than 20 cells are ignored. If validation or the save prompt rejects the
  ''' change, the edit is undone with events off, so the undo does not raise change events.
  ''' </summary>
  Friend Shared Function ReloadParameterQueries(target As Range, values As IDictionary(Of String, Object)) As Boolean
    If target.Cells.Count > 20 Then
      Return False
    End If

    Dim ws As Worksheet = target.Worksheet
    Dim isUndo As Boolean = False
    Dim result As Boolean = ReloadParameterQueries(ws, values, isUndo)
    If isUndo Then
      Dim xlApp As Application = ws.Application
      xlApp.EnableEvents = False
      Try
        xlApp.Undo()
      Finally
        xlApp.EnableEvents = True
      End Try

      Return False
    End If

    Return result
  End Function

  ''' <summary>
  ''' Reloads every query that depends on any current context value; isUndo is not used by callers
  ''' here.
  ''' </summary>
  Friend Shared Function ReloadAllParameterQueries(ws As Worksheet) As Boolean
    Dim values As IDictionary(Of String, Object) = DbNamedCells.GetContextValues(ws)
    Dim isUndo As Boolean = False

    Return ReloadParameterQueries(ws, values, isUndo)
  End Function

  Friend Shared Function ReloadParameterQueries(sd As DbListObject, values As IDictionary(Of String, Object), ByRef isUndo As Boolean) As Boolean
    Return ReloadParameterQueries(sd.Worksheet, values, isUndo)
  End Function

  ''' <summary>
  ''' Two passes. First, tables on ws are selected whose command parameters include a changed value
  ''' not bound to the table's own cursor fields; each value's type and list membership are checked,
  ''' and pending edits may be saved. Any rejection sets isUndo and stops. Second, the new values
  ''' are assigned and the table names are queued in ObjectsToReload.
  ''' </summary>
  Friend Shared Function ReloadParameterQueries(ws As Worksheet, values As IDictionary(Of String, Object), ByRef isUndo As Boolean) As Boolean
    Dim sourceSheets As New List(Of DbListObject)()

    For Each sd As DbListObject In DbListObjects.GetListObjects(ws)
      Dim isDependent As Boolean = False
      For Each command As String In values.Keys
        Dim value As Object = Nothing
        If Not sd.CommandValues.TryGetValue(command, value) Then
          Continue For
        End If

        isDependent = True
        ' Cursor field names are stripped of the "field_<table>_" prefix length, e.g.
        ' "field_Orders_id" gives "id" for table Orders. A parameter fed by the table's own cursor
        ' does not make it dependent.
        Dim nameField As String = "field_" + sd.Name + "_"
        For Each fieldName As String In sd.CursorFieldNames
          Dim paramName As String = fieldName.Substring(nameField.Length)
          If String.Equals(command, paramName, StringComparison.OrdinalIgnoreCase) Then
            isDependent = False

            Exit For
          End If
        Next
        If Not isDependent Then
          Continue For
        End If

        Dim par As DbParameterInfo = sd.GetParameterByName(command)
        Dim v As Object = values(command)
        ' Parameters not found by name are skipped without validation.
        If par Is Nothing Then
          Continue For
        End If

        If Not par.CheckValue(v) Then
          isUndo = True
          MsgBox(LocalizationManager.GetString("The '{0}' parameter has the {1} datatype.", par.Name, par.DataType), MsgBoxStyle.Exclamation)

          Return False
        End If

        If Not par.CheckListValue(v) Then
          isUndo = True
          MsgBox(LocalizationManager.GetString("The value is not in the '{0}' parameter value list.", par.Name), MsgBoxStyle.Exclamation)

          Return False
        End If
      Next

      If Not isDependent Then
        Continue For
      End If

      If Not CheckAndSaveChanges(sd) Then
        isUndo = True

        Return False
      End If

      sourceSheets.Add(sd)
    Next

    If sourceSheets.Count = 0 Then
      Return False
    End If

    ' Only a call that finds the queue empty drains it; a call made while draining only adds
    ' names, which the running loop then reloads.
    Dim allowToReload = ObjectsToReload.Count = 0
    For Each sd As DbListObject In sourceSheets
      For Each command As String In values.Keys
        Dim value As Object = Nothing
        If Not sd.CommandValues.TryGetValue(command, value) Then
          Continue For
        End If

        sd(command) = values(command)
      Next
      ' Names are deduplicated, so a pending table is queued at most once.
      If ObjectsToReload.IndexOf(sd.Name) < 0 Then
        ObjectsToReload.Add(sd.Name)
      End If
    Next
    If Not allowToReload Then
      Return False
    End If

    Dim xlBook As Workbook = CType(ws.Parent, Workbook)
    ' Each reload can queue more names. The head is removed in Finally even if the reload throws,
    ' so a failed entry is never left at the head.
    While ObjectsToReload.Count > 0
      Try
        ' Tables are looked up by name in the workbook, so a name whose table no longer exists is
        ' skipped.
        Dim dlo As DbListObject = DbListObjects.GetDbListObjectByName(xlBook, ObjectsToReload(0))
        If dlo IsNot Nothing Then
          ReloadQuery(dlo, False, False)
        End If
      Finally
        ObjectsToReload.RemoveAt(0)
      End Try
    End While

    Return True
  End Function

#End Region

End Class
End Namespace
