' Swaps in PostgreSQL 8 query strings for the Default, User50 and Where object-list members of
' DbServerQueriesPostgreSql. Every other member, including the User20 object members, is inherited
' unchanged.
Namespace Galtario.Data
''' <summary>
''' Overrides dispatch virtually, so these texts are returned even when the instance is called
''' through a DbServerQueriesPostgreSql reference.
''' </summary>
Friend Class DbServerQueriesPostgreSql8
    Inherits DbServerQueriesPostgreSql

    Public Overrides Function GetObjectsDefault() As String
        Return My.Resources.ServerQueries.PostgreSql8GetObjectsDefault
    End Function

    Public Overrides Function GetObjectsDefaultTranslated() As String
        Return My.Resources.ServerQueries.PostgreSql8GetObjectsDefaultTranslated
    End Function

    ''' <summary>
    ''' Only the 50 User forms are overridden here; the 20 forms still come from the base class.
    ''' </summary>
    Public Overrides Function GetObjectsUser50() As String
        Return My.Resources.ServerQueries.PostgreSql8GetObjectsUser50
    End Function

    Public Overrides Function GetObjectsUserTranslated50() As String
        Return My.Resources.ServerQueries.PostgreSql8GetObjectsUserTranslated50
    End Function

    Public Overrides Function GetObjectsWhereDefault() As String
        Return My.Resources.ServerQueries.PostgreSql8GetObjectsWhereDefault
    End Function

    Public Overrides Function GetObjectsWhereDefaultTranslated() As String
        Return My.Resources.ServerQueries.PostgreSql8GetObjectsWhereDefaultTranslated
    End Function

    Public Overrides Function GetObjectsWhereUser50() As String
        Return My.Resources.ServerQueries.PostgreSql8GetObjectsWhereUser50
    End Function

    Public Overrides Function GetObjectsWhereUserTranslated50() As String
        Return My.Resources.ServerQueries.PostgreSql8GetObjectsWhereUserTranslated50
    End Function


End Class
End Namespace
