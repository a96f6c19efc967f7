Imports System.Data.Common
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Data

Imports System.Reflection

Imports System.Data.OleDb
Imports System.Data.Odbc
Namespace Galtario.Data


'  -----------------------------------------------------------------------------
'  Class      : DbSqlConnect
' 
'  Description: The DbSqlConnect class provides shared methods to execute queries, scripts and
'               batch commands with any .NET provider in a managed environment.
' 
'  Notes:	     The class cannot be instantiated; all members are shared.
'
'  Revision History
'  Initial version       1.0.0.0
'
'  Version 1.1           Added parameter query execution
'                        Removed parameter info cache because commandBuilder resets parameters
'
'                        Added InfoMessageHandler to collect errors, warning and info
'
'                        Self-documented code
'                        Renamed some fields and methods
'
'  Version 1.2           Self-documented code
'
'                        Removed redundant fields
'
'  -----------------------------------------------------------------------------

Public NotInheritable Class DbSqlConnect
    ''' <summary>
    ''' When this switch is enabled, the shared stopwatch below is restarted and stopped around the
    ''' connection open, each batch command's row loop and each script's command loop. The switch is
    ''' read from configuration under the name "TraceSQL". Every call in this class reuses one
    ''' stopwatch, so each phase restarts it and does not accumulate.
    ''' </summary>
    Friend Shared Property TraceSQL As BooleanSwitch = New BooleanSwitch("TraceSQL", "Trace SQL commands")
    Private Shared TraceStopWatch As New Stopwatch()

    ''' <summary>
    ''' The setter also copies the path into DbSqlException, so both classes hold the same value.
    ''' The getter reads only the local backing field.
    ''' </summary>
    Public Shared Property ExecutablePath As String
        Get
            Return _ExecutablePath
        End Get

        Set(ByVal value As String)
            _ExecutablePath = value
            DbSqlException.ExecutablePath = value
        End Set
    End Property

    ''' <summary>
    ''' Holds no state of its own. Reads and writes pass straight through to DbConnectionManager,
    ''' which decides whether CloseConnection at the end of DbExecute really closes the connection.
    ''' </summary>
    Friend Shared Property KeepConnectionOpened() As Boolean
        Get
            Return DbConnectionManager.KeepConnectionOpened
        End Get

        Set(ByVal value As Boolean)
            DbConnectionManager.KeepConnectionOpened = value
        End Set
    End Property

    Private Shared _ExecutablePath As String

    ''' <summary>
    ''' -1 means "leave the provider default". ConnectionTimeout is handed to CreateDbConnection on
    ''' every execute, and TestConnection temporarily overrides it. CommandTimeout is applied only
    ''' when it is not -1 and the server reports support for it.
    ''' </summary>
    Public Shared Property ConnectionTimeout As Integer = -1
    Public Shared Property CommandTimeout As Integer = -1

    ''' <summary>
    ''' When true, DbExecute wraps all of a call's commands in one ReadCommitted transaction.
    ''' ExecuteCommands also reads it to decide whether a failing command is rethrown or only
    ''' reported. DbExecute may clear it for one call and always restores it afterwards.
    ''' </summary>
    Public Shared Property UseTransaction As Boolean = True

    ''' <summary>
    ''' Set by DbExecute only after the connection string and query pass the empty checks.
    ''' TestConnection compares against it to skip a repeated test of the same string.
    ''' </summary>
    Private Shared _LastConnectionString As String

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated, so every member is reached
    ''' through the type.
    ''' </summary>
    Private Sub New()
    End Sub

    '  -----------------------------------------------------------------------------
    '  Function      : DbExecuteReader
    '
    '  Description   : Executes a 'SELECT'. Opens/acquires connection and run the
    '                  delegate on the data flow object and closes/release the 
    '                  connection.  The reader object is disposed of and cannot be
    '                  reference outside of the delegate after this function returns.
    '
    '  Parameters    : ByVal provider   [I]:  connection provider
    '                  query            [I]:  query/command
    '                  processor        [I]:  delegate that processes the data reader
    '                  context          [IO]: context passed to the delegate
    '                  
    '  Returns       : True when the last execute status is OK
    '
    '  Notes         :
    '  -----------------------------------------------------------------------------
    Public Shared Function DbExecuteReader(Of T)(ByVal provider As DbProvider, ByVal connectionString As String, _
                                                 ByVal query As String, ByVal processor As DbDataReaderProcessor(Of T), ByRef context As T) As Boolean
        ' The encrypt and trust flags are passed ByRef to OpenConnection, but these locals are
        ' discarded. The Boolean result is read back from the shared DbLastExecuteStatus that
        ' DbExecute sets, not from a return value.
        Dim encrypt As Boolean = False
        Dim trustServerCertificate As Boolean = True
        DbExecute(provider, connectionString, query, processor, context, Nothing, Nothing, encrypt, trustServerCertificate)
        Return (DbLastExecuteStatus.LastStatus = DbExecuteStatus.Ok)
    End Function

    Public Shared Function DbExecuteNonQuery(ByVal provider As DbProvider, ByVal connectionString As String,
                                             ByVal query As String) As Boolean
        ' The typed Nothing selects the handler overload, so one code path serves both forms.
        Return DbExecuteNonQuery(provider, connectionString, query, CType(Nothing, EventHandler(Of DbInfoMessageEventArgs)))
    End Function

    Public Shared Function DbExecuteNonQuery(ByVal provider As DbProvider, ByVal connectionString As String,
                                             ByVal query As String, ByVal infoMessageHandler As EventHandler(Of DbInfoMessageEventArgs)) As Boolean
        Dim encrypt As Boolean = False
        Dim trustServerCertificate As Boolean = True
        ' No processor is passed, so statements that return rows are still executed, but their
        ' readers are opened and disposed unread.
        DbExecute(provider, connectionString, query, CType(Nothing, DbDataReaderProcessor(Of Object)), Nothing, Nothing, infoMessageHandler, encrypt, trustServerCertificate)
        Return (DbLastExecuteStatus.LastStatus = DbExecuteStatus.Ok)
    End Function

    Public Shared Function DbExecuteBatchCommands(ByVal provider As DbProvider, ByVal connectionString As String,
                                                  ByVal batchCommands As IList(Of DbBatchCommand)) As Boolean
        Dim encrypt As Boolean = False
        Dim trustServerCertificate As Boolean = True
        ' With no query text, PrepareCommands builds the script from the first batch command's
        ' server preamble. The batch rows then run after that script inside the same transaction.
        DbExecute(provider, connectionString, Nothing,  CType(Nothing, DbDataReaderProcessor(Of Object)), Nothing, batchCommands, Nothing, encrypt, trustServerCertificate)
        Return (DbLastExecuteStatus.LastStatus = DbExecuteStatus.Ok)
    End Function

    Friend Shared Function TestConnection(ByVal provider As DbProvider, ByVal dbConnectionString As String,
                                          ByRef encrypt As Boolean, ByRef trustServerCertificate As Boolean,
                                          ByVal force As Boolean, ByVal testTimeout As Integer, ByVal query As String) As DbExecuteStatus
        ' A repeat test of the connection string most recently executed returns the cached status
        ' without connecting, unless force is set. For example, testing "A" twice with force False
        ' connects only the first time.
        If (dbConnectionString = _LastConnectionString And (Not force)) Then
            Return DbLastExecuteStatus.LastStatus
        End If

        ' The override changes the shared ConnectionTimeout. The Finally restores it even when
        ' DbExecute throws, so a test timeout never leaks into later calls.
        Dim savedTimeout As Integer = ConnectionTimeout
        If testTimeout <> -1 Then
            ConnectionTimeout = testTimeout
        End If

        Try
            ' encrypt and trustServerCertificate are ByRef all the way down to OpenConnection, so
            ' the caller sees any values changed while opening.
            DbExecute(provider, dbConnectionString, query, CType(Nothing, DbDataReaderProcessor(Of Object)), Nothing, Nothing, Nothing, encrypt, trustServerCertificate)
        Finally
            ConnectionTimeout = savedTimeout
        End Try

        Return DbLastExecuteStatus.LastStatus
    End Function

    '  -----------------------------------------------------------------------------
    '  Function      : DbExecute
    '
    '  Description   : Executes a query/command.
    '
    '  Parameters    : ByVal provider   [I]:  connection provider
    '                  query            [I]:  tsql command
    '                  processor        [I]:  delegate to process data flow
    '
    '  Returns       : Nothing; the result is kept in DbLastExecuteStatus
    '
    '  Notes         :
    '  -----------------------------------------------------------------------------
    Friend Shared Sub DbExecute(Of T)(ByVal provider As DbProvider, ByVal dbConnectionString As String,
                                                   ByVal query As String,
                                                   ByVal processor As DbDataReaderProcessor(Of T), ByRef context As T,
                                                   ByVal batchCommands As IList(Of DbBatchCommand),
                                                   ByVal infoMessageHandler As EventHandler(Of DbInfoMessageEventArgs),
                                                   ByRef encrypt As Boolean, ByRef trustServerCertificate As boolean)

        '
        ' validate connect string
        '
        If String.IsNullOrEmpty(dbConnectionString) Then
            ' Returns before any connection work, and _LastConnectionString is not updated, so a
            ' later TestConnection is not short-circuited by an empty string.
            DbLastExecuteStatus.LastStatus = DbExecuteStatus.EmptyConnectionString
            DbLastExecuteStatus.LastMessage = "Empty Connection String"
            Exit Sub
        End If

        '
        ' Handle empty query
        '
        If (String.IsNullOrEmpty(query) _
            AndAlso (batchCommands Is Nothing OrElse batchCommands.Count = 0)) Then

            ' A call with nothing to run counts as success. No connection is opened and
            ' _LastConnectionString keeps its previous value.
            DbLastExecuteStatus.LastStatus = DbExecuteStatus.Ok
            DbLastExecuteStatus.LastMessage = "Empty Query"
            Exit Sub
        End If

        ' The status is reset before work starts. It stays Ok unless ProcessException, in the
        ' outer Catch, records a failure, which is what the public wrappers test.
        DbLastExecuteStatus.LastStatus = DbExecuteStatus.Ok
        DbLastExecuteStatus.LastMessage = "OK"
        _LastConnectionString = dbConnectionString

        Try
            Dim myDbConnection As DbConnection = Nothing
            Try
                ' The connection manager is told whether the caller supplied no handler when the
                ' connection is created. The handler itself is attached further down.
                Dim nullInfoMessageHandler As Boolean = (infoMessageHandler Is Nothing)

                '
                ' Create the connection
                '
                myDbConnection = DbConnectionManager.CreateDbConnection(provider, dbConnectionString,
                                                                        ConnectionTimeout, nullInfoMessageHandler)

                '
                ' Did we actually create a connection?
                '
                if (myDbConnection Is Nothing) Then
                   ' Leaves without executing. The outer Finally still passes the Nothing
                   ' connection to CloseConnection.
                   Exit Sub
                End If

                '
                ' If a handler was provided then hook in the handler to the connection
                '
                Dim myInfoMessageHandler As DbInfoMessageHandler = Nothing
                If (Not infoMessageHandler Is Nothing) Then
                    ' The returned wrapper is passed to ExecuteCommands, which uses it to forward
                    ' internal command text and suppressed error messages to the caller's handler.
                    myInfoMessageHandler = DbInfoMessageHandler.AddInfoMessageHandler(myDbConnection, infoMessageHandler)
                End If

                '  -----------------------------------------------------------------------------
                '  command object needs a reference to the current connection
                '  -----------------------------------------------------------------------------
                Dim command As DbCommand = myDbConnection.CreateCommand()
                ' Saved because the single-COMMIT rule below may clear the shared flag. The
                ' Finally puts the saved value back whatever happens.
                Dim saveUseTransaction As Boolean = UseTransaction
                Try
                    command.Connection = myDbConnection
                    command.CommandType = CommandType.Text
                    ' A server that does not support command timeouts keeps the provider default,
                    ' even when CommandTimeout is set.
                    If CommandTimeout <> -1 AndAlso provider.Server.IsCommandTimeoutSupported Then
                        command.CommandTimeout = CommandTimeout
                    End If


                    ' PrepareCommands splits the query into individual commands. It returns
                    ' Nothing when there is no query and no batch preamble.
                    Dim scriptCommands As IList(Of DbExecuteCommand) = PrepareCommands(provider, query, batchCommands)

                    If scriptCommands Is Nothing OrElse scriptCommands.Count = 0 Then
                       Exit Sub
                    End If

                    ' A script that parses to one command ending in COMMIT manages its own
                    ' transaction, so no outer one is started. For example, "INSERT ...; COMMIT"
                    ' runs untransacted. Because the shared flag is cleared, ExecuteCommands also
                    ' applies its non-transaction error rules for this call.
                    If UseTransaction AndAlso scriptCommands.Count = 1 Then
                        If scriptCommands(0).CommandText.EndsWith("COMMIT", StringComparison.OrdinalIgnoreCase) Then
                            UseTransaction = False
                        End If
                    End If

                    ' Only the connection open is timed here. The stopwatch is stopped in the
                    ' Finally even when the open fails.
                    If TraceSQL.Enabled Then
                       TraceStopWatch.Restart()
                    End If
                    Try
                        ' A failed open exits quietly. The status is left as the connection
                        ' manager sets it, and the Finally blocks still dispose the command and
                        ' close the connection.
                        If Not DbConnectionManager.OpenConnection(provider, myDbConnection, encrypt, trustServerCertificate) Then
                            Exit Sub
                        End If
                    Finally
                        If TraceSQL.Enabled Then
                           TraceStopWatch.Stop()
                        End If
                    End Try

                    '  -----------------------------------------------------------------------------
                    '  process query/command - enclosed within transactions when supported
                    '
                    '  declare transaction here ro ensure it's not disposed prematurely
                    '
                    Dim myTransaction As DbTransaction = Nothing
                    Try
                        Try
                            If UseTransaction Then
                                ' The command must be enlisted explicitly. Both the script
                                ' commands and the batch rows share this single command object, so
                                ' they all run in one transaction.
                                myTransaction = myDbConnection.BeginTransaction(IsolationLevel.ReadCommitted)
                                command.Transaction = myTransaction
                            End If

                            '
                            ' Execute all commands
                            '
                            If Not scriptCommands Is Nothing Then
                                ' Script commands run first, so a batch preamble such as session
                                ' settings is in effect before any batch rows are inserted.
                                ExecuteCommands(Of T)(provider, command, scriptCommands, processor, context, myInfoMessageHandler)
                            End If

                            '
                            ' Further commands
                            '
                            If Not batchCommands Is Nothing Then
                                ' Runs every row of every batch command on the same command object
                                ' that the script used.
                                ExecuteBatchCommands(provider, command, batchCommands)
                            End If

                            If Not myTransaction Is Nothing Then
                                ' The commit is reached only when every script command and batch
                                ' row completed without an exception escaping.
                                myTransaction.Commit()
                            End If

                        Catch ex As System.Exception
                            If Not myTransaction Is Nothing Then
                                ' The rollback happens before the rethrow, so no partial work is
                                ' committed. The outer Catch then records the error status.
                                myTransaction.Rollback()
                            End If
                            Throw
                        End Try

                    Finally
                        If Not myTransaction Is Nothing Then
                            ' Disposed in the Finally so the transaction is released whether the
                            ' commit or the rollback ran.
                            myTransaction.Dispose()
                        End If
                    End Try

                Catch ex As System.Exception
                    If Not TraceSQL.Enabled Then
                        If Not command Is Nothing Then
                        End If
                    End If
                    Throw
                Finally
                    ' Restores the shared flag even on exceptions, so the single-COMMIT override
                    ' affects only this call.
                    UseTransaction = saveUseTransaction
                    If Not command Is Nothing Then
                        command.Dispose()
                    End If
                End Try
            Finally
                ' Always handed to the manager, which may keep the connection open when
                ' KeepConnectionOpened is set.
                DbConnectionManager.CloseConnection(myDbConnection)
            End Try
        Catch ex As System.Exception
            ' ProcessException classifies the error into DbLastExecuteStatus. Only a status of
            ' UnhandledException is rethrown. Any other status is swallowed, so, for example, a
            ' rolled-back insert makes DbExecuteNonQuery return False instead of throwing.
            If DbLastExecuteStatus.LastStatus <> DbExecuteStatus.UnhandledException Then
                DbSqlException.ProcessException(ex, provider, False)
            End If
            If DbLastExecuteStatus.LastStatus = DbExecuteStatus.UnhandledException Then
                Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Query text takes priority. Batch commands contribute only the first entry's
    ''' Server.QueryPreamble, which PostgreSQL servers parse with the standard parser. With neither
    ''' input present, the result is Nothing.
    ''' </summary>
    Private Shared Function PrepareCommands(provider as DbProvider, query As String, batchCommands As IList(Of DbBatchCommand)) As IList(Of DbExecuteCommand)

        Dim scriptCommands As IList(Of DbExecuteCommand) = Nothing

        If Not String.IsNullOrEmpty(query) Then
            Dim server As DbServer = provider.Server
            Select Case server.ServerType
                ' Oracle scripts are parsed without the server's batch terminator or print
                ' command. The other parsers receive both.
                Case DbServerType.Oracle
                    scriptCommands = DbSqlScriptParser.ParseOracleScriptToCommands(query)
                Case DbServerType.PostgreSQL
                    scriptCommands = DbSqlScriptParser.
                        ParsePostgreSqlScriptToCommands(query, server.ScriptBatchTerminator, server.ScriptPrintCommand)
                Case Else
                    scriptCommands = DbSqlScriptParser.
                        ParseStandardScriptToCommands(query, server.ScriptBatchTerminator, server.ScriptPrintCommand)
            End Select
        Else If Not batchCommands Is Nothing AndAlso batchCommands.Count > 0 Then

            Dim server As DbServer = provider.Server
            Select Case server.ServerType
                Case DbServerType.Oracle
                    scriptCommands = DbSqlScriptParser.
                        ParseOracleScriptToCommands(batchCommands(0).Server.QueryPreamble)
                Case Else
                    scriptCommands = DbSqlScriptParser.
                        ParseStandardScriptToCommands(batchCommands(0).Server.QueryPreamble, server.ScriptBatchTerminator, server.ScriptPrintCommand)
            End Select

        End If

        Return scriptCommands
    End Function

    ''' <summary>
    ''' For each batch command, PrepareCommand configures the shared command once. Then one
    ''' ExecuteNonQuery runs per row after SetValues loads that row. For example, a RowCount of 3
    ''' gives three executions, and a RowCount of 0 gives none.
    ''' </summary>
    Private Shared Sub ExecuteBatchCommands(ByVal provider As DbProvider, ByVal command As DbCommand,
                                            ByVal batchCommands As IList(Of DbBatchCommand))

        If batchCommands Is Nothing OrElse batchCommands.Count = 0 Then
            Exit Sub
        End If

        For Each batchCommand As DbBatchCommand In batchCommands
            batchCommand.PrepareCommand(command)

            If TraceSQL.Enabled Then
                TraceStopWatch.Restart()
            End If

            Try
                For i As Integer = 0 To batchCommand.RowCount - 1
                    batchCommand.SetValues(command, i)
                    command.ExecuteNonQuery()

                    If (TraceSQL.Enabled AndAlso i > 0 AndAlso i Mod 1000 = 0) Then

                    End If
                Next

            Finally
                If TraceSQL.Enabled Then
                    TraceStopWatch.Stop()
                End If
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Runs the parsed commands in order on one DbCommand by replacing its CommandText. Internal
    ''' commands are never sent to the server, and each command is executed as a non-query, as a
    ''' reader that is discarded, or through the processor.
    ''' </summary>
    Private Shared Sub ExecuteCommands(Of T)(ByVal provider As DbProvider, ByVal command As DbCommand,
                                    ByVal commands As IList(Of DbExecuteCommand),
                                    ByVal processor As DbDataReaderProcessor(Of T),ByRef context As T,
                                    ByVal myInfoMessageHandler As DbInfoMessageHandler)

        If commands Is Nothing OrElse commands.Count = 0 Then
            Exit Sub
        End If

        Dim executeElapsedTime As Long = 0

        If TraceSQL.Enabled Then
            TraceStopWatch.Restart()
        End If

        Try
            For i As Integer = 0 To commands.Count - 1

                ' Internal commands only forward their text to the caller's handler and are
                ' skipped entirely when no handler exists.
                If commands(i).IsInternal Then

                    If Not myInfoMessageHandler Is Nothing Then
                        myInfoMessageHandler.InternalInfoMessageHandler(commands(i).CommandText)
                    End If

                    Continue For
                End If

                command.CommandText = commands(i).CommandText

                Select Case provider.Server.ServerType
                    Case DbServerType.Oracle
                        ' Oracle commands need their parameters rebuilt for every command text,
                        ' because the same DbCommand is reused.
                        PrepareOracleCommand(command)
                End Select


                If TraceSQL.Enabled Then
                End If

                Dim rowCount As Object = -1

                Try

                    If commands(i).IsNonQuery Then
                        rowCount = command.ExecuteNonQuery()

                    Else If processor Is Nothing Then
                        ' Without a processor the reader is opened only so the statement runs. Its
                        ' rows are discarded when it is disposed.
                        Using command.ExecuteReader()

                        End Using

                    Else

                        ' Check for Ref Cursor
                        Dim refCursor As String = Nothing
                        Using reader As DbDataReader = command.ExecuteReader()
                            ' IsReadRefcursor may read the reader itself. When it reports a
                            ' cursor, the processor does not get this reader and instead receives
                            ' the reader from the follow-up execute below.
                            If Not IsReadRefcursor(reader, refCursor) Then
                                processor.Invoke(reader, context)
                            End If
                        End Using

                        If Not refCursor Is Nothing Then

                            ' Only do this once
                            command.CommandText = refCursor
                            ' newCommandText is either a FETCH ALL for the returned cursor name or
                            ' the original text. Its result set is what the processor sees.
                            Using reader As DbDataReader = command.ExecuteReader()
                                processor.Invoke(reader, context)
                            End Using
                        End If

                    End If

                Catch ex As Exception
                    ' Without a transaction, any failure is sent to the handler and the loop
                    ' continues when a handler exists. Without a handler, only comment-only
                    ' commands are tolerated. With a transaction, comment-only failures are
                    ' ignored and any other failure is rethrown, which triggers the rollback in
                    ' DbExecute. For example, a failing "-- note" line never aborts a script.
                    If UseTransaction = False Then
                        If Not myInfoMessageHandler Is Nothing Then
                            myInfoMessageHandler.InternalInfoMessageHandler(ex.Message)
                        Else If Not IsCommentOnlyCommand(commands(i).CommandText) Then
                            Throw
                        End If
                    Else If IsCommentOnlyCommand(commands(i).CommandText) Then
                    Else
                        Throw
                    End If
                End Try

                If TraceSQL.Enabled Then
                    executeElapsedTime = TraceStopWatch.ElapsedMilliseconds
                End If
            Next

        Finally
            If TraceSQL.Enabled Then
                TraceStopWatch.Stop()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Parameters are cleared for every command, so an out parameter added for an earlier BEGIN
    ''' block never carries over to the next command text.
    ''' </summary>
    Friend Shared Sub PrepareOracleCommand(ByVal command As DbCommand)
        If command Is Nothing Then
            Exit Sub
        End If

        command.Parameters.Clear()

        ' Prepare out parameter
        If Not command.CommandText.StartsWith("BEGIN", StringComparison.OrdinalIgnoreCase) Then
            Exit Sub
        End If

        Dim outName As String = GetOracleOutParameter(command.CommandText)
        If String.IsNullOrEmpty(outName) Then
            Exit Sub
        End If

        Dim p As DbParameter = command.CreateParameter()
        p.ParameterName = outName
        p.Direction = ParameterDirection.Output
        p.DbType = DbType.Object
        Try
            ' The provider-specific type property is set late-bound, because DbParameter does not
            ' declare it. A provider without that property throws, and the error is ignored, so
            ' the parameter keeps DbType.Object.
            CallByName(p, "OracleDbType", CallType.Let, 121)
        Catch ex As Exception

        End Try
        command.Parameters.Add(p)

    End Sub

    ''' <summary>
    ''' Takes the first bind variable after the first colon, keeping the colon, and ends it at ')',
    ''' space or ';'. For example, "BEGIN p(:cur); END;" gives ":cur". With no terminator, the rest
    ''' of the text is returned.
    ''' </summary>
    Private Shared Function GetOracleOutParameter(ByVal commandText As String) As String
        If String.IsNullOrEmpty(commandText) Then
            Return Nothing
        End If

        Dim index As Integer = commandText.IndexOf(":"c)

        If index < 0 Then
            Return Nothing
        End If

        Dim output As String = commandText.Substring(index)

        index = output.IndexOfAny(New Char() {")"c, " "c, ";"c})

        If index > 0 Then
            output = output.Substring(0, index)
        End If

        Return output
    End Function


    ''' <summary>
    ''' The text is split on CR and LF characters with empty lines dropped. It is comment-only when
    ''' every remaining line starts with "--" in its first column, so an indented comment counts as
    ''' code. For example, "-- a" + CRLF + "-- b" is True, and text with no lines left is also True.
    ''' </summary>
    Private Shared Function IsCommentOnlyCommand(ByVal commandText As String) As Boolean
        Dim lines() As String = commandText.Split(vbCrLf.ToCharArray, System.StringSplitOptions.RemoveEmptyEntries)

        For Each cmd As String In lines
            If cmd.StartsWith("--", StringComparison.Ordinal) Then
            Else
                Return False
            End If
        Next

        Return True
    End Function

    Friend Shared Function IsRefcursorNameSelect(ByVal reader As IDataReader, ByVal colCount As Integer,
                                                 ByVal rowCount As Integer, ByVal firstColumnName As String) As Boolean
        ' A reader qualifies only with exactly one column and a caller-reported row count of
        ' exactly one.
        If reader.FieldCount <> 1 Then
            Return False

        Else If rowCount <> 1 Then
            Return False
        End If

        ' The Npgsql reader is matched by type name and its private command field is read through
        ' reflection, so no compile-time reference to that library is needed. The text must
        ' contain FETCH and the first column's name past position zero.
        If reader.GetType().FullName = "Npgsql.ForwardsOnlyDataReader" Then
            Dim command As FieldInfo = reader.GetType.GetField("_command", BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.GetField)
            If command Is Nothing Then
                Return False
            End If

            Dim commandValue As Object = command.GetValue(reader)
            If commandValue Is Nothing Then
                Return False
            End If

            Dim sqlText As String = CStr(CallByName(commandValue, "CommandText", CallType.Get))
            If sqlText Is Nothing Then
                Return False
            End If

            If sqlText.IndexOf("FETCH", StringComparison.OrdinalIgnoreCase) <= 0 Then
                Return False
            End If

            If sqlText.IndexOf(firstColumnName, StringComparison.OrdinalIgnoreCase) <= 0 Then
                Return False
            End If

        Else If TypeOf reader Is System.Data.Odbc.OdbcDataReader Then
            ' The ODBC reader's non-public Command property is used, and only connection strings
            ' that mention PostgreSQL qualify.
            Dim cmdProp As PropertyInfo = reader.GetType.GetProperty("Command", BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.GetField)
            If cmdProp Is Nothing Then
                Return False
            End If
            Dim command As OdbcCommand = CType(cmdProp.GetValue(reader, Nothing), OdbcCommand)
            If command Is Nothing Then
                Return False
            End If

            If command.Connection.ConnectionString.IndexOf("PostgreSQL", StringComparison.OrdinalIgnoreCase) < 0 Then
                Return False
            End If

            Dim sqlText As String = command.CommandText
            If sqlText Is Nothing Then
                Return False
            End If

            If sqlText.IndexOf("FETCH", StringComparison.OrdinalIgnoreCase) <= 0 Then
                Return False
            End If

            If sqlText.IndexOf(firstColumnName, StringComparison.OrdinalIgnoreCase) <= 0 Then
                Return False
            End If

        Else
            ' Readers from any other provider are never treated as ref-cursor name selects.
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Finds the command text behind the reader using the same reflection rules as
    ''' IsRefcursorNameSelect, then lets the private overload decide on the cursor. Any reader other
    ''' than a one-column Npgsql or PostgreSQL ODBC reader returns False without being read.
    ''' </summary>
    Friend Shared Function IsReadRefcursor(ByVal reader As IDataReader, ByRef newCommandText As String) As Boolean
        ' Check for Postgres provider
        If reader.FieldCount <> 1 Then
            Return False
        End If

        If reader.GetType().FullName = "Npgsql.ForwardsOnlyDataReader" Then
            Dim command As FieldInfo = reader.GetType.GetField("_command", BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.GetField)
            If command Is Nothing Then
                Return False
            End If

            Dim commandValue As Object = command.GetValue(reader)
            If commandValue Is Nothing Then
                Return False
            End If

            Dim commandText As String = CStr(CallByName(commandValue, "CommandText", CallType.Get))

            Return IsReadRefcursor(reader, commandText, newCommandText)

        Else If TypeOf reader Is System.Data.Odbc.OdbcDataReader Then
            Dim cmdProp As PropertyInfo = reader.GetType.GetProperty("Command", BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.GetField)
            If cmdProp Is Nothing Then
                Return False
            End If
            Dim command As OdbcCommand = CType(cmdProp.GetValue(reader, Nothing), OdbcCommand)
            If command Is Nothing Then
                Return False
            End If

            If command.Connection.ConnectionString.IndexOf("PostgreSQL", StringComparison.OrdinalIgnoreCase) < 0 Then
                Return False
            End If

            Dim commandText As String = command.CommandText
            Return IsReadRefcursor(reader, commandText, newCommandText)

        Else
            Return False
        End If
    End Function


    Private Shared Function IsReadRefcursor(ByVal reader As IDataReader,
                                                   ByVal commandText As String,
                                                   ByRef newCommandText As String) As Boolean


        ' Continues only when the text exists, contains no FETCH, and mentions the first column's
        ' name. For example, "SELECT get_cur()" with a column named get_cur continues. Null text
        ' returns False before the name lookup is reached.
        If Not (Not commandText Is Nothing AndAlso commandText.IndexOf("FETCH", StringComparison.OrdinalIgnoreCase) < 0) _
            OrElse (commandText.IndexOf(reader.GetName(0), StringComparison.OrdinalIgnoreCase) < 0) Then
            Return False
        End If


        Dim value As Object = Nothing
        Dim rowCnt As Integer = 0

        ' Reading stops as soon as a second row appears. The value therefore comes from the first
        ' row, and DBNull leaves it as Nothing.
        Do While reader.Read()
            rowCnt += 1

            If rowCnt > 1 Then
                Exit Do
            End If

            If Not reader.IsDBNull(0) Then
                value = reader(0)
            End If
        Loop

        ' With zero or several rows, or a null value, the original text is returned with True. The
        ' reader has already been consumed at this point.
        If rowCnt <> 1 OrElse value Is Nothing Then
            newCommandText = commandText
            Return True
        End If

        Dim cursorName As String = CType(value, String)
        Dim fetchAll As Boolean

        ' Only names wrapped in angle brackets, 3 to 63 characters long, and not starting with '?'
        ' after the '<' are fetched. For example, "<unnamed portal 1>" qualifies.
        If cursorName.StartsWith("<", StringComparison.Ordinal) AndAlso cursorName.EndsWith(">", StringComparison.Ordinal) Then

            If cursorName.Length < 3 OrElse cursorName.Length > 63 OrElse cursorName(1) = "?"c Then
                fetchAll = False
            Else
                fetchAll = True
            End If

        Else
            fetchAll = False
        End If

        If fetchAll Then
            ' Embedded double quotes are doubled so the cursor name stays a single quoted
            ' identifier. For example, "<unnamed portal 1>" becomes FETCH ALL FROM "<unnamed
            ' portal 1>".
            newCommandText = "FETCH ALL FROM """ & cursorName.Replace("""", """""") & """"
            Return True
        End If

        newCommandText = commandText
        Return True
    End Function

End Class
End Namespace
