''' <summary>
''' Returns the SQL Server queries, held as application resources, for reading the current database
''' name and listing the server's databases.
''' </summary>
Class DbServerQueriesSqlServer
  Implements IDbServerQueries

  Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
    Return My.Resources.SqlGetDatabaseName
  End Function

  Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
    Return My.Resources.SqlGetDatabases
  End Function

End Class
