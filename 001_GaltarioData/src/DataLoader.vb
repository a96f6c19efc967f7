Imports System.Data.Common

Namespace Galtario.Data
''' <summary>
''' Base of the loaders (DbDataLoader, HttpLoader, TextLoader, ODataLoader): metadata and data of one connection.
''' A loader overrides what its source supports; the rest answers False (or True where there is nothing to load).
''' </summary>
Public MustInherit Class DataLoader

    Public Property Connection As DbObjectConnection
    Public Property Factory As IDbObjectFactory
    Public Property DataLanguage As String
    Public Property ObjectTranslationObject As String
    Public Property ColumnTranslationObject As String
    Public Property ValueQueryObject As String

    ''' <summary>Creates the loader for the connection's provider: Text, Web (OData with metadata, else HTTP) or ADO.NET.</summary>
    Public Shared Function GetDataLoader(connection As DbObjectConnection, factory As IDbObjectFactory, dataLanguage As String) As DataLoader
        If connection Is Nothing Then Throw New ArgumentNullException("connection")
        Dim loader As DataLoader
        ' A connection without a provider counts as Unknown and so gets the ADO.NET loader, as
        ' does any class type other than Text and Web.
        Dim classType = If(connection.Provider Is Nothing, DbProviderClassType.Unknown, connection.Provider.ProviderClassType)
        If classType = DbProviderClassType.Text Then
            loader = New TextLoader
        ElseIf classType = DbProviderClassType.Web Then
            ' The CType gives the If operator a common DataLoader result type; the two branches
            ' ODataLoader and HttpLoader are otherwise unrelated types.
            loader = If(connection.HasMetadata, CType(New ODataLoader, DataLoader), New HttpLoader)
        Else
            loader = New DbDataLoader
        End If
        ' The properties are set only after construction, so a loader's constructor cannot read
        ' Connection, Factory or DataLanguage; Factory and DataLanguage are assigned as given,
        ' Nothing included.
        loader.Connection = connection
        loader.Factory = factory
        loader.DataLanguage = dataLanguage
        Return loader
    End Function

    Public Overridable Property KeepConnectionOpened As Boolean

    Public Overridable Function ExecuteNonQuery(commandText As String, infoMessageHandler As EventHandler(Of DbInfoMessageEventArgs)) As Boolean
        ' Each member that calls NotSupported answers False and leaves a GeneralError naming the
        ' loader's type in DbLastExecuteStatus, so callers read the reason there and not from an
        ' exception.
        Return NotSupported()
    End Function

    ''' <summary>The two LoadDataToArray forms call each other: a loader overrides one of them.</summary>
    Public Overridable Function LoadDataToArray(commandText As String, ByRef dataArray As Object(,)) As Boolean
        ' Passes a new DbObjectType whose IsEmpty is True, so an override of the three-argument
        ' form sees no type for plain command text.
        Return LoadDataToArray(commandText, New DbObjectType, dataArray)
    End Function

    Public Overridable Function LoadDataToArray(commandText As String, objectType As DbObjectType, ByRef dataArray As Object(,)) As Boolean
        Return LoadDataToArray(commandText, dataArray)
    End Function

    ''' <summary>Loads the array ([column, row], row 0 the column names) into the table.</summary>
    Public Overridable Function LoadDataToDataTable(commandText As String, dt As DataTable) As Boolean
        If dt Is Nothing Then Throw New ArgumentNullException("dt")
        Dim data As Object(,) = New Object(,) {}
        ' data starts as an empty array, so a loader that fills nothing gives Length 0; that case
        ' and a Nothing array both return False before dt is touched.
        If Not LoadDataToArray(commandText, data) OrElse data Is Nothing OrElse data.Length = 0 Then Return False
        ' Dimension 0 is the column and row 0 holds the names: an array with upper bounds (1, 2)
        ' gives two columns named from data(0, 0) and data(1, 0), and data rows r = 1 and 2.
        For c = 0 To data.GetUpperBound(0)
            ' row(c) below indexes from 0, so the added columns must be the first in dt; dt is
            ' expected to arrive without columns.
            dt.Columns.Add(CStr(data(c, 0)))
        Next
        For r = 1 To data.GetUpperBound(1)
            Dim row = dt.NewRow()
            For c = 0 To data.GetUpperBound(0)
                ' A Nothing cell is stored as DBNull.Value, the value a DataRow uses for a missing
                ' field.
                row(c) = If(data(c, r), DBNull.Value)
            Next
            dt.Rows.Add(row)
        Next
        Return True
    End Function

    Public Overridable Function LoadQueryLists(Of T As IDbQueryListInfo)(queryList As ICollection(Of T)) As Boolean
        Return NotSupported()
    End Function

    Public Overridable Function LoadObjects(Of T As IDbObjectInfo)(queryList As String, objectList As ICollection(Of T)) As Boolean
        Return NotSupported()
    End Function

    Public Overridable Function LoadObjectInfo(queryList As String, schema As String, name As String, objectInfo As IDbObjectInfo) As Boolean
        Return NotSupported()
    End Function

    Public Overridable Function LoadObjectTranslation() As Boolean
        ' Answering True means the step succeeded with nothing to load, which lets callers run it
        ' on every loader without a type check.
        Return True
    End Function

    Public Overridable Function LoadColumnTranslation() As Boolean
        Return True
    End Function

    Public Overridable Function LoadValueQueryObject() As Boolean
        Return True
    End Function

    Public Overridable Function GetQueryForObjectTranslation(ByRef query As String) As Boolean
        ' The ByRef query is never assigned here, so the caller's value comes back unchanged; a
        ' caller that wants Nothing for no query presets it.
        Return True
    End Function

    Public Overridable Function GetQueryForColumnTranslation(ByRef query As String) As Boolean
        Return True
    End Function

    Public Overridable Function GetQueryForHandlers(ByRef query As String) As Boolean
        Return True
    End Function

    Public Overridable Function GetQueryForHandlersSorted(ByRef query As String) As Boolean
        Return True
    End Function

    Public Overridable Function GetQueryForParameterValues(ByRef query As String) As Boolean
        Return True
    End Function

    Public Overridable Function GetQueryForObjectFormats(ByRef query As String) As Boolean
        Return True
    End Function

    Public Overridable Function GetQueryForObjectFormatUpdate(ByRef query As String) As Boolean
        Return True
    End Function

    Public Overridable Function LoadFields(Of T As IDbFieldInfo)(schema As String, name As String, objectType As DbObjectType, fields As ICollection(Of T)) As Boolean
        Return NotSupported()
    End Function

    ''' <summary>The form with the object's code; a loader that needs no code overrides the four-argument form.</summary>
    Public Overridable Function LoadFields(Of T As IDbFieldInfo)(schema As String, name As String, code As String, objectType As DbObjectType, fields As ICollection(Of T)) As Boolean
        Return LoadFields(schema, name, objectType, fields)
    End Function

    Public Overridable Function LoadParameters(Of T As IDbParameterInfo)(schema As String, name As String, parameters As ICollection(Of T)) As Boolean
        Return NotSupported()
    End Function

    Public Overridable Function LoadParameters(Of T As IDbParameterInfo)(schema As String, name As String, code As String, objectType As DbObjectType, parameters As ICollection(Of T)) As Boolean
        ' Drops code and type; a loader that needs neither overrides the three-argument form,
        ' which answers NotSupported unless overridden.
        Return LoadParameters(schema, name, parameters)
    End Function

    Public Overridable Function LoadFieldValues(field As IDbFieldBaseInfo, commandText As String) As Boolean
        Return NotSupported()
    End Function

    Public Overridable Function LoadHandlers(Of T As IDbHandlerInfo)(schema As String, name As String, handlers As ICollection(Of T)) As Boolean
        ' A source without handlers answers True with the collection left as it was, not an error.
        Return True
    End Function

    Public Overridable Function LoadObjectsWithTableFormats(objectList As ICollection(Of String)) As Boolean
        Return True
    End Function

    Public Overridable Function LoadTableFormatLoadQuery() As Boolean
        Return True
    End Function

    Public Overridable Function LoadTableFormatSaveQuery() As Boolean
        Return True
    End Function

    Public Overridable Function LoadTableFormat(schema As String, name As String, ByRef format As String) As Boolean
        ' format is not assigned, so the caller's value comes back unchanged.
        Return True
    End Function

    Public Overridable Function SaveTableFormat(schema As String, name As String, format As String) As Boolean
        ' Saving fails with NotSupported while loading a format answers True with nothing loaded.
        Return NotSupported()
    End Function

    Public Overridable Function TestConnection() As Boolean
        ' Passes force False and a timeout of -1 to the two-argument form; any status other than
        ' Ok gives False.
        Return TestConnection(False, -1) = DbExecuteStatus.Ok
    End Function

    Public Overridable Function TestConnection(force As Boolean, connectionTimeout As Integer) As DbExecuteStatus
        NotSupported()
        ' NotSupported has just written GeneralError into DbLastExecuteStatus, so that is the
        ' status returned.
        Return DbLastExecuteStatus.LastStatus
    End Function

    Public Overridable Function LoadDatabases(databaseList As ICollection(Of String)) As Boolean
        Return NotSupported()
    End Function

    Public Overridable Function LoadSchemas(schemaList As ICollection(Of String)) As Boolean
        Return NotSupported()
    End Function

    Private Function NotSupported() As Boolean
        ' DbLastExecuteStatus is reached through its type, not through this loader, so each
        ' failing call overwrites the status and message left by the one before.
        DbLastExecuteStatus.LastStatus = DbExecuteStatus.GeneralError
        DbLastExecuteStatus.LastMessage = "The operation is not supported by " & Me.GetType().Name
        Return False
    End Function

End Class
End Namespace
