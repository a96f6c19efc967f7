' Persists the add-in's workbook state as keyed two-dimensional arrays in the workbook's
' "SaveToDB_Data" area and reads it back. Each Save/Load pair builds the same text key from a key
' creator in the "Save key creators" region, often from the connection's server and database keys
' plus an object name. Each pair returns early when AddInGlobal.AddInEnabled is false for the
' workbook, and otherwise hands a zero-based array to ExcelStorage.WorkbookAsDB.SaveArray.
' LoadArray gives back an array whose rows and columns start at 1, so every load reads each field
' one column to the right of where its save wrote it, and a Nothing result means nothing is
' stored. The column layout of a save and its load must therefore change together.
' ChangeObjectConnection rewrites stored keys in place when an object moves to another connection,
' and the helpers at the end convert between cell values and strings.
Imports Galtario
Imports Galtario.Data
Imports Microsoft.Office.Interop

Namespace SaveToDB
''' <summary>
''' Saves and loads the data of the add-in to/from worksheets.
''' </summary>
''' <remarks>
''' All data related to workbooks and worksheets is stored in the 'SaveToDB_Data' data area.
''' </remarks>
Friend NotInheritable Class DbSaver

    ''' <summary>
    ''' A System.Diagnostics switch whose Enabled state comes from the configuration switch named
    ''' "DebugDbSaver"; it is off when no such switch is configured.
    ''' </summary>
    Friend Shared Property DebugEvents As New BooleanSwitch("DebugDbSaver", "Debug DbSaver")

    ''' <summary>
    ''' Private constructor: every member is Shared, so the class is used without instances.
    ''' </summary>
    Private Sub New()
    End Sub

#Region "Save key creators"

    'Workbook options
    Private Shared Function WorkbookOptionsKey() As String
        ' A fixed key, so a workbook has a single workbook-options entry.
        Return "Workbook Options"
    End Function

    'Last connected server
    Private Shared Function LastConnectionKey() As String
        ' Also fixed, so only one last connection is kept per workbook.
        Return "Last Connect to DB values"
    End Function

    'Object list
    Private Shared Function ObjectsKey(ByVal connection As DbObjectConnection, ByVal queryList As String) As String
        ' Example: server key S, database key D and query list L give "Objects of query object
        ' [D.L] on server [S]", so each query list of each server and database gets its own entry.
        Return String.Format(Globalization.CultureInfo.InvariantCulture, "Objects of query object [{1}.{2}] on server [{0}]", connection.ServerKey, connection.DatabaseKey, queryList)
    End Function

    'ListObject list
    Private Shared Function DbListObjectsKey() As String
        ' ListObjects, TaskParts and TableColumns use fixed keys, so each workbook keeps one list
        ' of each kind covering all its sheets.
        Return "ListObjects"
    End Function

    'TaskPart info
    Private Shared Function TaskPartsKey() As String
        Return "TaskParts"
    End Function

    'TableColumn info
    Private Shared Function TableColumnsKey() As String
        Return "TableColumns"
    End Function

    'Key of the column translations of a given object on an Excel sheet
    Private Shared Function ColumnTranslationKey(ByVal objectKey As String, ByVal sheetName As String) As String
        ' The sheet name is part of the key, so stored translations are found only while the
        ' worksheet keeps the same name.
        Return String.Format(Globalization.CultureInfo.InvariantCulture, "Column translation of object [{0}] on sheet [{1}]", objectKey, sheetName)
    End Function

    'Key of a field info list
    Private Shared Function FieldsKey(ByVal connection As DbObjectConnection, ByVal schema As String, ByVal name As String) As String
        ' Servers without schemas drop the schema, and String.Format writes a Nothing argument as
        ' empty text. Example: server S, database D, schema dbo and name T give "Fields of object
        ' [D.dbo.T] on server [S]", or "[D..T]" when schemas are not supported.
        If Not connection.Provider.Server.IsSchemaSupported Then schema = Nothing
        Return String.Format(Globalization.CultureInfo.InvariantCulture, "Fields of object [{1}.{2}.{3}] on server [{0}]", connection.ServerKey, connection.DatabaseKey, schema, name)
    End Function

    'Key of a parameter info list
    Private Shared Function ParametersKey(ByVal connection As DbObjectConnection, ByVal schema As String, ByVal name As String) As String
        ' Same schema rule as FieldsKey but with a "Parameters of" prefix, so the fields and the
        ' parameters of one object never share a key.
        If Not connection.Provider.Server.IsSchemaSupported Then schema = Nothing
        Return String.Format(Globalization.CultureInfo.InvariantCulture, "Parameters of object [{1}.{2}.{3}] on server [{0}]", connection.ServerKey, connection.DatabaseKey, schema, name)
    End Function

    'Key of a value list
    Private Shared Function ValuesKey(ByVal connection As DbObjectConnection, ByVal objectKey As String, ByVal parameterName As String, ByVal valueQueryContext As String) As String
        ' A value query context, when present, goes into the key, so each context of the same
        ' parameter keeps its own list; without one, the key has no "with [...]" part.
        If String.IsNullOrEmpty(valueQueryContext) Then
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "User parameter values of object [{1}.{2}] parameter [{3}] on server [{0}]", connection.ServerKey, connection.DatabaseKey, objectKey, parameterName)
        Else
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "User parameter values of object [{1}.{2}] parameter [{3}] with [{4}] on server [{0}]", connection.ServerKey, connection.DatabaseKey, objectKey, parameterName, valueQueryContext)
        End If
    End Function

    'Key of a handler list
    Private Shared Function HandlersKey(ByVal connection As DbObjectConnection, ByVal objectKey As String) As String
        ' The "object [D.K]" part and the "on server [S]" suffix are the fragments
        ' ChangeObjectConnection searches for and replaces, as are those in ValuesKey.
        Return String.Format(Globalization.CultureInfo.InvariantCulture, "Event handlers of object [{1}.{2}] on server [{0}]", connection.ServerKey, connection.DatabaseKey, objectKey)
    End Function

#End Region

    ''' <summary>
    ''' Saves the language related workbook options with the current values
    ''' </summary>
    ''' <remarks>No sensitive data is saved!</remarks>
    Friend Shared Sub SaveWorkbookOptions(ByVal wb As Excel.Workbook, ByVal dataLanguage As String)
        Dim key As String = WorkbookOptionsKey()
        If Not AddInGlobal.AddInEnabled(wb) Then Exit Sub ' Data saving is disabled
        ' One row with two columns; only the first holds the language, and the second stays empty.
        Dim values(0, 1) As String
        values(0, 0) = dataLanguage

        ExcelStorage.WorkbookAsDB.SaveArray(wb, "SaveToDB_Data", key, values)
    End Sub
    ''' <summary>
    ''' Loads the language related workbook options with the current values
    ''' </summary>
    ''' <remarks>No sensitive data is saved!</remarks>
    Friend Shared Function LoadWorkbookOptions(ByVal wb As Excel.Workbook, ByRef dataLanguage As String) As Boolean
        Dim key As String = WorkbookOptionsKey()
        ' Returns False both when the add-in is disabled and when nothing is stored; dataLanguage
        ' is left unchanged in either case.
        If Not AddInGlobal.AddInEnabled(wb) Then Return False ' Data saving is disabled
        ' Asks for 2 columns, matching the two-column row written by SaveWorkbookOptions.
        Dim values(,) As Object = ExcelStorage.WorkbookAsDB.LoadArray(wb, "SaveToDB_Data", key, 2)
        If values IsNot Nothing Then
            ' Loaded arrays start at row 1 and column 1, so saved cell (0, 0) is read here as (1,
            ' 1).
            dataLanguage = ConfigString(values(1, 1))
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Saves the last connected object.
    ''' </summary>
    ''' <remarks>Do not save the password even if it is saved in registry!</remarks>
    Friend Shared Sub SaveLastConnection(ByVal wb As Excel.Workbook, ByVal connection As DbObjectConnection, ByVal queryList As String)
        Dim key As String = LastConnectionKey()
        If Not AddInGlobal.AddInEnabled(wb) Then Exit Sub ' Data saving is disabled
        ' Six columns: server, integrated-security flag, user name, database or file, query list
        ' and provider ID. There is no password column.
        Dim values(0, 5) As String

        With connection
            values(0, 0) = .Server
            ' Stored as the text "True" or "False", which LoadLastConnection converts back with
            ' CType.
            values(0, 1) = .IntegratedSecurity.ToString
            values(0, 2) = .UserName
            ' File-based connections with no database name store the full file name in this
            ' column; on load it is assigned to Database.
            values(0, 3) = If(String.IsNullOrEmpty(.Database), .FullFileName, .Database)
            values(0, 4) = queryList
            values(0, 5) = .Provider.ProviderID
        End With

        ExcelStorage.WorkbookAsDB.SaveArray(wb, "SaveToDB_Data", key, values)
    End Sub
    ''' <summary>
    ''' Loads the last connected object.
    ''' </summary>
    ''' <remarks>No sensitive data is saved!</remarks>
    Friend Shared Sub LoadLastConnection(ByVal wb As Excel.Workbook, ByVal connection As DbObjectConnection, ByRef queryList As String)
        Dim key As String = LastConnectionKey()
        If Not AddInGlobal.AddInEnabled(wb) Then Exit Sub ' Data saving is disabled
        ' Six columns, matching SaveLastConnection; each saved column c is read at c + 1.
        Dim values(,) As Object = ExcelStorage.WorkbookAsDB.LoadArray(wb, "SaveToDB_Data", key, 6)

        If values IsNot Nothing Then
            With connection
                ' The provider is set first, from column 6. ExcelValueToProvider turns legacy
                ' names and numeric codes into a provider string before the lookup.
                .Provider = DbProviders.GetProvider(ExcelValueToProvider(values(1, 6)))
                .Server = ConfigString(values(1, 1))
                ' CType on a missing cell (Nothing) yields False.
                .IntegratedSecurity = CType(values(1, 2), Boolean)
                ' Trim removes any surrounding spaces from the stored user name.
                .UserName = Trim(ConfigString(values(1, 3)))
                .Database = ConfigString(values(1, 4))
                queryList = ConfigString(values(1, 5))
            End With
        End If
    End Sub

    'Converts a saved provider value to a provider name
    Friend Shared Function ExcelValueToProvider(ByVal value As Object) As String
        ' A missing provider value falls back to the SQLOLEDB provider string.
        If value Is Nothing Then Return "Provider=SQLOLEDB"

        Select Case CStr(value)
            ' Legacy names and numeric codes map to fixed provider strings; "0", "1" and "2" all
            ' give SQLOLEDB. Example: "4" returns "Provider=ORAOLEDB".
            Case "SqlServer", "1", "0"
                Return "Provider=SQLOLEDB"
            Case "SqlServerOleDb", "2"
                Return "Provider=SQLOLEDB"
            Case "OracleMSDA", "3"
                Return "Provider=MSDAORA"
            Case "OracleOleDb", "4"
                Return "Provider=ORAOLEDB"
            Case "Db2OleDb", "5"
                Return "Provider=DB2OLEDB"
            Case "Db2IBM", "6"
                Return "Provider=IBMDADB2"
            Case Else
                ' Any unrecognized value is treated as already being a provider string and is
                ' returned as its text.
                Return CStr(value)
        End Select
    End Function

    '-----Objects and ListObjects-------------------------------------------------------------------

    ''' <summary>Stores the query objects found</summary>
    Friend Shared Sub SaveObjects(Of T As IDbObjectInfo)(ByVal wb As Excel.Workbook, ByVal connection As DbObjectConnection, ByVal queryList As String, ByVal list As ICollection(Of T))
        Dim key As String = ObjectsKey(connection, queryList)
        If Not AddInGlobal.AddInEnabled(wb) Then Exit Sub
        ' One row per object across 13 columns; columns 0 and 1 stay empty and the data starts at
        ' column 2. An empty list gives an array with no rows.
        Dim values(list.Count - 1, 12) As String
        ' i starts at -1 and is raised before each write, so the first object lands in row 0.
        Dim i As Integer = -1

        For Each info As IDbObjectInfo In list
            i += 1
            With info
                values(i, 2) = .ObjectSchema
                values(i, 3) = .ObjectName
                values(i, 4) = .ObjectType.TypeName
                values(i, 5) = .InsertProcedure
                values(i, 6) = .UpdateProcedure
                values(i, 7) = .DeleteProcedure
                ' Translated texts pass through ConfigStringToStorageValue, which doubles a
                ' leading apostrophe so that Excel does not consume it as a text prefix.
                values(i, 8) = ConfigStringToStorageValue(.TranslatedName)
                values(i, 9) = ConfigStringToStorageValue(.TranslatedDescription)
                values(i, 10) = ConfigStringToStorageValue(.TranslatedComment)
                values(i, 11) = .EditProcedureType
                values(i, 12) = .ObjectCode
            End With
        Next

        ExcelStorage.WorkbookAsDB.SaveArray(wb, "SaveToDB_Data", key, values)
    End Sub
    'Restores the query objects found
    Friend Shared Sub LoadObjects(ByVal wb As Excel.Workbook, ByVal connection As DbObjectConnection, ByVal queryList As String, ByVal list As IList(Of DbObjectInfo))
        Dim key As String = ObjectsKey(connection, queryList)
        If Not AddInGlobal.AddInEnabled(wb) Then Exit Sub
        ' 13 columns, matching SaveObjects. Each field is read one column to the right of where it
        ' was written; for example, ObjectSchema saved at column 2 is read at column 3.
        Dim values(,) As Object = ExcelStorage.WorkbookAsDB.LoadArray(wb, "SaveToDB_Data", key, 13)
        If values Is Nothing Then Exit Sub
        Dim info As DbObjectInfo

        ' Rows are appended to the given list without clearing it, so calling this twice on the
        ' same list duplicates the entries.
        For i As Integer = 1 To values.GetUpperBound(0)
            info = New DbObjectInfo
            With info
                .ObjectType.TypeName = ConfigString(values(i, 5))
                .ObjectCode = ConfigString(values(i, 13))
                .ObjectSchema = ConfigString(values(i, 3))
                .ObjectName = ConfigString(values(i, 4))
                .InsertProcedure = ConfigString(values(i, 6))
                .UpdateProcedure = ConfigString(values(i, 7))
                .DeleteProcedure = ConfigString(values(i, 8))
                .TranslatedName = ConfigString(values(i, 9))
                .TranslatedDescription = ConfigString(values(i, 10))
                .TranslatedComment = ConfigString(values(i, 11))
                .EditProcedureType = ConfigString(values(i, 12))
            End With
            list.Add(info)
        Next
    End Sub

    ''' <summary>Changes the connection of an object</summary>
    Friend Shared Sub ChangeObjectConnection(ByVal connectionInfo As DbConnectedObjectInfo, ByVal objectSaveKey As String, ByVal connection As DbObjectConnection)
        ' Rewrites the stored keys of one object after its connection changes. Any key cell in
        ' column 1 of SaveToDB_Data that contains "object [oldDb.key]" and "on server [oldServer]"
        ' gets both parts replaced. Example: "Event handlers of object [D1.K] on server [S1]"
        ' becomes "Event handlers of object [D2.K] on server [S2]".
        If Not AddInGlobal.AddInEnabled(connectionInfo.Workbook) Then Exit Sub
        Dim serverKey, newServerKey, objectKey, newObjectKey As String
        serverKey = String.Format(Globalization.CultureInfo.InvariantCulture, "on server [{0}]", connectionInfo.Connection.ServerKey)
        newServerKey = String.Format(Globalization.CultureInfo.InvariantCulture, "on server [{0}]", connection.ServerKey)
        objectKey = String.Format(Globalization.CultureInfo.InvariantCulture, "object [{0}.{1}]", connectionInfo.Connection.DatabaseKey, objectSaveKey)
        newObjectKey = String.Format(Globalization.CultureInfo.InvariantCulture, "object [{0}.{1}]", connection.DatabaseKey, objectSaveKey)

        ' Keys are searched for as cell values in the first column of the SaveToDB_Data sheet.
        Dim sheet As Excel.Worksheet = CType(connectionInfo.Workbook.Sheets("SaveToDB_Data"), Excel.Worksheet)
        Dim app As Excel.Application = sheet.Application
        Dim col As Excel.Range = CType(sheet.Columns(1), Excel.Range)
        Dim foundCell As Excel.Range, lastRow As Integer, content As String
        ' Excel events are turned off while cells change. The Finally block turns them back on,
        ' including when the loop leaves through Exit Sub or an exception.
        app.EnableEvents = False
        Try
            ' Partial, case-insensitive match on cell values. Find starts after the given first
            ' cell, so that cell is searched last.
            foundCell = col.Find(objectKey, col.Cells(1), Excel.XlFindLookIn.xlValues, Excel.XlLookAt.xlPart, Excel.XlSearchOrder.xlByRows, Excel.XlSearchDirection.xlNext, False, , False)
            lastRow = 0

            Do While foundCell IsNot Nothing
                ' FindNext wraps around to the first match, so a row at or above the last row
                ' visited means the whole column has been searched.
                If foundCell.Row <= lastRow Then Exit Sub
                lastRow = foundCell.Row
                content = CStr(foundCell.Value)

                ' Only keys of the old server are rewritten; a key with the same object part on
                ' another server is left as it is.
                If InStr(content, serverKey, CompareMethod.Text) > 0 Then
                    foundCell.Value = content.Replace(serverKey, newServerKey).Replace(objectKey, newObjectKey)
                End If

                'Looking for next:
                foundCell = col.FindNext(foundCell)
            Loop
        Finally
            app.EnableEvents = True
        End Try
    End Sub

#Region "ListObjects"

    'Saves the list of connected Table-s and merged Table-s on the current Worksheet
    Friend Shared Sub SaveDbListObjects(ByVal wb As Excel.Workbook, ByVal list As IDictionary(Of String, DbListObject))
        ' Only tables that are connected or mergeable and still alive get a row. i counts those
        ' rows and is passed to SaveArray as the number of rows to write, so unused rows at the
        ' end are not stored.
        Dim key As String = DbListObjectsKey()
        If Not AddInGlobal.AddInEnabled(wb) Then Exit Sub
        ' With On Error Resume Next, a property that throws skips only its own statement, leaving
        ' that cell empty, and the loop goes on.
        On Error Resume Next

        ' 21 columns (0 to 20). Column 0 holds the table's IndexName, which LoadDbListObjects uses
        ' to find the table again.
        Dim values(list.Count - 1, 20) As Object
        Dim i As Integer = 0

        For Each tableData As DbListObject In list.Values
            If tableData.IsConnectedTable OrElse tableData.IsMergeable Then
                If tableData.IsAlive Then
                    With tableData
                        values(i, 0) = .IndexName
                        ' Mergeable tables that are not connected store only their name plus the
                        ' merge and save-as columns 13 to 17.
                        If tableData.IsConnectedTable Then
                            values(i, 1) = .QueryList
                            values(i, 2) = .QueryLocked
                            values(i, 3) = .QueryObject
                            values(i, 4) = .ObjectType.TypeName
                            values(i, 5) = .InsertProcedure
                            values(i, 6) = .UpdateProcedure
                            values(i, 7) = .DeleteProcedure
                            values(i, 11) = .EditProcedureType
                            values(i, 12) = .ObjectCode
                            ' For tables with a database QueryTable these three columns stay
                            ' empty; LoadDbListObjects restores them only for tables without one.
                            If Not .HasDatabaseQueryTable Then
                                values(i, 8) = .Connection.ExcelConnectionString
                                values(i, 9) = .CommandText
                                values(i, 10) = .AuthData
                            End If
                            ' When these per-operation type columns are found empty on load,
                            ' LoadDbListObjects derives the types from EditProcedureType.
                            values(i, 18) = .InsertProcedureType.TypeName
                            values(i, 19) = .UpdateProcedureType.TypeName
                            values(i, 20) = .DeleteProcedureType.TypeName
                        End If
                        values(i, 13) = .MergeConnectionString
                        values(i, 14) = .MergeObjectSchema
                        values(i, 15) = .MergeObjectName
                        values(i, 16) = .MergeObjectTypeName
                        values(i, 17) = .SaveAsFileName

                        ' i rises only for rows actually written, so skipped tables leave no gap.
                        i += 1
                    End With
                End If
            End If 'tableData.IsConnectedTable OrElse tableData.IsMergeable
        Next

        ExcelStorage.WorkbookAsDB.SaveArray(wb, "SaveToDB_Data", key, values, i)
    End Sub
    'Loads the list of connected Table-s on the current Worksheet
    Friend Shared Sub LoadDbListObjects(ByVal wb As Excel.Workbook, ByVal list As IDictionary(Of String, DbListObject))
        Dim key As String = DbListObjectsKey()
        If Not AddInGlobal.AddInEnabled(wb) Then Exit Sub
        ' 21 columns, matching SaveDbListObjects, so every index here is one higher than the saved
        ' column.
        Dim values(,) As Object = ExcelStorage.WorkbookAsDB.LoadArray(wb, "SaveToDB_Data", key, 21)
        If values Is Nothing Then Exit Sub
        Dim tableName As String, tableInfo As DbListObject

        For i As Integer = 1 To values.GetUpperBound(0)
            tableName = ConfigString(values(i, 1))
            If Not String.IsNullOrEmpty(tableName) Then
                tableInfo = Nothing
                ' Rows only update tables already in the dictionary, matched by IndexName. Rows
                ' for names not present are skipped, and no tables are added.
                If list.TryGetValue(tableName, tableInfo) Then
                    With tableInfo
                        Dim queryString As String = ConfigString(values(i, 9))
                        Dim selectQuery As Boolean = .HasDatabaseQueryTable
                        ' Query and edit settings are taken when the table has a database
                        ' QueryTable, or when a connection string was stored in column 9.
                        ' SaveDbListObjects writes that column only for tables without a
                        ' QueryTable.
                        Dim takeData As Boolean = (selectQuery OrElse Not String.IsNullOrEmpty(queryString))
                        If takeData Then
                            .ObjectType.TypeName = ConfigString(values(i, 5))

                            .QueryList = ConfigString(values(i, 2))
                            .QueryLocked = CType(values(i, 3), Boolean)
                            .InsertProcedure = ConfigString(values(i, 6))
                            .UpdateProcedure = ConfigString(values(i, 7))
                            .DeleteProcedure = ConfigString(values(i, 8))
                            .EditProcedureType = ConfigString(values(i, 12))
                            .InsertProcedureType.TypeName = ConfigString(values(i, 19))
                            .UpdateProcedureType.TypeName = ConfigString(values(i, 20))
                            .DeleteProcedureType.TypeName = ConfigString(values(i, 21))

                            ' When the insert type is empty but an insert procedure is set, the
                            ' single EditProcedureType is copied to each operation that has a
                            ' procedure. Example: with insert and update set, delete empty and
                            ' EditProcedureType X, the three types become X, X and empty.
                            If .InsertProcedureType.IsEmpty AndAlso Not String.IsNullOrEmpty(.InsertProcedure) Then
                                'Support data migration of older versions
                                .InsertProcedureType.TypeName = .EditProcedureType
                                If Not String.IsNullOrEmpty(.UpdateProcedure) Then .UpdateProcedureType.TypeName = .EditProcedureType
                                If Not String.IsNullOrEmpty(.DeleteProcedure) Then .DeleteProcedureType.TypeName = .EditProcedureType

                                'Change back types that can be evaluated to code
                                If .InsertProcedureType.IsDbRoutine AndAlso Galtario.Data.DbSqlParser.IsSqlCode(.InsertProcedure) Then .InsertProcedureType.TypeName = "CODE"
                                ' After copying, each type that IsDbRoutine and whose text
                                ' DbSqlParser.IsSqlCode recognizes as SQL code is switched to
                                ' "CODE".
                                If .UpdateProcedureType.IsDbRoutine AndAlso Galtario.Data.DbSqlParser.IsSqlCode(.UpdateProcedure) Then .UpdateProcedureType.TypeName = "CODE"
                                If .DeleteProcedureType.IsDbRoutine AndAlso Galtario.Data.DbSqlParser.IsSqlCode(.DeleteProcedure) Then .DeleteProcedureType.TypeName = "CODE"
                            End If
                        End If
                        ' Merge and save-as settings are restored for every matched row, whether
                        ' or not the query settings were taken.
                        .MergeConnectionString = ConfigString(values(i, 14))
                        .MergeObjectSchema = ConfigString(values(i, 15))
                        .MergeObjectName = ConfigString(values(i, 16))
                        .MergeObjectTypeName = ConfigString(values(i, 17))
                        .SaveAsFileName = ConfigString(values(i, 18))

                        ' Tables without a database QueryTable are flagged NotUseQueryTable and
                        ' get their connection, code, query object, command text and auth data
                        ' from the stored row.
                        If Not selectQuery Then
                            .NotUseQueryTable = True
                            .Connection.ExcelConnectionString = queryString
                            .ObjectCode = ConfigString(values(i, 13))
                            .QueryObject = ConfigString(values(i, 4))
                            .CommandText = ConfigString(values(i, 10))
                            .AuthData = ConfigString(values(i, 11))
                        ElseIf .ObjectType.IsDbCode Then
                            'The query command must be already set from the object type!
                            Dim commandText As String = .CommandText
                            ' ObjectCode and QueryObject are set between saving and restoring
                            ' CommandText, so the command text held before these assignments is
                            ' the one kept.
                            .ObjectCode = ConfigString(values(i, 13))
                            .QueryObject = ConfigString(values(i, 4))
                            .CommandText = commandText
                        End If

                        ' The table is re-evaluated for editing only when both a connection string
                        ' and a command text are present.
                        If Not String.IsNullOrEmpty(.Connection.ExcelConnectionString) And Not String.IsNullOrEmpty(.CommandText) Then
                            tableInfo.UpdateIsEditable()
                        End If
                    End With
                End If
            End If
        Next

    End Sub

#End Region

#Region "TaskParts"

    'Stores the task pane data found
    Friend Shared Sub SaveTaskParts(ByVal wb As Excel.Workbook, ByVal list As IDictionary(Of String, TaskPartInfo))
        Dim key As String = TaskPartsKey()
        If Not AddInGlobal.AddInEnabled(wb) Then Exit Sub
        ' 14 columns. i ends equal to list.Count and is passed to SaveArray as the row count.
        Dim values(list.Count - 1, 13) As Object
        Dim i As Integer = 0

        For Each info As TaskPartInfo In list.Values
            With info
                ' Each part is marked as unchanged as it is written.
                .HasChanges = False
                values(i, 0) = .ListObjectName
                values(i, 1) = .Name
                values(i, 2) = .Caption
                values(i, 3) = .Closed
                values(i, 4) = .Order
                values(i, 5) = .DockPosition
                values(i, 6) = .DockedWidth
                values(i, 7) = .DockedHeight
                values(i, 8) = .Left
                values(i, 9) = .Top
                values(i, 10) = .Width
                values(i, 11) = .Height
                values(i, 12) = .ControlWidth
                values(i, 13) = .ControlHeight
                i += 1
            End With
        Next

        ExcelStorage.WorkbookAsDB.SaveArray(wb, "SaveToDB_Data", key, values, i)
    End Sub
    'Restores the task pane data found
    Friend Shared Sub LoadTaskParts(ByVal wb As Excel.Workbook, ByVal list As IDictionary(Of String, TaskPartInfo))
        Dim key As String = TaskPartsKey()
        If Not AddInGlobal.AddInEnabled(wb) Then Exit Sub
        ' 14 columns, matching SaveTaskParts.
        Dim values(,) As Object = ExcelStorage.WorkbookAsDB.LoadArray(wb, "SaveToDB_Data", key, 14)
        If values Is Nothing Then Exit Sub
        Dim info As TaskPartInfo

        For i As Integer = 1 To values.GetUpperBound(0)
            info = New TaskPartInfo
            ' A row whose cells cannot be converted, throwing ArgumentException or
            ' InvalidCastException, is skipped, and the remaining rows still load.
            Try
                With info
                    .Loaded = True
                    .ListObjectName = ConfigString(values(i, 1))
                    .Name = ConfigString(values(i, 2))
                    .Caption = ConfigString(values(i, 3))
                    .Closed = CType(values(i, 4), Boolean)
                    .Order = CType(values(i, 5), Integer)
                    ' The dock position is stored as the enum's number and cast back to the enum.
                    .DockPosition = CType(values(i, 6), Microsoft.Office.Core.MsoCTPDockPosition)
                    .DockedWidth = CType(values(i, 7), Integer)
                    .DockedHeight = CType(values(i, 8), Integer)
                    .Left = CType(values(i, 9), Integer)
                    .Top = CType(values(i, 10), Integer)
                    .Width = CType(values(i, 11), Integer)
                    .Height = CType(values(i, 12), Integer)
                    .ControlWidth = CType(values(i, 13), Integer)
                    .ControlHeight = CType(values(i, 14), Integer)
                End With
                ' Stored by ID, so a later row with the same ID replaces an earlier one instead of
                ' failing.
                list.Item(info.ID) = info
            Catch ex As ArgumentException
            Catch ex2 As InvalidCastException
            End Try

        Next
    End Sub

#End Region

#Region "TableColumns"

    'Stores the QueryTable column order and widths
    Friend Shared Sub SaveTableColumns(ByVal wb As Excel.Workbook, ByVal list As IList(Of DataGridViewColumnInfo))
        Dim key As String = TableColumnsKey()
        If Not AddInGlobal.AddInEnabled(wb) Then Exit Sub
        ' Six columns per column setting, written in list order; LoadTableColumns restores the
        ' list in that same order.
        Dim values(list.Count - 1, 5) As Object
        Dim i As Integer = 0

        For Each info As DataGridViewColumnInfo In list
            With info
                values(i, 0) = .ListObjectName
                values(i, 1) = .Name
                values(i, 2) = .ColumnName
                values(i, 3) = .ColumnWidth
                values(i, 4) = .Format
                values(i, 5) = .Alignment
                i += 1
            End With
        Next

        ExcelStorage.WorkbookAsDB.SaveArray(wb, "SaveToDB_Data", key, values, i)
    End Sub
    'Restores the QueryTable column order and widths
    Friend Shared Sub LoadTableColumns(ByVal wb As Excel.Workbook, ByVal list As IList(Of DataGridViewColumnInfo))
        Dim key As String = TableColumnsKey()
        If Not AddInGlobal.AddInEnabled(wb) Then Exit Sub
        ' Six columns, matching SaveTableColumns.
        Dim values(,) As Object = ExcelStorage.WorkbookAsDB.LoadArray(wb, "SaveToDB_Data", key, 6)
        If values Is Nothing Then Exit Sub
        Dim info As DataGridViewColumnInfo

        For i As Integer = 1 To values.GetUpperBound(0)
            info = New DataGridViewColumnInfo
            ' Rows with cells that fail to convert are skipped, as in LoadTaskParts.
            Try
                With info
                    .ListObjectName = ConfigString(values(i, 1))
                    .Name = ConfigString(values(i, 2))
                    .ColumnName = ConfigString(values(i, 3))
                    .ColumnWidth = CType(values(i, 4), Integer)
                    .Format = ConfigString(values(i, 5))
                    .Alignment = CType(values(i, 6), System.Windows.Forms.DataGridViewContentAlignment)
                End With
                ' Appended in stored order; the list is not cleared here.
                list.Add(info)
            Catch ex As ArgumentException
            Catch ex2 As InvalidCastException
            End Try

        Next
    End Sub

#End Region

#Region "ColumnNames"

    ''' <summary>Saves the column headers of a list object on its worksheet data area</summary>
    ''' <param name="sd">Related ListObject data</param>
    ''' <remarks></remarks>
    Friend Shared Sub SaveHeaderTranslations(ByVal sd As DbListObject)
        Dim key As String = ColumnTranslationKey(sd.ObjectSaveKey, sd.Worksheet.Name)
        If Not AddInGlobal.AddInEnabled(sd.Workbook) Then Exit Sub

        ' Row 0 holds a marker and the query object. The remaining rows hold one translation each,
        ' with room for up to Fields.Count + 1 translations.
        Dim values(sd.Fields.Count + 1, 1) As Object
        Dim i As Integer = 0
        'The original object name will be validated when reloaded.
        values(i, 0) = "QueryObject"
        values(i, 1) = sd.QueryObject
        i += 1

        ' Each row stores the translated text in column 0 and the original header key in column 1.
        For Each item As KeyValuePair(Of String, String) In sd.HeaderTranslations
            values(i, 0) = item.Value
            values(i, 1) = item.Key
            i += 1
        Next

        ' i > 1 means there is at least one translation besides the marker row. With none, the
        ' stored entry is removed rather than keeping the marker alone.
        If i > 1 Then
            ExcelStorage.WorkbookAsDB.SaveArray(sd.Workbook, "SaveToDB_Data", key, values, i)
        Else
            ExcelStorage.WorkbookAsDB.ClearData(sd.Workbook, "SaveToDB_Data", key)
        End If
    End Sub

    ''' <summary>Loads the column headers of a listobject back from its worksheet data area</summary>
    ''' <param name="sd">Related ListObject data</param>
    ''' <remarks></remarks>
    Friend Shared Sub LoadHeaderTranslations(ByVal sd As DbListObject)
        Dim key As String = ColumnTranslationKey(sd.ObjectSaveKey, sd.Worksheet.Name)
        If Not AddInGlobal.AddInEnabled(sd.Workbook) Then Exit Sub

        ' Two columns, matching SaveHeaderTranslations.
        Dim values(,) As Object = ExcelStorage.WorkbookAsDB.LoadArray(sd.Workbook, "SaveToDB_Data", key, 2)
        If values Is Nothing Then Exit Sub

        'Checking the original object name
        If sd.QueryObject <> ConfigString(values(1, 2)) Then Exit Sub

        ' Row 1 is the marker row, and its column 2 holds the saved query object. Translations
        ' start at row 2 and are loaded only when that saved object equals the current one. Each
        ' row maps the key in column 2 to the text in column 1, overwriting any existing entry
        ' with the same key.
        For i As Integer = 2 To values.GetUpperBound(0)
            sd.HeaderTranslations(ConfigString(values(i, 2))) = ConfigString(values(i, 1))
        Next
    End Sub

#End Region

#Region "Fields"

    'Saves field information of the function fixed fields
    Friend Shared Sub SaveFixedFields(ByVal connectionInfo As DbConnectedObjectInfo, ByVal sourceColumns As ISet(Of String), _
                                       ByVal formulaColumns As ISet(Of String))
        ' Field rows use the same layout as SaveFields plus column 19, the formula flag written as
        ' "True" or "False", which LoadFields reads at column 20.
        Dim key As String = FieldsKey(connectionInfo.Connection, connectionInfo.ObjectSchema, connectionInfo.ObjectName)
        If Not AddInGlobal.AddInEnabled(connectionInfo.Workbook) Then Exit Sub
        ' Marks the procedure fields as fixed before the data is written.
        connectionInfo.ProcedureFieldsFixed = True

        ' Sized for every field plus every formula column; only the i rows actually filled are
        ' passed to SaveArray.
        Dim values(connectionInfo.Fields.Count + formulaColumns.Count - 1, 20) As String
        Dim i As Integer = 0
        ' Tracks names already written, ignoring case, so a formula column that matches a stored
        ' source field is not written twice.
        Dim names As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        ' Only fields listed in sourceColumns are stored. Example: with fields A, B, C,
        ' sourceColumns {A, C} and formulaColumns {F}, rows A and C get full data with "False",
        ' then F is added with only its name and "True". That saves 3 of the 4 allocated rows.
        For j As Integer = 0 To connectionInfo.Fields.Count - 1
            With connectionInfo.Fields(j)
                If sourceColumns.Contains(.Name) Then
                    names.Add(.Name)
                    values(i, 3) = .Name
                    values(i, 4) = .OrdinalPosition
                    values(i, 5) = .ColumnDefault
                    values(i, 6) = .IsNullable
                    values(i, 7) = .IsIdentity
                    values(i, 8) = .IsComputed
                    values(i, 9) = .DataType
                    values(i, 10) = .MaxLength
                    values(i, 11) = .Precision
                    values(i, 12) = .Scale
                    values(i, 13) = .IsPrimaryKey
                    values(i, 14) = ConfigStringToStorageValue(._TranslatedName)
                    values(i, 15) = ConfigStringToStorageValue(.TranslatedDescription)
                    values(i, 16) = .ValueQuerySchema
                    values(i, 17) = .ValueQueryName
                    values(i, 18) = .ValueQueryType.TypeName
                    values(i, 19) = formulaColumns.Contains(.Name).ToString
                    values(i, 20) = .ValueQueryCode
                    i += 1
                End If
            End With
        Next

        'Adding formula fields not in the list yet
        For Each name As String In formulaColumns
            ' Formula-only columns store just the name and the flag; all other columns stay empty.
            If Not names.Contains(name) Then
                names.Add(name)
                values(i, 3) = name
                values(i, 19) = True.ToString()
                i += 1
            End If
        Next

        ExcelStorage.WorkbookAsDB.SaveArray(connectionInfo.Workbook, "SaveToDB_Data", key, values, i)
    End Sub

    ''' <summary>Saves field information for Mssql Table or Views</summary>
    ''' <param name="list">List of objects</param>
    ''' <remarks></remarks>
    Friend Shared Sub SaveFields(ByVal wb As Excel.Workbook, ByVal connection As DbObjectConnection, ByVal schema As String, ByVal name As String, ByVal list As IList(Of DbFieldInfo))
        ' Writes every field in list order. Column 19, the formula flag, stays empty here.
        Dim key As String = FieldsKey(connection, schema, name)
        If Not AddInGlobal.AddInEnabled(wb) Then Exit Sub

        ' 21 columns (0 to 20); columns 0 to 2 stay empty and the data starts at column 3.
        Dim values(list.Count - 1, 20) As String
        With list
            For i As Integer = 0 To .Count - 1
                With .Item(i)
                    values(i, 3) = .Name
                    values(i, 4) = .OrdinalPosition
                    values(i, 5) = .ColumnDefault
                    values(i, 6) = .IsNullable
                    values(i, 7) = .IsIdentity
                    values(i, 8) = .IsComputed
                    values(i, 9) = .DataType
                    values(i, 10) = .MaxLength
                    values(i, 11) = .Precision
                    values(i, 12) = .Scale
                    values(i, 13) = .IsPrimaryKey
                    values(i, 14) = ConfigStringToStorageValue(._TranslatedName)
                    values(i, 15) = ConfigStringToStorageValue(.TranslatedDescription)
                    values(i, 16) = .ValueQuerySchema
                    values(i, 17) = .ValueQueryName
                    values(i, 18) = .ValueQueryType.TypeName
                    values(i, 20) = .ValueQueryCode
                End With
            Next
        End With

        ExcelStorage.WorkbookAsDB.SaveArray(wb, "SaveToDB_Data", key, values)
    End Sub
    ''' <summary>Loads field information for Mssql Table or Views</summary>
    ''' <param name="list">List of objects</param>
    ''' <remarks></remarks>
    Friend Shared Sub LoadFields(ByVal wb As Excel.Workbook, ByVal connection As DbObjectConnection, ByVal schema As String, ByVal name As String, ByVal list As IList(Of DbFieldInfo))
        Dim key As String = FieldsKey(connection, schema, name)
        If Not AddInGlobal.AddInEnabled(wb) Then Exit Sub

        ' The list is cleared only after the enabled check, so a disabled add-in leaves it
        ' untouched. When there is no stored data, it ends empty.
        list.Clear()
        Dim values(,) As Object = ExcelStorage.WorkbookAsDB.LoadArray(wb, "SaveToDB_Data", key, 21)
        If values Is Nothing Then Exit Sub
        Dim fieldInfo As DbFieldInfo

        For i As Integer = 1 To values.GetUpperBound(0)
            fieldInfo = New DbFieldInfo

            With fieldInfo
                .Name = ConfigString(values(i, 4))
                .OrdinalPosition = ConfigString(values(i, 5))
                .ColumnDefault = ConfigString(values(i, 6))
                ' These flags are set through the IDbFieldInfo interface, passing the stored text.
                CType(fieldInfo, IDbFieldInfo).IsNullable = ConfigString(values(i, 7))
                CType(fieldInfo, IDbFieldInfo).IsIdentity = ConfigString(values(i, 8))
                CType(fieldInfo, IDbFieldInfo).IsComputed = ConfigString(values(i, 9))
                .DataType = ConfigString(values(i, 10))
                .MaxLength = ConfigString(values(i, 11))
                .Precision = ConfigString(values(i, 12))
                .Scale = ConfigString(values(i, 13))
                CType(fieldInfo, IDbFieldInfo).IsPrimaryKey = ConfigString(values(i, 14))
                .TranslatedName = ConfigString(values(i, 15))
                .TranslatedDescription = ConfigString(values(i, 16))
                .ValueQueryType.TypeName = ConfigString(values(i, 19))
                .ValueQueryCode = ConfigString(values(i, 21))
                .ValueQuerySchema = ConfigString(values(i, 17))
                .ValueQueryName = ConfigString(values(i, 18))
                ' CType turns an empty (Nothing) formula-flag cell, as left by SaveFields, into
                ' False.
                .IsFormulaColumn = CType(values(i, 20), Boolean)
            End With
            list.Add(fieldInfo)
        Next
    End Sub

#End Region

#Region "Parameters"

    ''' <summary>Saves parameter details</summary>
    ''' <remarks></remarks>
    Friend Shared Sub SaveParameters(ByVal wb As Excel.Workbook, ByVal connection As DbObjectConnection, ByVal schema As String, ByVal name As String, ByVal list As IList(Of DbParameterInfo))
        Dim key As String = ParametersKey(connection, schema, name)
        If Not AddInGlobal.AddInEnabled(wb) Then Exit Sub

        ' 16 columns; columns 0 to 2 stay empty and the data starts at column 3.
        Dim values(list.Count - 1, 15) As String
        With list
            For i As Integer = 0 To .Count - 1
                With .Item(i)
                    values(i, 3) = .OrdinalPosition
                    values(i, 4) = .ParameterMode
                    values(i, 5) = ._Name  'Use the non translated name
                    values(i, 6) = .DataType
                    values(i, 7) = .MaxLength
                    values(i, 8) = .Precision
                    values(i, 9) = .Scale
                    values(i, 10) = ConfigStringToStorageValue(.TranslatedName)
                    values(i, 11) = ConfigStringToStorageValue(.TranslatedDescription)
                    values(i, 12) = .ValueQuerySchema
                    values(i, 13) = .ValueQueryName
                    values(i, 14) = .ValueQueryType.TypeName
                    values(i, 15) = .ValueQueryCode
                End With
            Next
        End With

        ExcelStorage.WorkbookAsDB.SaveArray(wb, "SaveToDB_Data", key, values)
    End Sub
    ''' <summary>Loads information about the parameters of a stored procedure</summary>
    ''' <remarks></remarks>
    Friend Shared Sub LoadParameters(ByVal wb As Excel.Workbook, ByVal connection As DbObjectConnection, ByVal schema As String, ByVal name As String, ByVal list As IList(Of DbParameterInfo))
        Dim key As String = ParametersKey(connection, schema, name)
        ' Unlike LoadFields, the list is cleared before the enabled check, so it ends empty when
        ' the add-in is disabled.
        list.Clear()
        If Not AddInGlobal.AddInEnabled(wb) Then Exit Sub

        Dim values(,) As Object = ExcelStorage.WorkbookAsDB.LoadArray(wb, "SaveToDB_Data", key, 16)
        If values Is Nothing Then Exit Sub
        Dim paramInfo As DbParameterInfo

        For i As Integer = 1 To values.GetUpperBound(0)
            paramInfo = New DbParameterInfo
            With paramInfo
                .OrdinalPosition = ConfigString(values(i, 4))
                .ParameterMode = ConfigString(values(i, 5))
                ' The stored non-translated name goes back into Name.
                .Name = ConfigString(values(i, 6))
                .DataType = ConfigString(values(i, 7))
                .MaxLength = ConfigString(values(i, 8))
                .Precision = ConfigString(values(i, 9))
                .Scale = ConfigString(values(i, 10))
                .TranslatedName = ConfigString(values(i, 11))
                .TranslatedDescription = ConfigString(values(i, 12))
                .ValueQueryType.TypeName = ConfigString(values(i, 15))
                .ValueQueryCode = ConfigString(values(i, 16))
                .ValueQuerySchema = ConfigString(values(i, 13))
                .ValueQueryName = ConfigString(values(i, 14))
            End With
            list.Add(paramInfo)
        Next
    End Sub

#End Region

#Region "Values"

    ''' <summary>Checks if the value list of the given parameter is saved or not</summary>
    ''' <remarks></remarks>
    Friend Shared Function HasValues(ByVal connectionInfo As DbConnectedObjectInfo, ByVal fieldInfo As DbFieldBaseInfo) As Boolean
        ' Uses the same key as SaveValues, including the field's current value query context.
        Dim key As String = ValuesKey(connectionInfo.Connection, connectionInfo.ObjectSaveKey, fieldInfo.Name, fieldInfo.ValueQueryContext)
        If Not AddInGlobal.AddInEnabled(connectionInfo.Workbook) Then Return False
        Return ExcelStorage.WorkbookAsDB.HasData(connectionInfo.Workbook, "SaveToDB_Data", key)
    End Function

    ''' <summary>Clears the value list of the given parameter</summary>
    ''' <remarks></remarks>
    Friend Shared Sub ClearValues(ByVal connectionInfo As DbConnectedObjectInfo, ByVal fieldInfo As DbFieldBaseInfo)
        Dim key As String = ValuesKey(connectionInfo.Connection, connectionInfo.ObjectSaveKey, fieldInfo.Name, fieldInfo.ValueQueryContext)
        If Not AddInGlobal.AddInEnabled(connectionInfo.Workbook) Then Exit Sub
        ' Clearing also forgets which context was saved.
        fieldInfo.SavedValueQueryContext = Nothing
        ExcelStorage.WorkbookAsDB.ClearData(connectionInfo.Workbook, "SaveToDB_Data", key)
    End Sub

    ''' <summary>Saves a value list and a default value of a parameter</summary>
    ''' <remarks></remarks>
    Friend Shared Sub SaveValues(ByVal connectionInfo As DbConnectedObjectInfo, ByVal fieldInfo As DbFieldBaseInfo, ByVal defaultValue As Object, ByVal list As IList(Of KeyValuePair(Of String, Object)))
        Dim key As String = ValuesKey(connectionInfo.Connection, connectionInfo.ObjectSaveKey, fieldInfo.Name, fieldInfo.ValueQueryContext)
        If Not AddInGlobal.AddInEnabled(connectionInfo.Workbook) Then Exit Sub
        ' When a context was saved before, the entry under the current key is cleared first. The
        ' current context is then recorded as the saved one.
        If Not String.IsNullOrEmpty(fieldInfo.SavedValueQueryContext) Then
            ExcelStorage.WorkbookAsDB.ClearData(connectionInfo.Workbook, "SaveToDB_Data", key)
        End If
        fieldInfo.SavedValueQueryContext = fieldInfo.ValueQueryContext

        ' Row 0 holds the default value and rows 1 to list.Count hold the values. Column 1 holds
        ' display names only when HasValueNames is set. Example: default "A" with values 1 and 2
        ' and no names gives rows "'A", 1 and 2 in column 0.
        Dim settings(list.Count, 1) As Object
        settings(0, 0) = ExcelValueToStorageValue(defaultValue)
        Dim i As Integer
        If fieldInfo.HasValueNames Then
            For i = 0 To list.Count - 1
                ' Strings get the apostrophe prefix from ExcelValueToStorageValue; other types
                ' keep their cell type.
                settings(i + 1, 0) = ExcelValueToStorageValue(list.Item(i).Value)
                settings(i + 1, 1) = ExcelValueToStorageValue(list.Item(i).Key)
            Next
        Else
            For i = 0 To list.Count - 1
                settings(i + 1, 0) = ExcelValueToStorageValue(list.Item(i).Value)
            Next
        End If

        ExcelStorage.WorkbookAsDB.SaveArray(connectionInfo.Workbook, "SaveToDB_Data", key, settings)
    End Sub
    ''' <summary>Loads a value list and a default value of a parameter</summary>
    ''' <remarks></remarks>
    Friend Shared Sub LoadValues(ByVal connectionInfo As DbConnectedObjectInfo, ByVal fieldInfo As DbFieldBaseInfo, ByRef defaultValue As Object, ByVal list As IList(Of KeyValuePair(Of String, Object)))
        Dim key As String = ValuesKey(connectionInfo.Connection, connectionInfo.ObjectSaveKey, fieldInfo.Name, fieldInfo.ValueQueryContext)
        If Not AddInGlobal.AddInEnabled(connectionInfo.Workbook) Then Exit Sub

        ' Reset before loading; it becomes True only if some row has a display name.
        fieldInfo.HasValueNames = False
        Dim values(,) As Object = ExcelStorage.WorkbookAsDB.LoadArray(connectionInfo.Workbook, "SaveToDB_Data", key, 2)
        If values Is Nothing Then
            Exit Sub
        End If

        ' Records the current context as saved only when data was found.
        fieldInfo.SavedValueQueryContext = fieldInfo.ValueQueryContext
        Dim isDateType As Boolean = fieldInfo.IsExcelDateType

        ' Row 1 is the default value. It is set only when at least one row exists; otherwise the
        ' caller's defaultValue is kept.
        If values.GetUpperBound(0) > 0 Then defaultValue = If(isDateType, FixDateValue(values(1, 1)), values(1, 1))

        ' Value rows start at row 2, which corresponds to saved row 1.
        For j As Integer = 2 To values.GetUpperBound(0)
            Dim val As Object = If(isDateType, FixDateValue(values(j, 1)), values(j, 1))
            Dim displayName As String = ConfigString(values(j, 2))
            ' Rows without a stored name get one from DbSqlHelper.ExcelValueToRibbonValue applied
            ' to the value.
            If displayName IsNot Nothing Then
                fieldInfo.HasValueNames = True
            Else
                displayName = DbSqlHelper.ExcelValueToRibbonValue(val)
            End If

            list.Add(New KeyValuePair(Of String, Object)(displayName, val))
        Next
    End Sub

    Private Shared Function FixDateValue(ByVal value As Object) As Object
        ' Only Double values are converted, using Date.FromOADate, where the whole part counts
        ' days and the fraction is the time of day. Other types, including Date and String, pass
        ' through unchanged.
        If value Is Nothing Then Return value
        If value.GetType.ToString = "System.Double" Then
            Return Date.FromOADate(CDbl(value))  'Saved date to string value conversion
        Else
            Return value
        End If
    End Function

#End Region

#Region "Handlers"

    Friend Shared Sub ClearHandlers(ByVal connectionInfo As DbConnectedObjectInfo)
        ' Removes the object's whole stored handler list; the Handlers collection itself is not
        ' changed.
        Dim key As String = HandlersKey(connectionInfo.Connection, connectionInfo.ObjectSaveKey)
        If Not AddInGlobal.AddInEnabled(connectionInfo.Workbook) Then Exit Sub
        ExcelStorage.WorkbookAsDB.ClearData(connectionInfo.Workbook, "SaveToDB_Data", key)
    End Sub

    Friend Shared Sub SaveHandlers(ByVal connectionInfo As DbConnectedObjectInfo)
        Dim key As String = HandlersKey(connectionInfo.Connection, connectionInfo.ObjectSaveKey)
        If Not AddInGlobal.AddInEnabled(connectionInfo.Workbook) Then Exit Sub
        Dim handlers As IList(Of DbHandlerInfo) = connectionInfo.Handlers
        ' 14 columns. Column 0 holds the database name, which LoadHandlers does not read.
        Dim values(handlers.Count - 1, 13) As String

        For i As Integer = 0 To handlers.Count - 1
            With handlers.Item(i)
                values(i, 0) = connectionInfo.Connection.Database
                values(i, 1) = .ObjectSchema
                values(i, 2) = .ObjectName
                values(i, 3) = .ColumnName
                values(i, 4) = .EventName
                ' Query object and handler code go through ConfigStringToStorageValue, which
                ' doubles only an existing leading apostrophe.
                values(i, 5) = ConfigStringToStorageValue(.HandlerQueryObject)
                values(i, 6) = .TargetSheet
                values(i, 7) = .TranslatedHandlerName
                values(i, 8) = .TranslatedHandlerDescription
                values(i, 9) = .HandlerType.TypeName
                values(i, 10) = .MenuOrder

                ' Non-empty EditParameters always get an apostrophe so Excel keeps the text as
                ' entered instead of converting it. Empty values are stored as Nothing.
                values(i, 11) = If(String.IsNullOrEmpty(.EditParameters), Nothing, "'" & .EditParameters)

                values(i, 12) = .TranslatedHandlerComment
                values(i, 13) = ConfigStringToStorageValue(.HandlerCode)
            End With
        Next

        ExcelStorage.WorkbookAsDB.SaveArray(connectionInfo.Workbook, "SaveToDB_Data", key, values)
    End Sub

    Friend Shared Sub LoadHandlers(ByVal connectionInfo As DbConnectedObjectInfo)
        Dim key As String = HandlersKey(connectionInfo.Connection, connectionInfo.ObjectSaveKey)
        If Not AddInGlobal.AddInEnabled(connectionInfo.Workbook) Then Exit Sub
        ' 14 columns, matching SaveHandlers. Rows are appended to connectionInfo.Handlers without
        ' clearing it, and each new handler points back to connectionInfo.
        Dim values(,) As Object = ExcelStorage.WorkbookAsDB.LoadArray(connectionInfo.Workbook, "SaveToDB_Data", key, 14)
        If values Is Nothing Then Exit Sub
        Dim handlers As IList(Of DbHandlerInfo) = connectionInfo.Handlers

        For i As Integer = 1 To values.GetUpperBound(0)
            Dim info As New DbHandlerInfo
            With info
                .ConnectionInfo = connectionInfo
                .ObjectSchema = ConfigString(values(i, 2))
                .ObjectName = ConfigString(values(i, 3))
                .ColumnName = ConfigString(values(i, 4))
                .EventName = ConfigString(values(i, 5))
                .HandlerCode = ConfigString(values(i, 14))
                .HandlerQueryObject = ConfigString(values(i, 6))
                .HandlerType.TypeName = ConfigString(values(i, 10))
                .TargetSheet = ConfigString(values(i, 7))
                .TranslatedHandlerName = ConfigString(values(i, 8))
                .TranslatedHandlerDescription = ConfigString(values(i, 9))
                .MenuOrder = ConfigString(values(i, 11))
                .EditParameters = ConfigString(values(i, 12))
                .TranslatedHandlerComment = ConfigString(values(i, 13))
            End With
            handlers.Add(info)
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Strings get a leading apostrophe so Excel keeps them as text and does not turn them into
    ''' numbers or dates. A string that already starts with an apostrophe gets a second one. Non-string
    ''' values pass through unchanged so they keep their cell type.
    ''' </summary>
    Friend Shared Function ExcelValueToStorageValue(ByVal value As Object) As Object
        ' Example: the string "12" becomes "'12" and stays text, while the number 12 is returned
        ' as a number.
        If value IsNot Nothing AndAlso TypeOf value Is String Then Return "'" & CStr(value)
        Return value
    End Function

    Private Shared Function ConfigString(ByVal value As Object) As String
        ' Nothing stays Nothing, so empty cells come back as Nothing rather than as empty text;
        ' other values use ToString. Example: a Boolean True becomes "True".
        If value Is Nothing Then Return Nothing
        Return value.ToString
    End Function

    Private Shared Function ConfigStringToStorageValue(ByVal value As String) As String
        ' Example: "abc" is unchanged and "'abc" becomes "''abc". Excel treats the first
        ' apostrophe as a text prefix, so the cell keeps "'abc". Empty and Nothing are returned as
        ' given.
        If String.IsNullOrEmpty(value) Then Return value
        If value.StartsWith("'", StringComparison.Ordinal) Then Return "'" & value
        Return value
    End Function

End Class
End Namespace
