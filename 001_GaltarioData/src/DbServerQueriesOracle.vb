' Supplies the Oracle set of query strings behind IDbServerQueries. Each member returns a
' ServerQueries resource string whose key is the method name prefixed with Ora, for example
' GetFields reads OraGetFields. The class has no state or logic beyond that mapping, so a caller
' chooses Oracle text just by holding this type. Every handler member, including the 20 forms,
' returns text. GetParamList is the only member that returns Nothing.
Namespace Galtario.Data
''' <summary>
''' Friend keeps the type name inside its assembly; instances are used through IDbServerQueries.
''' </summary>
Friend Class DbServerQueriesOracle
    Implements IDbServerQueries

    ''' <summary>
    ''' The key prefix is the short form Ora, not the full class suffix. A new member's resource key
    ''' has to follow that pattern for its generated property to exist under the matching name.
    ''' </summary>
    Public Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
        Return My.Resources.ServerQueries.OraGetDatabaseName
    End Function

    ''' <summary>
    ''' Each generated resource property reads through the ResourceManager using the resource
    ''' class's Culture, or the current UI culture when it is unset. No text is cached in this
    ''' class.
    ''' </summary>
    Public Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
        Return My.Resources.ServerQueries.OraGetDatabases
    End Function

    ''' <summary>
    ''' Plain and Translated field text are separate keys, so a change needed in both must be made
    ''' twice.
    ''' </summary>
    Public Function GetFields() As String Implements IDbServerQueries.GetFields
        Return My.Resources.ServerQueries.OraGetFields
    End Function

    Public Function GetFieldsTranslated() As String Implements IDbServerQueries.GetFieldsTranslated
        Return My.Resources.ServerQueries.OraGetFieldsTranslated
    End Function

    ''' <summary>
    ''' The with-values field text has 20 and 50 forms, each paired with a Translated form.
    ''' </summary>
    Public Function GetFieldsWithValuesQuery20() As String Implements IDbServerQueries.GetFieldsWithValuesQuery20
        Return My.Resources.ServerQueries.OraGetFieldsWithValuesQuery20
    End Function

    Public Function GetFieldsWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated20
        Return My.Resources.ServerQueries.OraGetFieldsWithValuesQueryTranslated20
    End Function

    Public Function GetFieldsWithValuesQuery50() As String Implements IDbServerQueries.GetFieldsWithValuesQuery50
        Return My.Resources.ServerQueries.OraGetFieldsWithValuesQuery50
    End Function

    Public Function GetFieldsWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.OraGetFieldsWithValuesQueryTranslated50
    End Function

    Public Function GetFieldValues() As String Implements IDbServerQueries.GetFieldValues
        Return My.Resources.ServerQueries.OraGetFieldValues
    End Function

    ''' <summary>
    ''' Unlike the MySQL and NuoDB classes, Oracle supplies the 20 handler form. All six handler
    ''' members here return text.
    ''' </summary>
    Public Function GetHandlers20() As String Implements IDbServerQueries.GetHandlers20
        Return My.Resources.ServerQueries.OraGetHandlers20
    End Function

    Public Function GetHandlers30() As String Implements IDbServerQueries.GetHandlers30
        Return My.Resources.ServerQueries.OraGetHandlers30
    End Function

    Public Function GetHandlers50() As String Implements IDbServerQueries.GetHandlers50
        Return My.Resources.ServerQueries.OraGetHandlers50
    End Function

    Public Function GetHandlersTranslated20() As String Implements IDbServerQueries.GetHandlersTranslated20
        Return My.Resources.ServerQueries.OraGetHandlersTranslated20
    End Function

    Public Function GetHandlersTranslated30() As String Implements IDbServerQueries.GetHandlersTranslated30
        Return My.Resources.ServerQueries.OraGetHandlersTranslated30
    End Function

    Public Function GetHandlersTranslated50() As String Implements IDbServerQueries.GetHandlersTranslated50
        Return My.Resources.ServerQueries.OraGetHandlersTranslated50
    End Function

    ''' <summary>
    ''' GetObjectFormat and GetObjectFormatList read separate keys. Both are distinct from the
    ''' object-format query, update and save keys below.
    ''' </summary>
    Public Function GetObjectFormat() As String Implements IDbServerQueries.GetObjectFormat
        Return My.Resources.ServerQueries.OraGetObjectFormat
    End Function

    Public Function GetObjectFormatList() As String Implements IDbServerQueries.GetObjectFormatList
        Return My.Resources.ServerQueries.OraGetObjectFormatList
    End Function

    ''' <summary>
    ''' The Default object text has a single unnumbered form. The User text has 20 and 50 forms, and
    ''' every one has a Translated partner.
    ''' </summary>
    Public Function GetObjectsDefault() As String Implements IDbServerQueries.GetObjectsDefault
        Return My.Resources.ServerQueries.OraGetObjectsDefault
    End Function

    Public Function GetObjectsDefaultTranslated() As String Implements IDbServerQueries.GetObjectsDefaultTranslated
        Return My.Resources.ServerQueries.OraGetObjectsDefaultTranslated
    End Function

    Public Function GetObjectsUser20() As String Implements IDbServerQueries.GetObjectsUser20
        Return My.Resources.ServerQueries.OraGetObjectsUser20
    End Function

    Public Function GetObjectsUserTranslated20() As String Implements IDbServerQueries.GetObjectsUserTranslated20
        Return My.Resources.ServerQueries.OraGetObjectsUserTranslated20
    End Function

    Public Function GetObjectsUser50() As String Implements IDbServerQueries.GetObjectsUser50
        Return My.Resources.ServerQueries.OraGetObjectsUser50
    End Function

    Public Function GetObjectsUserTranslated50() As String Implements IDbServerQueries.GetObjectsUserTranslated50
        Return My.Resources.ServerQueries.OraGetObjectsUserTranslated50
    End Function

    ''' <summary>
    ''' The Where members repeat the Default, User20 and User50 layout with independent keys.
    ''' </summary>
    Public Function GetObjectsWhereDefault() As String Implements IDbServerQueries.GetObjectsWhereDefault
        Return My.Resources.ServerQueries.OraGetObjectsWhereDefault
    End Function

    Public Function GetObjectsWhereDefaultTranslated() As String Implements IDbServerQueries.GetObjectsWhereDefaultTranslated
        Return My.Resources.ServerQueries.OraGetObjectsWhereDefaultTranslated
    End Function

    Public Function GetObjectsWhereUser20() As String Implements IDbServerQueries.GetObjectsWhereUser20
        Return My.Resources.ServerQueries.OraGetObjectsWhereUser20
    End Function

    Public Function GetObjectsWhereUserTranslated20() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated20
        Return My.Resources.ServerQueries.OraGetObjectsWhereUserTranslated20
    End Function

    Public Function GetObjectsWhereUser50() As String Implements IDbServerQueries.GetObjectsWhereUser50
        Return My.Resources.ServerQueries.OraGetObjectsWhereUser50
    End Function

    Public Function GetObjectsWhereUserTranslated50() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated50
        Return My.Resources.ServerQueries.OraGetObjectsWhereUserTranslated50
    End Function

    ''' <summary>
    ''' The parameter members follow the same plain, Translated and numbered with-values pattern as
    ''' the field members.
    ''' </summary>
    Public Function GetParameters() As String Implements IDbServerQueries.GetParameters
        Return My.Resources.ServerQueries.OraGetParameters
    End Function

    Public Function GetParametersTranslated() As String Implements IDbServerQueries.GetParametersTranslated
        Return My.Resources.ServerQueries.OraGetParametersTranslated
    End Function

    Public Function GetParametersWithValuesQuery20() As String Implements IDbServerQueries.GetParametersWithValuesQuery20
        Return My.Resources.ServerQueries.OraGetParametersWithValuesQuery20
    End Function

    Public Function GetParametersWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated20
        Return My.Resources.ServerQueries.OraGetParametersWithValuesQueryTranslated20
    End Function

    Public Function GetParametersWithValuesQuery50() As String Implements IDbServerQueries.GetParametersWithValuesQuery50
        Return My.Resources.ServerQueries.OraGetParametersWithValuesQuery50
    End Function

    Public Function GetParametersWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.OraGetParametersWithValuesQueryTranslated50
    End Function

    ''' <summary>
    ''' Procedure fields appear only in Translated form in this class.
    ''' </summary>
    Public Function GetProcedureFieldsTranslated() As String Implements IDbServerQueries.GetProcedureFieldsTranslated
        Return My.Resources.ServerQueries.OraGetProcedureFieldsTranslated
    End Function

    ''' <summary>
    ''' Each GetQueryFor key is OraGetQueryFor plus the rest of the method name. Only the query-list
    ''' member also has a Translated form.
    ''' </summary>
    Public Function GetQueryForColumnTranslation() As String Implements IDbServerQueries.GetQueryForColumnTranslation
        Return My.Resources.ServerQueries.OraGetQueryForColumnTranslation
    End Function

    Public Function GetQueryForEventHandlers() As String Implements IDbServerQueries.GetQueryForEventHandlers
        Return My.Resources.ServerQueries.OraGetQueryForEventHandlers
    End Function

    Public Function GetQueryForObjectFormats() As String Implements IDbServerQueries.GetQueryForObjectFormats
        Return My.Resources.ServerQueries.OraGetQueryForObjectFormats
    End Function

    Public Function GetQueryForObjectFormatUpdate() As String Implements IDbServerQueries.GetQueryForObjectFormatUpdate
        Return My.Resources.ServerQueries.OraGetQueryForObjectFormatUpdate
    End Function

    Public Function GetQueryForObjectTranslation() As String Implements IDbServerQueries.GetQueryForObjectTranslation
        Return My.Resources.ServerQueries.OraGetQueryForObjectTranslation
    End Function

    Public Function GetQueryForParameterValues() As String Implements IDbServerQueries.GetQueryForParameterValues
        Return My.Resources.ServerQueries.OraGetQueryForParameterValues
    End Function

    Public Function GetQueryForQueryList() As String Implements IDbServerQueries.GetQueryForQueryList
        Return My.Resources.ServerQueries.OraGetQueryForQueryList
    End Function

    Public Function GetQueryForQueryListTranslated() As String Implements IDbServerQueries.GetQueryForQueryListTranslated
        Return My.Resources.ServerQueries.OraGetQueryForQueryListTranslated
    End Function

    Public Function GetSchemasCanCreateTable() As String Implements IDbServerQueries.GetSchemasCanCreateTable
        Return My.Resources.ServerQueries.OraGetSchemasCanCreateTable
    End Function

    ''' <summary>
    ''' The only key in this class starting with OraSave instead of OraGet.
    ''' </summary>
    Public Function SaveObjectFormat() As String Implements IDbServerQueries.SaveObjectFormat
        Return My.Resources.ServerQueries.OraSaveObjectFormat
    End Function

    ''' <summary>
    ''' Public by default because no modifier is given. It returns Nothing, so code that uses the
    ''' result must test for Nothing before calling members on it.
    ''' </summary>
    Function GetParamList() As String Implements IDbServerQueries.GetParamList
        Return Nothing
    End Function
End Class
End Namespace
