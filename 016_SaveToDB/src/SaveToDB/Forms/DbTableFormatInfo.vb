' Builds and drives the list of table formats for a workbook, with one entry per connected table
' and per format stored in the workbook. Each entry is tied to a cached database connection that
' may hold format load and save queries. Load resets the shared counters and fills the connection
' cache through LoadConnections. It then merges connected tables, formats listed in the database
' and formats stored in the workbook into entries keyed by ServerDatabaseKey & "." &
' ObjectSaveKey. The save, load and clear methods move a format between the table, the workbook
' storage and the database, updating SavedInWB and SavedInDB, and shared counters over applied
' entries feed the *Selected flags.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel
Imports Galtario.Data
Imports Galtario.Core
Imports extensions.Galtario.Core
Imports extensions.Microsoft.Office.Interop.Excel

Imports Galtario.ExcelStorage

Namespace SaveToDB.Forms
    Friend Class DbTableFormatInfo

        ''' <summary>
        ''' Counts of entries with Apply True that, in order, sit on a sheet, have a format in the
        ''' workbook, have one in the database, or use a connection with a save query. Apply and the
        ''' SavedIn setters keep them in step, and Load resets them to zero.
        ''' </summary>
        Private Shared OnSheetsAppliedCount As Integer = 0
        Private Shared InWBAppliedCount As Integer = 0
        Private Shared InDBAppliedCount As Integer = 0
        Private Shared ToDBAppliedCount As Integer = 0

        ''' <summary>
        ''' Case-insensitive cache keyed by ServerDatabaseKey and rebuilt by LoadConnections.
        ''' EmptyConnection is the fallback for absent keys, and each constructor call replaces it
        ''' with one built from that workbook's path.
        ''' </summary>
        Private Shared Connections As New Dictionary(Of String, DbObjectConnection)(StringComparer.OrdinalIgnoreCase)
        Private Shared EmptyConnection As DbObjectConnection

        Friend ReadOnly Property sd As DbListObject
        Public ReadOnly Property ListObject As ListObject

        Public ReadOnly Property Workbook As Workbook

        ''' <summary>
        ''' Uses the connected table's query object when there is one. Otherwise it strips a single
        ''' leading dot from the save key, so ".orders" gives "orders", while "." or any
        ''' one-character key is returned unchanged.
        ''' </summary>
        Public ReadOnly Property QueryObject As String
            Get
                If sd IsNot Nothing Then
                    Return sd.QueryObject

                ElseIf String.IsNullOrEmpty(ObjectSaveKey) OrElse ObjectSaveKey.Length <= 1 Then
                    Return ObjectSaveKey
                ElseIf ObjectSaveKey.StartsWith(".", StringComparison.Ordinal) Then
                    Return ObjectSaveKey.Substring(1)
                Else
                    Return ObjectSaveKey
                End If
            End Get
        End Property

        Public Property ObjectSaveKey As String
        Private Property ServerDatabaseKey As String

        ''' <summary>
        ''' Keys absent from the shared cache resolve to EmptyConnection rather than Nothing, so
        ''' Server, Database and the save and load methods can always dereference the result.
        ''' </summary>
        Friend ReadOnly Property Connection As DbObjectConnection
            Get
                Dim c As DbObjectConnection = Nothing
                If Not Connections.TryGetValue(ServerDatabaseKey, c) Then
                    c = EmptyConnection
                End If
                Return c
            End Get
        End Property

        ''' <summary>
        ''' Empty for entries found only in workbook storage, since they have no ListObject; Apply
        ''' uses this to decide whether the entry counts as on a sheet.
        ''' </summary>
        Public ReadOnly Property SheetName As String
            Get
                If _ListObject Is Nothing Then Return ""
                Return CType(_ListObject.Parent, Worksheet).Name
            End Get
        End Property

        Public ReadOnly Property Server As String
            Get
                Return Connection.ServerDisplayName
            End Get
        End Property

        ''' <summary>
        ''' Shows the database name for providers that support databases and the file name for
        ''' file-based providers, and falls back to the database name otherwise.
        ''' </summary>
        Public ReadOnly Property Database As String
            Get
                If Connection.Provider.Server.IsDatabaseSupported Then
                    Return Connection.Database
                ElseIf Connection.Provider.Server.IsFileNameSupported Then
                    Return Connection.FileName
                Else
                    Return Connection.Database
                End If

            End Get
        End Property

        Private _SaveInWB As Boolean
        ''' <summary>
        ''' Only a real change adjusts InWBAppliedCount, and only while the entry is applied, so the
        ''' counter stays equal to the number of applied entries that have a workbook format.
        ''' </summary>
        Property SavedInWB As Boolean
            Get
                Return _SaveInWB
            End Get
            Set(value As Boolean)
                If _SaveInWB <> value Then
                    _SaveInWB = value
                    If _Apply Then
                        InWBAppliedCount += If(value, 1, -1)
                    End If
                End If
            End Set
        End Property

        Private _SaveInDB As Boolean
        ''' <summary>
        ''' Same rule as SavedInWB, applied to InDBAppliedCount.
        ''' </summary>
        Public Property SavedInDB As Boolean
            Get
                Return _SaveInDB
            End Get
            Set(value As Boolean)
                If _SaveInDB <> value Then
                    _SaveInDB = value
                    If _Apply Then
                        InDBAppliedCount += If(value, 1, -1)
                    End If
                End If
            End Set
        End Property

        Private _Apply As Boolean
        ''' <summary>
        ''' Toggling Apply adds or removes this entry's contribution to all four counters at once.
        ''' For example, setting it True on an entry with a sheet, SavedInWB True, SavedInDB False
        ''' and a connection save query raises the OnSheets, InWB and ToDB counts by one each and
        ''' leaves InDB unchanged.
        ''' </summary>
        Property Apply As Boolean
            Get
                Return _Apply
            End Get
            Set(value As Boolean)
                If _Apply <> value Then
                    _Apply = value
                    Dim add As Integer = If(value, 1, -1)
                    OnSheetsAppliedCount += If(String.IsNullOrEmpty(SheetName), 0, add)
                    InWBAppliedCount += If(SavedInWB, add, 0)
                    InDBAppliedCount += If(SavedInDB, add, 0)
                    ToDBAppliedCount += If(String.IsNullOrEmpty(Connection.DbFormatSaveQuery), 0, add)
                End If
            End Set
        End Property


        ''' <summary>
        ''' Grid text: the localized "Yes" when the flag is set, blank otherwise.
        ''' </summary>
        Public ReadOnly Property SavedInWBString As String
            Get
                If SavedInWB Then
                    Return LocalizationManager.GetString("Yes")
                Else
                    Return ""
                End If
            End Get
        End Property

        Public ReadOnly Property SavedInDBString As String
            Get
                If SavedInDB Then
                    Return LocalizationManager.GetString("Yes")
                Else
                    Return ""
                End If
            End Get
        End Property

        ''' <summary>
        ''' True while at least one applied entry has a sheet table; the three shared flags below
        ''' follow the same rule for their own counters.
        ''' </summary>
        Public Shared ReadOnly Property OnSheetsSelected As Boolean
            Get
                Return OnSheetsAppliedCount > 0
            End Get
        End Property

        Public Shared ReadOnly Property InWBSelected As Boolean
            Get
                Return InWBAppliedCount > 0
            End Get
        End Property

        Public Shared ReadOnly Property InDBSelected As Boolean
            Get
                Return InDBAppliedCount > 0
            End Get
        End Property

        Public Shared ReadOnly Property ToDBSelected As Boolean
            Get
                Return ToDBAppliedCount > 0
            End Get
        End Property


        ''' <summary>
        ''' Every new instance replaces the shared EmptyConnection with one built from this
        ''' workbook's path, so the fallback reflects the most recently constructed entry.
        ''' </summary>
        Public Sub New(wb As Workbook)
            MyBase.New()
            _Workbook = wb
            EmptyConnection = New DbObjectConnection(_Workbook.Path)
        End Sub

        ''' <summary>
        ''' Rebuilds the cache from the workbook's connected tables, one entry per
        ''' ServerDatabaseKey. It fills each entry's missing format load and save queries from the
        ''' first table connection that can supply them.
        ''' </summary>
        Private Shared Sub LoadConnections(wb As Workbook)
            Connections.Clear()
            Dim dbConnections As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

            Dim conn As DbObjectConnection
            ' Tables that share an Excel connection string are handled once. This set is kept
            ' apart from the cache because different strings can map to the same
            ' ServerDatabaseKey.
            For Each sd As DbListObject In DbListObjects.GetListObjects(wb)
                If dbConnections.Contains(sd.Connection.ExcelConnectionString) Then Continue For
                dbConnections.Add(sd.Connection.ExcelConnectionString)

                conn = Nothing
                Dim key As String = sd.Connection.ServerDatabaseKey
                ' A cached entry already equal to this table's connection needs nothing more.
                ' Otherwise a new entry is added, or an existing different one gets a chance to
                ' fill its missing queries.
                If Connections.TryGetValue(key, conn) AndAlso DbObjectConnection.ConnectionEquals(conn, sd.Connection) Then
                    Continue For
                End If

                If conn Is Nothing Then
                    conn = New DbObjectConnection(wb.Path) With {
                        .ExcelConnectionString = sd.Connection.ExcelConnectionString}
                    Connections.Add(key, conn)
                End If
                ' Missing queries are loaded through this table's connection. On success the
                ' cached entry takes over this connection string along with the query. On failure
                ' the table is skipped, which also leaves the save query unloaded from it.
                If String.IsNullOrEmpty(conn.DbFormatLoadQuery) Then
                    If Not DbLoader.LoadTableFormatLoadQuery(sd.Connection) Then Continue For
                    conn.ExcelConnectionString = sd.Connection.ExcelConnectionString
                    conn.DbFormatLoadQuery = sd.Connection.DbFormatLoadQuery
                End If
                If String.IsNullOrEmpty(conn.DbFormatSaveQuery) Then
                    If Not DbLoader.LoadTableFormatSaveQuery(sd.Connection) Then Continue For
                    conn.ExcelConnectionString = sd.Connection.ExcelConnectionString
                    conn.DbFormatSaveQuery = sd.Connection.DbFormatSaveQuery
                End If
            Next
        End Sub

        ''' <summary>
        ''' Collects the save keys of formats stored in the workbook from "SaveToDB_Data" names with
        ''' the "Column Properties of object [" prefix. Does nothing when the add-in is disabled for
        ''' the workbook.
        ''' </summary>
        Private Shared Sub LoadObjectSaveKeys(wb As Workbook, list As IList(Of String))
            If Not AddInGlobal.AddInEnabled(wb) Then Exit Sub

            Dim names As List(Of String) = WorkbookAsDB.GetListNameList(wb, "SaveToDB_Data", "Column Properties of object [")
            Dim fragment As String
            Dim objectSaveKey As String
            For i = 0 To names.Count - 1
                ' Drops the last character, then takes the text after the first "[". For example,
                ' "Column Properties of object [dbo.orders]" gives "dbo.orders".
                fragment = names(i).Substring(0, names(i).Length - 1)
                objectSaveKey = fragment.Substring(fragment.IndexOf("["c) + 1)
                If String.IsNullOrEmpty(objectSaveKey) Then Continue For

                list.Add(objectSaveKey)
            Next

        End Sub

        ''' <summary>
        ''' Appends to tableFormatInfoList without clearing it. Order matters: connections must be
        ''' cached before their format lists are read, and server keys must be collected before
        ''' workbook formats are matched.
        ''' </summary>
        Friend Shared Sub Load(wb As Workbook, tableFormatInfoList As IList)
            OnSheetsAppliedCount = 0
            InWBAppliedCount = 0
            InDBAppliedCount = 0
            ToDBAppliedCount = 0

            LoadConnections(wb)
            Dim objectServerDatabaseKeys As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

            Dim objects As New List(Of DbObjectGridInfo)
            Dim formatInfos As New Dictionary(Of String, DbTableFormatInfo)(StringComparer.OrdinalIgnoreCase)
            Dim fi As DbTableFormatInfo
            Dim key As String

            ' First pass: one entry per connected table with a save key. Each entry is indexed by
            ' its composite key, and the server key it belongs to is recorded for its save key.
            For Each sd As DbListObject In DbListObjects.GetListObjects(wb)
                If sd.IsConnectedTable Then
                    If String.IsNullOrEmpty(sd.ObjectSaveKey) Then Continue For
                    Dim info As DbTableFormatInfo = New DbTableFormatInfo(wb) With {
                        ._sd = sd,
                        ._ListObject = sd.ListObject,
                        .ObjectSaveKey = sd.ObjectSaveKey,
                        .ServerDatabaseKey = sd.Connection.ServerDatabaseKey}
                    fi = info
                    tableFormatInfoList.Add(fi)
                    key = fi.ServerDatabaseKey & "." & fi.ObjectSaveKey
                    formatInfos(key) = fi
                    objectServerDatabaseKeys(fi.ObjectSaveKey) = fi.ServerDatabaseKey
                End If
            Next

            ' Second pass: gathers a "serverKey.object" key for each object that has a format in a
            ' database whose connection has a load query. A failed listing shows the loader's last
            ' message, and the loop moves on.
            Dim formatInDB As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

            Dim conn As DbObjectConnection
            For Each conn In Connections.Values
                If String.IsNullOrEmpty(conn.DbFormatLoadQuery) Then Continue For
                Dim objectList As New List(Of String)
                If Not DbLoader.LoadObjectsWithTableFormats(conn, objectList) Then
                    DbLoader.ShowLastMessage()
                End If
                Dim connectionKey As String = conn.ServerDatabaseKey
                For i = 0 To objectList.Count - 1
                    Dim formatKey As String = connectionKey & "." & objectList(i)
                    formatInDB.Add(formatKey)
                Next

            Next

            ' Server keys from these objects override those taken from tables for the same save
            ' key.
            FormWorkbookInfo.LoadObjects(wb, objects)

            Dim i2 As Integer
            Dim obj As DbObjectGridInfo
            For i2 = 0 To objects.Count - 1
                obj = objects(i2)
                objectServerDatabaseKeys(obj.ObjectSaveKey) = obj.ServerDatabaseKey
            Next

            Dim tableFormatSheets As New List(Of String)
            LoadObjectSaveKeys(wb, tableFormatSheets)

            Dim exists As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim objectSaveKey2 As String
            ' Third pass: each workbook-stored format is matched to an existing entry or gets a
            ' new sheetless one. Apply is still False for all entries here, so setting the flags
            ' leaves the counters untouched.
            For Each objectSaveKey As String In tableFormatSheets
                Dim objectSaveKey3 As String = objectSaveKey
                ' A key with only a leading dot is reduced just for the emptiness check, so "."
                ' alone is skipped, while lookups below still use the original key.
                If objectSaveKey3.StartsWith(".", StringComparison.Ordinal) AndAlso objectSaveKey3.LastIndexOf("."c) = 0 Then
                    objectSaveKey3 = objectSaveKey3.Substring(1)
                End If

                If String.IsNullOrEmpty(objectSaveKey3) Then Continue For

                Dim serverKey As String = Nothing
                ' Save keys with no known server get an empty one, so "orders" becomes the
                ' composite key ".orders".
                If Not objectServerDatabaseKeys.TryGetValue(objectSaveKey, serverKey) Then
                    serverKey = String.Empty
                End If
                objectSaveKey2 = serverKey & "."c & objectSaveKey
                exists.Add(objectSaveKey2)
                Dim formatInfo As DbTableFormatInfo = Nothing
                If Not formatInfos.TryGetValue(objectSaveKey2, formatInfo) Then
                    formatInfo = New DbTableFormatInfo(wb) With {
                        .ObjectSaveKey = objectSaveKey,
                        .ServerDatabaseKey = serverKey}
                    tableFormatInfoList.Add(formatInfo)
                    formatInfos(objectSaveKey2) = formatInfo
                End If
                With formatInfo
                    .SavedInWB = True
                    .SavedInDB = formatInDB.Contains(objectSaveKey2)
                End With
            Next

            Dim objectSaveKey4 As String
            ' Final pass: any entry not yet marked as stored in the workbook gets both flags from
            ' the collected key sets. This includes a table entry whose dictionary slot was
            ' overwritten by a later table with the same composite key.
            For Each formatInfo As DbTableFormatInfo In tableFormatInfoList
                If Not formatInfo.SavedInWB Then
                    With formatInfo
                        objectSaveKey4 = .ServerDatabaseKey & "."c & .ObjectSaveKey
                        .SavedInWB = exists.Contains(objectSaveKey4)
                        .SavedInDB = formatInDB.Contains(objectSaveKey4)
                    End With
                End If
            Next
        End Sub

        ''' <summary>
        ''' Reads the workbook-stored format XML for this save key and doubles single quotes, as SQL
        ''' string literals require. It then sends the XML through the connection's save query, and
        ''' skipPivotViews is passed by reference to the XML loader.
        ''' </summary>
        Friend Function SaveInDatabase(ByRef skipPivotViews As Boolean) As Boolean
            Dim xml As String = DbTableFormat.LoadFormatXML(Workbook, ObjectSaveKey, False, skipPivotViews)
            xml = xml.Replace("'", "''")

            If Not DbLoader.SaveTableFormat(Connection, QueryObject, xml) Then Return False
            SavedInDB = True
            Return True
        End Function

        ''' <summary>
        ''' With no load query there is nothing to fetch, and it counts as success. An empty result
        ''' leaves workbook storage and SavedInWB untouched.
        ''' </summary>
        Friend Function LoadFromDatabase() As Boolean
            If String.IsNullOrEmpty(Connection.DbFormatLoadQuery) Then Return True
            Dim tableFormat As String = Nothing
            If Not DbLoader.LoadTableFormat(Connection, QueryObject, tableFormat) Then Return False
            If Not String.IsNullOrEmpty(tableFormat) Then
                DbTableFormat.SaveFormatXML(Workbook, ObjectSaveKey, tableFormat)
                SavedInWB = True
            End If

            Return True
        End Function

        ''' <summary>
        ''' With no save query this succeeds without changing SavedInDB. Otherwise Nothing is sent
        ''' as the format, and SavedInDB is set False only if the call succeeds.
        ''' </summary>
        Friend Function ClearInDatabase() As Boolean
            If String.IsNullOrEmpty(Connection.DbFormatSaveQuery) Then Return True
            If Not DbLoader.SaveTableFormat(Connection, QueryObject, Nothing) Then Return False
            SavedInDB = False
            Return True
        End Function

        ''' <summary>
        ''' Column translation is undone before saving so the format is stored against untranslated
        ''' columns, then reapplied. Screen updating is switched off only if it was on, and restored
        ''' to its prior state even when saving throws.
        ''' </summary>
        Friend Sub SaveInWorkbook()
            If _ListObject Is Nothing Then Exit Sub
            With _ListObject.Application
                Dim screenUpdating As Boolean = .ScreenUpdating
                If screenUpdating Then _ListObject.Application.ScreenUpdatingLogged("DbTableFormatInfo.SaveInWorkbook", False)
                Try
                    DbColumnTranslation.RestoreTranslatedColumns(Me.sd)
                    Galtario.ExcelFormats.ExcelTableFormat.SaveFormat(sd.ListObject, sd.ObjectSaveKey, "SaveToDB_Data", False, True, sd.CanHasValidation)
                    DbColumnTranslation.TranslateColumns(Me.sd)
                Finally
                    _ListObject.Application.ScreenUpdatingLogged("DbTableFormatInfo.SaveInWorkbook", screenUpdating)
                End Try
            End With
            SavedInWB = True
        End Sub

        ''' <summary>
        ''' Runs only for entries with both a stored format and a table. Unlike SaveInWorkbook, it
        ''' always turns screen updating back on afterwards rather than restoring the prior state.
        ''' </summary>
        Friend Sub LoadFromWorkbook()
            If Not SavedInWB Or _ListObject Is Nothing Then Exit Sub
            With _ListObject.Application
                _ListObject.Application.ScreenUpdatingLogged("DbTableFormatInfo.LoadFromWorkbook", False)
                Try
                    DbColumnTranslation.RestoreTranslatedColumns(Me.sd)
                    Galtario.ExcelFormats.ExcelTableFormat.LoadFormat(sd.ListObject, sd.ObjectSaveKey, "SaveToDB_Data", False, True, Nothing)
                    DbColumnTranslation.TranslateColumns(Me.sd)
                Finally
                    _ListObject.Application.ScreenUpdatingLogged("DbTableFormatInfo.LoadFromWorkbook", True)
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Works for sheetless entries too, since it needs only the workbook and save key.
        ''' </summary>
        Friend Sub ClearInWorkbook()

            If Not SavedInWB Then Exit Sub

            Galtario.ExcelFormats.ExcelTableFormat.ClearFormat(Workbook, ObjectSaveKey, "SaveToDB_Data")
            SavedInWB = False
        End Sub

        ''' <summary>
        ''' Clears formats over the whole table range and replaces its validation with an input-only
        ''' rule, which restricts no values.
        ''' </summary>
        Friend Sub ClearTableFormat()
            If _ListObject IsNot Nothing Then
                With _ListObject.Application
                    _ListObject.Application.ScreenUpdatingLogged("DbTableFormatInfo.ClearTableFormat", False)
                    Try
                        _ListObject.Range.ClearFormats()
                        With _ListObject.Range.Validation
                            .Delete()
                            .Add(Type:=XlDVType.xlValidateInputOnly, AlertStyle:=XlDVAlertStyle.xlValidAlertStop, Operator:=XlFormatConditionOperator.xlBetween)
                            .IgnoreBlank = True
                            .InCellDropdown = True
                            .ShowInput = True
                            .ShowError = True
                        End With
                    Finally
                        _ListObject.Application.ScreenUpdatingLogged("DbTableFormatInfo.ClearTableFormat", True)
                    End Try
                End With
            End If
        End Sub

        ''' <summary>
        ''' Resolves the DbListObject for the table again instead of using sd, then loads the
        ''' default format into it.
        ''' </summary>
        Friend Sub ApplyDefaultFormat()
            If _ListObject Is Nothing Then Exit Sub

            With _ListObject.Application
                _ListObject.Application.ScreenUpdatingLogged("DbTableFormatInfo.ApplyDefaultFormat", False)
                Try
                    Dim ls = DbListObjects.GetDbListObject(_ListObject)
                    DbTableFormat.LoadDefaultFormat(ls)
                Finally
                    _ListObject.Application.ScreenUpdatingLogged("DbTableFormatInfo.ApplyDefaultFormat", True)
                End Try
            End With
        End Sub

    End Class
End Namespace
