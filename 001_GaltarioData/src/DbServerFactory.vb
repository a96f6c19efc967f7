' Hands out one shared DbServer per DbServerType, built on first request and cached in a static
' dictionary for the life of the process. Each known server type maps to its own subclass. Any
' other type gets a plain DbServer built from that type value. Creation can be traced when the
' configured switch is on.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Globalization
Imports System.Diagnostics

Namespace Galtario.Data

Friend NotInheritable Class DbServerFactory

  ''' <summary>
  ''' BooleanSwitch takes its Enabled value from the "DebugDbProvider" switch in the application
  ''' configuration and is off when no such entry exists.
  ''' </summary>
  Friend Shared Property TraceProvider As BooleanSwitch = New BooleanSwitch("DebugDbProvider", "Trace DbServer and DbProvider creation")

  Private Shared Servers As New Generic.Dictionary(Of DbServerType, DbServer)

  Private Sub New()
    'prevent instance creation
  End Sub

  ''' <summary>
  ''' Constructs an DbServer for the specified ServerType
  ''' </summary>
  ''' <returns>DbServer</returns>
  ''' <remarks></remarks>
  Friend Shared Function GetServer(serverType As DbServerType) As DbServer
    Dim server As DbServer = Nothing
    ' Holding the lock over both lookup and Add means concurrent first calls for one type get the
    ' same instance, and Add never meets a duplicate key.
    SyncLock Servers
    If Not Servers.TryGetValue(serverType, server) Then
      Select Case serverType
        Case DbServerType.SqlServer
          server = New DbServerSqlServer
        Case DbServerType.SqlServerCE
          server = New DbServerSqlServerCE
        Case DbServerType.Oracle
          server = New DbServerOracle
        Case DbServerType.DB2
          server = New DbServerDB2
        Case DbServerType.MySql
          server = New DbServerMySQL
        Case DbServerType.NuoDB
          server = New DbServerNuoDB
        Case DbServerType.PostgreSQL
          server = New DbServerPostgreSQL
        Case DbServerType.SQLite
          server = New DbServerSQLite
        Case DbServerType.OData
          server = New DbServerOData
        Case DbServerType.Text
          server = New DbServerText
        Case Else
          ' A server type without a dedicated subclass gets the base class, which is still cached,
          ' so later calls return it too.
          server = New DbServer(serverType)
      End Select
      Servers.Add(serverType, server)
      If TraceProvider.Enabled Then
        Trace.WriteLine(String.Format(CultureInfo.InvariantCulture, "DbServer created: {0}", server.DebugName()))
      End If
    End If
    End SyncLock
    Return server
  End Function

End Class

End Namespace
