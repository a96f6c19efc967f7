Imports System.Data.Common
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Diagnostics.CodeAnalysis
Imports System.Globalization
Imports System.Net.Sockets
Imports System.Text
Namespace Galtario.Data

Friend NotInheritable Class DbSqlException
  ''' <summary>
  ''' Only shared members exist, so no instances are created.
  ''' </summary>
  Private Sub New()

  End Sub

  ''' <summary>
  ''' Shared across all callers. It is read only by the Oracle ORA-12154 and ORA-06413 checks, and
  ''' when it is Nothing those checks always report ServerNotFound.
  ''' </summary>
  Public Shared Property ExecutablePath As String

  ''' <summary>
  ''' Collapses repeated consecutive lines of an error message into one line followed by the repeat count.
  ''' </summary>
  Private Shared Function ReformatErrorMessage(text As String) As String
    ' Null and empty text are returned unchanged rather than as an empty builder result.
    If String.IsNullOrEmpty(text) Then
      Return text
    Else
      ' Splitting on CR and LF separately with RemoveEmptyEntries means a CRLF pair leaves no
      ' empty line. Blank lines are dropped too, so identical lines that had blank lines between
      ' them still count as consecutive. For example, "A\r\n\r\nA\r\nB" becomes "A (2)" and "B",
      ' each followed by a new line.
      Dim lines As String() = text.Split(New Char() {ControlChars.Lf, ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries)
      Dim previousLine As String = Nothing
      Dim repeatCount As Integer = 0
      Dim builder As New StringBuilder()
      For Each line As String In lines
        If String.Equals(line, previousLine, StringComparison.Ordinal) Then
          repeatCount += 1
        Else
          ' The count is zero only before the first line is added, so the output never starts
          ' with a new line. A single occurrence gets no "(1)".
          If repeatCount > 1 Then
            builder.AppendFormat(CultureInfo.InvariantCulture, " ({0})", repeatCount)
            builder.AppendLine()
          ElseIf repeatCount <> 0 Then
            builder.AppendLine()
          End If
          previousLine = line
          repeatCount = 1
          builder.Append(line)
        End If
      Next
      ' This closes the last run the same way, so any output that has lines always ends with a
      ' new line.
      If repeatCount > 1 Then
        builder.AppendFormat(CultureInfo.InvariantCulture, " ({0})", repeatCount)
        builder.AppendLine()
      ElseIf repeatCount <> 0 Then
        builder.AppendLine()
      End If
      Return builder.ToString()
    End If
  End Function

  ''' <summary>
  ''' Converts a database exception to a DbLastExecuteStatus.
  ''' Note: at some point this routine will need to change to use overrides instead of a monster if statement below as new events are added by database developer meaning every event must be manually added.
  ''' </summary>
  Friend Shared Sub ProcessException(ex As Exception, provider As DbProvider, IsConnectionOpening As Boolean)
    ' Format message
    DbLastExecuteStatus.LastMessage = ReformatErrorMessage(ex.Message)
    ' GeneralError is the default. Branches below that only hold a comment leave it in place,
    ' and so does an ArgumentException raised outside connection opening.
    DbLastExecuteStatus.LastStatus = DbExecuteStatus.GeneralError

    ' Convert exception to DbExecuteStatus
    If TypeOf ex Is SqlException Then
      Dim e As SqlException = DirectCast(ex, SqlException)
      DbLastExecuteStatus.LastStatus = GetExecuteStatus(provider.ProviderType, e.Number, e.Message, IsConnectionOpening)

    ElseIf TypeOf ex Is OleDbException Then
      Dim e As OleDbException = DirectCast(ex, OleDbException)
      ' With no error entries, only the top-level ErrorCode and message are available.
      If e.Errors.Count = 0 Then
        DbLastExecuteStatus.LastStatus = GetExecuteStatus(provider.ProviderType, e.ErrorCode, e.Message, IsConnectionOpening)
      Else
        ' The first error is used. A NativeError of zero falls back to the exception's
        ' ErrorCode.
        DbLastExecuteStatus.LastStatus = GetExecuteStatus(provider.ProviderType, If(e.Errors(0).NativeError = 0, e.ErrorCode, e.Errors(0).NativeError), e.Errors(0).Message, IsConnectionOpening)
      End If

    ElseIf TypeOf ex Is OdbcException Then
      Dim e As OdbcException = DirectCast(ex, OdbcException)
      If e.Errors.Count > 0 Then
        ' The last error is used here. The status lookup still sees the whole exception message,
        ' but the stored message is replaced by the last error's own text, which is not passed
        ' through ReformatErrorMessage.
        DbLastExecuteStatus.LastStatus = GetExecuteStatus(provider.ProviderType, e.Errors(e.Errors.Count - 1).NativeError, e.Message, IsConnectionOpening)
        DbLastExecuteStatus.LastMessage = e.Errors(e.Errors.Count - 1).Message
      Else
        DbLastExecuteStatus.LastStatus = GetExecuteStatus(provider.ProviderType, e.ErrorCode, e.Message, IsConnectionOpening)
      End If

    ElseIf ex.GetType().ToString().StartsWith("System.Data.SqlServerCe.SqlCeException", StringComparison.OrdinalIgnoreCase) Then
      ' NOTE: This exception type should really be retrieved like other exceptions (used to convert the class), but the class only exists when running 
      '       the sql server compact 4 native dll which is only present when building using sql server compact types. Therefore, we need to check the
      '       type using an alternative method and use call by name to retrieve the error number.

      Dim number As Integer = CInt(CallByName(ex, "NativeError", CallType.Get)) ' ex.NativeError
      ' The type is matched by name and NativeError is read through late binding, so no
      ' compile-time reference to the type is required.
      Dim message As String = CType(ex, SystemException).Message
      DbLastExecuteStatus.LastStatus = GetExecuteStatus(provider.ProviderType, number, message, IsConnectionOpening)

    ElseIf TypeOf ex Is DbException Then
      ' NOTE: Need to special case the following exception types for MySQL and NuoDB because their classes inherit from the DbException class and
      ' redefine members, so the values are retrieved using call by name.
      '   MySql.Data.MySqlClient.MySqlException - It redefines Number and HResult fields to make visible from DbException class
      '   NuoDb.Data.Client.NuoDbSqlException - It redefines Code field from the DbException class 
      '   IBM.Data.DB2.DB2Exception - It redefines ErrorCode from a field to a variable which retrieves from an array
      Dim exceptionName As String = ex.GetType().ToString()
      If exceptionName = "MySql.Data.MySqlClient.MySqlException" Then
        ' Number is read by name because this type redefines it.
        Dim number As Integer = CInt(CallByName(ex, "Number", CallType.Get)) ' ex.Number
        ' Newer providers wrap the server's error (e.g. 1045) in one with Number 0.
        If number = 0 AndAlso TypeOf ex.InnerException Is DbException Then number = CInt(CallByName(ex.InnerException, "Number", CallType.Get))
        Dim message As String = CType(ex, SystemException).Message
        DbLastExecuteStatus.LastStatus = GetExecuteStatus(provider.ProviderType, number, message, IsConnectionOpening)
      ElseIf exceptionName = "NuoDb.Data.Client.NuoDbSqlException" Then
        Dim Code As Object = CallByName(ex, "Code", CallType.Get)
        Dim number As Integer
        ' A Nothing Code leaves number at zero. For NuoDB providers, zero sends the lookup to
        ' the message-prefix checks.
        If Code IsNot Nothing Then number = CInt(CallByName(Code, "Code", CallType.Get))
        DbLastExecuteStatus.LastStatus = GetExecuteStatus(provider.ProviderType, number, ex.Message, IsConnectionOpening)
      ElseIf exceptionName = "IBM.Data.DB2.DB2Exception" Then
        Dim dbEx As DbException = DirectCast(ex, DbException)
        DbLastExecuteStatus.LastStatus = GetExecuteStatus(provider.ProviderType, dbEx.ErrorCode, dbEx.Message, IsConnectionOpening)
      ElseIf exceptionName = "Npgsql.NpgsqlException" OrElse exceptionName = "Npgsql.PostgresException" Then
        ' Only PostgresException (an error the server sent) has a Code; an NpgsqlException has none.
        Dim ErrorCode As Object = If(exceptionName = "Npgsql.PostgresException", CallByName(ex, "Code", CallType.Get), Nothing)
        ' The code object is passed as is. The PostgreSQL branch reads it with CStr as a
        ' five-character SQLSTATE, while every other provider branch converts with CInt.
        DbLastExecuteStatus.LastStatus = GetExecuteStatus(provider.ProviderType, ErrorCode, ex.Message, IsConnectionOpening)
      Else
        Dim dbEx As DbException = DirectCast(ex, DbException)
        DbLastExecuteStatus.LastStatus = GetExecuteStatus(provider.ProviderType, dbEx.ErrorCode, dbEx.Message, IsConnectionOpening)
      End If

    ElseIf TypeOf ex Is SocketException Then
      ' This exception occurs if you are connecting to a server that is not there and you reference your sql server reference to System.Data.SqlClient.
      ' Otherwise, no exception occurs and all other capabilities reference a Sql error code instead.
      DbLastExecuteStatus.LastStatus = DbExecuteStatus.ServerNotFound

    ElseIf TypeOf ex Is ArgumentException Then
      ' While opening, an ArgumentException means the connection string was rejected. Otherwise
      ' the status stays GeneralError.
      If IsConnectionOpening Then
        DbLastExecuteStatus.LastStatus = DbExecuteStatus.BadConnectionString
      End If

    ElseIf TypeOf ex Is InvalidCastException Then
      ' Doesn't include a message or the information sent in, therefore we need to override the capability with additional information at that time.

    ElseIf TypeOf ex Is InvalidOperationException Then
      ' Handled by Command and RegisterTableInstance

    ElseIf TypeOf ex Is UnsupportedDbFeaturesException Then
      ' Not sure what triggers this issue, routines check if it is supported prior to calling routine. Appears to be only catch-all to prevent crash.

    ElseIf TypeOf ex Is SystemException Then
      ' Doesn't include a message or the information sent in, therefore we need to override the capability with additional information at that time.

    ElseIf TypeOf ex Is AccessViolationException Then
      ' Occurs on some machines when cancelling Visual Studio program which then cancels the database connection.

    ElseIf TypeOf ex Is System.IO.FileNotFoundException Then
      ' Can occur when loading the database capabilities and a database provider cannot be found which would be very rare or more commonly when
      ' the format of the database capabilities document has changed to much. Recommended to override this custom capability with one of the
      ' custom capabilities instead as this specific message doesn't provide enough information to help the user.

    Else
      ' This is reached only by exceptions outside every type tested above, which excludes
      ' anything derived from SystemException.
      DbLastExecuteStatus.LastStatus = DbExecuteStatus.UnhandledException

    End If
  End Sub

  ''' <summary>
  ''' A matched code returns a specific status. Anything unmatched falls through to
  ''' BadConnectionString while opening, and to SqlError otherwise.
  ''' </summary>
  Private Shared Function GetExecuteStatus(providerType As DbProviderType, errorCode As Object, message As String, IsConnectionOpening As Boolean) As DbExecuteStatus
    Select Case providerType
      Case DbProviderType.SqlServerNet, DbProviderType.SqlServerOleDb, DbProviderType.SqlServerOleDb10, DbProviderType.SqlServerOleDb11,
         DbProviderType.SqlServerOdbc, DbProviderType.SqlServerOdbc10, DbProviderType.SqlServerOdbc11
        ' ACCESS_DENIED
        ' Error Codes:
        '     229 - Occurs if logon is not enabled for the requested action such as create, drop, or alter
        Select Case CInt(errorCode) 'e.Number
          Case 2, 17, 53 ' Transport-level error at application level
            Return DbExecuteStatus.ServerNotFound

          Case 4060 ' Failed to open the explicitly specified database
            Return DbExecuteStatus.DatabaseNotFound

          Case 18456, 184569 ' Login failed for user 'userId'
            Return DbExecuteStatus.LoginNotFound

          Case -2146232009 ' Login failed for user 'userId'
            Return DbExecuteStatus.LoginNotFound

          Case -2146893019 ' The underlying connection does not support renegotiating SSL
            Return DbExecuteStatus.EncryptionNotSupported

          'NOTE: -2146232009 Can occur if trying to connect to a database from machine running Windows XP connecting to a server running Windows 2000.

          Case -2146762481 ' The certificate is not trusted.
            Return DbExecuteStatus.CertificateNotTrusted

          Case 229 ' The SELECT permission was denied on the object.
            Return DbExecuteStatus.NoPermission

          Case 18487, 18488 ' Password expired or must be changed
            Return DbExecuteStatus.PasswordExpired

        End Select

      Case DbProviderType.SqlServerCeNet, DbProviderType.SqlServerCeOleDb
        Select Case CInt(errorCode) 'e.Number
          Case 25046, -2147467259 ' The database '?' does not exist. [IDS SQL DatabaseNotFound]
            Return DbExecuteStatus.DatabaseNotFound

          Case -2147217843, 25028 ' SQL Error: [logon failed. ]. The Database Engine could not allocate the required resources. Verify your system meets the configuration requirements..  [IDS SQL LoginNotFound]
            Return DbExecuteStatus.LoginNotFound

          Case 28609 ' The connection string is invalid. [IDS_E_SSCE_INVALID_CONNECTION]
            Return DbExecuteStatus.BadConnectionString

        End Select

      Case DbProviderType.OracleNet, DbProviderType.OracleOleDb, DbProviderType.OracleOleDbMS, DbProviderType.OracleOdbc, DbProviderType.OracleOdbcMS
        ' A message under ten characters returns SqlError even while opening, so it skips the
        ' BadConnectionString fallback below.
        If message.Length < 10 Then Return DbExecuteStatus.SqlError
        Dim substring As String = String.Empty                                            ' Default to empty and if it matches then reassign to status string.
        If message.IndexOf("ORA-", StringComparison.Ordinal) >= 0 Then                    ' Have to use since ODBC tends to not put the error message as the first characters.
          ' This takes nine characters from wherever "ORA-" first appears, which is the prefix
          ' plus five digits, e.g. "ORA-12154".
          substring = message.Substring(message.IndexOf("ORA-", StringComparison.Ordinal), 9)
        End If
        ' When no "ORA-" is found the string stays empty, matches no case, and falls through to
        ' the fallback.
        Select Case substring ' Substring was used to filter down by error name
          Case "ORA-12154"    ' TNS connection timeout. Also occurs if domain doesn't exist when using client.
            ' Occurs if configuration file cannot be read by c-sharp connector which is weird, since it works fine in Visual Basic connectors.
            '   http://stackoverflow.com/questions/3784879/ora-12154-tns-could-not-resolve-the-connect-identifier-specified-from-c-sharp
            ' Occurs if using bracket syntax DomainServiceName unsupported by odbc database level
            ' Occurs if using bracket syntax DomainServiceName unsupported by oledb database level by oracleconnection
            If (providerType = DbProviderType.OracleOleDb AndAlso ExecutablePath IsNot Nothing AndAlso ExecutablePath.Contains("(")) Then
              ' This applies only to OracleOleDb when ExecutablePath contains an opening
              ' bracket. Every other Oracle provider gets ServerNotFound for this code.
              Return DbExecuteStatus.BracketsNotSupported
            End If
            Return DbExecuteStatus.ServerNotFound

          Case "ORA-06413"    ' TNS connection timeout by oledbconnection
            ' Occurs if using bracket syntax DomainServiceName unsupported by oledb database level by cursor
            If (providerType = DbProviderType.OracleOleDbMS AndAlso ExecutablePath IsNot Nothing AndAlso ExecutablePath.Contains("(")) Then
              ' This applies only to OracleOleDbMS, the counterpart of the ORA-12154 check
              ' above.
              Return DbExecuteStatus.BracketsNotSupported
            End If
            Return DbExecuteStatus.ServerNotFound

          Case "ORA-12504", "ORA-12514" ' TNS service name provided does not exist or is not registered yet.
            Return DbExecuteStatus.DatabaseNotFound

          Case "ORA-01017" ' invalid username/password; logon denied
            Return DbExecuteStatus.LoginNotFound

          Case "ORA-01005" ' The password is not saved into the registry by design.
            Return DbExecuteStatus.LoginNotFound

          Case "ORA-28009" ' Connection as SYS should be as SYSDBA or SYSOPER []
            Return DbExecuteStatus.SysNotSupported
        End Select

      Case DbProviderType.DB2OleDb
        Select Case CInt(errorCode)
          Case -1336
            Return DbExecuteStatus.ServerNotFound

          Case -30061 ' Database not found
            Return DbExecuteStatus.DatabaseNotFound

          Case -30082 ' Authentication failure; invalid username/password
            Return DbExecuteStatus.LoginNotFound

          Case -119
            Return DbExecuteStatus.SqlError

        End Select

      Case DbProviderType.DB2Net, DbProviderType.DB2Odbc
        ' DB2 .NET and ODBC are matched on the SQL message identifiers in the text, not on the
        ' error code.
        If message.Contains("SQL1336N") Then Return DbExecuteStatus.ServerNotFound
        If message.Contains("SQL30061N") Then Return DbExecuteStatus.DatabaseNotFound
        If message.Contains("SQL30082N") Then Return DbExecuteStatus.LoginNotFound
        If message.Contains("SQL0119N") Then Return DbExecuteStatus.SqlError

      Case DbProviderType.DB2OleDbMS
        Select Case CInt(errorCode)
          Case -1000
            Return DbExecuteStatus.LoginNotFound

          Case -360
            Return DbExecuteStatus.DatabaseNotFound

          Case 10057
            Return DbExecuteStatus.ServerNotFound

        End Select

      Case DbProviderType.MySqlNet, DbProviderType.MySqlOleDb, DbProviderType.MySqlOdbc
        Select Case CInt(errorCode) ' e.Number
          Case 2005, 2017
            Return DbExecuteStatus.ServerNotFound

          Case 1049
            Return DbExecuteStatus.DatabaseNotFound

          Case 1045
            Return DbExecuteStatus.LoginNotFound

        End Select

      Case DbProviderType.NuoDbNet, DbProviderType.NuoDbOdbc
        Select Case CInt(errorCode)
          Case -50, -49, -41, -4, -2, -1  ' Syntax Error
            Return DbExecuteStatus.SqlError

          Case -13
            ' Code -13 means NoPermission only when the message both starts and ends with these
            ' phrases. Any other -13 is treated as a login failure.
            If message.StartsWith("requested access to", StringComparison.Ordinal) AndAlso
               message.EndsWith("is denied", StringComparison.Ordinal) Then
              Return DbExecuteStatus.NoPermission
            End If
            Return DbExecuteStatus.LoginNotFound

          ' Zero carries no meaning of its own, so the message prefix decides. An unmatched
          ' prefix falls through to the fallback.
          Case 0
            If message.StartsWith("Authentication failed for database", StringComparison.Ordinal) Then Return DbExecuteStatus.LoginNotFound
            If message.StartsWith("No such database:", StringComparison.Ordinal) Then Return DbExecuteStatus.DatabaseNotFound

        End Select

      Case DbProviderType.PostgreSqlNet, DbProviderType.PostgreSqlOdbc
        Select Case CStr(errorCode)
          Case "01007"
            Return DbExecuteStatus.NoPermission

          Case "42P13", "42601"
            Return DbExecuteStatus.SqlError

          Case "28P01"
            Return DbExecuteStatus.LoginNotFound

          Case "3D000"
            Return DbExecuteStatus.DatabaseNotFound

        End Select
        ' This prefix is checked only when the SQLSTATE matched none of the cases above.
        If message.StartsWith("Failed to establish a connection to", StringComparison.Ordinal) Then Return DbExecuteStatus.ServerNotFound

      Case DbProviderType.SQLiteNet, DbProviderType.SQLiteOleDb, DbProviderType.SQLiteOdbc
        ' SQLite's codes name no server, database or login: its message is the reason.

      Case Else
        ' This is thrown out of ProcessException after LastMessage has been set and LastStatus
        ' has been set to GeneralError.
        Throw New UnsupportedDbFeaturesException(providerType)
    End Select

    ' Possibly convert messages
    '   Timeout expired. The timeout period elapsed prior to completion of the operation or the server is not responding. = DatabaseNotFound
    '   could not connect, possibly database doesn't exist or server issue (no events indicate a case where server not found)
    '   System.Exception IsNothing: Connection has no file assigned. Specify a file with the FileName or Data Source property of the connection. = BadConnectionString
    '   No events indicate when bad server (localhost and invalid drive/folder). It works; does not return an exception. MySql does because wrong drive letter.  Longer connection string reports different error message.
    '   OleDbException occurs because sqLite provider not installed; not sure if other exception can occur when sqlite not installed.

    If IsConnectionOpening Then Return DbExecuteStatus.BadConnectionString

    Return DbExecuteStatus.SqlError
  End Function

End Class
End Namespace
