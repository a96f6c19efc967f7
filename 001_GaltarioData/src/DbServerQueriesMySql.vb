' Supplies the MySQL set of query strings behind IDbServerQueries. Each member returns a
' ServerQueries resource string keyed by the method name with MySql in front, for example
' GetFields reads MySqlGetFields. The class keeps no state, so which dialect's text a caller gets
' depends only on which implementing type it holds. Two members have no MySQL text and return
' Nothing: GetHandlers20 and GetHandlersTranslated20. Unlike the DB2, NuoDB and Oracle classes in
' this document, this one returns real text from GetParamList.
Namespace Galtario.Data
''' <summary>
''' Friend restricts the type name to its assembly. Callers elsewhere work with instances through
''' IDbServerQueries.
''' </summary>
Friend Class DbServerQueriesMySql
    Implements IDbServerQueries

    ''' <summary>
    ''' Each call goes through the generated resource property. That property asks the
    ''' ResourceManager for the key using the resource class's Culture, or the current UI culture
    ''' when none is set.
    ''' </summary>
    Public Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
        Return My.Resources.ServerQueries.MySqlGetDatabaseName
    End Function

    Public Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
        Return My.Resources.ServerQueries.MySqlGetDatabases
    End Function

    ''' <summary>
    ''' The plain and Translated field members read different keys. Updating MySqlGetFields leaves
    ''' MySqlGetFieldsTranslated unchanged.
    ''' </summary>
    Public Function GetFields() As String Implements IDbServerQueries.GetFields
        Return My.Resources.ServerQueries.MySqlGetFields
    End Function

    Public Function GetFieldsTranslated() As String Implements IDbServerQueries.GetFieldsTranslated
        Return My.Resources.ServerQueries.MySqlGetFieldsTranslated
    End Function

    ''' <summary>
    ''' Four separate keys back the fields-with-values group: 20 and 50, each with a Translated
    ''' form.
    ''' </summary>
    Public Function GetFieldsWithValuesQuery20() As String Implements IDbServerQueries.GetFieldsWithValuesQuery20
        Return My.Resources.ServerQueries.MySqlGetFieldsWithValuesQuery20
    End Function

    Public Function GetFieldsWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated20
        Return My.Resources.ServerQueries.MySqlGetFieldsWithValuesQueryTranslated20
    End Function

    Public Function GetFieldsWithValuesQuery50() As String Implements IDbServerQueries.GetFieldsWithValuesQuery50
        Return My.Resources.ServerQueries.MySqlGetFieldsWithValuesQuery50
    End Function

    Public Function GetFieldsWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.MySqlGetFieldsWithValuesQueryTranslated50
    End Function

    Public Function GetFieldValues() As String Implements IDbServerQueries.GetFieldValues
        Return My.Resources.ServerQueries.MySqlGetFieldValues
    End Function

    ''' <summary>
    ''' No MySQL text exists for the 20 handler form, so the result is Nothing, not a string. A
    ''' caller has to test for Nothing before using it, because calling an instance member on it
    ''' throws NullReferenceException.
    ''' </summary>
    Public Function GetHandlers20() As String Implements IDbServerQueries.GetHandlers20
        Return Nothing
    End Function

    ''' <summary>
    ''' The 30 and 50 handler forms do have MySQL text, so only the 20 form of this group is missing
    ''' for this dialect.
    ''' </summary>
    Public Function GetHandlers30() As String Implements IDbServerQueries.GetHandlers30
        Return My.Resources.ServerQueries.MySqlGetHandlers30
    End Function

    Public Function GetHandlers50() As String Implements IDbServerQueries.GetHandlers50
        Return My.Resources.ServerQueries.MySqlGetHandlers50
    End Function

    ''' <summary>
    ''' The Translated 20 handler member also returns Nothing, matching GetHandlers20, so both forms
    ''' of the 20 handler text are absent together.
    ''' </summary>
    Public Function GetHandlersTranslated20() As String Implements IDbServerQueries.GetHandlersTranslated20
        Return Nothing
    End Function

    Public Function GetHandlersTranslated30() As String Implements IDbServerQueries.GetHandlersTranslated30
        Return My.Resources.ServerQueries.MySqlGetHandlersTranslated30
    End Function

    Public Function GetHandlersTranslated50() As String Implements IDbServerQueries.GetHandlersTranslated50
        Return My.Resources.ServerQueries.MySqlGetHandlersTranslated50
    End Function

    ''' <summary>
    ''' GetObjectFormat and GetObjectFormatList are independent keys. They are also separate from
    ''' the object-format update, save and GetQueryForObjectFormats text below.
    ''' </summary>
    Public Function GetObjectFormat() As String Implements IDbServerQueries.GetObjectFormat
        Return My.Resources.ServerQueries.MySqlGetObjectFormat
    End Function

    Public Function GetObjectFormatList() As String Implements IDbServerQueries.GetObjectFormatList
        Return My.Resources.ServerQueries.MySqlGetObjectFormatList
    End Function

    ''' <summary>
    ''' Default object-list text has no numbered form. The User text below exists in 20 and 50
    ''' forms, and each of these has a Translated partner.
    ''' </summary>
    Public Function GetObjectsDefault() As String Implements IDbServerQueries.GetObjectsDefault
        Return My.Resources.ServerQueries.MySqlGetObjectsDefault
    End Function

    Public Function GetObjectsDefaultTranslated() As String Implements IDbServerQueries.GetObjectsDefaultTranslated
        Return My.Resources.ServerQueries.MySqlGetObjectsDefaultTranslated
    End Function

    Public Function GetObjectsUser20() As String Implements IDbServerQueries.GetObjectsUser20
        Return My.Resources.ServerQueries.MySqlGetObjectsUser20
    End Function

    Public Function GetObjectsUserTranslated20() As String Implements IDbServerQueries.GetObjectsUserTranslated20
        Return My.Resources.ServerQueries.MySqlGetObjectsUserTranslated20
    End Function

    Public Function GetObjectsUser50() As String Implements IDbServerQueries.GetObjectsUser50
        Return My.Resources.ServerQueries.MySqlGetObjectsUser50
    End Function

    Public Function GetObjectsUserTranslated50() As String Implements IDbServerQueries.GetObjectsUserTranslated50
        Return My.Resources.ServerQueries.MySqlGetObjectsUserTranslated50
    End Function

    ''' <summary>
    ''' The Where members come in the same Default and User shape as the object-list members, but
    ''' they read separate keys such as MySqlGetObjectsWhereDefault.
    ''' </summary>
    Public Function GetObjectsWhereDefault() As String Implements IDbServerQueries.GetObjectsWhereDefault
        Return My.Resources.ServerQueries.MySqlGetObjectsWhereDefault
    End Function

    Public Function GetObjectsWhereDefaultTranslated() As String Implements IDbServerQueries.GetObjectsWhereDefaultTranslated
        Return My.Resources.ServerQueries.MySqlGetObjectsWhereDefaultTranslated
    End Function

    Public Function GetObjectsWhereUser20() As String Implements IDbServerQueries.GetObjectsWhereUser20
        Return My.Resources.ServerQueries.MySqlGetObjectsWhereUser20
    End Function

    Public Function GetObjectsWhereUserTranslated20() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated20
        Return My.Resources.ServerQueries.MySqlGetObjectsWhereUserTranslated20
    End Function

    Public Function GetObjectsWhereUser50() As String Implements IDbServerQueries.GetObjectsWhereUser50
        Return My.Resources.ServerQueries.MySqlGetObjectsWhereUser50
    End Function

    Public Function GetObjectsWhereUserTranslated50() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated50
        Return My.Resources.ServerQueries.MySqlGetObjectsWhereUserTranslated50
    End Function

    ''' <summary>
    ''' The parameter group mirrors the fields group: plain, Translated, and 20 and 50 with-values
    ''' forms with Translated partners.
    ''' </summary>
    Public Function GetParameters() As String Implements IDbServerQueries.GetParameters
        Return My.Resources.ServerQueries.MySqlGetParameters
    End Function

    Public Function GetParametersTranslated() As String Implements IDbServerQueries.GetParametersTranslated
        Return My.Resources.ServerQueries.MySqlGetParametersTranslated
    End Function

    Public Function GetParametersWithValuesQuery20() As String Implements IDbServerQueries.GetParametersWithValuesQuery20
        Return My.Resources.ServerQueries.MySqlGetParametersWithValuesQuery20
    End Function

    Public Function GetParametersWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated20
        Return My.Resources.ServerQueries.MySqlGetParametersWithValuesQueryTranslated20
    End Function

    Public Function GetParametersWithValuesQuery50() As String Implements IDbServerQueries.GetParametersWithValuesQuery50
        Return My.Resources.ServerQueries.MySqlGetParametersWithValuesQuery50
    End Function

    Public Function GetParametersWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.MySqlGetParametersWithValuesQueryTranslated50
    End Function

    ''' <summary>
    ''' Only a Translated procedure-fields member exists; there is no plain counterpart in this
    ''' class.
    ''' </summary>
    Public Function GetProcedureFieldsTranslated() As String Implements IDbServerQueries.GetProcedureFieldsTranslated
        Return My.Resources.ServerQueries.MySqlGetProcedureFieldsTranslated
    End Function

    ''' <summary>
    ''' Each GetQueryFor member reads a key made of MySql, GetQueryFor and the rest of the method
    ''' name. Only the query-list member has a Translated partner.
    ''' </summary>
    Public Function GetQueryForColumnTranslation() As String Implements IDbServerQueries.GetQueryForColumnTranslation
        Return My.Resources.ServerQueries.MySqlGetQueryForColumnTranslation
    End Function

    Public Function GetQueryForEventHandlers() As String Implements IDbServerQueries.GetQueryForEventHandlers
        Return My.Resources.ServerQueries.MySqlGetQueryForEventHandlers
    End Function

    Public Function GetQueryForObjectFormats() As String Implements IDbServerQueries.GetQueryForObjectFormats
        Return My.Resources.ServerQueries.MySqlGetQueryForObjectFormats
    End Function

    Public Function GetQueryForObjectFormatUpdate() As String Implements IDbServerQueries.GetQueryForObjectFormatUpdate
        Return My.Resources.ServerQueries.MySqlGetQueryForObjectFormatUpdate
    End Function

    Public Function GetQueryForObjectTranslation() As String Implements IDbServerQueries.GetQueryForObjectTranslation
        Return My.Resources.ServerQueries.MySqlGetQueryForObjectTranslation
    End Function

    Public Function GetQueryForParameterValues() As String Implements IDbServerQueries.GetQueryForParameterValues
        Return My.Resources.ServerQueries.MySqlGetQueryForParameterValues
    End Function

    Public Function GetQueryForQueryList() As String Implements IDbServerQueries.GetQueryForQueryList
        Return My.Resources.ServerQueries.MySqlGetQueryForQueryList
    End Function

    Public Function GetQueryForQueryListTranslated() As String Implements IDbServerQueries.GetQueryForQueryListTranslated
        Return My.Resources.ServerQueries.MySqlGetQueryForQueryListTranslated
    End Function

    Public Function GetSchemasCanCreateTable() As String Implements IDbServerQueries.GetSchemasCanCreateTable
        Return My.Resources.ServerQueries.MySqlGetSchemasCanCreateTable
    End Function

    ''' <summary>
    ''' The one key here with MySqlSave in place of MySqlGet.
    ''' </summary>
    Public Function SaveObjectFormat() As String Implements IDbServerQueries.SaveObjectFormat
        Return My.Resources.ServerQueries.MySqlSaveObjectFormat
    End Function

    ''' <summary>
    ''' Has no access modifier, so it is Public by default. It is the only member of the four
    ''' dialect classes in this document that returns a resource for GetParamList; the others return
    ''' Nothing.
    ''' </summary>
    Function GetParamList() As String Implements IDbServerQueries.GetParamList
        Return My.Resources.ServerQueries.MySqlGetParamList
    End Function

End Class
End Namespace
