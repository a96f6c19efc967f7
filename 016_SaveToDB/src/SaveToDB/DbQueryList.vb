' Keeps a per-workbook, case-insensitive cache of the database objects that belong to a named
' query list on a given server and database, keyed by each object's server-formatted query name.
' GetObjectList fills the cache lazily from the copy saved in the workbook. ReloadQueryList
' instead loads the list from the database, saves it into the workbook and then rebuilds the cache
' through ReloadObjectList. GetObjectInfo looks up a single object through that cache.
Imports SaveToDB.AppLibrary
Imports Microsoft.Office.Interop.Excel
Imports Galtario.Data
Imports System.Globalization

Namespace SaveToDB
    Friend NotInheritable Class DbQueryList
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Builds the cache key from the server type, server, database and list name joined by
        ''' single spaces, so the same list name on another database gets its own entry.
        ''' </summary>
        Private Shared Function DataKey(ByVal connection As DbObjectConnection, ByVal queryList As String) As String
            Return String.Format(CultureInfo.InvariantCulture, "{0} {1} {2} {3}", _
                connection.Provider.Server.ServerType, connection.Server, connection.Database, queryList)
        End Function

        Friend Shared Sub ReloadQueryList(ByVal wb As Workbook, _
                ByVal connection As DbObjectConnection, ByVal queryList As String)
            Dim db As DbWorkbook = DbApplication.GetDbWorkbook(wb)
            Dim list As New List(Of DbObjectInfo)
            ' Objects are loaded in the workbook's data language; on failure the loader's last
            ' message is shown and neither the workbook nor the cache is changed.
            If Not DbLoader.LoadObjects(connection, queryList, list, db.DataLanguage) Then
                DbLoader.ShowLastMessage()
                Exit Sub
            End If

            ' The list is saved to the workbook first, so a later lazy load reads the same data,
            ' and then the cache is rebuilt from the loaded list.
            DbSaver.SaveObjects(wb, connection, queryList, list)
            ReloadObjectList(wb, connection, queryList, list)
        End Sub

        ''' <summary>
        ''' Returns True with the cached list, or registers a new empty list under the key and
        ''' returns False so the caller knows to fill it; because the list is registered before
        ''' filling, later calls find it even if it stays empty.
        ''' </summary>
        Private Shared Function GetBaseList(ByVal wb As Workbook, _
                ByVal connection As DbObjectConnection, ByVal queryList As String, _
                ByRef list As SortedList(Of String, DbObjectInfo)) As Boolean
            Dim db As DbWorkbook = DbApplication.GetDbWorkbook(wb)
            Dim key As String = DataKey(connection, queryList)
            If db.DbQueryLists.TryGetValue(key, list) Then
                Return True
            Else
                list = New SortedList(Of String, DbObjectInfo)(StringComparer.OrdinalIgnoreCase)
                db.DbQueryLists.Add(key, list)
                Return False
            End If
        End Function

        Friend Shared Sub ReloadObjectList(ByVal wb As Workbook, _
                ByVal connection As DbObjectConnection, ByVal queryList As String, _
                ByVal objectList As ICollection)
            Dim list As SortedList(Of String, DbObjectInfo) = Nothing
            ' An existing list is cleared in place rather than replaced, so the instance held in
            ' the cache stays the same.
            If GetBaseList(wb, connection, queryList, list) Then list.Clear()

            Dim info As DbObjectInfo
            Dim queryObject As String
            Dim serverInfo As DbServer = connection.Provider.Server
            For Each info In objectList
                queryObject = serverInfo.GetQueryObject(info.ObjectSchema, info.ObjectName)
                ' Indexer assignment, so an object whose query name repeats (ignoring case)
                ' overwrites the earlier one.
                list(queryObject) = info
            Next
        End Sub

        Friend Shared Function GetObjectList(ByVal wb As Workbook, _
                ByVal connection As DbObjectConnection, ByVal queryList As String) As SortedList(Of String, DbObjectInfo)
            Dim list As SortedList(Of String, DbObjectInfo) = Nothing
            ' Only a newly created list is filled from the workbook's saved data; a cached list,
            ' even an empty one, is returned unchanged.
            If Not GetBaseList(wb, connection, queryList, list) Then
                Dim listData As New List(Of DbObjectInfo)
                DbSaver.LoadObjects(wb, connection, queryList, listData)

                Dim queryObject As String
                Dim serverInfo As DbServer = connection.Provider.Server
                For iIndex As Integer = 0 To listData.Count - 1
                    queryObject = serverInfo.GetQueryObject( _
                        listData(iIndex).ObjectSchema, listData(iIndex).ObjectName)
                    ' Objects whose server query name is empty are skipped.
                    If Not String.IsNullOrEmpty(queryObject) Then list(queryObject) = listData(iIndex)
                Next
            End If
            Return list
        End Function

        Friend Shared Function GetObjectInfo(ByVal wb As Workbook, ByVal connection As DbObjectConnection, _
                ByVal queryList As String, ByVal queryObject As String) As DbObjectInfo
            ' An empty or Nothing name returns Nothing without touching the cache.
            If String.IsNullOrEmpty(queryObject) Then Return Nothing
            Dim list As SortedList(Of String, DbObjectInfo) = GetObjectList(wb, connection, queryList)
            Dim objectInfo As DbObjectInfo = Nothing
            ' The lookup ignores case, and Nothing is returned when the object is not in the list.
            list.TryGetValue(queryObject, objectInfo)
            Return objectInfo
        End Function
    End Class
End Namespace
