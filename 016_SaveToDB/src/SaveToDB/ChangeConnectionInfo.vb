' Wraps one DbListObject so that a caller working through IChangeConnectionInfo can list its
' sheet, table name, server, database, user and query object. The caller can mark the item with
' Apply and hand a new connection to ChangeConnection. Every getter reads straight through to the
' wrapped object and its current Connection, so the values always reflect its live state rather
' than a snapshot.
Imports Galtario.Data
Imports Galtario.ConnectionWizard

Namespace SaveToDB
    Friend Class ChangeConnectionInfo
        Implements IChangeConnectionInfo

        Private _sd As DbListObject
        Friend ReadOnly Property sd As DbListObject
            Get
                Return _sd
            End Get
        End Property

        Public Sub New(sd As DbListObject)
            _sd = sd
        End Sub

        ''' <summary>
        ''' Auto-property that this class only stores; nothing here reads it.
        ''' </summary>
        Public Property Apply As Boolean Implements IChangeConnectionInfo.Apply

        Public ReadOnly Property SheetName As String Implements IChangeConnectionInfo.SheetName
            Get
                Return sd.Worksheet.Name
            End Get
        End Property

        Public ReadOnly Property ListObjectName As String Implements IChangeConnectionInfo.ListObjectName
            Get
                Return sd.Name
            End Get
        End Property

        Public ReadOnly Property Server As String Implements IChangeConnectionInfo.Server
            Get
                Return sd.Connection.ServerDisplayName
            End Get
        End Property

        Public ReadOnly Property Database As String Implements IChangeConnectionInfo.Database
            Get
                Return sd.Connection.Database
            End Get
        End Property

        Public ReadOnly Property UserName As String Implements IChangeConnectionInfo.UserName
            Get
                Return sd.Connection.UserName
            End Get
        End Property

        Public ReadOnly Property QueryObject As String Implements IChangeConnectionInfo.QueryObject
            Get
                Return sd.QueryObject
            End Get
        End Property

        Public Sub ChangeConnection(connection As DbObjectConnection) Implements IChangeConnectionInfo.ChangeConnection
            ' Delegates entirely to the wrapped list object; this class keeps no copy of the
            ' connection.
            sd.ChangeConnection(connection)
        End Sub
    End Class
End Namespace
