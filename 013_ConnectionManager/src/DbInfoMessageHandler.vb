Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Reflection
Namespace Galtario.Data

''' <summary>
''' Adapts each provider's own info-message event to one caller-supplied EventHandler(Of
''' DbInfoMessageEventArgs). It also lets library code raise messages through the same handler.
''' </summary>
Public Class DbInfoMessageHandler

	Private _InfoMessageHandler As EventHandler(Of DbInfoMessageEventArgs)

	Public Sub New(ByVal infoMessageHandler As EventHandler(Of DbInfoMessageEventArgs))
		_InfoMessageHandler = infoMessageHandler
	End Sub

	''' <summary>
	''' Taking (Object, EventArgs) lets this one method be bound to each provider's differently
	''' typed InfoMessage delegate. The raw arguments are wrapped for the caller.
	''' </summary>
	Public Sub InfoMessageHandler(ByVal sender As Object, ByVal e As EventArgs)

		If _InfoMessageHandler Is Nothing Then Return

		_InfoMessageHandler.Invoke(sender, New DbInfoMessageEventArgs(e))

	End Sub

	''' <summary>
	''' Raises a message created in code rather than by the provider, with the wrapper itself as the
	''' sender.
	''' </summary>
	Public Sub InternalInfoMessageHandler(ByVal message As String)

		If _InfoMessageHandler Is Nothing Then Return

		_InfoMessageHandler.Invoke(Me, New DbInfoMessageEventArgs(message))

	End Sub

	''' <summary>
	''' Returns Nothing when no handler is given. Otherwise a new wrapper is returned even if no
	''' event could be found to subscribe. SqlClient, OLE DB and ODBC are subscribed directly. Other
	''' providers go through reflection: an "InfoMessage" event is tried first, then "Notice".
	''' </summary>
	Friend Shared Function AddInfoMessageHandler(ByVal connection As DbConnection, ByVal infoMessageHandler As EventHandler(Of DbInfoMessageEventArgs)) As DbInfoMessageHandler

		If infoMessageHandler Is Nothing Then Return Nothing

		Dim dbHandler As New DbInfoMessageHandler(infoMessageHandler)

		If TypeOf connection Is SqlConnection Then

			With DirectCast(connection, SqlConnection)
				' Removing before adding keeps this wrapper instance subscribed at most once.
				RemoveHandler .InfoMessage, AddressOf dbHandler.InfoMessageHandler
				AddHandler .InfoMessage, AddressOf dbHandler.InfoMessageHandler
			End With

		ElseIf TypeOf connection Is OleDbConnection Then

			With DirectCast(connection, OleDbConnection)
				RemoveHandler .InfoMessage, AddressOf dbHandler.InfoMessageHandler
				AddHandler .InfoMessage, AddressOf dbHandler.InfoMessageHandler
			End With

		ElseIf TypeOf connection Is OdbcConnection Then

			With DirectCast(connection, OdbcConnection)
				RemoveHandler .InfoMessage, AddressOf dbHandler.InfoMessageHandler
				AddHandler .InfoMessage, AddressOf dbHandler.InfoMessageHandler
			End With

		Else

			If AttachInfoMessageHandler(connection, dbHandler) Then

			ElseIf AttachPostgreSqlInfoMessageHandler(connection, dbHandler) Then

			End If

		End If

		Return dbHandler

	End Function

	''' <summary>
	''' Builds a delegate of the event's own handler type, bound to this wrapper's
	''' InfoMessageHandler. A signature that does not fit makes CreateDelegate throw
	''' ArgumentException, which is caught, so the method returns False.
	''' </summary>
	Friend Shared Function AttachInfoMessageHandler(connection As DbConnection, dbHandler As DbInfoMessageHandler) As Boolean

		Try

			Dim InfoMessageInfo As EventInfo = connection.GetType().GetEvent("InfoMessage")
			If Not (InfoMessageInfo Is Nothing) Then

				Dim handlerType As Type = InfoMessageInfo.EventHandlerType
				Dim handlerMethod As MethodInfo = dbHandler.GetType().GetMethod("InfoMessageHandler")
				If handlerMethod Is Nothing Then
					Return False
				End If
				Dim handlerDelegate As [Delegate] = [Delegate].CreateDelegate(handlerType, dbHandler, handlerMethod)

				InfoMessageInfo.RemoveEventHandler(connection, handlerDelegate)
				InfoMessageInfo.AddEventHandler(connection, handlerDelegate)

				Return True

			End If

		Catch ex1 As System.ArgumentException
		Catch ex2 As System.MemberAccessException
		Catch ex3 As System.Reflection.AmbiguousMatchException
		Catch ex4 As System.Security.SecurityException
		End Try

		Return False

	End Function

	Friend Shared Function AttachPostgreSqlInfoMessageHandler(connection As DbConnection, dbHandler As DbInfoMessageHandler) As Boolean

		Try

			' Same as AttachInfoMessageHandler but for an event named "Notice", tried only when
			' the "InfoMessage" attempt returned False.
			Dim InfoMessageInfo As EventInfo = connection.GetType().GetEvent("Notice")
			If Not (InfoMessageInfo Is Nothing) Then

				Dim handlerType As Type = InfoMessageInfo.EventHandlerType
				Dim handlerMethod As MethodInfo = dbHandler.GetType().GetMethod("InfoMessageHandler")
				If handlerMethod Is Nothing Then
					Return False
				End If
				Dim handlerDelegate As [Delegate] = [Delegate].CreateDelegate(handlerType, dbHandler, handlerMethod)

				InfoMessageInfo.RemoveEventHandler(connection, handlerDelegate)
				InfoMessageInfo.AddEventHandler(connection, handlerDelegate)

				Return True

			End If

		Catch ex1 As System.ArgumentException
		Catch ex2 As System.MemberAccessException
		Catch ex3 As System.Reflection.AmbiguousMatchException
		Catch ex4 As System.Security.SecurityException
		End Try

		Return False

	End Function

End Class
End Namespace
