''' <summary>
''' Returns the Oracle queries, held as application resources, for reading the current database name
''' and listing the server's databases.
''' </summary>
Class DbServerQueriesOracle
  Implements IDbServerQueries

  Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
    Return My.Resources.OraGetDatabaseName
  End Function

  Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
    Return My.Resources.OraGetDatabases
  End Function

End Class
