' Describes an object whose connection may be redirected: where it sits, its current server,
' database, user and query, an Apply flag, and ChangeConnection to point it at a new connection.
Imports System.ComponentModel

Public Interface IChangeConnectionInfo
    Property Apply As Boolean
    ReadOnly Property SheetName As String
    ReadOnly Property ListObjectName As String
    ReadOnly Property Server As String
    ReadOnly Property Database As String
    ReadOnly Property UserName As String
    ReadOnly Property QueryObject As String
    Sub ChangeConnection(connection As DbObjectConnection)
End Interface
