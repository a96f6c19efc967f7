' Drives the SQL Server Compact engine by reflection. The engine type is looked up in the assembly
' of the provider factory registered under providerName. It is then constructed with the
' connection string, and the named command is called on it as a method. CreateDatabase is that
' path with the command "CreateDatabase". Every failure returns False with its text in message.
Option Strict On
Option Explicit On
Option Infer On

Imports System.IO
Imports System.Data.Common
Imports System.Reflection
Imports System.Configuration

Namespace Galtario.Data

Public NotInheritable Class DbSqlCeHelper

  Private Sub New()
    'prevent instance creation
  End Sub

  Public Shared Function CreateDatabase(providerName As String, connectionString As String,
    ByRef message As String) As Boolean
    Return ExecuteEngineCommand(providerName, connectionString, "CreateDatabase", message)
  End Function

  Public Shared Function ExecuteEngineCommand(providerName As String, connectionString As String,
    command As String, ByRef message As String) As Boolean

    Dim _engine As Type = Nothing
    Dim _controller As Object = Nothing
    Dim _factory As System.Data.Common.DbProviderFactory = Nothing
    Try
      _factory = DbProviderFactories.GetFactory(providerName)
      ' GetType yields Nothing when the assembly lacks the type, and CreateInstance then throws an
      ' exception that the second Try catches.
      _engine = [Assembly].Load(_factory.GetType.Assembly.FullName).GetType("System.Data.SqlServerCe.SqlCeEngine")
    Catch ex As DbException
      message = ex.Message
      Return False
    Catch ex As ArgumentException
      message = ex.Message
      Return False
    Catch ex As IOException
      message = ex.Message
      Return False
    Catch ex As ConfigurationException
      message = ex.Message
      Return False
    Finally
      If _factory IsNot Nothing Then
        _factory = Nothing
      End If
    End Try
    Try
      _controller = Activator.CreateInstance(_engine, connectionString)
      Select Case command
        Case "Compact"
          ' Compact is called with one argument, an empty string.
          CallByName(_controller, command, CallType.Method, String.Empty)
        Case "Repair"
          ' Repair is called with two arguments, an empty string and 2.
          CallByName(_controller, command, CallType.Method, String.Empty, 2)
        Case Else
          ' Any other command, including "CreateDatabase", is called with no arguments.
          CallByName(_controller, command, CallType.Method)
      End Select
      Return True
    Catch ex As SystemException
      message = ex.Message
      Return False
    Finally
      ' The engine type is known only at run time, so Dispose is also called by name; it runs
      ' after both success and failure.
      If _controller IsNot Nothing Then
        CallByName(_controller, "Dispose", CallType.Method)
      End If
    End Try
  End Function

End Class

End Namespace
