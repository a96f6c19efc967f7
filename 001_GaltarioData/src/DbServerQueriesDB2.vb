' Supplies the DB2 set of query strings behind IDbServerQueries. Each member returns a string from
' the ServerQueries resource whose key is the method name with Db2 in front, for example GetFields
' reads Db2GetFields. The class has no fields and no logic, so all of its behaviour sits in those
' resource strings; a caller gets DB2 text just by holding an instance of this type. Plain and
' Translated members, and the numbered 20, 30 and 50 members, each read their own key.
' GetParamList is the only member here with no DB2 text.
Namespace Galtario.Data
''' <summary>
''' Friend makes the type name visible only inside its own assembly. The members can still be called
''' on any instance passed around as IDbServerQueries.
''' </summary>
Friend Class DbServerQueriesDB2
    Implements IDbServerQueries

    ''' <summary>
    ''' The strongly typed My.Resources property reads the string through its ResourceManager on
    ''' every call. The lookup uses the resource class's Culture setting, or the current UI culture
    ''' when that is unset, so nothing is cached here.
    ''' </summary>
    Public Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
        Return My.Resources.ServerQueries.Db2GetDatabaseName
    End Function

    ''' <summary>
    ''' The Implements clause binds each method to its interface slot by the member it names, not by
    ''' the method's own name. Renaming a method here therefore leaves the interface mapping intact.
    ''' </summary>
    Public Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
        Return My.Resources.ServerQueries.Db2GetDatabases
    End Function

    ''' <summary>
    ''' GetFields and GetFieldsTranslated read two separate keys. A change meant for both forms of
    ''' the field text must be made in both resource entries.
    ''' </summary>
    Public Function GetFields() As String Implements IDbServerQueries.GetFields
        Return My.Resources.ServerQueries.Db2GetFields
    End Function

    Public Function GetFieldsTranslated() As String Implements IDbServerQueries.GetFieldsTranslated
        Return My.Resources.ServerQueries.Db2GetFieldsTranslated
    End Function

    ''' <summary>
    ''' The fields-with-values text comes in a 20 and a 50 form, and each has a Translated partner,
    ''' giving four independent keys.
    ''' </summary>
    Public Function GetFieldsWithValuesQuery20() As String Implements IDbServerQueries.GetFieldsWithValuesQuery20
        Return My.Resources.ServerQueries.Db2GetFieldsWithValuesQuery20
    End Function

    Public Function GetFieldsWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated20
        Return My.Resources.ServerQueries.Db2GetFieldsWithValuesQueryTranslated20
    End Function

    Public Function GetFieldsWithValuesQuery50() As String Implements IDbServerQueries.GetFieldsWithValuesQuery50
        Return My.Resources.ServerQueries.Db2GetFieldsWithValuesQuery50
    End Function

    Public Function GetFieldsWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.Db2GetFieldsWithValuesQueryTranslated50
    End Function

    ''' <summary>
    ''' Reads Db2GetFieldValues, which is a different key from the fields-with-values group above.
    ''' </summary>
    Public Function GetFieldValues() As String Implements IDbServerQueries.GetFieldValues
        Return My.Resources.ServerQueries.Db2GetFieldValues
    End Function

    ''' <summary>
    ''' Handlers are the only numbered group with a 30 form besides 20 and 50. DB2 supplies text for
    ''' all six handler members, plain and Translated.
    ''' </summary>
    Public Function GetHandlers20() As String Implements IDbServerQueries.GetHandlers20
        Return My.Resources.ServerQueries.Db2GetHandlers20
    End Function

    Public Function GetHandlers30() As String Implements IDbServerQueries.GetHandlers30
        Return My.Resources.ServerQueries.Db2GetHandlers30
    End Function

    Public Function GetHandlers50() As String Implements IDbServerQueries.GetHandlers50
        Return My.Resources.ServerQueries.Db2GetHandlers50
    End Function

    Public Function GetHandlersTranslated20() As String Implements IDbServerQueries.GetHandlersTranslated20
        Return My.Resources.ServerQueries.Db2GetHandlersTranslated20
    End Function

    Public Function GetHandlersTranslated30() As String Implements IDbServerQueries.GetHandlersTranslated30
        Return My.Resources.ServerQueries.Db2GetHandlersTranslated30
    End Function

    Public Function GetHandlersTranslated50() As String Implements IDbServerQueries.GetHandlersTranslated50
        Return My.Resources.ServerQueries.Db2GetHandlersTranslated50
    End Function

    ''' <summary>
    ''' GetObjectFormat and GetObjectFormatList read separate keys. They are also distinct from
    ''' GetQueryForObjectFormats, GetQueryForObjectFormatUpdate and SaveObjectFormat further down.
    ''' </summary>
    Public Function GetObjectFormat() As String Implements IDbServerQueries.GetObjectFormat
        Return My.Resources.ServerQueries.Db2GetObjectFormat
    End Function

    Public Function GetObjectFormatList() As String Implements IDbServerQueries.GetObjectFormatList
        Return My.Resources.ServerQueries.Db2GetObjectFormatList
    End Function

    ''' <summary>
    ''' The object-list text splits into Default and User forms, each with a separate Where member.
    ''' Only the User forms are numbered 20 and 50; the Default forms have no number.
    ''' </summary>
    Public Function GetObjectsDefault() As String Implements IDbServerQueries.GetObjectsDefault
        Return My.Resources.ServerQueries.Db2GetObjectsDefault
    End Function

    Public Function GetObjectsDefaultTranslated() As String Implements IDbServerQueries.GetObjectsDefaultTranslated
        Return My.Resources.ServerQueries.Db2GetObjectsDefaultTranslated
    End Function

    Public Function GetObjectsUser20() As String Implements IDbServerQueries.GetObjectsUser20
        Return My.Resources.ServerQueries.Db2GetObjectsUser20
    End Function

    Public Function GetObjectsUserTranslated20() As String Implements IDbServerQueries.GetObjectsUserTranslated20
        Return My.Resources.ServerQueries.Db2GetObjectsUserTranslated20
    End Function

    Public Function GetObjectsUser50() As String Implements IDbServerQueries.GetObjectsUser50
        Return My.Resources.ServerQueries.Db2GetObjectsUser50
    End Function

    Public Function GetObjectsUserTranslated50() As String Implements IDbServerQueries.GetObjectsUserTranslated50
        Return My.Resources.ServerQueries.Db2GetObjectsUserTranslated50
    End Function

    ''' <summary>
    ''' The Where members read their own keys, for example Db2GetObjectsWhereDefault. Their text
    ''' does not depend on the GetObjects members above.
    ''' </summary>
    Public Function GetObjectsWhereDefault() As String Implements IDbServerQueries.GetObjectsWhereDefault
        Return My.Resources.ServerQueries.Db2GetObjectsWhereDefault
    End Function

    Public Function GetObjectsWhereDefaultTranslated() As String Implements IDbServerQueries.GetObjectsWhereDefaultTranslated
        Return My.Resources.ServerQueries.Db2GetObjectsWhereDefaultTranslated
    End Function

    Public Function GetObjectsWhereUser20() As String Implements IDbServerQueries.GetObjectsWhereUser20
        Return My.Resources.ServerQueries.Db2GetObjectsWhereUser20
    End Function

    Public Function GetObjectsWhereUserTranslated20() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated20
        Return My.Resources.ServerQueries.Db2GetObjectsWhereUserTranslated20
    End Function

    Public Function GetObjectsWhereUser50() As String Implements IDbServerQueries.GetObjectsWhereUser50
        Return My.Resources.ServerQueries.Db2GetObjectsWhereUser50
    End Function

    Public Function GetObjectsWhereUserTranslated50() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated50
        Return My.Resources.ServerQueries.Db2GetObjectsWhereUserTranslated50
    End Function

    ''' <summary>
    ''' Parameters mirror the fields group: a plain and a Translated member, then 20 and 50
    ''' with-values forms, each with a Translated partner.
    ''' </summary>
    Public Function GetParameters() As String Implements IDbServerQueries.GetParameters
        Return My.Resources.ServerQueries.Db2GetParameters
    End Function

    Public Function GetParametersTranslated() As String Implements IDbServerQueries.GetParametersTranslated
        Return My.Resources.ServerQueries.Db2GetParametersTranslated
    End Function

    Public Function GetParametersWithValuesQuery20() As String Implements IDbServerQueries.GetParametersWithValuesQuery20
        Return My.Resources.ServerQueries.Db2GetParametersWithValuesQuery20
    End Function

    Public Function GetParametersWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated20
        Return My.Resources.ServerQueries.Db2GetParametersWithValuesQueryTranslated20
    End Function

    Public Function GetParametersWithValuesQuery50() As String Implements IDbServerQueries.GetParametersWithValuesQuery50
        Return My.Resources.ServerQueries.Db2GetParametersWithValuesQuery50
    End Function

    Public Function GetParametersWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.Db2GetParametersWithValuesQueryTranslated50
    End Function

    ''' <summary>
    ''' Only a Translated form exists for procedure fields; this class has no plain
    ''' GetProcedureFields member.
    ''' </summary>
    Public Function GetProcedureFieldsTranslated() As String Implements IDbServerQueries.GetProcedureFieldsTranslated
        Return My.Resources.ServerQueries.Db2GetProcedureFieldsTranslated
    End Function

    ''' <summary>
    ''' The GetQueryFor members each read a key of the form Db2GetQueryFor plus the rest of the
    ''' method name. Only the query-list member among them has a Translated partner.
    ''' </summary>
    Public Function GetQueryForColumnTranslation() As String Implements IDbServerQueries.GetQueryForColumnTranslation
        Return My.Resources.ServerQueries.Db2GetQueryForColumnTranslation
    End Function

    Public Function GetQueryForEventHandlers() As String Implements IDbServerQueries.GetQueryForEventHandlers
        Return My.Resources.ServerQueries.Db2GetQueryForEventHandlers
    End Function

    Public Function GetQueryForObjectFormats() As String Implements IDbServerQueries.GetQueryForObjectFormats
        Return My.Resources.ServerQueries.Db2GetQueryForObjectFormats
    End Function

    Public Function GetQueryForObjectFormatUpdate() As String Implements IDbServerQueries.GetQueryForObjectFormatUpdate
        Return My.Resources.ServerQueries.Db2GetQueryForObjectFormatUpdate
    End Function

    Public Function GetQueryForObjectTranslation() As String Implements IDbServerQueries.GetQueryForObjectTranslation
        Return My.Resources.ServerQueries.Db2GetQueryForObjectTranslation
    End Function

    Public Function GetQueryForParameterValues() As String Implements IDbServerQueries.GetQueryForParameterValues
        Return My.Resources.ServerQueries.Db2GetQueryForParameterValues
    End Function

    Public Function GetQueryForQueryList() As String Implements IDbServerQueries.GetQueryForQueryList
        Return My.Resources.ServerQueries.Db2GetQueryForQueryList
    End Function

    Public Function GetQueryForQueryListTranslated() As String Implements IDbServerQueries.GetQueryForQueryListTranslated
        Return My.Resources.ServerQueries.Db2GetQueryForQueryListTranslated
    End Function

    Public Function GetSchemasCanCreateTable() As String Implements IDbServerQueries.GetSchemasCanCreateTable
        Return My.Resources.ServerQueries.Db2GetSchemasCanCreateTable
    End Function

    ''' <summary>
    ''' The only key here that starts with Db2Save instead of Db2Get. Its text is separate from
    ''' Db2GetQueryForObjectFormatUpdate.
    ''' </summary>
    Public Function SaveObjectFormat() As String Implements IDbServerQueries.SaveObjectFormat
        Return My.Resources.ServerQueries.Db2SaveObjectFormat
    End Function

    ''' <summary>
    ''' Has no access modifier, and a class method then defaults to Public. It returns Nothing
    ''' instead of resource text. In VB, Nothing = "" compares True, but calling a member such as
    ''' Length on the result throws NullReferenceException.
    ''' </summary>
    Function GetParamList() As String Implements IDbServerQueries.GetParamList
        Return Nothing
    End Function

End Class
End Namespace
