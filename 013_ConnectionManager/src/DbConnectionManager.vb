Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Odbc
Namespace Galtario.Data

''' <summary>
''' Shares one DbConnection per provider and raw connection string among callers and counts its
''' users. Both dictionaries are read and written only under ConnectionLock, while Open and Close on
''' the connections themselves happen outside the lock.
''' </summary>
Friend NotInheritable Class DbConnectionManager

	''' <summary>
	''' Guards both dictionaries together, so a key in ConnectionsByStrings and its entry in
	''' Connections are always added and removed as a pair.
	''' </summary>
	Private Shared ConnectionLock As New Object
	''' <summary>
	''' Lookup from provider name plus raw connection string to the shared connection. The
	''' comparison ignores case, so "Server=A" and "server=a" reach the same connection.
	''' </summary>
	Private Shared ConnectionsByStrings As New Dictionary(Of String, DbConnection)(StringComparer.OrdinalIgnoreCase)
	''' <summary>
	''' Reverse lookup from a shared connection to its key and user count. CloseConnection needs it
	''' to find the key to remove.
	''' </summary>
	Private Shared Connections As New Dictionary(Of DbConnection, ConnectionData)

	Private Shared _KeepConnectionOpened As Boolean = False

	Friend Shared Property KeepConnectionOpened() As Boolean
		Get
			Return _KeepConnectionOpened
		End Get
		Set(ByVal value As Boolean)
			' Turning the flag off at once closes and unregisters every shared connection whose
			' count has reached zero. Turning it on only changes how CloseConnection treats the
			' last user.
			_KeepConnectionOpened = value
			If Not value Then CloseSharedConnections()
		End Set
	End Property

	''' <summary>
	''' When canShare is False the result is a fresh connection that is not registered.
	''' CloseConnection later closes it directly.
	''' </summary>
	Friend Shared Function CreateDbConnection(provider As DbProvider, connectionString As String, connectionTimeout As Integer, canShare As Boolean) As DbConnection

		Dim newConnectionString As String = PrepareConnectionString(provider, connectionString, connectionTimeout)

		If Not canShare Then

			Return CreateDbConnection(provider, newConnectionString, connectionTimeout)

		End If

		' The key uses the unprepared string. Two callers with the same string but different
		' timeouts therefore share whichever connection was created first, with that caller's
		' timeout.
		Dim connectionStringID As String = provider.ProviderName + ControlChars.NullChar + connectionString

		Dim connection As DbConnection = Nothing

		SyncLock ConnectionLock

			If Not ConnectionsByStrings.TryGetValue(connectionStringID, connection) Then

				connection = CreateDbConnection(provider, newConnectionString, connectionTimeout)

				' A failed creation is not registered. The status set by the creation helpers is
				' left for the caller.
				If connection Is Nothing Then

					Return connection

				End If

				ConnectionsByStrings(connectionStringID) = connection
				Connections(connection) = New ConnectionData(connectionStringID)

			Else

				' Reuse returns the same object without reopening it; the caller still goes
				' through OpenConnection.
				Connections(connection).AddCount()

			End If

		End SyncLock

		Return connection

	End Function

	''' <summary>
	''' Keeps trying Open while the connection is not open, returning True on success or if it was
	''' already open. The ByRef flags are cleared when an option is stripped, so each kind of retry
	''' happens at most once and the caller learns which options were dropped. Example: with
	''' ";Encrypt=True" and a server reporting EncryptionNotSupported, the first Open fails, the
	''' keyword is removed, encrypt becomes False and Open runs again.
	''' </summary>
	Friend Shared Function OpenConnection(provider As DbProvider, connection As DbConnection, ByRef encrypt As Boolean, ByRef trustServerCertificate As Boolean) As Boolean

		Do While connection.State <> ConnectionState.Open
			Try

				connection.Open()

				Return True

			Catch ex As Exception

				' ProcessException sets DbLastExecuteStatus.LastStatus, which the following checks
				' read.
				DbSqlException.ProcessException(ex, provider, True)

				If DbLastExecuteStatus.LastStatus = DbExecuteStatus.EncryptionNotSupported AndAlso encrypt AndAlso CorrectConnectionEncrypt(connection) Then

					encrypt = False
					Continue Do

				End If

				If DbLastExecuteStatus.LastStatus = DbExecuteStatus.CertificateNotTrusted AndAlso trustServerCertificate AndAlso CorrectConnectionCertificate(connection) Then

					trustServerCertificate = False
					Continue Do

				End If

				' Only unhandled failures propagate. Any other failure returns False and leaves
				' its status in DbLastExecuteStatus.
				If DbLastExecuteStatus.LastStatus = DbExecuteStatus.UnhandledException Then

					Throw

				End If

				Return False

			End Try

		Loop

		Return True

	End Function

	Friend Shared Sub CloseConnection(connection As DbConnection)

		If connection Is Nothing Then

			Return

		End If

		Dim connectionData As ConnectionData = Nothing

		SyncLock ConnectionLock

			If Connections.TryGetValue(connection, connectionData) Then

				' With count 2 the count drops to 1 and the connection stays open. With count 1
				' and KeepConnectionOpened set, the count drops to 0 and the connection stays
				' registered for reuse until CloseSharedConnections collects it.
				If KeepConnectionOpened OrElse connectionData.Count > 1 Then

					Connections(connection).DecCount()

					Return

				End If

				ConnectionsByStrings.Remove(connectionData.ConnectionStringID)
				Connections.Remove(connection)

			End If

		End SyncLock

		' Connections that were never registered (canShare False) also reach this point and are
		' closed.
		If connection.State <> ConnectionState.Closed Then

			connection.Close()

		End If

	End Sub

	Private Shared Sub CloseSharedConnections()

		Dim safeConnections As New List(Of DbConnection)

		SyncLock ConnectionLock

			' A snapshot is taken because removing entries from Connections while enumerating it
			' would throw.
			Dim connectionsArray() As KeyValuePair(Of DbConnection, ConnectionData) = Connections.ToArray()

			For index As Integer = 0 To connectionsArray.Length - 1
				Dim item As KeyValuePair(Of DbConnection, ConnectionData) = connectionsArray(index)

				' Only connections nobody holds are released; those in use keep their entries.
				If item.Value.Count = 0 Then
					safeConnections.Add(item.Key)
					ConnectionsByStrings.Remove(item.Value.ConnectionStringID)
					Connections.Remove(item.Key)
				End If

			Next

		End SyncLock

		' Close runs outside the lock so a slow close does not block other callers.
		For ind As Integer = 0 To safeConnections.Count - 1
			Dim conn As DbConnection = safeConnections(ind)
			If conn.State <> ConnectionState.Closed Then
				conn.Close()
			End If
			conn = Nothing
		Next

		safeConnections.Clear()

	End Sub


	''' <summary>
	''' The provider factory is tried first. Otherwise the connection type is inferred from the
	''' string's prefix. Only the ODBC fallback gets the timeout as a property; the other providers
	''' receive it through PrepareConnectionString.
	''' </summary>
	Friend Shared Function CreateDbConnection(provider As DbProvider, connectionString As String, connectionTimeout As Integer) As DbConnection

		'
		'Connection String must be prepared before
		'

		Dim connection As DbConnection = Nothing

		connection = CreateDbConnectionByFactory(provider, connectionString)

		If connection IsNot Nothing Then

			Return connection

		End If

		connection = CreateDbConnectionByConnectionString(provider, connectionString)

		If connection Is Nothing Then

			Return Nothing

		End If

		' A timeout below zero means none was given.
		If connection.State <> ConnectionState.Open AndAlso connectionTimeout > -1 Then

			If TypeOf connection Is OdbcConnection Then

				DirectCast(connection, OdbcConnection).ConnectionTimeout = connectionTimeout

			End If

		End If

		If connection IsNot Nothing Then

			Return connection

		End If

		DbLastExecuteStatus.LastStatus = DbExecuteStatus.BadConnectionString

		Return Nothing

	End Function

	''' <summary>
	''' An unknown or unregistered provider name raises DbException or ArgumentException. Its
	''' message is recorded, the status becomes UnknownProviderName and Nothing is returned. Any
	''' other exception is shown in a message box and rethrown.
	''' </summary>
	Private Shared Function GetFactory(provider As DbProvider) As Common.DbProviderFactory

		Dim factory As Common.DbProviderFactory = Nothing

		Try

			factory = DbProviderFactories.GetFactory(provider.ProviderName)

			Return factory

		Catch ex1 As DbException

			DbLastExecuteStatus.LastMessage = ex1.Message

		Catch ex2 As ArgumentException

			DbLastExecuteStatus.LastMessage = ex2.Message

		Catch ex As Exception

			MsgBox(ex.GetType().ToString() + ":" + vbCrLf + ex.Message, MsgBoxStyle.Critical)
			Throw

		End Try

		factory = Nothing
		DbLastExecuteStatus.LastStatus = DbExecuteStatus.UnknownProviderName

		Return Nothing

	End Function

	''' <summary>
	''' Setting ConnectionString can throw ArgumentException for unsupported keywords. The
	''' half-built connection is then disposed and the status becomes BadConnectionString.
	''' </summary>
	Private Shared Function CreateDbConnectionByFactory(provider As DbProvider, connectionString As String) As DbConnection

		Dim factory As Common.DbProviderFactory = GetFactory(provider)

		If factory Is Nothing Then Return Nothing

		Dim connection As DbConnection = Nothing

		Try

			connection = factory.CreateConnection

			connection.ConnectionString = connectionString

			Return connection

		Catch ex1 As DbException

			DbLastExecuteStatus.LastMessage = ex1.Message

		Catch ex2 As ArgumentException

			DbLastExecuteStatus.LastMessage = ex2.Message

		Catch ex As Exception

			MsgBox(ex.GetType().ToString() + ":" + vbCrLf + ex.Message, MsgBoxStyle.Critical)
			Throw

		End Try

		If connection IsNot Nothing Then

			connection.Dispose()
			connection = Nothing

		End If

		DbLastExecuteStatus.LastStatus = DbExecuteStatus.BadConnectionString

		Return Nothing

	End Function

	''' <summary>
	''' The prefix "Provider=" selects OLE DB, and "Driver=" or "DSN=" selects ODBC. Otherwise
	''' SqlClient is used only when the server type is SqlServer, and Nothing is returned for
	''' anything else. Only a successful construction sets the status to Ok.
	''' </summary>
	Private Shared Function CreateDbConnectionByConnectionString(provider As DbProvider, connectionString As String) As DbConnection

		Dim connection As DbConnection = Nothing
		Dim newConnection As DbConnection = Nothing

		Try

			If connectionString.StartsWith("Provider=", StringComparison.OrdinalIgnoreCase) Then

				newConnection = New OleDbConnection(connectionString)

			ElseIf connectionString.StartsWith("Driver=", StringComparison.OrdinalIgnoreCase) Then

				newConnection = New OdbcConnection(connectionString)

			ElseIf connectionString.StartsWith("DSN=", StringComparison.OrdinalIgnoreCase) Then

				newConnection = New OdbcConnection(connectionString)

			ElseIf provider.Server.ServerType = DbServerType.SqlServer Then

				newConnection = New SqlConnection(connectionString)

			Else

				newConnection = Nothing

			End If

			If newConnection IsNot Nothing Then

				DbLastExecuteStatus.LastStatus = DbExecuteStatus.Ok
				DbLastExecuteStatus.LastMessage = "OK"

				connection = newConnection
				' Clearing newConnection hands ownership to connection, so the Finally block
				' disposes only an object that was not handed over.
				newConnection = Nothing

			End If

		Catch ex1 As DbException

			DbLastExecuteStatus.LastMessage = ex1.Message

		Catch ex2 As ArgumentException

			DbLastExecuteStatus.LastMessage = ex2.Message

		Catch ex3 As IO.IOException

			DbLastExecuteStatus.LastMessage = ex3.Message

		Finally

			If newConnection IsNot Nothing Then
				newConnection.Dispose()
			End If

		End Try

		Return connection

	End Function

	''' <summary>
	''' Environment variables are expanded first. A timeout keyword suited to the provider is
	''' appended only when the timeout is at least zero and the string lacks "Connection Timeout=".
	''' Example: SqlServerNet, "Server=a" and 30 give "Server=a;Connection Timeout=30". OLE DB SQL
	''' Server types instead get ";Connect Timeout=30".
	''' </summary>
	Friend Shared Function PrepareConnectionString(provider As DbProvider, connectionString As String, connectionTimeout As Integer) As String

		connectionString = ExpandConnectionString(connectionString)

		If connectionTimeout > -1 Then

			If connectionString.IndexOf("Connection Timeout=", StringComparison.OrdinalIgnoreCase) < 0 Then

				Select Case provider.ProviderType

					Case DbProviderType.SqlServerNet
						connectionString = String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0};Connection Timeout={1}", connectionString, connectionTimeout)
					Case DbProviderType.SqlServerOleDb,
						DbProviderType.SqlServerOleDb10,
						DbProviderType.SqlServerOleDb11,
						DbProviderType.DB2OleDbMS

						connectionString = String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0};Connect Timeout={1}", connectionString, connectionTimeout)
					' DB2OleDb gets no timeout keyword.
					Case DbProviderType.DB2OleDb
					Case DbProviderType.OracleOleDb,
						DbProviderType.OracleOleDbMS

						connectionString = String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0};Connection Timeout={1}", connectionString, connectionTimeout)

				End Select

			End If

		End If

		' Provider-specific defaults are appended only when the string does not already name that
		' key.
		Select Case provider.ProviderType

			Case DbProviderType.MySqlNet

				If connectionString.IndexOf("CharacterSet=", StringComparison.OrdinalIgnoreCase) < 0 Then
					connectionString += ";CharacterSet=utf8"
				End If

			Case DbProviderType.NuoDbNet

				If connectionString.IndexOf("TimeZone=", StringComparison.OrdinalIgnoreCase) < 0 Then
					connectionString += ";TimeZone=America/New_York"
				End If

			Case DbProviderType.SqlServerCeNet

				If connectionString.IndexOf("Max Database Size=", StringComparison.OrdinalIgnoreCase) < 0 Then
					connectionString += ";Max Database Size=4091"
				End If

		End Select

		Return connectionString

	End Function

	''' <summary>
	''' Each %NAME% whose environment variable is set and non-empty is replaced by its value.
	''' Example: "Data Source=%DBDIR%\a.sdf" with DBDIR=C:\db gives "Data Source=C:\db\a.sdf". An
	''' unpaired % stops the scan and returns the string as it stands.
	''' </summary>
	Friend Shared Function ExpandConnectionString(connectionString As String) As String

		If String.IsNullOrEmpty(connectionString) Then
			Return connectionString
		End If

		Dim prcBeginIndex As Integer = connectionString.IndexOf("%"c)
		If prcBeginIndex < 0 Then
			Return connectionString
		End If

		Do While prcBeginIndex >= 0

			Dim prcEndIndex As Integer = connectionString.IndexOf("%"c, prcBeginIndex + 1)
			If prcEndIndex < 0 Then
				Return connectionString
			End If

			Dim prcName As String = connectionString.Substring(prcBeginIndex + 1, prcEndIndex - prcBeginIndex - 1)
			Dim prcValue As String = Environment.GetEnvironmentVariable(prcName)

			If String.IsNullOrEmpty(prcValue) Then
				' An unset name is left in place, and its closing % becomes the next opening
				' candidate. So in "%X%Y%" with only Y set, "%Y%" is replaced.
				prcBeginIndex = prcEndIndex
			Else
				connectionString = connectionString.Remove(prcBeginIndex, (prcEndIndex - prcBeginIndex) + 1).Insert(prcBeginIndex, prcValue)
				' The search resumes after the inserted value, so % signs inside a value are never
				' expanded.
				prcBeginIndex = connectionString.IndexOf("%"c, prcBeginIndex + prcValue.Length)
			End If

		Loop

		Return connectionString

	End Function

	'Make work all encrypt settings for all providers
	Private Shared Function CorrectConnectionEncrypt(connection As DbConnection) As Boolean

		Dim substringList() As String = { _
				";Encrypt=True", _
				";Encrypt=Yes", _
				";SSCE:Encrypt Database=True", _
				";Encrypt Database=True" _
			}

		For Each substring In substringList

			If connection.ConnectionString.IndexOf(substring, StringComparison.Ordinal) > 0 Then
				connection.ConnectionString = connection.ConnectionString.Replace(substring, "")
				Return True
			End If

		Next

		Return False

	End Function

	'Make work all encrypt settings for all providers
	Private Shared Function CorrectConnectionCertificate(connection As DbConnection) As Boolean

		Dim substringList() As String = { _
				";TrustServerCertificate=True" _
			}

		For Each substring In substringList

			If connection.ConnectionString.IndexOf(substring, StringComparison.Ordinal) > 0 Then
				connection.ConnectionString = connection.ConnectionString.Replace(substring, "")
				Return True
			End If

		Next

		Return False

	End Function

	''' <summary>
	''' Per-connection record whose Count rises with each sharing CreateDbConnection call and falls
	''' with CloseConnection. It starts at 1 for the creating caller.
	''' </summary>
	Private Class ConnectionData

		Public Property Count As Integer
		Public Property ConnectionStringID As String

		Public Sub New(connectionStringID As String)
			Me.ConnectionStringID = connectionStringID
			Me.Count = 1
		End Sub

		Public Sub AddCount()
			Me.Count += 1
		End Sub

		Public Sub DecCount()
			Me.Count -= 1
		End Sub

	End Class

End Class
End Namespace
