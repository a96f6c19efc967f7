Imports System.IO
Imports System.Data.Common
Imports System.Data.SqlServerCe
Imports MySql.Data.MySqlClient

Namespace Galtario.Data
''' <summary>
''' Loads metadata through DbSqlConnect using this connection's provider and connection string.
''' Success is judged from DbLastExecuteStatus, and most loaders treat an SQL error as a cue to
''' retry with plain queries that use no translation or value query.
''' </summary>
Public Class DbDataLoader
    Inherits DataLoader

    ''' <summary>
    ''' Friend, so instances can only be created inside this assembly.
    ''' </summary>
    Friend Sub New()
    End Sub

    ''' <summary>
    ''' Gets or sets whether or not to keep a connection opened.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public Overrides Property KeepConnectionOpened As Boolean
        Get
            ' The setting is stored on DbSqlConnect, not on this loader.
            Return DbSqlConnect.KeepConnectionOpened
        End Get
        Set(value As Boolean)
            DbSqlConnect.KeepConnectionOpened = value
        End Set
    End Property

    ''' <summary>
    ''' Executes the non query.
    ''' </summary>
    ''' <param name="commandText">The command text.</param>
    ''' <returns></returns>
    Public Overrides Function ExecuteNonQuery(ByVal commandText As String, ByVal infoMessageHandler As EventHandler(Of DbInfoMessageEventArgs)) As Boolean
        DbSqlConnect.DbExecute(Of Object)(Connection.DatabaseProvider, Connection.DatabaseConnectionString, commandText, Nothing, Nothing, Nothing, infoMessageHandler, Connection.Encrypt, Connection.Trust)
        ' The result comes from the last status that DbExecute recorded, so this depends on
        ' DbExecute updating that status on every run.
        Return DbLastExecuteStatus.LastStatus = DbExecuteStatus.Ok
    End Function

    ''' <summary>
    ''' Loads the data to array.
    ''' </summary>
    ''' <param name="commandText">The command text.</param>
    ''' <param name="dataArray">The data array.</param>
    ''' <returns></returns>
    Public Overrides Function LoadDataToArray(ByVal commandText As String, ByRef dataArray As Object(,)) As Boolean
        If commandText Is Nothing Then Throw New ArgumentNullException("commandText")
        ' The array must be non-null even though it is replaced; on failure it is left as passed
        ' in.
        If dataArray Is Nothing Then Throw New ArgumentNullException("dataArray")

        ' If the command is to get data from web
        If commandText.StartsWith("http", StringComparison.OrdinalIgnoreCase) Then
            Dim loader As DataLoader = New HttpLoader
            Return loader.LoadDataToArray(commandText, dataArray)
        End If

        Dim context As Object = Nothing
        If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, commandText, AddressOf DbDataReaders.DbDataReaderToArrayWithRowNumbers, context) Then
            Return False
        End If

        ' Only reached after a successful read, with the context filled by the row-number array
        ' reader.
        dataArray = DirectCast(context, Object(,))
        Return True

    End Function

    ''' <summary>
    ''' Loads the data to data table.
    ''' </summary>
    ''' <param name="commandText">The command text.</param>
    ''' <param name="dt">The dt.</param>
    Public Overrides Function LoadDataToDataTable(ByVal commandText As String, ByVal dt As System.Data.DataTable) As Boolean
        If commandText Is Nothing Then Throw New ArgumentNullException("commandText")
        If dt Is Nothing Then Throw New ArgumentNullException("dt")

        ' If the command is to get data from web
        If commandText.StartsWith("http", StringComparison.OrdinalIgnoreCase) Then
            Dim loader As DataLoader = New HttpLoader
            Return loader.LoadDataToDataTable(commandText, dt)
        End If

        ' The table is filled in place by the reader callback.
        Return DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, commandText, AddressOf DbDataReaders.DbDataReaderToDataTable, dt)
    End Function

    ''' <summary>
    ''' Loads the list of query lists.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="queryList">The List of query list.</param>
    Public Overrides Function LoadQueryLists(Of T As IDbQueryListInfo)(ByVal queryList As ICollection(Of T)) As Boolean

        ' load object translations in advance since we need to know object type
        ' but we don't want to stop just because object translation load failed
        LoadObjectTranslation()

        ' An empty query means no query list is configured, and the collection is left untouched.
        Dim query As String = DbConfigQuery.GetQueryForQueryList(Connection, ObjectTranslationObject, DataLanguage)
        If String.IsNullOrEmpty(query) Then Return True

        ' The collection is cast to the non-generic IList by the callback, so it must implement
        ' IList as well as ICollection(Of T).
        If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf ExecuteDataReaderQueryList, queryList) Then
            If DbLastExecuteStatus.LastStatus = DbExecuteStatus.SqlError Then

                ' try again with the original SQL
                query = DbConfigQuery.GetQueryForQueryList(Connection, Nothing, Nothing)
                ' The retry uses the query with no object translation or language.
                If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf ExecuteDataReaderQueryList, queryList) Then
                    ' A second SQL error is tolerated and the method still returns True; only a
                    ' failure of another kind returns False.
                    If DbLastExecuteStatus.LastStatus <> DbExecuteStatus.SqlError Then Return False
                End If
            Else
                Return False
            End If
        End If

        Return True
    End Function
    ''' <summary>
    ''' Objects the data reader execution objects.
    ''' </summary>
    ''' <param name="reader">The reader.</param>
    ''' <param name="context">The context.</param>
    ''' <remarks></remarks>
    Private Sub ExecuteDataReaderQueryList(ByVal reader As DbDataReader, ByRef context As Object)
        ' Throws InvalidCastException if the collection does not implement IList.
        Dim infoList As IList = CType(context, IList)
        While reader.Read()
            Dim info As IDbQueryListInfo = Factory.CreateQueryListInfo
            With reader
                ' Columns: 0 schema, 1 name, 2 translated name.
                info.ObjectSchema = .GetConfigString(0)
                info.ObjectName = .GetConfigString(1)
                info.TranslatedName = .GetConfigString(2)
            End With
            infoList.Add(info)
        End While
    End Sub

    ''' <summary>
    ''' Loads the objects.
    ''' </summary>
    ''' <param name="objectList">The list.</param>
    ''' <returns></returns>
    Public Overrides Function LoadObjects(Of T As IDbObjectInfo)(ByVal queryList As String, ByVal objectList As ICollection(Of T)) As Boolean

        ' get object translation from server
        Dim objectTranslationQuery As String = Nothing
        ' An SQL error while getting the translation query is tolerated; the query is then built
        ' from whatever objectTranslationQuery holds.
        If Not DbConfigQuery.GetQueryForObjectTranslation(Connection, objectTranslationQuery) AndAlso DbLastExecuteStatus.LastStatus <> DbExecuteStatus.SqlError Then Return False

        ' This uses the translation query just fetched, not the cached ObjectTranslationObject.
        Dim query As String = DbConfigQuery.GetObjects(Connection, queryList, objectTranslationQuery, DataLanguage)
        If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf ExecuteDataReaderObjects, objectList) Then
            If DbLastExecuteStatus.LastStatus = DbExecuteStatus.SqlError Then

                ' try again without using object translation from server
                query = DbConfigQuery.GetObjects(Connection, queryList, Nothing, Nothing)
                If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf ExecuteDataReaderObjects, objectList) Then
                    ' As in LoadQueryLists, a second SQL error still counts as success.
                    If DbLastExecuteStatus.LastStatus <> DbExecuteStatus.SqlError Then Return False
                End If
            Else
                Return False
            End If
        End If

        Return True
    End Function
    ''' <summary>
    ''' Objects the data reader execution objects.
    ''' </summary>
    ''' <param name="reader">The reader.</param>
    ''' <param name="context">The context.</param>
    ''' <remarks></remarks>
    Private Sub ExecuteDataReaderObjects(ByVal reader As DbDataReader, ByRef context As Object)
        Dim infoList As IList = CType(context, IList)
        While reader.Read()
            Dim info As IDbObjectInfo = Factory.CreateObjectInfo
            ReadObjectMetaInfo(reader, info)
            infoList.Add(info)
        End While
    End Sub

    ''' <summary>
    ''' Loads object info.
    ''' </summary>
    ''' <param name="schema">The schema.</param>
    ''' <param name="name">The name.</param>
    ''' <param name="objectInfo">The info.</param>
    ''' <returns></returns>
    Public Overrides Function LoadObjectInfo(ByVal queryList As String, ByVal schema As String, ByVal name As String, ByVal objectInfo As IDbObjectInfo) As Boolean
        Dim query As String = DbConfigQuery.GetObjectMetaInfo(Connection, queryList, ObjectTranslationObject, DataLanguage, schema, name)
        ' On success with no row, objectInfo stays unchanged and the method still returns True.
        If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf ExecuteDataReaderObjectMetaInfo, objectInfo) Then
            If DbLastExecuteStatus.LastStatus = DbExecuteStatus.SqlError Then

                ' try again with the original SQL
                query = DbConfigQuery.GetObjectMetaInfo(Connection, queryList, Nothing, Nothing, schema, name)
                If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf ExecuteDataReaderObjectMetaInfo, objectInfo) Then
                    If DbLastExecuteStatus.LastStatus <> DbExecuteStatus.SqlError Then Return False
                End If
            Else
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Property selects the reader execute meta info.
    ''' </summary>
    ''' <param name="reader">The reader.</param>
    ''' <param name="context">The context.</param>
    ''' <remarks></remarks>
    Private Sub ExecuteDataReaderObjectMetaInfo(ByVal reader As DbDataReader, ByRef context As Object)
        Dim info As IDbObjectInfo = CType(context, IDbObjectInfo)
        ' Only the first row is read; any further rows are ignored.
        If reader.Read = False Then Return
        ReadObjectMetaInfo(reader, info)
    End Sub

    ''' <summary>
    ''' Reads object meta info from the specified reader.
    ''' </summary>
    ''' <param name="reader">The reader.</param>
    ''' <param name="info">The object info.</param>
    ''' <remarks></remarks>
    Private Shared Sub ReadObjectMetaInfo(ByVal reader As DbDataReader, ByVal info As IDbObjectInfo)
        With reader
            ' Columns 0 to 6 are schema, name, type, insert, update, delete and edit procedure
            ' type; values are trimmed and DBNull becomes Nothing.
            info.ObjectType.TypeName = .GetConfigString(2)
            info.ObjectSchema = .GetConfigString(0)
            info.ObjectName = .GetConfigString(1)
            info.InsertProcedure = .GetConfigString(3)
            info.UpdateProcedure = .GetConfigString(4)
            info.DeleteProcedure = .GetConfigString(5)
            ' No insert procedure gives Nothing. If column 6 is present it wins. Otherwise the
            ' type is "TABLE" when all three names match ignoring case, for example insert =
            ' update = delete = "dbo.Orders". Otherwise it is "PROCEDURE", which includes the case
            ' where update or delete is null, since a name never equals Nothing.
            info.EditProcedureType = If(.IsDBNull(3), _
                        Nothing, _
                        If(.IsDBNull(6), _
                            If(String.Equals(info.InsertProcedure, info.UpdateProcedure, StringComparison.OrdinalIgnoreCase) AndAlso _
                               String.Equals(info.InsertProcedure, info.DeleteProcedure, StringComparison.OrdinalIgnoreCase), _
                                "TABLE", _
                                "PROCEDURE"), _
                            .GetConfigString(6)))
            ' Translation columns exist only in the translated query. The plain retry query
            ' returns fewer columns, and the translated properties are then left untouched.
            If .FieldCount >= 10 Then
                info.TranslatedName = .GetConfigString(7)
                info.TranslatedDescription = .GetConfigString(8)
                info.TranslatedComment = .GetConfigString(9)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Loads the object translation.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function LoadObjectTranslation() As Boolean
        ' A property passed ByRef is written back after the call, so ObjectTranslationObject
        ' receives the loaded query.
        Return GetQueryForObjectTranslation(ObjectTranslationObject)
    End Function

    ''' <summary>
    ''' Loads the column translation.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function LoadColumnTranslation() As Boolean
        ' ColumnTranslationObject is written back the same way.
        Return GetQueryForColumnTranslation(ColumnTranslationObject)

    End Function

    ''' <summary>
    ''' Loads the value query object.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function LoadValueQueryObject() As Boolean
        ' ValueQueryObject is written back the same way.
        Return GetQueryForParameterValues(ValueQueryObject)

    End Function

    ''' <summary>
    ''' Gets the query for object translation.
    ''' </summary>
    ''' <param name="query">The query.</param>
    ''' <returns></returns>
    Public Overrides Function GetQueryForObjectTranslation(ByRef query As String) As Boolean
        ' An SQL error still returns True. Only other failures return False, and query keeps
        ' whatever the call left in it.
        If Not DbConfigQuery.GetQueryForObjectTranslation(Connection, query) AndAlso _
           DbLastExecuteStatus.LastStatus <> DbExecuteStatus.SqlError Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Gets the query for column translation.
    ''' </summary>
    ''' <param name="query">The query.</param>
    ''' <returns></returns>
    Public Overrides Function GetQueryForColumnTranslation(ByRef query As String) As Boolean
        If Not DbConfigQuery.GetQueryForColumnTranslation(Connection, query) AndAlso _
           DbLastExecuteStatus.LastStatus <> DbExecuteStatus.SqlError Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Gets the query for HandlerList.
    ''' </summary>
    ''' <param name="query">The query.</param>
    ''' <returns></returns>
    Public Overrides Function GetQueryForHandlers(ByRef query As String) As Boolean
        ' Same rule as above: an SQL error is not a failure here.
        If Not DbConfigQuery.GetQueryForHandlers(Connection, query) AndAlso _
           DbLastExecuteStatus.LastStatus <> DbExecuteStatus.SqlError Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Gets the query for handlers sorted.
    ''' </summary>
    ''' <param name="query">The query.</param>
    ''' <returns></returns>
    Public Overrides Function GetQueryForHandlersSorted(ByRef query As String) As Boolean
        If Not DbConfigQuery.GetQueryForHandlersSorted(Connection, query) AndAlso _
           DbLastExecuteStatus.LastStatus <> DbExecuteStatus.SqlError Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Gets the query for value query object.
    ''' </summary>
    ''' <param name="query">The query.</param>
    ''' <returns></returns>
    Public Overrides Function GetQueryForParameterValues(ByRef query As String) As Boolean
        If Not DbConfigQuery.GetQueryForParameterValues(Connection, query) AndAlso _
           DbLastExecuteStatus.LastStatus <> DbExecuteStatus.SqlError Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Gets the query for object formats.
    ''' </summary>
    ''' <param name="query">The query.</param>
    ''' <returns></returns>
    Public Overrides Function GetQueryForObjectFormats(ByRef query As String) As Boolean
        If Not DbConfigQuery.GetQueryForObjectFormats(Connection, query) AndAlso _
           DbLastExecuteStatus.LastStatus <> DbExecuteStatus.SqlError Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Gets the query for object format update.
    ''' </summary>
    ''' <param name="query">The query.</param>
    ''' <returns></returns>
    Public Overrides Function GetQueryForObjectFormatUpdate(ByRef query As String) As Boolean
        If Not DbConfigQuery.GetQueryForObjectFormatUpdate(Connection, query) AndAlso _
           DbLastExecuteStatus.LastStatus <> DbExecuteStatus.SqlError Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Loads list of loadedFields
    ''' </summary>
    Public Overrides Function LoadFields(Of T As IDbFieldInfo)(ByVal schema As String, ByVal name As String, ByVal objectType As DbObjectType, ByVal fields As ICollection(Of T)) As Boolean
        Return LoadFields(Of T)(schema, name, objectType, fields, ColumnTranslationObject, DataLanguage, ValueQueryObject)
    End Function
    ''' <summary>
    ''' Recursion ends because each retry nulls more arguments, and the call with all of them empty
    ''' returns False on an SQL error.
    ''' </summary>
    Private Overloads Function LoadFields(Of T As IDbFieldInfo)(ByVal schema As String, ByVal name As String, ByVal objectType As DbObjectType, ByVal fields As ICollection(Of T), ByVal columnTranslation As String, ByVal language As String, ByVal valueQuery As String) As Boolean
        Dim query As String
        If objectType.IsDbRoutine Then
            query = DbConfigQuery.GetProcedureFields(Connection, schema, name, columnTranslation, language)
            ' A routine with no field query returns before the clear below, so fields keeps its
            ' previous contents.
            If String.IsNullOrEmpty(query) Then Return True
        Else
            query = DbConfigQuery.GetFields(Connection, schema, name, columnTranslation, language, valueQuery)
        End If

        ' Cleared before every attempt, so rows read by a failed attempt are not kept when a retry
        ' adds its own.
        fields.Clear()
        If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf ExecuteDataReaderFields, fields) Then
            If DbLastExecuteStatus.LastStatus = DbExecuteStatus.SqlError Then

                ' try again without using the column translation and the value query
                If Not String.IsNullOrEmpty(columnTranslation) AndAlso Not String.IsNullOrEmpty(valueQuery) Then
                    Return Me.LoadFields(Of T)(schema, name, objectType, fields, Nothing, Nothing, valueQuery)

                    ' otherwise there's no point to try again
                ElseIf String.IsNullOrEmpty(columnTranslation) AndAlso String.IsNullOrEmpty(valueQuery) Then
                    Return False
                End If

                ' Reached when only one of the two is set, or on the second retry. This is the
                ' plain query.
                Return Me.LoadFields(Of T)(schema, name, objectType, fields, Nothing, Nothing, Nothing)
            Else
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reads the fields from the reader.
    ''' </summary>
    ''' <param name="reader">The reader.</param>
    ''' <param name="context">The context.</param>
    ''' <remarks></remarks>
    Private Sub ExecuteDataReaderFields(ByVal reader As DbDataReader, ByRef context As Object)
        ' Throws InvalidCastException if the collection does not implement IList.
        Dim fieldList As IList = CType(context, IList)
        While reader.Read()
            Dim info As IDbFieldInfo = Factory.CreateFieldInfo
            With reader
                ' The name is not trimmed, so leading or trailing spaces in a column name are
                ' kept.
                info.Name = .GetConfigStringAsIs(2)
                info.OrdinalPosition = .GetConfigString(3)
                info.ColumnDefault = .GetConfigString(4)
                info.IsNullable = .GetConfigString(5)
                info.IsIdentity = .GetConfigString(6)
                info.IsComputed = .GetConfigString(7)
                info.DataType = .GetConfigString(8)
                info.MaxLength = .GetConfigString(9)
                info.Precision = .GetConfigString(10)
                info.Scale = .GetConfigString(11)
                info.IsPrimaryKey = .GetConfigString(12)
                info.TranslatedName = .GetConfigString(13)
                info.TranslatedDescription = .GetConfigString(14)
                ' Columns 15, 16 and 17 hold the value query's schema, name and type. Columns 0
                ' and 1 are not read.
                info.ValueQueryType.TypeName = .GetConfigString(17)
                info.ValueQuerySchema = .GetConfigString(15)
                info.ValueQueryName = .GetConfigString(16)
            End With
            fieldList.Add(info)
        End While
    End Sub

    ''' <summary>
    ''' Loads list of parameters
    ''' </summary>
    Public Overrides Function LoadParameters(Of T As IDbParameterInfo)(ByVal schema As String, ByVal name As String, ByVal parameters As ICollection(Of T)) As Boolean
        If parameters Is Nothing Then Throw New ArgumentNullException("parameters")

        ' Stays True when no parameter-list query is configured, so the full parameter query still
        ' runs with no information schema object.
        Dim hasParameters As Boolean = True
        Dim informationSchemaObject As String = Nothing
        ' Any failure here returns False without touching parameters.
        If Not LoadParameterInformationSchemaObject(schema, name, informationSchemaObject, hasParameters) Then
            Return False
        End If

        If Not hasParameters Then
            ' Cleared so an object without parameters shows none, not the previous ones.
            parameters.Clear()
            Return True
        End If

        Return Me.LoadParameters(Of T)(schema, name, parameters, ColumnTranslationObject, DataLanguage, ValueQueryObject, informationSchemaObject)
    End Function

    Private Function LoadParameterInformationSchemaObject(ByVal schema As String, ByVal name As String, ByRef informationSchemaObject As String, ByRef hasParameters As Boolean) As Boolean

        Dim query As String = DbConfigQuery.GetParamList(Connection, schema, name)
        ' No parameter-list query: informationSchemaObject stays Nothing and hasParameters keeps
        ' its incoming value.
        If String.IsNullOrEmpty(query) Then Return True

        Dim result As Object = Nothing
        If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf DbDataReaders.DbDataReaderToObject, result) Then Return False
        ' A null scalar means the routine has no parameter list.
        If result Is Nothing Then
            hasParameters = False
        Else
            ' split the parameter list 
            informationSchemaObject = Connection.Provider.Server.ParamListParser(schema, name, result.ToString)
            ' An empty parser result also counts as having no parameters.
            hasParameters = Not String.IsNullOrEmpty(informationSchemaObject)
        End If

        Return True
    End Function
    ''' <summary>
    ''' Uses the same retry sequence as LoadFields, and the information schema object is passed
    ''' unchanged on every attempt.
    ''' </summary>
    Private Overloads Function LoadParameters(Of T As IDbParameterInfo)(ByVal schema As String, ByVal name As String, ByVal parameters As ICollection(Of T), ByVal columnTranslation As String, ByVal language As String, ByVal valueQuery As String, ByVal informationSchemaObject As String) As Boolean
        Dim query As String = DbConfigQuery.GetParameters(Connection, schema, name, columnTranslation, language, valueQuery, informationSchemaObject)
        ' Cleared before every attempt for the same reason as in LoadFields.
        parameters.Clear()
        If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf ExecuteDataReaderParameters, parameters) Then
            If DbLastExecuteStatus.LastStatus = DbExecuteStatus.SqlError Then

                ' try again without using the column translation and the value query
                If Not String.IsNullOrEmpty(columnTranslation) AndAlso Not String.IsNullOrEmpty(valueQuery) Then
                    Return Me.LoadParameters(Of T)(schema, name, parameters, Nothing, Nothing, valueQuery, informationSchemaObject)

                    ' otherwise there's no point to try again
                ElseIf String.IsNullOrEmpty(columnTranslation) AndAlso String.IsNullOrEmpty(valueQuery) Then
                    Return False
                End If

                Return Me.LoadParameters(Of T)(schema, name, parameters, Nothing, Nothing, Nothing, informationSchemaObject)
            Else
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reads the parameters from the reader.
    ''' </summary>
    ''' <param name="reader">The reader.</param>
    ''' <param name="context">The context.</param>
    ''' <remarks></remarks>
    Private Sub ExecuteDataReaderParameters(ByVal reader As DbDataReader, ByRef context As Object)
        Dim parameterList As IList = CType(context, IList)
        While reader.Read()
            Dim info As IDbParameterInfo = Factory.CreateParameterInfo
            With reader
                ' Columns 0 and 1 are not read. Columns 11, 12 and 13 are the value query's
                ' schema, name and type.
                info.OrdinalPosition = .GetConfigString(2)
                info.ParameterMode = .GetConfigString(3)
                info.Name = .GetConfigString(4)
                info.DataType = .GetConfigString(5)
                info.MaxLength = .GetConfigString(6)
                info.Precision = .GetConfigString(7)
                info.Scale = .GetConfigString(8)
                info.TranslatedName = .GetConfigString(9)
                info.TranslatedDescription = .GetConfigString(10)
                info.ValueQueryType.TypeName = .GetConfigString(13)
                info.ValueQuerySchema = .GetConfigString(11)
                info.ValueQueryName = .GetConfigString(12)
            End With
            parameterList.Add(info)
        End While
    End Sub

    ''' <summary>
    ''' Gets the field values from db source
    ''' </summary>
    ''' <param name="field"></param>
    ''' <param name="commandText"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function LoadFieldValues(ByVal field As IDbFieldBaseInfo, ByVal commandText As String) As Boolean
        ' commandText is run as given. Its first column is the stored value and the optional
        ' second column is the display text.
        Return DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, commandText, AddressOf ExecuteDataReaderValues, field)
    End Function

    ''' <summary>
    ''' RoutineSelects the reader execute meta info.
    ''' </summary>
    ''' <param name="reader">The reader.</param>
    ''' <param name="context">The context.</param>
    ''' <remarks></remarks>
    Private Overloads Shared Sub ExecuteDataReaderValues(ByVal reader As DbDataReader, ByRef context As Object)
        Dim info As IDbFieldBaseInfo = CType(context, IDbFieldBaseInfo)

        ' The second value is the choice and the first one is the value of the choice
        info.HasValueNames = reader.FieldCount > 1

        ' isEmptyValueRetrieved indicates whether or not to add an empty choice at the beginning of the value list
        Dim isEmptyValueRetrieved As Boolean = False
        Dim pair As KeyValuePair(Of String, Object)
        Dim choice As String
        Dim value As Object
        With New List(Of KeyValuePair(Of String, Object))

            ' Data is sorted by value order
            While reader.Read
                ' DBNull becomes Nothing, so it can be told apart from an empty string.
                If reader.IsDBNull(0) Then
                    value = Nothing
                Else
                    value = reader.GetValue(0)

                    ' Convert TimeSpan to DateTime with MinDate because the DateTime is to be converted to OADate
                    ' which doesn't allow negative values
                    If TypeOf value Is TimeSpan Then
                        ' DateTime.MinValue plus the span, for example 1:30 becomes MinValue + 1 h
                        ' 30 min. This keeps the value positive for the OADate conversion.
                        value = (New DateTime + CType(value, TimeSpan))
                    End If
                End If

                ' Get the choice name
                If info.HasValueNames AndAlso Not reader.IsDBNull(1) Then
                    choice = DbSqlHelper.ExcelValueToRibbonValue(reader.GetValue(1))
                Else
                    choice = DbSqlHelper.ExcelValueToRibbonValue(value)
                End If

                ' If the value and choice are empty, doesn't add empty value
                If value Is Nothing AndAlso String.IsNullOrEmpty(choice) Then
                    isEmptyValueRetrieved = True

                    ' if either value or choice is not empty, add them into values
                ElseIf choice IsNot Nothing Then
                    .Add(New KeyValuePair(Of String, Object)(choice, value))
                End If
            End While

            ' Adds the empty value at the beginning of the values
            If isEmptyValueRetrieved Then
                .Insert(0, New KeyValuePair(Of String, Object)(String.Empty, Nothing))
            End If

            ' Rows keep the reader's order, after the optional empty entry.
            info.SetValues(.ToList)
        End With
    End Sub

    ''' <summary>
    ''' Loads the list of handlers
    ''' </summary>
    Public Overrides Function LoadHandlers(Of T As IDbHandlerInfo)(ByVal schema As String, ByVal name As String, ByVal handlers As ICollection(Of T)) As Boolean
        If handlers Is Nothing Then Throw New ArgumentNullException("handlers")

        ' Load the LoadFieldValues list sql
        handlers.Clear()
        Dim handlerListSorted As Boolean = True
        Dim queryHandlerList As String = Nothing
        ' Unlike the GetQueryFor overrides, any failure here returns False, including an SQL
        ' error.
        If Not DbConfigQuery.GetQueryForHandlersSorted(Connection, queryHandlerList) Then Return False
        ' The sorted query is preferred; the unsorted one is used only when no sorted query is
        ' configured.
        If String.IsNullOrEmpty(queryHandlerList) Then
            handlerListSorted = False
            If Not DbConfigQuery.GetQueryForHandlers(Connection, queryHandlerList) Then Return False

            ' If queryHandler is null, there's no query is set for loading the sheetList
            If String.IsNullOrEmpty(queryHandlerList) Then Return True
        End If

        Dim sql As String
        If handlerListSorted Then
            sql = DbConfigQuery.GetHandlersSorted(Connection, schema, name, ObjectTranslationObject, DataLanguage, queryHandlerList)
        Else
            sql = DbConfigQuery.GetHandlers(Connection, schema, name, ObjectTranslationObject, DataLanguage, queryHandlerList)
        End If
        If DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, sql, AddressOf ExecuteDataReaderHandlers, handlers) Then Return True
        ' An SQL error in the handler query still returns True, with whatever rows were read
        ' before it.
        Return DbLastExecuteStatus.LastStatus = DbExecuteStatus.SqlError
    End Function

    ''' <summary>
    ''' RoutineSelects the reader execute meta info.
    ''' </summary>
    ''' <param name="reader">The reader.</param>
    ''' <param name="context">The context.</param>
    ''' <remarks></remarks>
    Private Sub ExecuteDataReaderHandlers(ByVal reader As DbDataReader, ByRef context As Object)
        Dim handlerList As IList = CType(context, IList)
        While reader.Read()
            Dim handlerInfo As IDbHandlerInfo = Factory.CreateHandlerInfo
            With reader
                ' Columns 0 to 12: object schema, object name, column, event, handler schema,
                ' handler name, handler type, target sheet, three translations, menu order and
                ' edit parameters.
                handlerInfo.ObjectSchema = .GetConfigString(0)
                handlerInfo.ObjectName = .GetConfigString(1)
                handlerInfo.ColumnName = .GetConfigString(2)
                handlerInfo.EventName = .GetConfigString(3)
                handlerInfo.HandlerType.TypeName = .GetConfigString(6)
                handlerInfo.HandlerSchema = .GetConfigString(4)
                handlerInfo.HandlerName = .GetConfigString(5)
                handlerInfo.TargetSheet = .GetConfigString(7)
                handlerInfo.TranslatedHandlerName = .GetConfigString(8)
                handlerInfo.TranslatedHandlerDescription = .GetConfigString(9)
                handlerInfo.TranslatedHandlerComment = .GetConfigString(10)
                handlerInfo.MenuOrder = .GetConfigString(11)
                handlerInfo.EditParameters = .GetConfigString(12)
            End With
            handlerList.Add(handlerInfo)
        End While
    End Sub

    ''' <summary>
    ''' Loads the list of object formats.
    ''' </summary>
    ''' <param name="objectList">The object list.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function LoadObjectsWithTableFormats(ByVal objectList As ICollection(Of String)) As Boolean
        Dim query As String = DbConfigQuery.GetObjectFormatList(Connection, Connection.DbFormatLoadQuery)
        ' The callback casts to IList(Of String), so the collection must implement it or an
        ' InvalidCastException is thrown.
        If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf DbDataReaderToList, objectList) Then Return False
        Return True
    End Function

    Private Shared Sub DbDataReaderToList(ByVal reader As DbDataReader, ByRef context As Object)
        Dim list As IList(Of String) = DirectCast(context, IList(Of String))
        While reader.Read
            ' A null schema gives just the name; otherwise the entry is "schema.name", for example
            ' "dbo.Orders".
            If reader.IsDBNull(0) Then
                list.Add(reader.GetConfigString(1))
            Else
                list.Add(reader.GetConfigString(0) & "." & reader.GetConfigString(1))
            End If
        End While
    End Sub

    ''' <summary>
    ''' Loads the table format load query.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function LoadTableFormatLoadQuery() As Boolean
        If String.IsNullOrEmpty(Connection.DbFormatLoadQuery) Then
            ' The query is loaded once and cached on Connection through ByRef write-back; later
            ' calls reuse it.
            If Not DbConfigQuery.GetQueryForObjectFormats(Connection, Connection.DbFormatLoadQuery) Then Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Loads the table format save query.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function LoadTableFormatSaveQuery() As Boolean
        If String.IsNullOrEmpty(Connection.DbFormatSaveQuery) Then
            If Not DbConfigQuery.GetQueryForObjectFormatUpdate(Connection, Connection.DbFormatSaveQuery) Then Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Loads the table format.
    ''' </summary>
    ''' <param name="schema">The schema.</param>
    ''' <param name="name">The name.</param>
    ''' <param name="format">The format.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function LoadTableFormat(ByVal schema As String, ByVal name As String, ByRef format As String) As Boolean

        ' Load format loader from file
        If String.IsNullOrEmpty(Connection.DbFormatLoadQuery) Then
            ' A load query that is still empty after loading counts as failure.
            If Not DbConfigQuery.GetQueryForObjectFormats(Connection, Connection.DbFormatLoadQuery) OrElse String.IsNullOrEmpty(Connection.DbFormatLoadQuery) Then Return False
        End If

        Dim query As String = DbConfigQuery.GetObjectFormat(Connection, Connection.DbFormatLoadQuery, schema, name)
        Dim result As Object = Nothing
        If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf DbDataReaders.DbDataReaderToObject, result) Then Return False
        ' With no stored format, format keeps its incoming value and the method still returns
        ' True.
        If result IsNot Nothing Then format = result.ToString
        Return True
    End Function

    ''' <summary>
    ''' Saves the table format.
    ''' </summary>
    ''' <param name="schema">The schema.</param>
    ''' <param name="name">The name.</param>
    ''' <param name="format">The format.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function SaveTableFormat(ByVal schema As String, ByVal name As String, ByVal format As String) As Boolean

        ' Load format saver from file
        If String.IsNullOrEmpty(Connection.DbFormatSaveQuery) Then
            ' The save query is cached on Connection in the same way as the load query.
            If Not DbConfigQuery.GetQueryForObjectFormatUpdate(Connection, Connection.DbFormatSaveQuery) OrElse String.IsNullOrEmpty(Connection.DbFormatSaveQuery) Then Return False
        End If

        ' If the save query is empty, don't update
        If String.IsNullOrEmpty(Connection.DbFormatSaveQuery) Then Return False
        Dim query As String = DbConfigQuery.SaveObjectFormat(Connection, Connection.DbFormatSaveQuery, schema, name, format)
        ' The format is written with a non-query command; no affected-row count is checked.
        If Not DbSqlConnect.DbExecuteNonQuery(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Executes the query to test connection.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function TestConnection() As Boolean
        Dim query As String = DbConfigQuery.GetDatabases(Connection)
        ' No reader callback is given; success only means the query ran.
        Return DbSqlConnect.DbExecuteReader(Of Object)(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Tests the connection.
    ''' </summary>
    ''' <param name="force">if set to <c>true</c> [force].</param>
    ''' <param name="connectionTimeout">The connection timeout.</param>
    ''' <returns></returns>
    Public Overrides Function TestConnection(ByVal force As Boolean, ByVal connectionTimeout As Integer) As DbExecuteStatus
        Dim databaseName As String = DbConfigQuery.GetDatabaseName(Connection)
        ' This runs a separate connection test with encryption, trust and timeout settings instead
        ' of querying.
        Return DbSqlConnect.TestConnection(Connection.DatabaseProvider, Connection.DatabaseConnectionString, Connection.Encrypt, Connection.Trust, force, connectionTimeout, databaseName)
    End Function

    ''' <summary>
    ''' Loads the available databases.
    ''' </summary>
    ''' <param name="databaseList">The database list.</param>
    ''' <returns></returns>
    Public Overrides Function LoadDatabases(ByVal databaseList As ICollection(Of String)) As Boolean
        Dim query As String = DbConfigQuery.GetDatabases(Connection)
        Return DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf DbDataReaders.DbDataReaderToStringList, databaseList)
    End Function

    ''' <summary>
    ''' Loads the available schems.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function LoadSchemas(ByVal schemaList As ICollection(Of String)) As Boolean
        If schemaList Is Nothing Then Throw New ArgumentNullException("schemaList")
        Dim query As String = DbConfigQuery.GetSchemasCanCreateTable(Connection)
        ' Cleared before the query check, so a missing query yields an empty list and True.
        schemaList.Clear()
        If String.IsNullOrEmpty(query) Then Return True
        Return DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf DbDataReaders.DbDataReaderToStringList, schemaList)
    End Function

End Class ' DbDataLoader
End Namespace
