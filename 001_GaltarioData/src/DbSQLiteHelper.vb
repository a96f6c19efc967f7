' Creates an empty database file through the ADO.NET provider registered under the given invariant
' name, with no compile-time reference to that provider. A connection from the provider's factory
' reveals the concrete connection type, and that type's public static CreateFile method is invoked
' by reflection with the file name. Expected failures return False and put the error text in the
' ByRef message; success returns True and leaves message as passed.
Option Strict On
Option Explicit On
Option Infer On

Imports System.IO
Imports System.Data.Common
Imports System.Reflection
Imports System.Configuration

Namespace Galtario.Data

Public NotInheritable Class DbSQLiteHelper

  Private Sub New()
    'prevent instance creation
  End Sub

  Public Shared Function CreateDatabase(providerName As String, fileName As String,
    ByRef message As String) As Boolean
    Dim connectionType As Type = Nothing
    Dim _factory As System.Data.Common.DbProviderFactory = Nothing
    Try
      ' GetFactory raises ArgumentException when no provider is registered under providerName, so
      ' an unknown name ends in the ArgumentException handler below.
      _factory = DbProviderFactories.GetFactory(providerName)
      'https://stackoverflow.com/questions/2765872/how-to-create-an-sqlite-database-programatically-in-c
      'https://www.devart.com/dotconnect/oracle/docs/SQLite.html
      connectionType = _factory.CreateConnection().GetType()
      If connectionType Is Nothing Then
        message = "Type System.Data.SQLite.SQLiteConnection not found"
        Return False
      End If
      ' Invoke wraps errors from CreateFile in TargetInvocationException, which is caught below
      ' and reported with the message of the inner exception.
      connectionType.GetMethod("CreateFile", BindingFlags.Public Or BindingFlags.Static).Invoke(Nothing, {fileName})
    Catch ex As DbException
      message = ex.Message
      Return False
    Catch ex As TargetInvocationException
      message = If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message)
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
    ' Reached only when CreateFile returned without throwing.
    Return True
  End Function

End Class

End Namespace
