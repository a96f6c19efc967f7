Imports Galtario.Data

Namespace SaveToDB
''' <summary>
''' The add-in's access to the data layer: metadata, value lists, data and table formats of a
''' connected object through Galtario.Data.DataLoader. The outcome of the last call is in
''' LastStatus and LastMessage; object information loaded once is kept until ClearCache.
''' </summary>
Friend NotInheritable Class DbLoader
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Caption for ShowLastMessage; it can be set.
    ''' </summary>
    Friend Shared Property ErrorDialogCaption As String = "SaveToDB Error"

    ''' <summary>
    ''' Object information as loaded from the database, kept per connection, query list and object.
    ''' </summary>
    Private Class CachedObject
        ''' <summary>
        ''' The fields are read-only references; their contents are filled once by the loader and
        ''' then only read and copied.
        ''' </summary>
        Friend ReadOnly Info As New DbObjectInfo()
        Friend ReadOnly Fields As New List(Of DbFieldInfo)
        Friend ReadOnly Parameters As New List(Of DbParameterInfo)
        Friend ReadOnly Handlers As New List(Of DbHandlerInfo)
    End Class
    ''' <summary>
    ''' Keys are "server|queryList|queryObject", compared without regard to case, and kept until
    ''' ClearCache.
    ''' </summary>
    Private Shared ReadOnly Cache As New Dictionary(Of String, CachedObject)(StringComparer.OrdinalIgnoreCase)

    Friend Shared ReadOnly Property LastStatus As DbExecuteStatus
        Get
            ' Both properties pass through DbLastExecuteStatus, so they reflect whatever call last
            ' updated it, not only calls made from this class.
            Return DbLastExecuteStatus.LastStatus
        End Get
    End Property

    Friend Shared ReadOnly Property LastMessage As String
        Get
            Return DbLastExecuteStatus.LastMessage
        End Get
    End Property

    Friend Shared Sub ShowLastMessage()
        MsgBox(LastMessage, MsgBoxStyle.Exclamation, ErrorDialogCaption)
    End Sub

    Friend Shared Sub ClearCache()
        ' After this, the next LoadObjectInformation for each object goes back to the database.
        Cache.Clear()
    End Sub

    Private Shared Function GetLoader(ByVal connection As DbObjectConnection, ByVal dataLanguage As String) As DataLoader
        Return DataLoader.GetDataLoader(connection, DbObjectFactory.GetObjectFactory, dataLanguage)
    End Function

    Private Shared Function GetLoader(ByVal ci As DbConnectedObjectInfo) As DataLoader
        Dim loader As DataLoader = GetLoader(ci.Connection, ci.DbWorkbook.DataLanguage)
        ' Only this overload applies KeepConnectionOpened; loaders built from a bare connection
        ' keep their own setting.
        loader.KeepConnectionOpened = DbApp.KeepConnectionOpened
        Return loader
    End Function

    ''' <summary>
    ''' Loads the object information, fields, parameters and handlers of the object from the
    ''' database and keeps them in the workbook.
    ''' </summary>
    Friend Shared Function LoadObjectInformation(ByVal ci As DbConnectedObjectInfo) As Boolean
        ' Objects that are not database objects skip loading and report success.
        If ci.ObjectType.IsDbObject Then
            ' For example, server key "S1", query list "L" and object "dbo.t" give the key
            ' "S1|L|dbo.t".
            Dim key As String = ci.Connection.ServerDatabaseKey & "|" & ci.QueryList & "|" & ci.QueryObject
            Dim cached As CachedObject = Nothing
            If Not Cache.TryGetValue(key, cached) Then
                cached = New CachedObject()
                ' The cached info starts as a copy of ci, and LoadObjectInfo then fills it in.
                cached.Info.CopyFromObjectInfo(ci)
                Dim loader As DataLoader = GetLoader(ci)
                ' The framework's translation and value query objects, if any (their absence does not stop the load).
                loader.LoadObjectTranslation()
                loader.LoadColumnTranslation()
                loader.LoadValueQueryObject()
                ' OrElse stops at the first failed load and returns False. Nothing is cached, so
                ' the next call tries again, and ci is left untouched because copying comes later.
                If Not loader.LoadObjectInfo(ci.QueryList, ci.ObjectSchema, ci.ObjectName, cached.Info) _
                    OrElse Not loader.LoadFields(ci.ObjectSchema, ci.ObjectName, ci.ObjectCode, ci.ObjectType, cached.Fields) _
                    OrElse Not loader.LoadParameters(ci.ObjectSchema, ci.ObjectName, ci.ObjectCode, ci.ObjectType, cached.Parameters) _
                    OrElse Not loader.LoadHandlers(ci.ObjectSchema, ci.ObjectName, cached.Handlers) Then Return False
                ' The entry is cached only after all four loads succeed.
                Cache(key) = cached
            End If
            ci.CopyFromObjectInfo(cached.Info)
            ' The loaders give one edit procedure type: each procedure set takes it, a routine given as SQL text
            ' is code (as DbSaver.LoadDbListObjects reads workbooks without the three types).
            For Each p In {Tuple.Create(ci.InsertProcedure, ci.InsertProcedureType), Tuple.Create(ci.UpdateProcedure, ci.UpdateProcedureType), Tuple.Create(ci.DeleteProcedure, ci.DeleteProcedureType)}
                ' A procedure that is set takes the object's EditProcedureType; an empty procedure
                ' clears the type to Nothing.
                p.Item2.TypeName = If(String.IsNullOrEmpty(p.Item1), Nothing, ci.EditProcedureType)
                If p.Item2.IsDbRoutine AndAlso DbSqlParser.IsSqlCode(p.Item1) Then p.Item2.TypeName = "CODE"
            Next
            ci.FieldsLoaded = True
            ci.ParametersLoaded = True
            ci.HandlersLoaded = True
            ' Each field, parameter and handler is copied with ConnectionInfo pointing at ci.
            ' Cached objects are never handed out, so workbooks that share a cache entry do not
            ' share these objects.
            ci.Fields.Clear()
            For Each field As DbFieldInfo In cached.Fields
                Dim copy As New DbFieldInfo()
                copy.CopyFrom(field)
                copy.ConnectionInfo = ci
                ci.Fields.Add(copy)
            Next
            ci.Parameters.Clear()
            For Each parameter As DbParameterInfo In cached.Parameters
                Dim copy As New DbParameterInfo()
                copy.CopyFrom(parameter)
                copy.ConnectionInfo = ci
                ci.Parameters.Add(copy)
            Next
            ci.Handlers.Clear()
            For Each handler As DbHandlerInfo In cached.Handlers
                Dim copy As New DbHandlerInfo()
                copy.CopyFrom(handler)
                copy.ConnectionInfo = ci
                ci.Handlers.Add(copy)
            Next
            ci.HasLoadedMetaData = True
            ' The freshly loaded metadata is also stored in the workbook.
            DbSaver.SaveFields(ci.Workbook, ci.Connection, ci.ObjectSchema, ci.ObjectName, ci.Fields)
            DbSaver.SaveParameters(ci.Workbook, ci.Connection, ci.ObjectSchema, ci.ObjectName, ci.Parameters)
            ci.SaveHandlers()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Loads the value lists of the object's parameters and fields that have a value query;
    ''' lists already held are loaded again only when forced.
    ''' </summary>
    Friend Shared Function LoadValues(ByVal ci As DbConnectedObjectInfo, ByVal force As Boolean) As Boolean
        Dim result As Boolean = True
        ' Parameters come first, then fields; items without a value query are skipped.
        For Each field As DbFieldBaseInfo In ci.Parameters.Cast(Of DbFieldBaseInfo)().Concat(ci.Fields)
            If Not field.HasValueQuery Then Continue For
            ' The load is written first so every field is still loaded after a failure; the result
            ' is False if any load failed.
            result = LoadFieldValues(ci, field, force) AndAlso result
        Next
        Return result
    End Function

    Friend Shared Function LoadFieldValues(ByVal ci As DbConnectedObjectInfo, ByVal field As DbFieldBaseInfo, ByVal force As Boolean) As Boolean
        ' Without force, a field that already holds values is left as it is.
        If Not force AndAlso field.HasValues() Then Return True
        Dim valueQueryObject As DbConnectedObjectInfo = field.ValueQueryConnectedObject
        ' A field with no connected value query object counts as success.
        If valueQueryObject Is Nothing Then Return True
        ' The command text is prepared before the loader of the value query object runs it.
        field.PrepareValueQueryCommandText()
        Return GetLoader(valueQueryObject).LoadFieldValues(field, valueQueryObject.CommandText)
    End Function

    Friend Shared Function LoadDataToArray(ByVal ci As DbConnectedObjectInfo, ByRef values As Object(,)) As Boolean
        Return GetLoader(ci).LoadDataToArray(ci.CommandText, ci.ObjectType, values)
    End Function

    Friend Shared Function LoadDataToDataTable(ByVal ci As DbConnectedObjectInfo, ByVal dt As DataTable) As Boolean
        Return GetLoader(ci).LoadDataToDataTable(ci.CommandText, dt)
    End Function

    ''' <summary>
    ''' Runs the object's command and hands the reader to the action.
    ''' </summary>
    Friend Shared Function LoadDataByAction(ByVal ci As DbConnectedObjectInfo, ByVal action As Action(Of IDataReader)) As Boolean
        ' Runs without DataLoader, straight through DbSqlConnect with the connection's provider
        ' and connection string. The reader reaches the action through DbDataReaderByAction.
        Return DbSqlConnect.DbExecuteReader(ci.Connection.DatabaseProvider, ci.Connection.DatabaseConnectionString, ci.CommandText,
                                            AddressOf DbDataReaders.DbDataReaderByAction, action)
    End Function

    Friend Shared Function ExecuteNonQuery(ByVal connection As DbObjectConnection, ByVal query As String, ByVal infoMessageHandler As EventHandler(Of DbInfoMessageEventArgs)) As Boolean
        ' No data language is passed for plain commands.
        Return GetLoader(connection, Nothing).ExecuteNonQuery(query, infoMessageHandler)
    End Function

    Friend Shared Function ExecuteBatchCommands(ByVal connection As DbObjectConnection, ByVal batchCommands As IList(Of DbBatchCommand)) As Boolean
        ' Also runs without DataLoader, straight through DbSqlConnect.
        Return DbSqlConnect.DbExecuteBatchCommands(connection.DatabaseProvider, connection.DatabaseConnectionString, batchCommands)
    End Function

    Friend Shared Function LoadObjects(Of T As IDbObjectInfo)(ByVal connection As DbObjectConnection, ByVal queryList As String, ByVal list As ICollection(Of T), ByVal dataLanguage As String) As Boolean
        ' Fills the given collection from the query list, using the given data language.
        Return GetLoader(connection, dataLanguage).LoadObjects(queryList, list)
    End Function

    Friend Shared Sub LoadOAuthProviders()
        Galtario.Data.WebAuth.WebAuthClient.GetOAuthProviders()
    End Sub

    Private Shared Sub SplitQueryObject(ByVal queryObject As String, ByRef schema As String, ByRef name As String)
        ' A temporary DbObjectInfo splits the query object through SetQueryObject and returns its
        ' schema and name.
        Dim info As New DbObjectInfo()
        info.SetQueryObject(queryObject)
        schema = info.ObjectSchema
        name = info.ObjectName
    End Sub

    Friend Shared Function LoadTableFormatLoadQuery(ByVal connection As DbObjectConnection) As Boolean
        Return GetLoader(connection, Nothing).LoadTableFormatLoadQuery()
    End Function

    Friend Shared Function LoadTableFormatSaveQuery(ByVal connection As DbObjectConnection) As Boolean
        Return GetLoader(connection, Nothing).LoadTableFormatSaveQuery()
    End Function

    Friend Shared Function LoadObjectsWithTableFormats(ByVal connection As DbObjectConnection, ByVal objectList As ICollection(Of String)) As Boolean
        Return GetLoader(connection, Nothing).LoadObjectsWithTableFormats(objectList)
    End Function

    Friend Shared Function LoadTableFormat(ByVal connection As DbObjectConnection, ByVal queryObject As String, ByRef format As String) As Boolean
        Dim schema As String = Nothing, name As String = Nothing
        SplitQueryObject(queryObject, schema, name)
        ' The format is returned through the ByRef parameter; the Boolean tells whether the load
        ' succeeded.
        Return GetLoader(connection, Nothing).LoadTableFormat(schema, name, format)
    End Function

    Friend Shared Function SaveTableFormat(ByVal connection As DbObjectConnection, ByVal queryObject As String, ByVal format As String) As Boolean
        Dim schema As String = Nothing, name As String = Nothing
        SplitQueryObject(queryObject, schema, name)
        ' The format comes as SQL literal text (quotes doubled); the data layer quotes values itself.
        Return GetLoader(connection, Nothing).SaveTableFormat(schema, name, format?.Replace("''", "'"))
    End Function

End Class
End Namespace
