' Supplies the NuoDB set of query strings behind IDbServerQueries. Each member returns a
' ServerQueries resource string whose key is the method name prefixed with NuoDb, spelled with a
' lowercase b unlike the class name. The class holds no fields, so every call is a fresh resource
' lookup and instances differ only by type. Three members have no NuoDB text and return Nothing:
' GetHandlers20, GetHandlersTranslated20 and GetParamList. All other members return resource text.
Namespace Galtario.Data
''' <summary>
''' Friend limits the type name to this assembly; other code uses instances as IDbServerQueries.
''' </summary>
Friend Class DbServerQueriesNuoDB
    Implements IDbServerQueries

    ''' <summary>
    ''' The key prefix is NuoDb, not NuoDB. A resource added for a new member must follow that
    ''' spelling, because the generated property name is taken from the key.
    ''' </summary>
    Public Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
        Return My.Resources.ServerQueries.NuoDbGetDatabaseName
    End Function

    Public Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
        Return My.Resources.ServerQueries.NuoDbGetDatabases
    End Function

    ''' <summary>
    ''' GetFields and GetFieldsTranslated read distinct keys, so each of the two texts is edited on
    ''' its own.
    ''' </summary>
    Public Function GetFields() As String Implements IDbServerQueries.GetFields
        Return My.Resources.ServerQueries.NuoDbGetFields
    End Function

    Public Function GetFieldsTranslated() As String Implements IDbServerQueries.GetFieldsTranslated
        Return My.Resources.ServerQueries.NuoDbGetFieldsTranslated
    End Function

    ''' <summary>
    ''' The fields-with-values group has 20 and 50 forms, each paired with a Translated form, for
    ''' four keys in all.
    ''' </summary>
    Public Function GetFieldsWithValuesQuery20() As String Implements IDbServerQueries.GetFieldsWithValuesQuery20
        Return My.Resources.ServerQueries.NuoDbGetFieldsWithValuesQuery20
    End Function

    Public Function GetFieldsWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated20
        Return My.Resources.ServerQueries.NuoDbGetFieldsWithValuesQueryTranslated20
    End Function

    Public Function GetFieldsWithValuesQuery50() As String Implements IDbServerQueries.GetFieldsWithValuesQuery50
        Return My.Resources.ServerQueries.NuoDbGetFieldsWithValuesQuery50
    End Function

    Public Function GetFieldsWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.NuoDbGetFieldsWithValuesQueryTranslated50
    End Function

    ''' <summary>
    ''' GetFieldValues reads NuoDbGetFieldValues, which is apart from the fields-with-values keys
    ''' above.
    ''' </summary>
    Public Function GetFieldValues() As String Implements IDbServerQueries.GetFieldValues
        Return My.Resources.ServerQueries.NuoDbGetFieldValues
    End Function

    ''' <summary>
    ''' There is no NuoDB text for the 20 handler form, so this returns Nothing. Code receiving it
    ''' must check for Nothing before calling members on it, or a NullReferenceException follows.
    ''' </summary>
    Public Function GetHandlers20() As String Implements IDbServerQueries.GetHandlers20
        Return Nothing
    End Function

    ''' <summary>
    ''' The 30 and 50 handler forms return NuoDB text. Among the handler members, only the two 20
    ''' forms are empty for this dialect.
    ''' </summary>
    Public Function GetHandlers30() As String Implements IDbServerQueries.GetHandlers30
        Return My.Resources.ServerQueries.NuoDbGetHandlers30
    End Function

    Public Function GetHandlers50() As String Implements IDbServerQueries.GetHandlers50
        Return My.Resources.ServerQueries.NuoDbGetHandlers50
    End Function

    ''' <summary>
    ''' Returns Nothing like GetHandlers20, so the plain and Translated 20 handler members are
    ''' absent as a pair.
    ''' </summary>
    Public Function GetHandlersTranslated20() As String Implements IDbServerQueries.GetHandlersTranslated20
        Return Nothing
    End Function

    Public Function GetHandlersTranslated30() As String Implements IDbServerQueries.GetHandlersTranslated30
        Return My.Resources.ServerQueries.NuoDbGetHandlersTranslated30
    End Function

    Public Function GetHandlersTranslated50() As String Implements IDbServerQueries.GetHandlersTranslated50
        Return My.Resources.ServerQueries.NuoDbGetHandlersTranslated50
    End Function

    ''' <summary>
    ''' GetObjectFormat and GetObjectFormatList are separate keys. They are also distinct from
    ''' GetQueryForObjectFormats, GetQueryForObjectFormatUpdate and SaveObjectFormat.
    ''' </summary>
    Public Function GetObjectFormat() As String Implements IDbServerQueries.GetObjectFormat
        Return My.Resources.ServerQueries.NuoDbGetObjectFormat
    End Function

    Public Function GetObjectFormatList() As String Implements IDbServerQueries.GetObjectFormatList
        Return My.Resources.ServerQueries.NuoDbGetObjectFormatList
    End Function

    ''' <summary>
    ''' The Default object text has no number. The User object text has 20 and 50 forms, and every
    ''' one of these has a Translated partner.
    ''' </summary>
    Public Function GetObjectsDefault() As String Implements IDbServerQueries.GetObjectsDefault
        Return My.Resources.ServerQueries.NuoDbGetObjectsDefault
    End Function

    Public Function GetObjectsDefaultTranslated() As String Implements IDbServerQueries.GetObjectsDefaultTranslated
        Return My.Resources.ServerQueries.NuoDbGetObjectsDefaultTranslated
    End Function

    Public Function GetObjectsUser20() As String Implements IDbServerQueries.GetObjectsUser20
        Return My.Resources.ServerQueries.NuoDbGetObjectsUser20
    End Function

    Public Function GetObjectsUserTranslated20() As String Implements IDbServerQueries.GetObjectsUserTranslated20
        Return My.Resources.ServerQueries.NuoDbGetObjectsUserTranslated20
    End Function

    Public Function GetObjectsUser50() As String Implements IDbServerQueries.GetObjectsUser50
        Return My.Resources.ServerQueries.NuoDbGetObjectsUser50
    End Function

    Public Function GetObjectsUserTranslated50() As String Implements IDbServerQueries.GetObjectsUserTranslated50
        Return My.Resources.ServerQueries.NuoDbGetObjectsUserTranslated50
    End Function

    ''' <summary>
    ''' The Where members use the same Default, User20 and User50 layout with their own keys.
    ''' </summary>
    Public Function GetObjectsWhereDefault() As String Implements IDbServerQueries.GetObjectsWhereDefault
        Return My.Resources.ServerQueries.NuoDbGetObjectsWhereDefault
    End Function

    Public Function GetObjectsWhereDefaultTranslated() As String Implements IDbServerQueries.GetObjectsWhereDefaultTranslated
        Return My.Resources.ServerQueries.NuoDbGetObjectsWhereDefaultTranslated
    End Function

    Public Function GetObjectsWhereUser20() As String Implements IDbServerQueries.GetObjectsWhereUser20
        Return My.Resources.ServerQueries.NuoDbGetObjectsWhereUser20
    End Function

    Public Function GetObjectsWhereUserTranslated20() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated20
        Return My.Resources.ServerQueries.NuoDbGetObjectsWhereUserTranslated20
    End Function

    Public Function GetObjectsWhereUser50() As String Implements IDbServerQueries.GetObjectsWhereUser50
        Return My.Resources.ServerQueries.NuoDbGetObjectsWhereUser50
    End Function

    Public Function GetObjectsWhereUserTranslated50() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated50
        Return My.Resources.ServerQueries.NuoDbGetObjectsWhereUserTranslated50
    End Function

    ''' <summary>
    ''' The parameter members mirror the field members, with plain, Translated and numbered
    ''' with-values forms.
    ''' </summary>
    Public Function GetParameters() As String Implements IDbServerQueries.GetParameters
        Return My.Resources.ServerQueries.NuoDbGetParameters
    End Function

    Public Function GetParametersTranslated() As String Implements IDbServerQueries.GetParametersTranslated
        Return My.Resources.ServerQueries.NuoDbGetParametersTranslated
    End Function

    Public Function GetParametersWithValuesQuery20() As String Implements IDbServerQueries.GetParametersWithValuesQuery20
        Return My.Resources.ServerQueries.NuoDbGetParametersWithValuesQuery20
    End Function

    Public Function GetParametersWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated20
        Return My.Resources.ServerQueries.NuoDbGetParametersWithValuesQueryTranslated20
    End Function

    Public Function GetParametersWithValuesQuery50() As String Implements IDbServerQueries.GetParametersWithValuesQuery50
        Return My.Resources.ServerQueries.NuoDbGetParametersWithValuesQuery50
    End Function

    Public Function GetParametersWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.NuoDbGetParametersWithValuesQueryTranslated50
    End Function

    ''' <summary>
    ''' Procedure fields exist only in Translated form here.
    ''' </summary>
    Public Function GetProcedureFieldsTranslated() As String Implements IDbServerQueries.GetProcedureFieldsTranslated
        Return My.Resources.ServerQueries.NuoDbGetProcedureFieldsTranslated
    End Function

    ''' <summary>
    ''' Each GetQueryFor key is NuoDbGetQueryFor followed by the rest of the method name. Among
    ''' these, only the query-list member has a Translated form.
    ''' </summary>
    Public Function GetQueryForColumnTranslation() As String Implements IDbServerQueries.GetQueryForColumnTranslation
        Return My.Resources.ServerQueries.NuoDbGetQueryForColumnTranslation
    End Function

    Public Function GetQueryForEventHandlers() As String Implements IDbServerQueries.GetQueryForEventHandlers
        Return My.Resources.ServerQueries.NuoDbGetQueryForEventHandlers
    End Function

    Public Function GetQueryForObjectFormats() As String Implements IDbServerQueries.GetQueryForObjectFormats
        Return My.Resources.ServerQueries.NuoDbGetQueryForObjectFormats
    End Function

    Public Function GetQueryForObjectFormatUpdate() As String Implements IDbServerQueries.GetQueryForObjectFormatUpdate
        Return My.Resources.ServerQueries.NuoDbGetQueryForObjectFormatUpdate
    End Function

    Public Function GetQueryForObjectTranslation() As String Implements IDbServerQueries.GetQueryForObjectTranslation
        Return My.Resources.ServerQueries.NuoDbGetQueryForObjectTranslation
    End Function

    Public Function GetQueryForParameterValues() As String Implements IDbServerQueries.GetQueryForParameterValues
        Return My.Resources.ServerQueries.NuoDbGetQueryForParameterValues
    End Function

    Public Function GetQueryForQueryList() As String Implements IDbServerQueries.GetQueryForQueryList
        Return My.Resources.ServerQueries.NuoDbGetQueryForQueryList
    End Function

    Public Function GetQueryForQueryListTranslated() As String Implements IDbServerQueries.GetQueryForQueryListTranslated
        Return My.Resources.ServerQueries.NuoDbGetQueryForQueryListTranslated
    End Function

    Public Function GetSchemasCanCreateTable() As String Implements IDbServerQueries.GetSchemasCanCreateTable
        Return My.Resources.ServerQueries.NuoDbGetSchemasCanCreateTable
    End Function

    ''' <summary>
    ''' Uses the one key here with NuoDbSave instead of NuoDbGet.
    ''' </summary>
    Public Function SaveObjectFormat() As String Implements IDbServerQueries.SaveObjectFormat
        Return My.Resources.ServerQueries.NuoDbSaveObjectFormat
    End Function

    ''' <summary>
    ''' Public by default, since a class method without a modifier is Public. It returns Nothing;
    ''' Nothing = "" evaluates True in VB, yet member access on the result throws.
    ''' </summary>
    Function GetParamList() As String Implements IDbServerQueries.GetParamList
        Return Nothing
    End Function

End Class
End Namespace
