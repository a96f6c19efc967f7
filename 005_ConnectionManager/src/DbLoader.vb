' Wraps DbSqlConnect calls for a DbObjectConnection, passing the connection's provider and
' connection string. The outcome of the last call is read back through DbLastExecuteStatus, which
' ShowLastMessage uses to report failures.
Imports System.Collections.Generic

Friend NotInheritable Class DbLoader
    Private Sub New()
    End Sub

#Region "Acciones sobre la base de datos"

    Friend Shared Sub ShowLastMessage(title As String)
        ' Only a status other than Ok shows a message, so callers can call this after every
        ' operation.
        If (DbLoader.LastStatus() <> DbExecuteStatus.Ok) Then
            MsgBox(DbLoader.LastMessage(), MsgBoxStyle.Exclamation, title)
        End If
    End Sub

    Friend Shared Function LastMessage() As String
        Return DbLastExecuteStatus.LastMessage
    End Function
    Friend Shared Function LastStatus() As DbExecuteStatus
        Return DbLastExecuteStatus.LastStatus
    End Function

    ' Obtiene la ruta del ejecutable.
    Friend Shared ReadOnly Property ExecutablePath As String
        Get
            ' The first command-line argument is the program path as the process was started.
            Return System.Environment.GetCommandLineArgs()(0)
        End Get
    End Property

    Friend Shared Function ExecuteNonQuery(connection As DbObjectConnection, commandText As String, infoMessageHandler As EventHandler(Of DbInfoMessageEventArgs)) As Boolean
        If (Not DbSqlConnect.DbExecuteNonQuery(connection.DatabaseProvider, connection.DatabaseConnectionString, commandText, infoMessageHandler)) Then
            Return False
        End If

        Return True
    End Function
    Friend Shared Function TestConnection(connection As DbObjectConnection, [force] As Boolean, connectionTimeout As Integer) As DbExecuteStatus
        ' Without provider queries, the connection can't be tested, and the provider is reported
        ' as unknown.
        If (connection.Provider.Server.Queries Is Nothing) Then
            Return DbExecuteStatus.UnknownProviderName
        End If
        Dim sqlDatabaseName As String = connection.Provider.Server.Queries.GetDatabaseName()
        Return DbSqlConnect.TestConnection(connection.DatabaseProvider, connection.DatabaseConnectionString, connection.Encrypt, connection.Trust, force, connectionTimeout, sqlDatabaseName)
    End Function
    Friend Shared Function LoadDatabases(connection As DbObjectConnection, databaseList As IList(Of String)) As Boolean
        Dim sql As String = connection.Provider.Server.Queries.GetDatabases()
        ' Azure SQL connections use a dedicated resource query instead of the provider's default
        ' one.
        If connection.Provider.Server.ServerType = DbServerType.SqlServer AndAlso connection.IsSqlAzure Then
            sql = My.Resources.SqlGetDatabasesAzure
        End If
        If (Not DbSqlConnect.DbExecuteReader(Of Object)(connection.DatabaseProvider, connection.DatabaseConnectionString, sql, New DbDataReaderProcessor(Of Object)(AddressOf DbDataReaders.DbDataReaderToStringList), CObj(databaseList))) Then
            ' If the error text mentions sys.databases, the query is retried once against
            ' sysdatabases; an error that starts with that word, at index 0, does not trigger the
            ' retry.
            If (DbLastExecuteStatus.LastMessage.IndexOf("sys.databases", StringComparison.OrdinalIgnoreCase) > 0) Then
                sql = sql.Replace("sys.databases", "sysdatabases")
                ' The retry's result is returned directly, with no further fallback.
                Return DbSqlConnect.DbExecuteReader(Of Object)(connection.DatabaseProvider, connection.DatabaseConnectionString, sql, New DbDataReaderProcessor(Of Object)(AddressOf DbDataReaders.DbDataReaderToStringList), CObj(databaseList))
            End If
            Return False
        End If
        Return True
    End Function

#End Region
End Class
