Imports Galtario.Core
Imports Galtario.Data

''' <summary>
''' Shared-only facade: every call builds a fresh DataLoader from the connection, and results and
''' errors are reported through DbLastExecuteStatus.
''' </summary>
Friend NotInheritable Class DbLoader

	''' <summary>ADO.NET Data loader and manager of current connection</summary>
	Friend Shared Property Factory As IDbObjectFactory = DbObjectFactoryDefault.GetObjectFactory

	''' <summary>
	''' Private so the class cannot be instantiated; all members are shared.
	''' </summary>
	Private Sub New()
	End Sub

	''' <summary>Show the last message of DbCommand execution caused by DataLoader</summary>
	''' <param name="title">MsgBox title</param>
	Friend Shared Sub ShowLastMessage(ByVal title As String)
		' The status is shared, so this reports whichever DataLoader operation ran last. Nothing
		' is shown when it is OK.
		If LastStatus() <> DbExecuteStatus.OK Then
			MsgBox(LastMessage(), MsgBoxStyle.Exclamation, title)
		End If
	End Sub

	''' <summary>Last massage of operations in DataLoader</summary>
	Friend Shared Function LastMessage() As String
		Return DbLastExecuteStatus.LastMessage
	End Function

	''' <summary>Last execute status of DataLoader</summary>
	Friend Shared Function LastStatus() As DbExecuteStatus
		Return DbLastExecuteStatus.LastStatus
	End Function

	''' <summary>Current directory of the executable</summary>
	Friend Shared ReadOnly Property ExecutablePath As String
		Get
			Return DbSqlConnect.ExecutablePath
		End Get
	End Property

	''' <summary>Create DataLoader and execute the commands</summary>
	Friend Shared Function ExecuteNonQuery(ByVal connection As DbObjectConnection, ByVal commandText As String, ByVal infoMessageHandler As EventHandler(Of DbInfoMessageEventArgs)) As Boolean
		' No data language is passed here; only the query-list and object loads pass one.
		With DataLoader.GetDataLoader(connection, Factory, Nothing)
			Return .ExecuteNonQuery(commandText, infoMessageHandler)
		End With
	End Function

	''' <summary>Create DataLoader and load the query lists info</summary>
	''' <param name="queryList">DbQueryListInfo list that doesn't contain initial value</param>
	Friend Shared Function LoadQueryLists(Of T As IDbQueryListInfo)(ByVal connection As DbObjectConnection, ByVal queryList As ICollection(Of T), ByVal dataLanguage As String) As Boolean
		With DataLoader.GetDataLoader(connection, Factory, dataLanguage)
			Return .LoadQueryLists(queryList)
		End With
	End Function

	''' <summary>Create DataLoader and load the objects</summary>
	Friend Shared Function LoadObjects(Of T As IDbObjectInfo)(ByVal connection As DbObjectConnection, ByVal queryList As String, ByVal objectList As ICollection(Of T), ByVal dataLanguage As String) As Boolean
		With DataLoader.GetDataLoader(connection, Factory, dataLanguage)
			If Not .LoadObjects(queryList, objectList) Then
				Return False
			End If
			Return True
		End With
	End Function

	''' <summary>Create DataLoader and load the object info of a specific table</summary>
	Friend Shared Function LoadObjects(Of T As IDbObjectInfo)(ByVal connection As DbObjectConnection, ByVal queryList As String, ByVal objectList As ICollection(Of T), ByVal dataLanguage As String, ByVal schema As String, ByVal name As String) As Boolean
		With DataLoader.GetDataLoader(connection, Factory, dataLanguage)
			' The instance comes from Factory and is cast to T below, so the factory's object info
			' type must be assignable to T or the cast throws.
			Dim objectInfo As IDbObjectInfo = Factory.CreateObjectInfo()
			If Not .LoadObjectInfo(queryList, schema, name, objectInfo) Then
				Return False
			End If
			' Cleared only after a successful load; on failure the caller's list keeps its old
			' contents.
			objectList.Clear()
			' An empty ObjectName means nothing was found: the list stays empty and the method
			' still returns True.
			If Not String.IsNullOrEmpty(objectInfo.ObjectName) Then
				objectList.Add(CType(objectInfo, T))
			End If
			Return True
		End With
	End Function

	''' <summary>Create DataLoader and test an ADO.NET connection</summary>
	''' <param name="force">Rebuild ConnectionString, don't use CacheInfo</param>
	''' <returns>DbExecuteStatus value</returns>
	Friend Shared Function TestConnection(ByVal connection As DbObjectConnection, ByVal force As Boolean, ByVal connectionTimeout As Integer) As DbExecuteStatus
		With DataLoader.GetDataLoader(connection, Factory, Nothing)
			Return .TestConnection(force, connectionTimeout)
		End With
	End Function

	''' <summary>Create DataLoader and retrieve a list of database names</summary>
	Friend Shared Function LoadDatabases(ByVal connection As DbObjectConnection, ByVal databaseList As IList(Of String)) As Boolean
		With DataLoader.GetDataLoader(connection, Factory, Nothing)
			Return .LoadDatabases(databaseList)
		End With
	End Function

	''' <summary>Create DataLoader and load a list of schema names</summary>
	Friend Shared Function LoadSchemas(ByVal connection As DbObjectConnection, ByVal schemaList As IList(Of String)) As Boolean
		With DataLoader.GetDataLoader(connection, Factory, Nothing)
			Return .LoadSchemas(schemaList)
		End With
	End Function

	''' <summary>Create DataLoader and get the query that retrieves the list of table, field and parameter names</summary>
	''' <param name="query">String that receives the query</param>
	Friend Shared Function GetQueryForObjectTranslation(ByVal connection As DbObjectConnection, ByRef query As String) As Boolean
		With DataLoader.GetDataLoader(connection, Factory, Nothing)
			Return .GetQueryForObjectTranslation(query)
		End With
	End Function

	''' <summary>Create DataLoader and load field's info of the specific object</summary>
	Friend Shared Function LoadFields(Of T As IDbFieldInfo)(ByVal connection As DbObjectConnection, ByVal schema As String, ByVal name As String, ByVal code As String, ByVal objectType As DbObjectType, ByVal fields As ICollection(Of T)) As Boolean
		' Uses the default factory, not the Factory property, so replacing Factory does not change
		' how fields are loaded.
		With DataLoader.GetDataLoader(connection, DbObjectFactoryDefault.GetObjectFactory, Nothing)
			If Not .LoadFields(schema, name, code, objectType, fields) Then
				Return False
			End If
			Dim isFieldInfo As Boolean = False
			' Only the first item's type decides. If it is a DbFieldInfo, every later item is cast
			' without a check; otherwise the loop stops at once. An empty list does nothing.
			For Each item In fields
				If isFieldInfo OrElse TypeOf item Is DbFieldInfo Then
					isFieldInfo = True
					' Each field keeps a reference to the connection it was loaded from.
					DirectCast(CObj(item), DbFieldInfo).Connection = connection
				Else
					Exit For
				End If
			Next
			Return True
		End With
	End Function
End Class
