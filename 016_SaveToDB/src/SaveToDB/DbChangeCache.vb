' Tracks which rows of database-bound Excel tables were loaded and which were edited, so the edits
' can be written back as insert, update and delete commands. Reload checks that the table can be
' saved and picks a saving mode. Except in merge mode, it then snapshots the key and formula
' columns into the LoadedID storage sheet through WorkbookAsDB and marks the table editable.
' Update collects the first-column row IDs of edited cells into the shared UpdatedIDs sets, and
' SaveCache writes those sets to the UpdatedID storage sheet. GetSaveChangeQueryBuilder compares
' the live table with the sorted snapshot and those IDs, and SaveChanges runs what it builds.
' Sheet delete, rename and move events call SaveCache first, then clear or rename stored lists,
' because every stored list name ends with its sheet name.
Imports Microsoft.Office.Interop.Excel

Namespace SaveToDB
''' <summary>
''' Every member is Shared and the constructor is private, so the class is used only through its
''' static methods and its two shared collections, which live for the life of the process.
''' </summary>
Friend NotInheritable Class DbChangeCache

#Region "Private Class Data"

    'Structure for keeping track of the updated IDs of the ListObjects
    'Key: Workbook Name, Value: Dictionary
    '-- Key: DbListObject sheet name, Value: ID set 
    Private Shared UpdatedIDs As Dictionary(Of String, IDictionary(Of String, ISet(Of Integer))) = New Dictionary(Of String, IDictionary(Of String, ISet(Of Integer)))

    ''' <summary>
    ''' Holds the DatabaseObjectKey of every object that has already been given a configuration
    ''' message. Nothing in this class removes entries, so each object gets at most one message;
    ''' later checks still return False but leave message untouched.
    ''' </summary>
    Private Shared WarnedObjects As HashSet(Of String) = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

#End Region

#Region "Private Constructors"

    ''' <summary>
    ''' Private so the class cannot be created; all state is in the shared fields.
    ''' </summary>
    Private Sub New()
    End Sub

#End Region

#Region "Internal Class Methods"
    ''' <summary>
    ''' Builds the storage list name from the query object and the sheet it was last seen on, e.g.
    ''' QueryObject dbo.Orders on sheet Sales gives "IDs of object [dbo.Orders] on sheet [Sales]".
    ''' The tail "] on sheet [Sales]" is the pattern that SheetDelete and SheetRename match, so both
    ''' overloads must keep this exact format.
    ''' </summary>
    Private Shared Function GetListName(ByVal sd As DbListObject) As String
        Return String.Format(System.Globalization.CultureInfo.InvariantCulture, "IDs of object [{0}] on sheet [{1}]", _
                      sd.QueryObject, sd.LastSheetName)
    End Function

    ''' <summary>
    ''' Same format as the DbListObject overload, but with an explicit sheet name, so
    ''' ListObjectSheetMove can build the names before and after a move.
    ''' </summary>
    Private Shared Function GetListName(ByVal queryObject As String, ByVal sheetName As String) As String
        Return String.Format(System.Globalization.CultureInfo.InvariantCulture, "IDs of object [{0}] on sheet [{1}]", _
            queryObject, sheetName)
    End Function

    ''' <summary>
    ''' Drops the in-memory updated-ID sets of the workbook by its Name without writing them, so IDs
    ''' that SaveCache has not yet stored are discarded.
    ''' </summary>
    Friend Shared Sub AddInRemoved(ByVal wb As Workbook)
        UpdatedIDs.Remove(wb.Name)
    End Sub

#End Region

#Region "Internal Class Methods"

    ''' <summary>
    ''' For each deleted sheet, clears the stored snapshot and stored updated IDs of a list whose
    ''' name matches that sheet's suffix. SaveCache runs first so that in-memory sets are flushed
    ''' and removed from memory before their storage is cleared.
    ''' </summary>
    Friend Shared Sub SheetDelete(ByVal wb As Workbook, ByVal names As String())
        If Not AddInEnabled(wb) Then
            Return
        End If

        ' Both storage sheets are needed; if either is missing, nothing has been stored for this
        ' workbook, so there is nothing to clear.
        If Not WorksheetExists(wb, "SaveToDB_LoadedID") Then
            Return
        End If
        If Not WorksheetExists(wb, "SaveToDB_UpdatedID") Then
            Return
        End If

        SaveCache(wb)
        For Each name As String In names
            ' Searches the LoadedID sheet with the name tail from GetListName; a deleted sheet
            ' Sales gives the pattern "] on sheet [Sales]". A sheet with no stored list returns
            ' Nothing and is skipped.
            Dim listName As String = Galtario.ExcelStorage.WorkbookAsDB.FindFirstListName(wb, "SaveToDB_LoadedID", String.Format(System.Globalization.CultureInfo.InvariantCulture, "] on sheet [{0}]", name))
            If listName Is Nothing Then
                Continue For
            End If

            Galtario.ExcelStorage.WorkbookAsDB.ClearData(wb, "SaveToDB_LoadedID", listName)
            Galtario.ExcelStorage.WorkbookAsDB.ClearData(wb, "SaveToDB_UpdatedID", listName)
        Next name
    End Sub

    ''' <summary>
    ''' Renames stored lists by swapping the sheet-name tail in both storage sheets. SaveCache runs
    ''' first so in-memory IDs are written under the old names and then moved with them; after that,
    ''' the memory no longer holds those lists, and GetUpdatedIDs reloads them from storage under
    ''' the new name.
    ''' </summary>
    Friend Shared Sub SheetRename(ByVal wb As Workbook, ByVal oldSheetName As String, ByVal newSheetName As String)
        If Not AddInEnabled(wb) Then
            Return
        End If

        If Not WorksheetExists(wb, "SaveToDB_LoadedID") Then
            Return
        End If
        If Not WorksheetExists(wb, "SaveToDB_UpdatedID") Then
            Return
        End If

        SaveCache(wb)
        ' Both storage sheets are renamed with the same old and new patterns, so the snapshot and
        ' the updated IDs of a list stay paired under one name.
        Galtario.ExcelStorage.WorkbookAsDB.ChangeListName(wb, "SaveToDB_LoadedID", String.Format(System.Globalization.CultureInfo.InvariantCulture, "] on sheet [{0}]", oldSheetName), _
                                                       String.Format(System.Globalization.CultureInfo.InvariantCulture, "] on sheet [{0}]", newSheetName))
        Galtario.ExcelStorage.WorkbookAsDB.ChangeListName(wb, "SaveToDB_UpdatedID", String.Format(System.Globalization.CultureInfo.InvariantCulture, "] on sheet [{0}]", oldSheetName), _
                                                       String.Format(System.Globalization.CultureInfo.InvariantCulture, "] on sheet [{0}]", newSheetName))
    End Sub

    ''' <summary>
    ''' Handles a single table that moved to another sheet: only the list names for its own
    ''' QueryObject change, unlike SheetRename, which rewrites every list tail on the sheet. It also
    ''' flushes the cache first for the same reason.
    ''' </summary>
    Friend Shared Sub ListObjectSheetMove(ByVal sd As DbListObject, ByVal oldSheetName As String, ByVal newSheetName As String)
        Dim wb As Workbook = sd.Workbook
        If Not AddInEnabled(wb) Then
            Return
        End If

        If Not WorksheetExists(wb, "SaveToDB_LoadedID") Then
            Return
        End If
        If Not WorksheetExists(wb, "SaveToDB_UpdatedID") Then
            Return
        End If

        SaveCache(wb)

        Dim oldListName As String = GetListName(sd.QueryObject, oldSheetName)
        Dim newListName As String = GetListName(sd.QueryObject, newSheetName)
        Galtario.ExcelStorage.WorkbookAsDB.ChangeListName(wb, "SaveToDB_LoadedID", oldListName, newListName)
        Galtario.ExcelStorage.WorkbookAsDB.ChangeListName(wb, "SaveToDB_UpdatedID", oldListName, newListName)
    End Sub

    ''' <summary>
    ''' Ordinal, case-sensitive prefix test: only the plain http scheme followed straight by the
    ''' localhost name or the loopback IPv4 literal and a slash matches. The https scheme, an
    ''' explicit port or uppercase host text returns False, and so do null and empty.
    ''' </summary>
    Friend Shared Function IsLocalhostUrl(url As String) As Boolean
        If String.IsNullOrEmpty(url) Then
            Return False
        End If
        If url.StartsWith("http://localhost/", StringComparison.Ordinal) OrElse url.StartsWith("http://127.0.0.1/", StringComparison.Ordinal) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Decides whether a server string points at the local machine: "." alone or ".\instance";
    ''' localhost or the loopback IPv4 literal, either alone or followed by "\", ";" or ":"; a local
    ''' named-pipe prefix; or a "(localdb)\" instance. Only the localdb test ignores case, so
    ''' "LOCALHOST" returns False, and so does "localhost,1433", because a comma is not one of the
    ''' accepted separators.
    ''' </summary>
    Friend Shared Function IsLocalhostServer(server As String) As Boolean
        If String.IsNullOrEmpty(server) Then
            Return False
        End If
        If server.StartsWith(".", StringComparison.Ordinal) AndAlso (server.Equals(".", StringComparison.Ordinal) OrElse server.StartsWith(".\", StringComparison.Ordinal)) Then
            Return True
        End If
        If server.StartsWith("localhost", StringComparison.Ordinal) AndAlso (server.Equals("localhost", StringComparison.Ordinal) OrElse server.StartsWith("localhost\", StringComparison.Ordinal) OrElse server.StartsWith("localhost;", StringComparison.Ordinal) OrElse server.StartsWith("localhost:", StringComparison.Ordinal)) Then
            Return True
        End If
        If server.StartsWith("127.0.0.1", StringComparison.Ordinal) AndAlso (server.Equals("127.0.0.1", StringComparison.Ordinal) OrElse server.StartsWith("127.0.0.1\", StringComparison.Ordinal) OrElse server.StartsWith("127.0.0.1;", StringComparison.Ordinal) OrElse server.StartsWith("127.0.0.1:", StringComparison.Ordinal)) Then
            Return True
        End If
        If server.StartsWith("np:\\.\pipe\", StringComparison.Ordinal) Then
            Return True
        End If
        If server.StartsWith("(localdb)\", StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Prepares a table for saving after it is loaded. Each early Return leaves IsEditable False,
    ''' since it is cleared first. Otherwise the method drops the old snapshot, checks the procedure
    ''' configuration, picks one saving mode (merge, separate insert/update/delete procedures, an
    ''' updatable table or view, or OData), checks that the needed columns exist and, except in
    ''' merge mode, stores a new snapshot.
    ''' </summary>
    Friend Shared Sub Reload(ByVal sd As DbListObject, ByRef message As String)
        ' Cleared before any check, so a failed or skipped reload never leaves a table marked
        ' editable from an earlier load.
        sd.IsEditable = False
        ' Pivot tables are never made editable.
        If sd.IsPivotTable Then
            Return
        End If

        If Not AddInEnabled(sd.Workbook) Then
            Return
        End If

        If Not WorksheetExists(sd.Workbook, "SaveToDB_LoadedID") Then
            Return
        End If
        If Not WorksheetExists(sd.Workbook, "SaveToDB_UpdatedID") Then
            Return
        End If

        ' The previous snapshot and any collected IDs are removed before the new data is judged,
        ' so IDs gathered against old rows cannot be applied to the reloaded rows.
        RemoveSavedData(sd)
        ' May set message (once per object) and return False; the table then stays non-editable
        ' with no snapshot.
        Dim dataIsSaveable As Boolean = CheckSaveConfigurationErrors(sd, message)
        If Not dataIsSaveable Then
            Return
        End If

        ' The mode flags below are checked in this order: merge wins, then separate procedures,
        ' then a pure table or view, then OData.
        Dim isSavedByMerge As Boolean = sd.IsSavedByMerge
        ' True only when all three procedure names are non-empty and the object is not saved by
        ' merge; two of three is already rejected by CheckSaveConfigurationErrors.
        Dim hasSeparateInsertEditProcedures As Boolean = (Not isSavedByMerge AndAlso Not String.IsNullOrEmpty(sd.InsertProcedure) AndAlso Not String.IsNullOrEmpty(sd.UpdateProcedure) AndAlso Not String.IsNullOrEmpty(sd.DeleteProcedure))
        Dim isPureTriggeredView As Boolean = String.Equals(sd.EditProcedureType, "TRIGGERED VIEW", StringComparison.OrdinalIgnoreCase)
        ' Covers a plain table, or a view whose EditProcedureType is TRIGGERED VIEW or UPDATABLE
        ' VIEW, when neither merge nor separate procedures apply.
        Dim isPureUpdatableView As Boolean = (Not isSavedByMerge AndAlso Not hasSeparateInsertEditProcedures AndAlso (sd.ObjectType.IsDbTable OrElse isPureTriggeredView OrElse String.Equals(sd.EditProcedureType, "UPDATABLE VIEW", StringComparison.OrdinalIgnoreCase)))
        Dim isOData As Boolean = sd.ObjectType.IsOData
        ' None of the four modes applies, so there is nothing to snapshot and the table stays
        ' read-only.
        If Not isSavedByMerge AndAlso Not hasSeparateInsertEditProcedures AndAlso Not isPureUpdatableView AndAlso Not isOData Then
            Return
        End If

        Dim isRealtime As Boolean
        ' isRealtime starts from the connection's IsLocalhost only for triggered views, separate
        ' procedures and OData; for the other modes it keeps the Boolean default False. The
        ' branches below narrow it further.
        If isPureTriggeredView OrElse hasSeparateInsertEditProcedures OrElse isOData Then
            isRealtime = sd.Connection.IsLocalhost
        End If
        ' Maps column header names to their column numbers in the table; every field and parameter
        ' check below looks names up here.
        Dim headers As IDictionary(Of String, Integer) = ListObjectExtensions.GetColumnNumbers(sd.ListObject)

		' Merge mode stores no snapshot, because a merge sends every current row; it only checks
		' that the merge target exists and can accept the columns.
		If isSavedByMerge Then
            'Check for the existence of the merge table
            Dim tableInfo As DbConnectedObjectInfo = sd.GetInsertObject
            ' No insert object to merge into, so the table stays non-editable.
            If tableInfo Is Nothing Then
                Return
            End If
            ' A table target needs each primary key either as a column or as a command value; a
            ' routine or code target needs at least one parameter; any other object type is
            ' rejected.
            If tableInfo.ObjectType.IsDbTable Then
                If Not AddTableFieldsToMerge(sd, headers, tableInfo.Fields, message) Then
                    Return
                End If
            ElseIf tableInfo.ObjectType.IsDbRoutine OrElse tableInfo.ObjectType.IsDbCode Then
                If tableInfo.Parameters.Count = 0 Then
                    Return
                End If
            Else
                Return
            End If

            ' Merge tables become editable without anything written to the LoadedID sheet.
            sd.IsEditable = True
        Else
            ' Collects, case-insensitively, the columns to snapshot: the key columns that identify
            ' rows plus formula-driven columns. Snapshotting formula columns lets their recomputed
            ' values be compared later in GetSaveChangeQueryBuilder.
            Dim fieldsToSave As ISet(Of String) = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

            ' The delete object decides which columns identify a row, because deletes are built
            ' from snapshot values alone.
            If hasSeparateInsertEditProcedures Then
                Dim deleteTableInfo As DbConnectedObjectInfo = sd.GetDeleteObject
                Dim updateTableInfo As DbConnectedObjectInfo = sd.GetUpdateObject
                If deleteTableInfo Is Nothing Then
                    Return
                End If
                If updateTableInfo Is Nothing Then
                    Return
                End If
                ' Realtime needs both a local connection and a local server string, or a server
                ' name equal to the one fixed literal compared here.
                isRealtime = (isRealtime AndAlso IsLocalhostServer(sd.Connection.Server)) OrElse String.Equals(sd.Connection.Server, "demo-db.example", StringComparison.Ordinal)
                ' Without realtime, a routine delete object under DbConnectedObjectInfo.isXE ends
                ' the reload, leaving the table non-editable.
                If Not isRealtime AndAlso deleteTableInfo.ObjectType.IsDbRoutine AndAlso DbConnectedObjectInfo.isXE Then
                    Return
                End If

                ' A table delete target contributes its key or fallback columns; a routine or code
                ' target needs each parameter to be a column, a context parameter or a query
                ' parameter.
                If deleteTableInfo.ObjectType.IsDbTable Then
                    If Not AddTableFieldsToSave(sd, headers, deleteTableInfo.Fields, fieldsToSave, message) Then
                        Return
                    End If
                ElseIf deleteTableInfo.ObjectType.IsDbRoutine OrElse deleteTableInfo.ObjectType.IsDbCode Then
                    If Not AddProcedureFieldsToSave(sd, headers, deleteTableInfo.Parameters, fieldsToSave, message) Then
                        Return
                    End If
                Else
                    Return
                End If

                ' The same isXE gate applies to a routine update object.
                If Not isRealtime AndAlso updateTableInfo.ObjectType.IsDbRoutine AndAlso DbConnectedObjectInfo.isXE Then
                    Return
                End If
                If updateTableInfo.ObjectType.IsDbTable Then
                    ' When the update table has the same schema, name and type as the delete
                    ' table, its fields are already collected and the short-circuit skips a second
                    ' pass; only a different table is checked and added.
                    If Not Galtario.Data.DbObjectInfo.EqualSchemaNameType(deleteTableInfo, updateTableInfo) AndAlso Not AddTableFieldsToSave(sd, headers, updateTableInfo.Fields, fieldsToSave, message) Then
                        Return
                    End If
                ElseIf updateTableInfo.ObjectType.IsDbRoutine OrElse updateTableInfo.ObjectType.IsDbCode Then
                    ' For a routine update object, only parameters backed by formula columns are
                    ' added, so formula results can be compared later; this call never fails.
                    If Not AddProcedureFormulaFieldsToSave(sd, headers, updateTableInfo.Parameters, fieldsToSave, message) Then
                        Return
                    End If
                Else
                    Return
                End If

                ' A routine insert object is gated by isXE in the same way, after the columns have
                ' already been collected.
                If sd.InsertProcedureType.IsDbRoutine AndAlso Not isRealtime AndAlso DbConnectedObjectInfo.isXE Then
                    Return
                End If
            ElseIf isPureUpdatableView Then
                ' Same realtime narrowing as for separate procedures; here only a triggered view
                ' is gated by isXE.
                isRealtime = (isRealtime AndAlso IsLocalhostServer(sd.Connection.Server)) OrElse String.Equals(sd.Connection.Server, "demo-db.example", StringComparison.Ordinal)
                If Not isRealtime AndAlso isPureTriggeredView AndAlso DbConnectedObjectInfo.isXE Then
                    Return
                End If

                ' An updatable table or view snapshots from its own fields rather than from a
                ' separate target object.
                If Not AddTableFieldsToSave(sd, headers, sd.Fields, fieldsToSave, message) Then
                    Return
                End If
            ElseIf sd.Connection.Provider.Server.IsOData Then
                ' The isXE and isPE gates are skipped only when both isRealtime is set and the
                ' service URL passes IsLocalhostUrl.
                If Not isRealtime OrElse Not IsLocalhostUrl(sd.Connection.ServiceUrl) Then
                    If DbConnectedObjectInfo.isXE Then
                        Return
                    End If
                    If DbConnectedObjectInfo.isPE Then
                        Return
                    End If
                End If
                ' OData rows are tracked only through this edit-link column, so the snapshot
                ' always has at least one field in this branch.
                fieldsToSave.Add("_EditLink")
            Else
                ' Reached when the object type says OData but the provider server does not.
                Return
            End If

            ' An empty field set stores nothing and leaves the table non-editable.
            If fieldsToSave.Count > 0 Then
                Dim listName As String = GetListName(sd)
                ' Stores the header row plus all data rows, limited to the chosen columns, under
                ' this table's list name; GetSaveChangeQueryBuilder later reads it back as the
                ' baseline.
                Galtario.ExcelStorage.WorkbookAsDB.SaveDbRange(sd.Workbook, "SaveToDB_LoadedID", listName, ListObjectExtensions.HeaderRowAndDataBodyRange(sd.ListObject), fieldsToSave)
                sd.IsEditable = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False, and sets message at most once per object, when the procedure configuration
    ''' cannot be saved or a row-number column is missing. Returning False does not depend on
    ''' whether a message was set.
    ''' </summary>
    Private Shared Function CheckSaveConfigurationErrors(ByVal sd As DbListObject, ByRef message As String) As Boolean
        ' Counts the procedure names that are set, from 0 to 3; e.g. insert and update set with
        ' delete empty gives 2.
        Dim procCount As Integer = (If(String.IsNullOrEmpty(sd.InsertProcedure), 0, 1) + If(String.IsNullOrEmpty(sd.UpdateProcedure), 0, 1) + If(String.IsNullOrEmpty(sd.DeleteProcedure), 0, 1))
        ' Two of three procedures can be neither the full separate-procedure mode nor the
        ' single-insert merge mode, so saving is refused.
        If procCount = 2 Then
            If Not WarnedObjects.Contains(sd.DatabaseObjectKey) Then
                message = Galtario.Core.LocalizationManager.GetString("The query from {0} {1}\r\ndoes not contain all of INSERT, UPDATE and DELETE procedures.\r\nTable data changes are not saveable.", _
                                        sd.Connection.Database, sd.QueryObject)
                WarnedObjects.Add(sd.DatabaseObjectKey)
            End If
            Return False
        End If

        ' A single procedure is accepted only as the insert (merge) procedure; for example, a lone
        ' UpdateProcedure is refused here.
        If procCount = 1 AndAlso String.IsNullOrEmpty(sd.InsertProcedure) Then
            If Not WarnedObjects.Contains(sd.DatabaseObjectKey) Then
                message = Galtario.Core.LocalizationManager.GetString("The merge table, procedure, or code must be specified in the INSERT_PROCEDURE field.\r\nTable data changes are not mergable.", _
                                        sd.Connection.Database, sd.QueryObject)
                WarnedObjects.Add(sd.DatabaseObjectKey)
            End If
            Return False
        End If

        ' Tables, OData and full three-procedure setups match rows through the row-number first
        ' column, so that column must exist.
        If sd.ObjectType.IsDbTable OrElse sd.ObjectType.IsOData OrElse procCount = 3 Then
            Dim lo As ListObject = sd.ListObject
            ' A table with no row numbers cannot map edits back to snapshot rows; Update and
            ' GetSaveChangeQueryBuilder read the ID from the first column.
            If Not ListObjectExtensions.HasRowNumbers(lo) Then
                If Not WarnedObjects.Contains(sd.DatabaseObjectKey) Then
                    ' Asks the user only when alerts are shown and the table comes from a query,
                    ' since only a query-sourced table has a QueryTable whose RowNumbers can be
                    ' switched on; otherwise the message is returned for the caller.
                    If Not lo.Application.DisplayAlerts OrElse lo.SourceType <> XlListObjectSourceType.xlSrcQuery Then
                        message = Galtario.Core.LocalizationManager.GetString("The editable query from {0} {1}\r\ndoes not include row numbers.\r\nTable data changes are not saveable.\r\n\r\nTo include row numbers later,\r\nturn on this feature in the Excel Data Connection Properties dialog\r\nor use Reload, Configure Query Connection at the SaveToDB tab.", _
                                        sd.Connection.Database, sd.QueryObject)
                    Else
                        If MsgBox(Galtario.Core.LocalizationManager.GetString("The editable query from {0} {1}\r\ndoes not include row numbers.\r\nTable data changes are not saveable.\r\n\r\nTo include row numbers later,\r\nturn on this feature in the Excel Data Connection Properties dialog\r\nor use Reload, Configure Query Connection at the SaveToDB tab.\r\n\r\nDo you want to include row numbers now (refresh required)?", _
                                        sd.Connection.Database, sd.QueryObject), MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton1, Nothing) = _
                           MsgBoxResult.Yes Then
                            ' Turns on row numbers for the next refresh; this reload still returns
                            ' False, and a later Reload after the refresh can pass.
                            lo.QueryTable.RowNumbers = True
                        End If

                    End If
                    ' Recorded on both paths, so the prompt or message appears only once for this
                    ' object.
                    WarnedObjects.Add(sd.DatabaseObjectKey)
                End If
                ' Returned even after the user agrees, because the current data has no row numbers
                ' yet.
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Adds each procedure parameter that is also a column. A parameter that is neither a column,
    ''' nor a context parameter, nor a parameter of a routine- or code-based query fails the check.
    ''' The message names sd.DeleteProcedure, matching its one caller, which passes the delete
    ''' object's parameters.
    ''' </summary>
    Private Shared Function AddProcedureFieldsToSave(ByVal sd As DbListObject, ByVal headers As IDictionary(Of String, Integer), _
        ByVal parameters As IList(Of DbParameterInfo), ByVal fieldsToSave As ISet(Of String), ByRef message As String) As Boolean
        For Each param As DbParameterInfo In parameters
            With param
                If headers.ContainsKey(.Name) Then
                    fieldsToSave.Add(.Name)
                ElseIf .IsContextParameter OrElse ((sd.ObjectType.IsDbRoutine OrElse sd.ObjectType.IsDbCode) AndAlso sd.GetParameterByName(.Name) IsNot Nothing) Then
                    Continue For
                Else

                    If Not WarnedObjects.Contains(sd.DatabaseObjectKey) Then
                        message = Galtario.Core.LocalizationManager.GetString("The query from {0} {1}\r\ndoes not contain the column '{2}'" & _
                            "\r\nrequired for the delete procedure '{3}'.\r\nTable data changes are not saveable.", sd.Connection.Database, sd.QueryObject, .Name, sd.DeleteProcedure)
                        WarnedObjects.Add(sd.DatabaseObjectKey)
                    End If
                    Return False
                End If
            End With
        Next
        Return True
    End Function

    ''' <summary>
    ''' Adds parameters whose column's first data cell holds a formula, treating the whole column as
    ''' formula-driven on that one cell. An empty table adds nothing and returns True, and no path
    ''' returns False.
    ''' </summary>
    Private Shared Function AddProcedureFormulaFieldsToSave(ByVal sd As DbListObject, ByVal headers As IDictionary(Of String, Integer), _
        ByVal parameters As IList(Of DbParameterInfo), ByVal fieldsToSave As ISet(Of String), ByRef message As String) As Boolean
        Dim dataRange As Range = sd.ListObject.DataBodyRange
        If dataRange Is Nothing Then
            Return True
        End If

        Dim col As Integer = 0
        'Check all parameters are in headers
        For Each param As DbParameterInfo In parameters
            With param
                ' FormulaR1C1 of a constant cell is its plain value, so only a leading "=" marks a
                ' formula; col is a column number from headers, used relative to the data body.
                If headers.TryGetValue(.Name, col) AndAlso Left(CStr(CType(dataRange.Cells(1, col), Range).FormulaR1C1), 1) = "=" Then
                    'the whole column is computed by formulas
                    fieldsToSave.Add(.Name)
                End If
            End With
        Next
        Return True
    End Function

    ''' <summary>
    ''' Picks the columns that identify a row, in three tiers: primary keys if the object has any;
    ''' else the identity column; else every non-computed field present as a column. Formula columns
    ''' are added in the first pass whatever tier is used. Example: Id (key), Name and Total
    ''' (formula) give {Id, Total}; a missing key column returns False with a message.
    ''' </summary>
    Private Shared Function AddTableFieldsToSave(ByVal sd As DbListObject, ByVal headers As IDictionary(Of String, Integer), _
        ByVal fields As IList(Of DbFieldInfo), ByVal fieldsToSave As ISet(Of String), ByRef message As String) As Boolean
        ' Becomes True on the first key column found; because a missing key column returns at
        ' once, reaching the end with True means every key column is present.
        Dim allPrimaryKeysFound As Boolean = False
        Dim dataRange As Range = sd.ListObject.DataBodyRange
        Dim col As Integer = 0
        'PrimaryKeys
        For Each field As DbFieldInfo In fields
            ' Fields without a matching column are skipped unless they are primary keys.
            With field
                If headers.TryGetValue(.Name, col) Then
                    If .IsPrimaryKey Then
                        fieldsToSave.Add(.Name)
                        allPrimaryKeysFound = True
                    ElseIf dataRange IsNot Nothing Then
                        'check if the whole column is computed by formulas
                        Try
                            ' The first data cell decides whether the column is formula-driven;
                            ' any exception while reading it is swallowed, and the column is
                            ' simply not added.
                            Dim formula As String = CStr(CType(dataRange.Cells(1, col), Range).FormulaR1C1)
                            If Not String.IsNullOrEmpty(formula) AndAlso formula(0) = "="c Then
                                fieldsToSave.Add(.Name)
                            End If
                        Catch ex As Exception
                            'ignore exceptions
                        End Try
                    End If
                ElseIf .IsPrimaryKey Then
                    If Not WarnedObjects.Contains(sd.DatabaseObjectKey) Then
                        message = Galtario.Core.LocalizationManager.GetString("The select query from {0} {1}\r\ndoes not contain the primary key column '{2}'.\r\nTable data changes are not saveable.", _
                                                sd.Connection.Database, sd.QueryObject, .Name)
                        WarnedObjects.Add(sd.DatabaseObjectKey)
                    End If
                    Return False
                End If
            End With
        Next
        ' Key columns are enough to identify rows, so the identity and fallback tiers are skipped.
        If allPrimaryKeysFound Then
            Return True
        End If

        'Identities
        For Each field As DbFieldInfo In fields
            ' Used only when the object has no primary key: an identity column must be present,
            ' and one that is missing ends the check with a message.
            With field
                If .IsIdentity Then
                    If headers.ContainsKey(.Name) Then
                        fieldsToSave.Add(.Name)
                        allPrimaryKeysFound = True
                    Else
                        If Not WarnedObjects.Contains(sd.DatabaseObjectKey) Then
                            message = Galtario.Core.LocalizationManager.GetString("The select query from {0} {1}\r\ndoes not contain the identity column '{2}'.\r\nTable data changes are not saveable.", _
                                                    sd.Connection.Database, sd.QueryObject, .Name)
                            WarnedObjects.Add(sd.DatabaseObjectKey)
                        End If
                        Return False
                    End If
                End If
            End With
        Next

        ' An identity column was found and added, so the fallback tier is skipped.
        If allPrimaryKeysFound Then
            Return True
        End If

        'All others
        For Each field As DbFieldInfo In fields
            ' Fallback when there is neither a key nor an identity: every non-computed field that
            ' is a column becomes part of the snapshot, so rows are compared by all of their
            ' stored values.
            With field
                If .IsComputed Then
                    'Can not save computed fields
                Else
                    If headers.ContainsKey(.Name) Then
                        fieldsToSave.Add(.Name)
                    End If
                End If
            End With
        Next

        Return True
    End Function

    ''' <summary>
    ''' Merge check: each primary key must be a column or one of sd.CommandValues. An empty field
    ''' list returns False without a message, and a table with no key fields passes.
    ''' </summary>
    Private Shared Function AddTableFieldsToMerge(ByVal sd As DbListObject, ByVal headers As IDictionary(Of String, Integer), _
        ByVal fields As IList(Of DbFieldInfo), ByRef message As String) As Boolean
        'Primary keys
        If fields.Count <> 0 Then
            For Each field As DbFieldInfo In fields
                With field
                    If .IsPrimaryKey Then
                        If Not headers.ContainsKey(.Name) AndAlso Not sd.CommandValues.ContainsKey(.Name) Then
                            If Not WarnedObjects.Contains(sd.DatabaseObjectKey) Then
                                message = Galtario.Core.LocalizationManager.GetString("The select query from {0} {1}\r\ndoes not contain the primary key column '{2}'.\r\nTable data changes are not saveable.", _
                                                        sd.Connection.Database, sd.QueryObject, .Name)
                                WarnedObjects.Add(sd.DatabaseObjectKey)
                            End If
                            Return False
                        End If
                    End If
                End With
            Next
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Clears both stored lists and the in-memory set for this table's current list name. Each
    ''' storage sheet is checked on its own, and unlike the event handlers this method does not
    ''' check AddInEnabled.
    ''' </summary>
    Friend Shared Sub RemoveSavedData(ByVal sd As DbListObject)
        Dim wb As Workbook = sd.Workbook
        Dim listName As String = GetListName(sd)
        If WorksheetExists(wb, "SaveToDB_UpdatedID") Then
            Galtario.ExcelStorage.WorkbookAsDB.ClearData(wb, "SaveToDB_UpdatedID", listName)
        End If

        If WorksheetExists(wb, "SaveToDB_LoadedID") Then
            Galtario.ExcelStorage.WorkbookAsDB.ClearData(wb, "SaveToDB_LoadedID", listName)
        End If

        ' The workbook entry itself stays; only this table's set is removed, so the next
        ' GetUpdatedIDs rebuilds it from storage.
        Dim listsUpdatedIDs As IDictionary(Of String, ISet(Of Integer)) = Nothing
        If UpdatedIDs.TryGetValue(wb.Name, listsUpdatedIDs) Then
            listsUpdatedIDs.Remove(listName)
        End If

    End Sub

    ''' <summary>
    ''' Writes each in-memory updated-ID set of this workbook to the UpdatedID storage sheet and
    ''' removes it from memory. The next GetUpdatedIDs reads it back, so stored IDs are not lost.
    ''' Sets whose list name matches no current DbListObject stay in memory.
    ''' </summary>
    Friend Shared Sub SaveCache(ByVal wb As Workbook)
        If Not AddInEnabled(wb) Then
            Return
        End If

        ' Quick exit when no workbook has any cached sets.
        If 0 = UpdatedIDs.Count Then
            Return
        End If

        Dim listsUpdatedIDs As IDictionary(Of String, ISet(Of Integer)) = Nothing
        ' Only workbooks that already have a cache entry are written.
        If UpdatedIDs.TryGetValue(wb.Name, listsUpdatedIDs) Then
            Dim listIDs As ISet(Of Integer)
            Dim listName As String
            ' Uses each table's current list name; a set stored under another name, such as before
            ' a sheet rename, is not matched here.
            For Each sd As DbListObject In DbListObjects.GetListObjects(wb)
                listName = GetListName(sd)
                listIDs = Nothing
                If listsUpdatedIDs.TryGetValue(listName, listIDs) Then
                    ' The set written already includes the IDs loaded from storage by
                    ' GetUpdatedIDs, so the array holds every updated ID of the list, not only new
                    ' ones.
                    Galtario.ExcelStorage.WorkbookAsDB.SaveArray(wb, "SaveToDB_UpdatedID", listName, listIDs.ToArray)
                    ' Removing the set after writing means memory and storage never both hold the
                    ' live copy.
                    listsUpdatedIDs.Remove(listName)
                End If
            Next sd
        End If
    End Sub

    ''' <summary>
    ''' Records edited rows: for each edited cell inside the table, it reads the row ID from the
    ''' table's first column on that row and adds it to the list's updated-ID set. Example: a table
    ''' at B5 with D7 edited reads B7; a value of 2 adds 2, and a repeated 2 is ignored by the set.
    ''' </summary>
    Friend Shared Sub Update(ByVal lo As ListObject, ByVal target As Range)
        Dim loRange As Range = lo.Range
        ' Application.Intersect returns Nothing when the edit lies wholly outside the table.
        Dim intersectRange As Range = lo.Application.Intersect(target, loRange)
        If intersectRange Is Nothing Then
            Return
        End If

        Dim ws As Worksheet = CType(lo.Parent, Worksheet)
        Dim wb As Workbook = CType(ws.Parent, Workbook)

        ' Row IDs are kept per list name, so the DbListObject is needed to build that name.
        Dim sd As DbListObject = DbListObjects.GetDbListObject(lo)
        Dim listName As String = GetListName(sd)
        ' Nothing means the table has no snapshot in LoadedID, so edits to it are not tracked.
        Dim changedRows As ISet(Of Integer) = GetUpdatedIDs(wb, listName)
        If changedRows Is Nothing Then
            Return
        End If

        ' The ID column is the table's first column, the row-number column required by
        ' CheckSaveConfigurationErrors.
        Dim idCol As Integer = loRange.Column
        Dim headerRow As Integer = loRange.Row
        ' Every cell is visited, so a block spanning many columns of one row adds the same ID
        ' several times; the set keeps one.
        For Each cell As Range In intersectRange.Cells
            Dim cellRow As Integer = cell.Row
            ' Skips the header row, whose first cell holds a column name, not an ID.
            If cellRow > headerRow Then
                ' Reads the ID through the worksheet at the cell's row rather than from the edited
                ' cell, so an edit in any column maps to its row.
                Dim idObject As Object = CType(ws.Cells(cellRow, idCol), Range).Value
                If idObject IsNot Nothing Then
                    Try
                        ' A non-numeric ID raises InvalidCastException and shows a warning for
                        ' that cell; the other cells are still processed.
                        changedRows.Add(CInt(idObject))
                    Catch ex As InvalidCastException
                        MsgBox(Galtario.Core.LocalizationManager.GetString("_RowNumber column should contain numbers only!"), MsgBoxStyle.Exclamation)
                    End Try
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Reports whether this table has tracking data: an in-memory set, even an empty one, or a
    ''' stored snapshot. It returns False when the add-in is disabled or either storage sheet is
    ''' missing.
    ''' </summary>
    Friend Shared Function HasData(ByVal sd As DbListObject) As Boolean
        Dim wb As Workbook = sd.Workbook
        If Not AddInEnabled(wb) Then Return False
        If Not WorksheetExists(wb, "SaveToDB_LoadedID") Then
            Return False
        End If
        If Not WorksheetExists(wb, "SaveToDB_UpdatedID") Then
            Return False
        End If

        Dim listName As String = GetListName(sd)
        Dim listsUpdatedIDs As IDictionary(Of String, ISet(Of Integer)) = Nothing
        If UpdatedIDs.TryGetValue(wb.Name, listsUpdatedIDs) AndAlso listsUpdatedIDs.ContainsKey(listName) Then
            Return True
        End If

        Return Galtario.ExcelStorage.WorkbookAsDB.HasData(wb, "SaveToDB_LoadedID", listName)
    End Function

    ''' <summary>
    ''' Reports whether saving would have work to do: any in-memory or stored updated IDs, or a row
    ''' count that differs from the snapshot. Non-editable tables always report False.
    ''' </summary>
    Friend Shared Function HasChanges(ByVal sd As DbListObject) As Boolean
        If Not sd.IsEditable Then
            Return False
        End If

        Dim wb As Workbook = sd.Workbook
        Dim listName As String = GetListName(sd)
        Dim listsUpdatedIDs As IDictionary(Of String, ISet(Of Integer)) = Nothing
        Dim listIDs As ISet(Of Integer) = Nothing
        ' A set with IDs counts as changes; an empty set falls through to the stored and row-count
        ' checks.
        If UpdatedIDs.TryGetValue(wb.Name, listsUpdatedIDs) AndAlso listsUpdatedIDs.TryGetValue(listName, listIDs) AndAlso listIDs.Count > 0 Then
            Return True
        End If

        ' IDs already flushed by SaveCache are only in the UpdatedID sheet, so storage is checked
        ' too.
        If Galtario.ExcelStorage.WorkbookAsDB.HasData(wb, "SaveToDB_UpdatedID", listName) Then
            Return True
        End If

        'Check inserted/deleted
        Dim dbRange As Range = Galtario.ExcelStorage.WorkbookAsDB.LoadRange(wb, "SaveToDB_LoadedID", listName)
        ' No snapshot means there is no baseline to compare, so no changes are reported.
        If dbRange Is Nothing Then
            Return False
        End If
        ' A snapshot with only its header row reports no changes while the table has no rows.
        If dbRange.Rows.Count <= 1 AndAlso sd.ListObject.ListRows.Count = 0 Then
            Return False
        End If

        Dim lo As ListObject = sd.ListObject
        ' The snapshot includes its header row, so a table with 10 rows matches a snapshot of 11
        ' rows; 9 table rows against 11 reports a change.
        If lo.ListRows.Count + 1 <> dbRange.Rows.Count Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Maps header text to its 1-based column within headerRange, case-insensitively in the current
    ''' culture. When HeaderTranslations holds an entry for a header, the value it maps to is added
    ''' as a second key for the same column. A repeated header keeps its last column, and a null sd
    ''' means no translations.
    ''' </summary>
    Friend Shared Function GetFieldColumns(sd As DbListObject, ByVal headerRange As Range) As IDictionary(Of String, Integer)
        Dim fieldNameColumns As New Dictionary(Of String, Integer)(StringComparer.CurrentCultureIgnoreCase)
        Dim rowData(,) As Object = headerRange.GetRangeValueArray()
        Dim trHeader As String = Nothing
        Dim headerTranslations As IDictionary(Of String, String)
        If sd Is Nothing Then
            headerTranslations = New Dictionary(Of String, String)
        Else
            headerTranslations = sd.HeaderTranslations
        End If

        ' The value array is 1-based with the header text in row 1.
        For col As Integer = 1 To rowData.GetUpperBound(1)
            Dim fieldName As String = CStr(rowData(1, col))
            fieldNameColumns(fieldName) = col
            ' Skips empty translations and ones equal to the header, which would only rewrite the
            ' same key.
            If headerTranslations.TryGetValue(fieldName, trHeader) AndAlso Not String.IsNullOrEmpty(trHeader) AndAlso fieldName <> trHeader Then
                fieldNameColumns(trHeader) = col
            End If
        Next col

        Return fieldNameColumns
    End Function

    ''' <summary>
    ''' Chooses a query builder through the ByRef argument. With no insert procedure it is an OData
    ''' V4 builder or a plain table builder. When all three procedure names name the same table, a
    ''' table builder runs against that table. Otherwise a composite procedure builder is used.
    ''' queryBuilder is left unchanged when the insert procedure is set but its type is empty, or
    ''' when OData metadata cannot be loaded.
    ''' </summary>
    Private Shared Sub GetQueryBuilder(ByVal sd As DbListObject, ByVal fieldColumns As IDictionary(Of String, Integer), _
         ByVal loadedFieldColumns As IDictionary(Of String, Integer), ByVal contextValues As IDictionary(Of String, Object), ByVal isPreview As Boolean, ByRef queryBuilder As Galtario.Data.IDbQueryBuilder)
        Dim dbServer As Galtario.Data.DbServer = sd.Connection.Provider.Server

        ' No insert procedure means the query object itself is written to directly.
        If String.IsNullOrEmpty(sd.InsertProcedure) Then

            If dbServer.IsOData Then
                ' Metadata comes from the service URL; without it no builder is made and the
                ' caller sees Nothing.
                Dim meta As Object = Galtario.Data.ODataLoader.GetMetadata(sd.Connection.ServiceUrl)
                If meta Is Nothing Then
                    Return
                End If

                ' The batch flag for this service URL is read here; SaveChanges switches it off
                ' when a batch save fails.
                Dim batchMode As Boolean = Galtario.Data.ODataLoader.BatchMode(sd.Connection.ServiceUrl)
                ' Only the Microsoft.OData.Edm model (V4) is served; the V3 (Microsoft.Data.Edm) builder is not built.
                queryBuilder = New Galtario.Data.ODataQueryBuilderTableV4(DirectCast(meta, Microsoft.OData.Edm.IEdmModel), sd.Connection.ServiceUrl, sd.ObjectSchema, sd.ObjectName, sd.Fields, fieldColumns, _
                    loadedFieldColumns, isPreview, batchMode)
            Else
                ' Table builder against the query object, using current column positions for
                ' inserts and updates and snapshot positions for deletes.
                queryBuilder = New Galtario.Data.DbQueryBuilderTable(dbServer, sd.QueryObject, sd.Fields, fieldColumns, _
                    loadedFieldColumns, contextValues, False)
            End If

        ElseIf Not sd.InsertProcedureType.IsEmpty Then

            ' All three procedure names naming the same table, with a table type, reduce to direct
            ' table writes against that table.
            If String.Equals(sd.InsertProcedure, sd.UpdateProcedure, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(sd.InsertProcedure, sd.DeleteProcedure, StringComparison.OrdinalIgnoreCase) AndAlso sd.InsertProcedureType.IsDbTable Then
                Dim tableInfo As DbConnectedObjectInfo = sd.GetInsertObject
                queryBuilder = New Galtario.Data.DbQueryBuilderTable(dbServer, tableInfo.QueryObject, tableInfo.Fields, fieldColumns, _
                                                              loadedFieldColumns, contextValues, False)
            Else
                ' Keys are copied with ToArray because the dictionary is changed inside the loop.
                ' Each header with spaces gets a spaceless alias, so "Order Id" also answers to
                ' "OrderId" for parameter matching, unless that alias already exists.
                For Each key As String In fieldColumns.Keys.ToArray
                    Dim trimmedKey As String = key.Replace(" ", "")
                    If Not String.Equals(trimmedKey, key, StringComparison.Ordinal) AndAlso Not fieldColumns.ContainsKey(trimmedKey) Then
                        fieldColumns.Item(trimmedKey) = fieldColumns.Item(key)
                    End If
                Next key
                For Each key As String In loadedFieldColumns.Keys.ToArray
                    Dim trimmedKey As String = key.Replace(" ", "")
                    If Not String.Equals(trimmedKey, key, StringComparison.Ordinal) AndAlso Not loadedFieldColumns.ContainsKey(trimmedKey) Then
                        loadedFieldColumns.Item(trimmedKey) = loadedFieldColumns.Item(key)
                    End If
                Next key

                ' Insert and update parameters read the current table columns; the delete builder
                ' uses snapshot columns, because deleted rows exist only in the snapshot.
                Dim insertQueryBuilder As Galtario.Data.IDbQueryBuilderTableProcedure = GetQueryBuilderProcedure(sd.GetInsertObject, fieldColumns, contextValues)
                Dim updateQueryBuilder As Galtario.Data.IDbQueryBuilderTableProcedure = GetQueryBuilderProcedure(sd.GetUpdateObject, fieldColumns, contextValues)
                Dim deleteQueryBuilder As Galtario.Data.IDbQueryBuilderTableProcedure = GetQueryBuilderProcedure(sd.GetDeleteObject, loadedFieldColumns, contextValues)
                queryBuilder = New Galtario.Data.DbQueryBuilderProcedures(dbServer, insertQueryBuilder, updateQueryBuilder, deleteQueryBuilder)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds one procedure-side builder: a code object runs its stored SQL code; any other type
    ''' runs the named routine through the provider's execute format for that type name.
    ''' </summary>
    Private Shared Function GetQueryBuilderProcedure(ByVal sd As DbConnectedObjectInfo, ByVal fieldColumns As IDictionary(Of String, Integer), _
        ByVal contextValues As IDictionary(Of String, Object)) As Galtario.Data.IDbQueryBuilderTableProcedure
        If sd.ObjectType.IsDbCode Then
            Return New Galtario.Data.DbQueryBuilderTableSqlCode(sd.Connection.Provider.Server, sd.ObjectCode, fieldColumns, contextValues)
        Else
            Return New Galtario.Data.DbQueryBuilderTableProcedure(sd.Connection.Provider.Server, sd.Connection.Provider.ExecuteFormat(sd.ObjectType.TypeName), sd.QueryObject, _
                                                         sd.ObjectType.TypeName, sd.Parameters, fieldColumns, contextValues)
        End If

    End Function


    ''' <summary>
    ''' Returns the live, cached updated-ID set for a list, creating the workbook entry when needed.
    ''' Nothing means the list has no snapshot, which callers use to skip tracking. On first use,
    ''' stored IDs are loaded from the UpdatedID sheet into a new set and cached, so callers that
    ''' add to the returned set change the cache directly.
    ''' </summary>
    Private Shared Function GetUpdatedIDs(ByVal wb As Workbook, ByVal listName As String) As ISet(Of Integer)
        Dim listsUpdatedIDs As IDictionary(Of String, ISet(Of Integer)) = Nothing
        Dim listIDs As ISet(Of Integer) = Nothing
        ' The workbook entry is created even if the list turns out to have no snapshot.
        If Not UpdatedIDs.TryGetValue(wb.Name, listsUpdatedIDs) Then

            listsUpdatedIDs = New Dictionary(Of String, ISet(Of Integer))
            UpdatedIDs.Add(wb.Name, listsUpdatedIDs)
        End If

        If Not listsUpdatedIDs.TryGetValue(listName, listIDs) Then
            ' Without a snapshot there is nothing to compare edits against, so no set is created
            ' or cached.
            If Not Galtario.ExcelStorage.WorkbookAsDB.HasData(wb, "SaveToDB_LoadedID", listName) Then
                Return Nothing
            End If

            listIDs = New HashSet(Of Integer)()
            ' A missing stored range leaves the new set empty.
            Dim rngUpdatedIDs As Range = Galtario.ExcelStorage.WorkbookAsDB.LoadRange(wb, "SaveToDB_UpdatedID", listName)
            If rngUpdatedIDs Is Nothing Then
            ElseIf rngUpdatedIDs.Cells.Count = 1 Then
                listIDs.Add(CInt(rngUpdatedIDs.Value))
            Else
                ' A larger range returns a 1-based two-dimensional array; only its first column is
                ' read as IDs.
                Dim val(,) As Object = CType(rngUpdatedIDs.Value, Object(,))
                For row As Integer = 1 To val.GetUpperBound(0)
                    listIDs.Add(CInt(val(row, 1)))
                Next
            End If
            ' Cached so that later calls and Update work on this same instance until SaveCache or
            ' RemoveSavedData removes it.
            listsUpdatedIDs.Add(listName, listIDs)
        End If

        ' The caller receives the cached instance, not a copy.
        Return listIDs
    End Function

    ''' <summary>
    ''' Sorts the snapshot ascending by its first column, the row ID, with the first row kept as
    ''' header. The change builder finds snapshot rows by position from the ID, so this order is
    ''' required. Events and screen updating are switched off while sorting, and the Finally block
    ''' switches them back on even if the sort fails.
    ''' </summary>
    Private Shared Sub SortLoadedRange(ByVal loadedRange As Range)
        Dim screenUpdating As Boolean
        Dim xlApp As Application = loadedRange.Application
        screenUpdating = xlApp.ScreenUpdating
        ' Screen updating is turned off only if it was on, and only then turned back on
        ' afterwards.
        If screenUpdating Then
            xlApp.ScreenUpdatingLogged("SortLoadedRange", False)
        End If
        ' With events off, sorting the storage sheet does not fire change handlers that would
        ' treat the sort as user edits.
        xlApp.EnableEvents = False
        Try
            'SORT the inserted/deleted rows
            loadedRange.Worksheet.Sort.SortFields.Clear()
            ' Any earlier sort fields on the storage sheet are cleared first, so only the ID
            ' column drives the order.
            loadedRange.Worksheet.Sort.SortFields.Add(CType(loadedRange.Columns(1), Range), XlSortOn.xlSortOnValues, _
              XlSortOrder.xlAscending, Nothing, Nothing)
            With loadedRange.Worksheet.Sort
                .SetRange(loadedRange)
                ' The first row of the range is the snapshot's header and must stay in place.
                .Header = XlYesNoGuess.xlYes
                .MatchCase = False
                .Orientation = XlSortOrientation.xlSortColumns
                .SortMethod = XlSortMethod.xlPinYin
                .Apply()
            End With
        Finally
            ' Events are always turned back on in the Finally block.
            xlApp.EnableEvents = True
            If screenUpdating Then
                xlApp.ScreenUpdatingLogged("SortLoadedRange", screenUpdating)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Compares a live cell value with a snapshot value that may have a different runtime type.
    ''' DateTime and Double are compared as OLE Automation dates, and strings are parsed (dates with
    ''' ExcelCultureInfo, numbers with the invariant culture). A failed cast or parse counts as not
    ''' equal. Example: 1.5 and the string "1.5" compare equal after parsing.
    ''' </summary>
    Private Shared Function IsValueEqual(ByVal val1 As Object, ByVal val2 As Object) As Boolean
        Try
            If val1 Is Nothing AndAlso val2 Is Nothing Then
                Return True
            ElseIf val1 Is Nothing OrElse val2 Is Nothing Then
                Return False
            End If

            Dim vartypeStr1 As String = val1.GetType.ToString
            Dim vartypeStr2 As String = val2.GetType.ToString
            ' Values of the same type go straight to Object.Equals.
            If vartypeStr1 <> vartypeStr2 Then
                'Excel stores dates in Double variables, but if the value is entered manually quite often as DateTime, so...
                Select Case vartypeStr1
                    Case "System.DateTime"
                        Select Case vartypeStr2
                            Case "System.Double"
                                ' Converts the DateTime side to a serial number so both sides are
                                ' Doubles.
                                val1 = CDate(val1).ToOADate
                            Case "System.String"
                                ' Parses the string with the Excel culture; a FormatException is
                                ' caught below and gives False.
                                val2 = DateTime.Parse(CStr(val2), ExcelCultureInfo)
                            Case "System.Boolean"
                                Return False
                            Case Else
                        End Select
                    Case "System.Double"
                        Select Case vartypeStr2
                            Case "System.DateTime"
                                val2 = CDate(val2).ToOADate
                            Case "System.String"
                                ' Numeric strings are parsed with the invariant culture, so "1.5"
                                ' reads as one and a half whatever the user's locale.
                                val2 = Double.Parse(CStr(val2), System.Globalization.CultureInfo.InvariantCulture)
                            Case "System.Boolean"
                                ' The Boolean is replaced by the Integer 1 or 0 before
                                ' Object.Equals.
                                val2 = If(CBool(val2), 1, 0)
                            Case Else
                        End Select
                    Case "System.String"
                        Select Case vartypeStr2
                            Case "System.DateTime"
                                ' The String side is parsed to DateTime so both sides are dates.
                                val1 = DateTime.Parse(CStr(val1), ExcelCultureInfo)
                            Case "System.Double"
                                val1 = Double.Parse(CStr(val1), System.Globalization.CultureInfo.InvariantCulture)
                            Case "System.Boolean"
                                val1 = Boolean.Parse(CStr(val1))
                            Case Else
                        End Select
                    Case Else
                End Select

            End If
            ' Object.Equals also compares runtime types, so any pair not converted above compares
            ' unequal.
            Return Object.Equals(val1, val2)
        Catch ex As InvalidCastException
            Return False
        Catch ex As FormatException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True when any cell in the given row of the 1-based array is not Nothing; empty cells come
    ''' back from Excel as Nothing. The change builder uses it to skip blank rows that have no ID.
    ''' </summary>
    Private Shared Function HasValues(ByRef arr(,) As Object, ByVal row As Integer) As Boolean
        For col As Integer = 1 To arr.GetUpperBound(1)
            If arr(row, col) IsNot Nothing Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Maps each formula column of the live table to the same field's column in the snapshot, e.g.
    ''' Total at live column 5 and snapshot column 3 gives {5: 3}. Row 2 of the passed table range
    ''' is the first data row, and its cell decides whether a column is formula-driven.
    ''' </summary>
    Private Shared Function GetFormulaColumnsBinding(ByVal dbRange As Range, ByVal fieldColumns As IDictionary(Of String, Integer), _
         ByVal loadedFieldColumns As IDictionary(Of String, Integer)) As IDictionary(Of Integer, Integer)
        Dim result As New Dictionary(Of Integer, Integer)
        Dim col As Integer
        For Each item As KeyValuePair(Of String, Integer) In loadedFieldColumns
            If fieldColumns.TryGetValue(item.Key, col) AndAlso Left(CStr(CType(dbRange.Cells(2, col), Range).FormulaR1C1), 1) = "=" Then
                result(col) = item.Value
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Builds a merge save: every data row of the live table becomes one insert call on the merge
    ''' target, with no snapshot comparison. It returns Nothing when there is no merge object or its
    ''' type is neither a table, a routine nor code.
    ''' </summary>
    Friend Shared Function GetSaveChangeQueryBuilderMerge(ByVal sd As DbListObject, ByVal contextValues As IDictionary(Of String, Object), ByVal isPreview As Boolean) As Galtario.Data.IDbQueryBuilder
        Dim lo As ListObject = sd.ListObject

        ' One 1-based array holds the header in row 1 and the data from row 2.
        Dim headerRowAndDataBodyRange As Object(,) = CType(ListObjectExtensions.HeaderRowAndDataBodyRange(lo).Value, Object(,))

        'Get edits        
        Dim headerRowRange As Range = lo.HeaderRowRange
        Dim fieldColumns As IDictionary(Of String, Integer) = GetFieldColumns(sd, headerRowRange)

        ' The merge target also supplies the connection whose server decides the SQL dialect.
        Dim mergeTableInfo As DbConnectedObjectInfo = sd.GetMergeObject()
        If mergeTableInfo Is Nothing Then
            Return Nothing
        End If

        Dim queryBuilder As Galtario.Data.IDbQueryBuilder
        Dim nls As Boolean = False
        Dim dbServer As Galtario.Data.DbServer = mergeTableInfo.Connection.Provider.Server

        ' Adds spaceless aliases of headers, so names such as "Order Id" also match a parameter or
        ' field written as "OrderId".
        For Each key As String In fieldColumns.Keys.ToArray
            Dim trimmedKey As String = key.Replace(" ", "")
            If Not String.Equals(trimmedKey, key, StringComparison.Ordinal) AndAlso Not fieldColumns.ContainsKey(trimmedKey) Then
                fieldColumns.Item(trimmedKey) = fieldColumns.Item(key)
            End If
        Next key

        If mergeTableInfo.ObjectType.IsDbTable Then
            ' The row count passed is the array's upper bound minus the header row: a header plus
            ' 4 rows gives 5 - 1 = 4.
            queryBuilder = New Galtario.Data.DbQueryBuilderTableMerge(dbServer, mergeTableInfo.QueryObject, mergeTableInfo.Fields, fieldColumns, _
                contextValues, nls, SaveToDB.AppReg.DbRegistry.GenerateSingleLineSQL, headerRowAndDataBodyRange.GetUpperBound(0) - 1, False)
        Else
            Dim insertQueryBuilder As Galtario.Data.IDbQueryBuilderTableProcedure
            ' A routine target is executed with the insert procedure name and the merge object's
            ' parameters; a code target runs the insert procedure text as SQL code.
            If mergeTableInfo.ObjectType.IsDbRoutine Then
                insertQueryBuilder = New Galtario.Data.DbQueryBuilderTableProcedure(dbServer, sd.Connection.Provider.ExecuteFormat(mergeTableInfo.ObjectType.TypeName), sd.InsertProcedure, _
                                                             mergeTableInfo.ObjectType.TypeName, mergeTableInfo.Parameters, fieldColumns, contextValues)
            ElseIf mergeTableInfo.ObjectType.IsDbCode Then
                insertQueryBuilder = New Galtario.Data.DbQueryBuilderTableSqlCode(dbServer, sd.InsertProcedure, fieldColumns, contextValues)
            Else
                Return Nothing
            End If

            ' Only the insert side is given; a merge has no separate update or delete calls.
            queryBuilder = New Galtario.Data.DbQueryBuilderProcedures(dbServer, insertQueryBuilder, Nothing, Nothing)
        End If

        ' Row 1 is the header, so every data row from 2 on is sent.
        For rownr As Integer = 2 To headerRowAndDataBodyRange.GetUpperBound(0)
            queryBuilder.InsertQuery(headerRowAndDataBodyRange, rownr)
        Next

        Return queryBuilder
    End Function

    ''' <summary>
    ''' Builds the commands that turn the stored snapshot into the current table. When the snapshot
    ''' has only a header, all rows are inserted; when the table has only a header, all snapshot
    ''' rows are deleted. Otherwise rows are matched by the first-column ID: rows without an ID are
    ''' inserted, edited IDs are updated, missing IDs are deleted, and formula columns that differ
    ''' cause updates. Merge mode takes its own path.
    ''' </summary>
    Private Shared Function GetSaveChangeQueryBuilder(ByVal sd As DbListObject, ByVal contextValues As IDictionary(Of String, Object), ByVal byMerge As Boolean, ByVal isPreview As Boolean) As Galtario.Data.IDbQueryBuilder
        If sd.IsSavedByMerge OrElse byMerge Then
            Return GetSaveChangeQueryBuilderMerge(sd, contextValues, isPreview)
        End If

        Dim wb As Workbook = CType(sd.Worksheet.Parent, Workbook)
        Dim listName As String = GetListName(sd)
        ' No snapshot means the table was never made saveable by Reload, so there is nothing to
        ' build.
        Dim dbRange As Range = Galtario.ExcelStorage.WorkbookAsDB.LoadRange(wb, "SaveToDB_LoadedID", listName)
        If dbRange Is Nothing Then
            Return Nothing
        End If

        ' A snapshot with a single column is treated as having nothing to compare, and no builder
        ' is returned.
        If dbRange.Columns.Count = 1 Then
            Return Nothing
        End If
        ' The snapshot is sorted in place on its storage sheet, so array row ID + 2 can be used as
        ' a lookup below; this also happens in preview.
        SortLoadedRange(dbRange)

        'Get edits        
        Dim lo As ListObject = sd.ListObject
        Dim headerRowAndDataBodyRange As Object(,)
        Dim headerAndDataBodyRange As Range = ListObjectExtensions.HeaderRowAndDataBodyRange(lo)
        ' Reading Value can raise a COMException; the fallback Value2 returns dates as serial
        ' numbers, which IsValueEqual can still compare with stored DateTime values.
        Try
            headerRowAndDataBodyRange = CType(headerAndDataBodyRange.Value, Object(,))
        Catch ex As System.Runtime.InteropServices.COMException
            headerRowAndDataBodyRange = CType(headerAndDataBodyRange.Value2, Object(,))
        End Try
        ' Read after sorting, so the array reflects the ID order.
        Dim dbArr As Object(,) = CType(dbRange.Value, Object(,))

        Dim headerRowRange As Range = lo.HeaderRowRange
        Dim fieldColumns As IDictionary(Of String, Integer) = GetFieldColumns(sd, headerRowRange)
        ' Snapshot headers can differ from the live headers, so deletes and formula comparisons
        ' use their own column map.
        Dim loadedFieldColumns As IDictionary(Of String, Integer) = GetFieldColumns(sd, CType(dbRange.Rows(1), Range))
        Dim queryBuilder As Galtario.Data.IDbQueryBuilder = Nothing
        ' Building an OData builder can contact the service; a WebException is shown to the user
        ' and ends the save with Nothing.
        Try
            GetQueryBuilder(sd, fieldColumns, loadedFieldColumns, contextValues, isPreview, queryBuilder)
        Catch ex As Net.WebException
            ' Includes the inner exception's message when there is one, since the outer message
            ' alone may not say what failed.
            If ex.InnerException Is Nothing Then
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, Galtario.Core.LocalizationManager.GetString("SaveToDB Save Changes"))
            Else
                MsgBox(ex.Message & ":" & ControlChars.NewLine & ex.InnerException.Message, MsgBoxStyle.Exclamation, Galtario.Core.LocalizationManager.GetString("SaveToDB Save Changes"))
            End If
            Return Nothing
        End Try
        If queryBuilder Is Nothing Then
            Return Nothing
        End If

        ' Only the header row in the snapshot: every live row is new.
        If dbArr.GetUpperBound(0) = 1 Then
            'insert all
            For row As Integer = 2 To headerRowAndDataBodyRange.GetUpperBound(0)
                ' Inserted as is, including blank rows; only the mixed case below skips blank
                ' rows.
                queryBuilder.InsertQuery(headerRowAndDataBodyRange, row)
            Next
        ElseIf headerRowAndDataBodyRange.GetUpperBound(0) = 1 Then
            'delete all
            For row As Integer = 2 To dbArr.GetUpperBound(0)
                ' The live table has only its header: every snapshot row is deleted using its
                ' stored values.
                queryBuilder.DeleteQuery(dbArr, row)
            Next
        Else
            ' Can only be Nothing if LoadedID has no data for this list, which the snapshot check
            ' above rules out in the usual case.
            Dim changedRows As ISet(Of Integer) = GetUpdatedIDs(wb, listName)
            ' Maps each live row ID to its array row, so the pass over the snapshot can tell which
            ' IDs still exist.
            Dim updateQueries As New Dictionary(Of Integer, Integer)
            ' IDs already given an update here are skipped by the formula comparison, so a row is
            ' never updated twice.
            Dim checkedIDs As HashSet(Of Integer) = New HashSet(Of Integer)
            'INSERT
            For row As Integer = 2 To headerRowAndDataBodyRange.GetUpperBound(0)
                ' Column 1 holds the row ID; a new row typed by the user has none.
                Dim idObject As Object = headerRowAndDataBodyRange(row, 1)
                If idObject Is Nothing Then
                    If HasValues(headerRowAndDataBodyRange, row) Then
                        queryBuilder.InsertQuery(headerRowAndDataBodyRange, row)
                    End If
                Else
                    Dim id As Integer
                    Try
                        ' A first-column value that cannot be converted is treated as a new row
                        ' and inserted.
                        id = CInt(idObject)
                    Catch ex As InvalidCastException
                        queryBuilder.InsertQuery(headerRowAndDataBodyRange, row)
                        Continue For
                    End Try
                    ' Every live ID is recorded, whether changed or not, so only IDs absent from
                    ' the table are deleted later.
                    updateQueries(id) = row
                    If changedRows IsNot Nothing Then
                        If changedRows.Contains(id) Then
                            ' The sorted snapshot is taken to hold ID n at array row n + 2 (row 1
                            ' is the header), e.g. ID 0 at row 2. An ID beyond the snapshot's last
                            ' row is inserted instead of updated.
                            If id + 2 <= dbArr.GetUpperBound(0) Then
                                checkedIDs.Add(id)
                                queryBuilder.UpdateQuery(headerRowAndDataBodyRange, row, dbArr, id + 2)
                            Else
                                queryBuilder.InsertQuery(headerRowAndDataBodyRange, row)
                            End If

                        End If
                    End If
                End If


            Next

            'UPDATE
            Dim formulaColumns As IDictionary(Of Integer, Integer) = GetFormulaColumnsBinding(lo.Range, fieldColumns, loadedFieldColumns)
            ' Receives the live row of a matched ID in the loop below.
            Dim updatedRow As Integer
            ' Without formula columns, the only remaining work is deleting snapshot rows whose IDs
            ' are gone from the table.
            If formulaColumns.Count = 0 Then
                ' Converts the stored ID with CInt, relying on the snapshot's first column being
                ' numeric.
                For row As Integer = 2 To dbArr.GetUpperBound(0)
                    If Not updateQueries.ContainsKey(CInt(dbArr(row, 1))) Then
                        queryBuilder.DeleteQuery(dbArr, row)
                    End If
                Next row
            Else
                ' With formula columns, matched rows are also compared on those columns, because a
                ' formula can change its value without the row being edited.
                For row As Integer = 2 To dbArr.GetUpperBound(0)
                    Dim id As Integer = CInt(dbArr(row, 1))
                    ' Snapshot IDs missing from the live table are deleted.
                    If Not updateQueries.TryGetValue(id, updatedRow) Then
                        queryBuilder.DeleteQuery(dbArr, row)
                    ElseIf Not checkedIDs.Contains(id) Then
                        ' The first differing formula column triggers one update for the row, and
                        ' Exit For stops further comparisons.
                        For Each item As KeyValuePair(Of Integer, Integer) In formulaColumns
                            If Not IsValueEqual(headerRowAndDataBodyRange(updatedRow, item.Key), dbArr(row, item.Value)) Then
                                queryBuilder.UpdateQuery(headerRowAndDataBodyRange, updatedRow, dbArr, row)
                                Exit For
                            End If
                        Next item
                    End If
                Next row
            End If
        End If

        Return queryBuilder

    End Function

    ''' <summary>
    ''' Returns the cached set itself, or Nothing without a snapshot, so callers that change it
    ''' change what is saved.
    ''' </summary>
    Friend Shared Function GetChangedRows(ByVal sd As DbListObject) As ISet(Of Integer)
        Dim listName As String = GetListName(sd)
        Return GetUpdatedIDs(sd.Workbook, listName)
    End Function

    ''' <summary>
    ''' Runs a save and returns False only when execution fails. No builder, or a builder with no
    ''' data, counts as success. An OData V4 builder executes itself; if that fails while batch mode
    ''' is on, batch mode is turned off for the service URL and the save runs once more. Other
    ''' builders run through DbLoader or DbCache on the merge or table connection.
    ''' </summary>
    Friend Shared Function SaveChanges(ByVal sd As DbListObject, ByVal contextValues As IDictionary(Of String, Object), ByVal byMerge As Boolean) As Boolean
        Dim queryBuilder As Galtario.Data.IDbQueryBuilder = GetSaveChangeQueryBuilder(sd, contextValues, byMerge, False)
        Dim isOData As Boolean = False
        Dim isDataEditable As Boolean = False
        ' Also covers builders that returned Nothing after an error message, such as a
        ' WebException while loading OData metadata.
        If queryBuilder Is Nothing OrElse Not queryBuilder.HasData Then
            'Nothing to save
            Return True
        ElseIf TypeOf queryBuilder Is Galtario.Data.ODataQueryBuilderTableV4 Then
            isOData = True
            ' The OData builder sends its own requests, so nothing below runs for it.
            isDataEditable = DirectCast(queryBuilder, Galtario.Data.ODataQueryBuilderTableV4).Execute
        End If

        If isOData AndAlso isDataEditable Then
            Return True
        End If

        ' Reached only when the OData execution failed.
        If isOData Then
            Dim batchMode As Boolean = Galtario.Data.ODataLoader.BatchMode(sd.Connection.ServiceUrl)
            ' A failed batch is retried once without batch mode; the recursive call sees BatchMode
            ' False, so it cannot recurse again.
            If batchMode Then
                Galtario.Data.ODataLoader.BatchMode(sd.Connection.ServiceUrl) = False
                Return SaveChanges(sd, contextValues, byMerge)
            End If
            ' Without batch mode the failure is final and False is returned.
            Return isDataEditable
        End If

        ' Merge saves run on the merge target's connection, which can differ from the one the
        ' table was loaded from.
        Dim dbConn As Galtario.Data.DbObjectConnection
        If byMerge OrElse sd.IsSavedByMerge Then
            dbConn = sd.GetMergeObject.Connection
        Else
            dbConn = sd.Connection
        End If

        ' When the builder produced separate batch commands, they are used instead of its single
        ' Query text.
        If queryBuilder.BatchCommands IsNot Nothing Then
            ' A failed batch returns False at once, and the remaining branches are not tried.
            If Not DbLoader.ExecuteBatchCommands(dbConn, queryBuilder.BatchCommands) Then
                Return False
            End If
        ElseIf sd.IsSavedByMerge OrElse byMerge Then
            ' In merge mode a failed ExecuteNonQuery makes this path return False.
            If Not DbLoader.ExecuteNonQuery(dbConn, queryBuilder.Query, Nothing) Then
                Return False
            End If
        Else
            ' Non-merge saves run through DbCache with the table's worksheet as well as the
            ' connection.
            If Not DbCache.ExecuteNonQuery(sd.Worksheet, dbConn, queryBuilder.Query, Nothing) Then
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds the same commands in preview mode and returns their SQL text without running it;
    ''' Nothing means there is nothing to save. The snapshot is still sorted on its storage sheet as
    ''' part of building.
    ''' </summary>
    Friend Shared Function GetSaveChangesSQL(ByVal sd As DbListObject, ByVal contextValues As IDictionary(Of String, Object), ByVal byMerge As Boolean) As String
        Dim result As Galtario.Data.IDbQueryBuilder = GetSaveChangeQueryBuilder(sd, contextValues, byMerge, True)
        If result IsNot Nothing AndAlso result.HasData Then
            Return result.Query
        End If

        Return Nothing
    End Function

#End Region

End Class
End Namespace
