''' <summary>
''' Returns the DB2 queries, held as application resources, for reading the current database name
''' and listing databases.
''' </summary>
Class DbServerQueriesDB2
  Implements IDbServerQueries

  Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
    Return My.Resources.Db2GetDatabaseName
  End Function

  Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
    Return My.Resources.Db2GetDatabases
  End Function

End Class
