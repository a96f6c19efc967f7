' Thin static wrappers that run database work through DbSqlConnect for a DbObjectConnection,
' passing along its provider and connection string. Results are read afterwards from
' DbLastExecuteStatus, so ShowLastMessage, LastMessage and LastStatus report whichever call ran
' last.
Imports System.Collections.Generic

Friend NotInheritable Class DbLoader
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Shows a message only when the last status is not Ok.
    ''' </summary>
    Friend Shared Sub ShowLastMessage(title As String)
        If LastStatus() <> DbExecuteStatus.Ok Then
            MsgBox(LastMessage(), MsgBoxStyle.Exclamation, title)
        End If
    End Sub

    Friend Shared Function LastMessage() As String
        Return DbLastExecuteStatus.LastMessage
    End Function

    Friend Shared Function LastStatus() As DbExecuteStatus
        Return DbLastExecuteStatus.LastStatus
    End Function

    Friend Shared ReadOnly Property ExecutablePath() As String
        Get
            ' Element 0 of the command-line arguments is the program's own path.
            Return Environment.GetCommandLineArgs()(0)
        End Get
    End Property

    Friend Shared Function ExecuteNonQuery(connection As DbObjectConnection, commandText As String, infoMessageHandler As EventHandler(Of DbInfoMessageEventArgs)) As Boolean
        If Not (DbSqlConnect.DbExecuteNonQuery(connection.DatabaseProvider, connection.DatabaseConnectionString, commandText, infoMessageHandler)) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns UnknownProviderName without connecting when the server has no query set. Otherwise
    ''' it passes the server's database-name query along with the encrypt, trust, force and timeout
    ''' options.
    ''' </summary>
    Friend Shared Function TestConnection(connection As DbObjectConnection, force As Boolean, connectionTimeout As Integer) As DbExecuteStatus
        If connection.Provider.Server.Queries Is Nothing Then
            Return DbExecuteStatus.UnknownProviderName
        End If
        Dim databaseName = connection.Provider.Server.Queries.GetDatabaseName()
        Return DbSqlConnect.TestConnection(connection.DatabaseProvider, connection.DatabaseConnectionString,
                                           connection.Encrypt, connection.Trust, force, connectionTimeout, databaseName)
    End Function

    Friend Shared Function LoadDatabases(connection As DbObjectConnection, databaseList As IList(Of String)) As Boolean

        Dim cmdLoadDatabases = connection.Provider.Server.Queries.GetDatabases()

        ' Azure SQL connections use a query from the resources in place of the server's default
        ' query.
        If (connection.Provider.Server.ServerType = DbServerType.SqlServer) AndAlso (connection.IsSqlAzure) Then
            cmdLoadDatabases = My.Resources.SqlGetDatabasesAzure
        End If

        If Not (DbSqlConnect.DbExecuteReader(Of Object)(connection.DatabaseProvider, connection.DatabaseConnectionString,
            cmdLoadDatabases, AddressOf DbDataReaders.DbDataReaderToStringList, (databaseList))) Then

            ' If the failure message mentions sys.databases after its first character, the query
            ' is run once more against sysdatabases. A match at index 0, or any other failure,
            ' returns False.
            If DbLastExecuteStatus.LastMessage.IndexOf("sys.databases", StringComparison.OrdinalIgnoreCase) > 0 Then
                cmdLoadDatabases = cmdLoadDatabases.Replace("sys.databases", "sysdatabases")
                Return DbSqlConnect.DbExecuteReader(Of Object)(connection.DatabaseProvider, connection.DatabaseConnectionString,
                    cmdLoadDatabases, AddressOf DbDataReaders.DbDataReaderToStringList, (databaseList))
            End If
            Return False
        End If

        Return True
    End Function

End Class
