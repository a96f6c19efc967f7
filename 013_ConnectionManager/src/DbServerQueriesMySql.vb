''' <summary>
''' Returns the MySQL queries, held as application resources, for reading the current database name
''' and listing the server's databases.
''' </summary>
Class DbServerQueriesMySql
  Implements IDbServerQueries

  Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
    Return My.Resources.MySqlGetDatabaseName
  End Function

  Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
    Return My.Resources.MySqlGetDatabases
  End Function

End Class
