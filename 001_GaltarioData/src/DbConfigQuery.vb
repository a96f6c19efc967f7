Imports System.Globalization

Namespace Galtario.Data
''' <summary>
''' Builds the metadata SQL of a connection from the ServerQueries texts of its server
''' (Connection.Provider.Server.Queries). Each text takes {n} in the order of the method's arguments after
''' the connection (or server): a quoted '{n}' gets the value as string literal text (' doubled, and \ doubled
''' on MySQL), a bare {n} gets it as it is (object names, the row limit). Values go into the text because
''' DbSqlConnect runs command text. The Translated variants are used when a translation object is given, the
''' value query variants when a value query object is given, the 50 (else 20/30) variants for user lists.
''' </summary>
Friend NotInheritable Class DbConfigQuery

    ''' <summary>
    ''' Private constructor: the class holds only Shared members and is not instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    Private Shared Function Queries(connection As DbObjectConnection) As IDbServerQueries
        ' Every query text comes from the connection's server, so Provider and Server must be set
        ' before any method here is called.
        Return connection.Provider.Server.Queries
    End Function

    ''' <summary>
    ''' The quoted form comes first in the alternation, so '{1}' matches whole as group 1 instead of
    ''' leaving its quotes around a bare {1} in group 2.
    ''' </summary>
    Private Shared ReadOnly Placeholder As New Text.RegularExpressions.Regex("'\{(\d+)\}'|\{(\d+)\}")

    Private Shared Function Format(server As DbServer, template As String, ParamArray args As Object()) As String
        ' An empty or Nothing template comes back as it is, so a server without a given query
        ' yields no SQL and Format is not attempted.
        If String.IsNullOrEmpty(template) Then Return template
        Return Placeholder.Replace(template,
            Function(m)
                If m.Groups(1).Success Then
                    ' Example: with arguments ("dbo.T", "it's") the template SELECT * FROM {0}
                    ' WHERE n = '{1}' becomes SELECT * FROM dbo.T WHERE n = 'it''s'; on MySQL a
                    ' value a\b also becomes 'a\\b'. A Nothing argument becomes an empty string,
                    ' and a number past the last argument throws.
                    Dim text = Convert.ToString(args(CInt(m.Groups(1).Value)), CultureInfo.InvariantCulture).Replace("'", "''")
                    If server.ServerType = DbServerType.MySql Then text = text.Replace("\", "\\")
                    Return "'" & text & "'"
                End If
                ' Bare placeholders are inserted without quoting or escaping, so the value lands
                ' in the SQL exactly as its invariant-culture string.
                Return Convert.ToString(args(CInt(m.Groups(2).Value)), CultureInfo.InvariantCulture)
            End Function)
    End Function

    Private Shared Function Format(connection As DbObjectConnection, template As String, ParamArray args As Object()) As String
        ' Uses the connection's server so that the MySQL backslash rule follows the connection.
        Return Format(connection.Provider.Server, template, args)
    End Function

    ''' <summary>Picks the translated variant when a translation object is given.</summary>
    Private Shared Function Pick(translation As String, plain As String, translated As String) As String
        ' Example: translation "tr" with an empty translated text still gives plain, so a server
        ' lacking a translated variant falls back to the plain query rather than to none.
        Return If(String.IsNullOrEmpty(translation) OrElse String.IsNullOrEmpty(translated), plain, translated)
    End Function

    Private Shared Function IsDefaultList(queryList As String) As Boolean
        ' Nothing, empty and the literal (Default) in any case all select the default object list.
        Return String.IsNullOrEmpty(queryList) OrElse String.Equals(queryList, "(Default)", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>Runs a query that returns one object name (or none) into query; True when it ran (DbLastExecuteStatus tells why not).</summary>
    Private Shared Function RunScalar(connection As DbObjectConnection, sql As String, ByRef query As String) As Boolean
        ' Cleared first so that no path, including a failed read, returns the caller's earlier
        ' value.
        query = Nothing
        If String.IsNullOrEmpty(sql) Then Return True
        Dim result As Object = Nothing
        ' The reader is handed to DbDataReaderToObject, which fills result; a False return passes
        ' the failure through with DbLastExecuteStatus set by the call.
        If Not DbSqlConnect.DbExecuteReader(Of Object)(connection.DatabaseProvider, connection.DatabaseConnectionString, sql, AddressOf DbDataReaders.DbDataReaderToObject, result) Then Return False
        If result IsNot Nothing AndAlso Not TypeOf result Is DBNull Then query = result.ToString().Trim()
        ' In VB, Nothing = "" is True, so a missing result, DBNull and a value that trims to blank
        ' all end as Nothing.
        If query = "" Then query = Nothing
        Return True
    End Function

    Friend Shared Function GetQueryForObjectTranslation(connection As DbObjectConnection, ByRef query As String) As Boolean
        Return RunScalar(connection, Queries(connection).GetQueryForObjectTranslation(), query)
    End Function
    Friend Shared Function GetQueryForColumnTranslation(connection As DbObjectConnection, ByRef query As String) As Boolean
        Return RunScalar(connection, Queries(connection).GetQueryForColumnTranslation(), query)
    End Function
    Friend Shared Function GetQueryForHandlers(connection As DbObjectConnection, ByRef query As String) As Boolean
        Return RunScalar(connection, Queries(connection).GetQueryForEventHandlers(), query)
    End Function
    ''' <summary>The sorted handler list comes from the 50 framework (its handler view carries a menu order).</summary>
    Friend Shared Function GetQueryForHandlersSorted(connection As DbObjectConnection, ByRef query As String) As Boolean
        query = Nothing
        ' Without the 50 handler text there is no sorted list, so query stays Nothing and the call
        ' succeeds; otherwise the handler object comes from the same configuration query as the
        ' unsorted list.
        If String.IsNullOrEmpty(Queries(connection).GetHandlers50()) Then Return True
        Return GetQueryForHandlers(connection, query)
    End Function
    Friend Shared Function GetQueryForParameterValues(connection As DbObjectConnection, ByRef query As String) As Boolean
        Return RunScalar(connection, Queries(connection).GetQueryForParameterValues(), query)
    End Function
    Friend Shared Function GetQueryForObjectFormats(connection As DbObjectConnection, ByRef query As String) As Boolean
        Return RunScalar(connection, Queries(connection).GetQueryForObjectFormats(), query)
    End Function
    Friend Shared Function GetQueryForObjectFormatUpdate(connection As DbObjectConnection, ByRef query As String) As Boolean
        Return RunScalar(connection, Queries(connection).GetQueryForObjectFormatUpdate(), query)
    End Function

    Friend Shared Function GetQueryForQueryList(connection As DbObjectConnection, objectTranslation As String, language As String) As String
        With Queries(connection)
            ' {0} is the translation object and {1} the language; the plain variant need not use
            ' either.
            Return Format(connection, Pick(objectTranslation, .GetQueryForQueryList(), .GetQueryForQueryListTranslated()), objectTranslation, language)
        End With
    End Function

    Friend Shared Function GetObjects(connection As DbObjectConnection, queryList As String, objectTranslation As String, language As String) As String
        With Queries(connection)
            Dim q As String
            ' Placeholders: {0} query list, {1} translation object, {2} language.
            If IsDefaultList(queryList) Then
                q = Pick(objectTranslation, .GetObjectsDefault(), .GetObjectsDefaultTranslated())
            Else
                ' If(a, b) falls back to the 20 text only when the 50 text is Nothing, not when it
                ' is empty; an empty pick then passes through Format unchanged.
                q = Pick(objectTranslation, If(.GetObjectsUser50(), .GetObjectsUser20()), If(.GetObjectsUserTranslated50(), .GetObjectsUserTranslated20()))
            End If
            Return Format(connection, q, queryList, objectTranslation, language)
        End With
    End Function

    Friend Shared Function GetObjectMetaInfo(connection As DbObjectConnection, queryList As String, objectTranslation As String, language As String, schema As String, name As String) As String
        With Queries(connection)
            Dim q As String
            If IsDefaultList(queryList) Then
                q = Pick(objectTranslation, .GetObjectsWhereDefault(), .GetObjectsWhereDefaultTranslated())
            Else
                q = Pick(objectTranslation, If(.GetObjectsWhereUser50(), .GetObjectsWhereUser20()), If(.GetObjectsWhereUserTranslated50(), .GetObjectsWhereUserTranslated20()))
            End If
            ' Same choice as GetObjects, plus {3} schema and {4} name, which narrow the list to
            ' one object.
            Return Format(connection, q, queryList, objectTranslation, language, schema, name)
        End With
    End Function

    Friend Shared Function GetFields(connection As DbObjectConnection, schema As String, name As String, columnTranslation As String, language As String, valueQuery As String) As String
        With Queries(connection)
            Dim q As String
            ' A value query object switches to variants that also return each field's value query;
            ' placeholders {0} schema, {1} name, {2} column translation, {3} language, {4} value
            ' query.
            If String.IsNullOrEmpty(valueQuery) Then
                q = Pick(columnTranslation, .GetFields(), .GetFieldsTranslated())
            Else
                q = Pick(columnTranslation, If(.GetFieldsWithValuesQuery50(), .GetFieldsWithValuesQuery20()), If(.GetFieldsWithValuesQueryTranslated50(), .GetFieldsWithValuesQueryTranslated20()))
            End If
            Return Format(connection, q, schema, name, columnTranslation, language, valueQuery)
        End With
    End Function

    ''' <summary>The result columns of a routine; only a translated query exists, so without translation there is none.</summary>
    Friend Shared Function GetProcedureFields(connection As DbObjectConnection, schema As String, name As String, columnTranslation As String, language As String) As String
        If String.IsNullOrEmpty(columnTranslation) Then Return Nothing
        Return Format(connection, Queries(connection).GetProcedureFieldsTranslated(), schema, name, columnTranslation, language)
    End Function

    Friend Shared Function GetParamList(connection As DbObjectConnection, schema As String, name As String) As String
        ' Only {0} schema and {1} name are filled.
        Return Format(connection, Queries(connection).GetParamList(), schema, name)
    End Function

    Friend Shared Function GetParameters(connection As DbObjectConnection, schema As String, name As String, columnTranslation As String, language As String, valueQuery As String, informationSchemaObject As String) As String
        With Queries(connection)
            Dim q As String
            If String.IsNullOrEmpty(valueQuery) Then
                q = Pick(columnTranslation, .GetParameters(), .GetParametersTranslated())
            Else
                q = Pick(columnTranslation, If(.GetParametersWithValuesQuery50(), .GetParametersWithValuesQuery20()), If(.GetParametersWithValuesQueryTranslated50(), .GetParametersWithValuesQueryTranslated20()))
            End If
            ' {5} is the caller's information schema object or, when that is Nothing, the server's
            ' InformationSchemaObjectParameters; an empty string is kept, since If replaces only
            ' Nothing.
            Return Format(connection, q, schema, name, columnTranslation, language, valueQuery, If(informationSchemaObject, connection.Provider.Server.InformationSchemaObjectParameters))
        End With
    End Function

    Friend Shared Function GetHandlers(connection As DbObjectConnection, schema As String, name As String, objectTranslation As String, language As String, handlerList As String) As String
        With Queries(connection)
            ' Prefers the 30 texts over the 20 ones when not Nothing; {0} schema, {1} name, {2}
            ' translation object, {3} language, {4} handler list.
            Return Format(connection, Pick(objectTranslation, If(.GetHandlers30(), .GetHandlers20()), If(.GetHandlersTranslated30(), .GetHandlersTranslated20())),
                          schema, name, objectTranslation, language, handlerList)
        End With
    End Function

    Friend Shared Function GetHandlersSorted(connection As DbObjectConnection, schema As String, name As String, objectTranslation As String, language As String, handlerList As String) As String
        With Queries(connection)
            ' Only the 50 texts exist for the sorted list, the same condition
            ' GetQueryForHandlersSorted checks before it returns a handler object.
            Return Format(connection, Pick(objectTranslation, .GetHandlers50(), .GetHandlersTranslated50()), schema, name, objectTranslation, language, handlerList)
        End With
    End Function

    Friend Shared Function GetObjectFormatList(connection As DbObjectConnection, loadQuery As String) As String
        ' {0} is the load query object read from the configuration.
        Return Format(connection, Queries(connection).GetObjectFormatList(), loadQuery)
    End Function

    Friend Shared Function GetObjectFormat(connection As DbObjectConnection, loadQuery As String, schema As String, name As String) As String
        Return Format(connection, Queries(connection).GetObjectFormat(), loadQuery, schema, name)
    End Function

    Friend Shared Function SaveObjectFormat(connection As DbObjectConnection, saveQuery As String, schema As String, name As String, format As String) As String
        ' The class name is written out because the parameter format hides the method Format; the
        ' format text goes in as {3}, escaped only where the template quotes it.
        Return DbConfigQuery.Format(connection, Queries(connection).SaveObjectFormat(), saveQuery, schema, name, format)
    End Function

    Friend Shared Function GetDatabases(connection As DbObjectConnection) As String
        ' Server text used as is: no placeholders are filled.
        Return Queries(connection).GetDatabases()
    End Function

    Friend Shared Function GetDatabaseName(connection As DbObjectConnection) As String
        Return Queries(connection).GetDatabaseName()
    End Function

    Friend Shared Function GetSchemasCanCreateTable(connection As DbObjectConnection) As String
        Return Queries(connection).GetSchemasCanCreateTable()
    End Function

    Friend Shared Function GetFieldValues(server As DbServer, queryObject As String, fieldName As String, limit As Integer) As String
        ' Takes the server because there is no connection here; {0} value query object, {1} field
        ' name, {2} limit, which formats with invariant culture so 1000 stays 1000 without
        ' separators.
        Return Format(server, server.Queries.GetFieldValues(), queryObject, fieldName, limit)
    End Function

End Class
End Namespace
