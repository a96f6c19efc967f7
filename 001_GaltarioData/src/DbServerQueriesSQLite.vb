' Supplies the SQLite SQL text behind IDbServerQueries. Each member returns either a ServerQueries
' resource string named SQLite followed by the member's name, or Nothing. No fields are kept, so a
' member's result does not depend on earlier calls. Compared with the PostgreSQL class,
' GetDatabases and GetSchemasCanCreateTable also return Nothing here, and no member is
' Overridable. The numbered 20 and 30 variants return Nothing, leaving the 50 ones as the only
' numbered queries with text.
Namespace Galtario.Data
Friend Class DbServerQueriesSQLite
    Implements IDbServerQueries

#Region "Queries"

    ' Queries are stored as resources to make it easier to both open them in a WYSIWYG editor, 
    ' and protect against accidental changes in case they have to be hard-coded.

    Public Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
        ' The database-name query is provided even though GetDatabases below returns Nothing.
        Return My.Resources.ServerQueries.SQLiteGetDatabaseName
    End Function

    ''' <summary>
    ''' No database list is supplied for SQLite; callers receive Nothing instead of SQL.
    ''' </summary>
    Public Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
        Return Nothing
    End Function

    ''' <summary>
    ''' Field queries come as a plain and a Translated resource, each read when its member is
    ''' called.
    ''' </summary>
    Public Function GetFields() As String Implements IDbServerQueries.GetFields
        Return My.Resources.ServerQueries.SQLiteGetFields
    End Function

    Public Function GetFieldsTranslated() As String Implements IDbServerQueries.GetFieldsTranslated
        Return My.Resources.ServerQueries.SQLiteGetFieldsTranslated
    End Function

    ''' <summary>
    ''' Both 20 fields-with-values members return Nothing for this server.
    ''' </summary>
    Public Function GetFieldsWithValuesQuery20() As String Implements IDbServerQueries.GetFieldsWithValuesQuery20
        Return Nothing
    End Function

    Public Function GetFieldsWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated20
        Return Nothing
    End Function

    ''' <summary>
    ''' The 50 fields-with-values pair is where SQLite supplies text.
    ''' </summary>
    Public Function GetFieldsWithValuesQuery50() As String Implements IDbServerQueries.GetFieldsWithValuesQuery50
        Return My.Resources.ServerQueries.SQLiteGetFieldsWithValuesQuery50
    End Function

    Public Function GetFieldsWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.SQLiteGetFieldsWithValuesQueryTranslated50
    End Function

    ''' <summary>
    ''' GetFieldValues returns a single resource with no Translated form.
    ''' </summary>
    Public Function GetFieldValues() As String Implements IDbServerQueries.GetFieldValues
        Return My.Resources.ServerQueries.SQLiteGetFieldValues
    End Function

    ''' <summary>
    ''' The 20 and 30 handler members return Nothing; GetHandlers50 and GetHandlersTranslated50 are
    ''' the handler queries with text.
    ''' </summary>
    Public Function GetHandlers20() As String Implements IDbServerQueries.GetHandlers20
        Return Nothing
    End Function

    Public Function GetHandlers30() As String Implements IDbServerQueries.GetHandlers30
        Return Nothing
    End Function

    Public Function GetHandlers50() As String Implements IDbServerQueries.GetHandlers50
        Return My.Resources.ServerQueries.SQLiteGetHandlers50
    End Function

    Public Function GetHandlersTranslated20() As String Implements IDbServerQueries.GetHandlersTranslated20
        Return Nothing
    End Function

    Public Function GetHandlersTranslated30() As String Implements IDbServerQueries.GetHandlersTranslated30
        Return Nothing
    End Function

    Public Function GetHandlersTranslated50() As String Implements IDbServerQueries.GetHandlersTranslated50
        Return My.Resources.ServerQueries.SQLiteGetHandlersTranslated50
    End Function

    ''' <summary>
    ''' Object-format text comes as a single item and a list, each from its own resource.
    ''' </summary>
    Public Function GetObjectFormat() As String Implements IDbServerQueries.GetObjectFormat
        Return My.Resources.ServerQueries.SQLiteGetObjectFormat
    End Function

    Public Function GetObjectFormatList() As String Implements IDbServerQueries.GetObjectFormatList
        Return My.Resources.ServerQueries.SQLiteGetObjectFormatList
    End Function

    ''' <summary>
    ''' Unlike the PostgreSQL class, this member is not Overridable, so a derived class cannot
    ''' override the default object list.
    ''' </summary>
    Public Function GetObjectsDefault() As String Implements IDbServerQueries.GetObjectsDefault
        Return My.Resources.ServerQueries.SQLiteGetObjectsDefault
    End Function

    Public Function GetObjectsDefaultTranslated() As String Implements IDbServerQueries.GetObjectsDefaultTranslated
        Return My.Resources.ServerQueries.SQLiteGetObjectsDefaultTranslated
    End Function

    ''' <summary>
    ''' User-object queries have no 20 text in either form.
    ''' </summary>
    Public Function GetObjectsUser20() As String Implements IDbServerQueries.GetObjectsUser20
        Return Nothing
    End Function

    Public Function GetObjectsUserTranslated20() As String Implements IDbServerQueries.GetObjectsUserTranslated20
        Return Nothing
    End Function

    ''' <summary>
    ''' The 50 user-object queries, plain and Translated, are the ones supplied.
    ''' </summary>
    Public Function GetObjectsUser50() As String Implements IDbServerQueries.GetObjectsUser50
        Return My.Resources.ServerQueries.SQLiteGetObjectsUser50
    End Function

    Public Function GetObjectsUserTranslated50() As String Implements IDbServerQueries.GetObjectsUserTranslated50
        Return My.Resources.ServerQueries.SQLiteGetObjectsUserTranslated50
    End Function

    ''' <summary>
    ''' Where queries for default objects come from resources separate from the GetObjects ones.
    ''' </summary>
    Public Function GetObjectsWhereDefault() As String Implements IDbServerQueries.GetObjectsWhereDefault
        Return My.Resources.ServerQueries.SQLiteGetObjectsWhereDefault
    End Function

    Public Function GetObjectsWhereDefaultTranslated() As String Implements IDbServerQueries.GetObjectsWhereDefaultTranslated
        Return My.Resources.ServerQueries.SQLiteGetObjectsWhereDefaultTranslated
    End Function

    ''' <summary>
    ''' As with the object lists, no 20 Where query is provided.
    ''' </summary>
    Public Function GetObjectsWhereUser20() As String Implements IDbServerQueries.GetObjectsWhereUser20
        Return Nothing
    End Function

    Public Function GetObjectsWhereUserTranslated20() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated20
        Return Nothing
    End Function

    ''' <summary>
    ''' Both 50 Where queries for user objects return resource text.
    ''' </summary>
    Public Function GetObjectsWhereUser50() As String Implements IDbServerQueries.GetObjectsWhereUser50
        Return My.Resources.ServerQueries.SQLiteGetObjectsWhereUser50
    End Function

    Public Function GetObjectsWhereUserTranslated50() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated50
        Return My.Resources.ServerQueries.SQLiteGetObjectsWhereUserTranslated50
    End Function

    ''' <summary>
    ''' Parameter list queries come as a plain and a Translated resource.
    ''' </summary>
    Public Function GetParameters() As String Implements IDbServerQueries.GetParameters
        Return My.Resources.ServerQueries.SQLiteGetParameters
    End Function

    Public Function GetParametersTranslated() As String Implements IDbServerQueries.GetParametersTranslated
        Return My.Resources.ServerQueries.SQLiteGetParametersTranslated
    End Function

    ''' <summary>
    ''' The 20 parameters-with-values pair returns Nothing; only the 50 pair has text.
    ''' </summary>
    Public Function GetParametersWithValuesQuery20() As String Implements IDbServerQueries.GetParametersWithValuesQuery20
        Return Nothing
    End Function

    Public Function GetParametersWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated20
        Return Nothing
    End Function

    Public Function GetParametersWithValuesQuery50() As String Implements IDbServerQueries.GetParametersWithValuesQuery50
        Return My.Resources.ServerQueries.SQLiteGetParametersWithValuesQuery50
    End Function

    Public Function GetParametersWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.SQLiteGetParametersWithValuesQueryTranslated50
    End Function

    ''' <summary>
    ''' GetProcedureFieldsTranslated has no plain partner among these members.
    ''' </summary>
    Public Function GetProcedureFieldsTranslated() As String Implements IDbServerQueries.GetProcedureFieldsTranslated
        Return My.Resources.ServerQueries.SQLiteGetProcedureFieldsTranslated
    End Function

    ''' <summary>
    ''' Each GetQueryFor member below reads its own SQLite resource; only the query-list member has
    ''' a Translated form.
    ''' </summary>
    Public Function GetQueryForColumnTranslation() As String Implements IDbServerQueries.GetQueryForColumnTranslation
        Return My.Resources.ServerQueries.SQLiteGetQueryForColumnTranslation
    End Function

    Public Function GetQueryForEventHandlers() As String Implements IDbServerQueries.GetQueryForEventHandlers
        Return My.Resources.ServerQueries.SQLiteGetQueryForEventHandlers
    End Function

    Public Function GetQueryForObjectFormats() As String Implements IDbServerQueries.GetQueryForObjectFormats
        Return My.Resources.ServerQueries.SQLiteGetQueryForObjectFormats
    End Function

    ''' <summary>
    ''' The object-format update query is a resource distinct from SaveObjectFormat below.
    ''' </summary>
    Public Function GetQueryForObjectFormatUpdate() As String Implements IDbServerQueries.GetQueryForObjectFormatUpdate
        Return My.Resources.ServerQueries.SQLiteGetQueryForObjectFormatUpdate
    End Function

    Public Function GetQueryForObjectTranslation() As String Implements IDbServerQueries.GetQueryForObjectTranslation
        Return My.Resources.ServerQueries.SQLiteGetQueryForObjectTranslation
    End Function

    ''' <summary>
    ''' GetQueryForParameterValues and GetParametersWithValuesQuery50 read separate resources.
    ''' </summary>
    Public Function GetQueryForParameterValues() As String Implements IDbServerQueries.GetQueryForParameterValues
        Return My.Resources.ServerQueries.SQLiteGetQueryForParameterValues
    End Function

    Public Function GetQueryForQueryList() As String Implements IDbServerQueries.GetQueryForQueryList
        Return My.Resources.ServerQueries.SQLiteGetQueryForQueryList
    End Function

    Public Function GetQueryForQueryListTranslated() As String Implements IDbServerQueries.GetQueryForQueryListTranslated
        Return My.Resources.ServerQueries.SQLiteGetQueryForQueryListTranslated
    End Function

    ''' <summary>
    ''' Returns Nothing for SQLite, while the PostgreSQL class supplies text for this member.
    ''' </summary>
    Public Function GetSchemasCanCreateTable() As String Implements IDbServerQueries.GetSchemasCanCreateTable
        Return Nothing
    End Function

    ''' <summary>
    ''' SaveObjectFormat returns the statement text only and does not execute anything.
    ''' </summary>
    Public Function SaveObjectFormat() As String Implements IDbServerQueries.SaveObjectFormat
        Return My.Resources.ServerQueries.SQLiteSaveObjectFormat
    End Function

    ''' <summary>
    ''' GetParamList yields Nothing, as it does in the PostgreSQL class.
    ''' </summary>
    Public Function GetParamList() As String Implements IDbServerQueries.GetParamList
        Return Nothing
    End Function

#End Region

End Class
End Namespace
