''' <summary>
''' Returns the SQL Server CE query for the current database name from resources, while callers
''' asking for the database list get Nothing.
''' </summary>
Class DbServerQueriesSqlServerCE
  Implements IDbServerQueries

  Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
    Return My.Resources.SqlCeGetDatabaseName
  End Function

  Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
    ' Not applicable
    Return Nothing
  End Function

End Class
