' Supplies the PostgreSQL SQL text behind IDbServerQueries. Each member returns either a string
' from the ServerQueries resource, named PostgreSql followed by the member's own name, or Nothing
' when no query of that kind is provided. The class holds no fields, so a member's result does not
' depend on earlier calls. Of the numbered variants only the 50 ones carry text, while every 20
' and 30 variant returns Nothing. Eight object-listing members are Overridable, letting a derived
' class replace just those queries.
Namespace Galtario.Data
Friend Class DbServerQueriesPostgreSql
    Implements IDbServerQueries

#Region "Queries"

    ' Queries are stored as resources to make it easier to both open them in a WYSIWYG editor, 
    ' and protect against accidental changes in case they have to be hard-coded.

    Public Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
        ' The property on My.Resources.ServerQueries reads the text at run time, so editing the
        ' resource changes the query without touching this class.
        Return My.Resources.ServerQueries.PostgreSqlGetDatabaseName
    End Function

    ''' <summary>
    ''' A database list query is provided for PostgreSQL; the SQLite class returns Nothing for this
    ''' member.
    ''' </summary>
    Public Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
        Return My.Resources.ServerQueries.PostgreSqlGetDatabases
    End Function

    ''' <summary>
    ''' GetFields and GetFieldsTranslated return two distinct resources rather than one text altered
    ''' at run time.
    ''' </summary>
    Public Function GetFields() As String Implements IDbServerQueries.GetFields
        Return My.Resources.ServerQueries.PostgreSqlGetFields
    End Function

    Public Function GetFieldsTranslated() As String Implements IDbServerQueries.GetFieldsTranslated
        Return My.Resources.ServerQueries.PostgreSqlGetFieldsTranslated
    End Function

    ''' <summary>
    ''' No 20 variant of the fields-with-values query exists for this server, so both it and its
    ''' Translated form return Nothing.
    ''' </summary>
    Public Function GetFieldsWithValuesQuery20() As String Implements IDbServerQueries.GetFieldsWithValuesQuery20
        Return Nothing
    End Function

    Public Function GetFieldsWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated20
        Return Nothing
    End Function

    ''' <summary>
    ''' The 50 variant and its Translated form are the only fields-with-values queries that return
    ''' text here.
    ''' </summary>
    Public Function GetFieldsWithValuesQuery50() As String Implements IDbServerQueries.GetFieldsWithValuesQuery50
        Return My.Resources.ServerQueries.PostgreSqlGetFieldsWithValuesQuery50
    End Function

    Public Function GetFieldsWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.PostgreSqlGetFieldsWithValuesQueryTranslated50
    End Function

    ''' <summary>
    ''' GetFieldValues has no Translated counterpart among the interface members.
    ''' </summary>
    Public Function GetFieldValues() As String Implements IDbServerQueries.GetFieldValues
        Return My.Resources.ServerQueries.PostgreSqlGetFieldValues
    End Function

    ''' <summary>
    ''' Handler queries for 20 and 30, plain or Translated, all return Nothing; only the two 50
    ''' members below return text.
    ''' </summary>
    Public Function GetHandlers20() As String Implements IDbServerQueries.GetHandlers20
        Return Nothing
    End Function

    Public Function GetHandlers30() As String Implements IDbServerQueries.GetHandlers30
        Return Nothing
    End Function

    Public Function GetHandlers50() As String Implements IDbServerQueries.GetHandlers50
        Return My.Resources.ServerQueries.PostgreSqlGetHandlers50
    End Function

    Public Function GetHandlersTranslated20() As String Implements IDbServerQueries.GetHandlersTranslated20
        Return Nothing
    End Function

    Public Function GetHandlersTranslated30() As String Implements IDbServerQueries.GetHandlersTranslated30
        Return Nothing
    End Function

    Public Function GetHandlersTranslated50() As String Implements IDbServerQueries.GetHandlersTranslated50
        Return My.Resources.ServerQueries.PostgreSqlGetHandlersTranslated50
    End Function

    ''' <summary>
    ''' GetObjectFormat and GetObjectFormatList are single-text members with no Translated form.
    ''' </summary>
    Public Function GetObjectFormat() As String Implements IDbServerQueries.GetObjectFormat
        Return My.Resources.ServerQueries.PostgreSqlGetObjectFormat
    End Function

    Public Function GetObjectFormatList() As String Implements IDbServerQueries.GetObjectFormatList
        Return My.Resources.ServerQueries.PostgreSqlGetObjectFormatList
    End Function

    ''' <summary>
    ''' One of eight Overridable members (the Default, User50 and Where Default/User50 queries,
    ''' plain and Translated); a derived class can replace these and inherit every other query.
    ''' </summary>
    Public Overridable Function GetObjectsDefault() As String Implements IDbServerQueries.GetObjectsDefault
        Return My.Resources.ServerQueries.PostgreSqlGetObjectsDefault
    End Function

    Public Overridable Function GetObjectsDefaultTranslated() As String Implements IDbServerQueries.GetObjectsDefaultTranslated
        Return My.Resources.ServerQueries.PostgreSqlGetObjectsDefaultTranslated
    End Function

    ''' <summary>
    ''' The 20 user-object queries, plain and Translated, return Nothing and are not Overridable,
    ''' unlike their 50 counterparts.
    ''' </summary>
    Public Function GetObjectsUser20() As String Implements IDbServerQueries.GetObjectsUser20
        Return Nothing
    End Function

    Public Function GetObjectsUserTranslated20() As String Implements IDbServerQueries.GetObjectsUserTranslated20
        Return Nothing
    End Function

    Public Overridable Function GetObjectsUser50() As String Implements IDbServerQueries.GetObjectsUser50
        Return My.Resources.ServerQueries.PostgreSqlGetObjectsUser50
    End Function

    Public Overridable Function GetObjectsUserTranslated50() As String Implements IDbServerQueries.GetObjectsUserTranslated50
        Return My.Resources.ServerQueries.PostgreSqlGetObjectsUserTranslated50
    End Function

    ''' <summary>
    ''' The Where members are separate resources from the GetObjects ones, so a change to one text
    ''' does not alter the other.
    ''' </summary>
    Public Overridable Function GetObjectsWhereDefault() As String Implements IDbServerQueries.GetObjectsWhereDefault
        Return My.Resources.ServerQueries.PostgreSqlGetObjectsWhereDefault
    End Function

    Public Overridable Function GetObjectsWhereDefaultTranslated() As String Implements IDbServerQueries.GetObjectsWhereDefaultTranslated
        Return My.Resources.ServerQueries.PostgreSqlGetObjectsWhereDefaultTranslated
    End Function

    ''' <summary>
    ''' As with the object lists, the user Where queries have no 20 text.
    ''' </summary>
    Public Function GetObjectsWhereUser20() As String Implements IDbServerQueries.GetObjectsWhereUser20
        Return Nothing
    End Function

    Public Function GetObjectsWhereUserTranslated20() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated20
        Return Nothing
    End Function

    Public Overridable Function GetObjectsWhereUser50() As String Implements IDbServerQueries.GetObjectsWhereUser50
        Return My.Resources.ServerQueries.PostgreSqlGetObjectsWhereUser50
    End Function

    Public Overridable Function GetObjectsWhereUserTranslated50() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated50
        Return My.Resources.ServerQueries.PostgreSqlGetObjectsWhereUserTranslated50
    End Function

    ''' <summary>
    ''' GetParameters and its Translated form are both supplied for PostgreSQL.
    ''' </summary>
    Public Function GetParameters() As String Implements IDbServerQueries.GetParameters
        Return My.Resources.ServerQueries.PostgreSqlGetParameters
    End Function

    Public Function GetParametersTranslated() As String Implements IDbServerQueries.GetParametersTranslated
        Return My.Resources.ServerQueries.PostgreSqlGetParametersTranslated
    End Function

    ''' <summary>
    ''' Only the 50 parameters-with-values queries carry text; the 20 pair returns Nothing.
    ''' </summary>
    Public Function GetParametersWithValuesQuery20() As String Implements IDbServerQueries.GetParametersWithValuesQuery20
        Return Nothing
    End Function

    Public Function GetParametersWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated20
        Return Nothing
    End Function

    Public Function GetParametersWithValuesQuery50() As String Implements IDbServerQueries.GetParametersWithValuesQuery50
        Return My.Resources.ServerQueries.PostgreSqlGetParametersWithValuesQuery50
    End Function

    Public Function GetParametersWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.PostgreSqlGetParametersWithValuesQueryTranslated50
    End Function

    ''' <summary>
    ''' GetProcedureFieldsTranslated has no untranslated partner among these members.
    ''' </summary>
    Public Function GetProcedureFieldsTranslated() As String Implements IDbServerQueries.GetProcedureFieldsTranslated
        Return My.Resources.ServerQueries.PostgreSqlGetProcedureFieldsTranslated
    End Function

    ''' <summary>
    ''' The GetQueryFor members that follow each map to their own PostgreSql resource; only the
    ''' query-list one has a Translated form.
    ''' </summary>
    Public Function GetQueryForColumnTranslation() As String Implements IDbServerQueries.GetQueryForColumnTranslation
        Return My.Resources.ServerQueries.PostgreSqlGetQueryForColumnTranslation
    End Function

    Public Function GetQueryForEventHandlers() As String Implements IDbServerQueries.GetQueryForEventHandlers
        Return My.Resources.ServerQueries.PostgreSqlGetQueryForEventHandlers
    End Function

    Public Function GetQueryForObjectFormats() As String Implements IDbServerQueries.GetQueryForObjectFormats
        Return My.Resources.ServerQueries.PostgreSqlGetQueryForObjectFormats
    End Function

    Public Function GetQueryForObjectFormatUpdate() As String Implements IDbServerQueries.GetQueryForObjectFormatUpdate
        Return My.Resources.ServerQueries.PostgreSqlGetQueryForObjectFormatUpdate
    End Function

    Public Function GetQueryForObjectTranslation() As String Implements IDbServerQueries.GetQueryForObjectTranslation
        Return My.Resources.ServerQueries.PostgreSqlGetQueryForObjectTranslation
    End Function

    Public Function GetQueryForParameterValues() As String Implements IDbServerQueries.GetQueryForParameterValues
        Return My.Resources.ServerQueries.PostgreSqlGetQueryForParameterValues
    End Function

    Public Function GetQueryForQueryList() As String Implements IDbServerQueries.GetQueryForQueryList
        Return My.Resources.ServerQueries.PostgreSqlGetQueryForQueryList
    End Function

    Public Function GetQueryForQueryListTranslated() As String Implements IDbServerQueries.GetQueryForQueryListTranslated
        Return My.Resources.ServerQueries.PostgreSqlGetQueryForQueryListTranslated
    End Function

    ''' <summary>
    ''' PostgreSQL supplies text here, while the SQLite class returns Nothing for the same member.
    ''' </summary>
    Public Function GetSchemasCanCreateTable() As String Implements IDbServerQueries.GetSchemasCanCreateTable
        Return My.Resources.ServerQueries.PostgreSqlGetSchemasCanCreateTable
    End Function

    ''' <summary>
    ''' Like the other members, SaveObjectFormat only returns text; it runs nothing against a
    ''' database.
    ''' </summary>
    Public Function SaveObjectFormat() As String Implements IDbServerQueries.SaveObjectFormat
        Return My.Resources.ServerQueries.PostgreSqlSaveObjectFormat
    End Function

    ''' <summary>
    ''' GetParamList returns Nothing here, so a caller gets no parameter-list text from this class.
    ''' </summary>
    Public Function GetParamList() As String Implements IDbServerQueries.GetParamList
        Return Nothing
    End Function

#End Region

End Class
End Namespace
