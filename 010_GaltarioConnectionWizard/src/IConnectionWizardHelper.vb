''' <summary>
''' Houses the request for service for changing connections
''' </summary>
Public Interface IChangeConnectionInfo
   ''' <summary>
   ''' The only member a caller can set; the read-only members describe where an existing connection
   ''' is used.
   ''' </summary>
   Property Apply As Boolean
   ReadOnly Property SheetName As String
   ReadOnly Property ListObjectName As String
   ReadOnly Property Server As String
   ReadOnly Property Database As String
   ReadOnly Property UserName As String
   ReadOnly Property QueryObject As String
   ''' <summary>
   ''' Receives the new connection to use in place of the current one.
   ''' </summary>
   Sub ChangeConnection(connection As Galtario.Data.DbObjectConnection)
End Interface
''' <summary>
''' Gives the wizard its lookups: server, database and URL lists, connection details, and the
''' objects a connection change would affect.
''' </summary>
Public Interface IConnectionWizardHelper
   Function GetServerList(server As Galtario.Data.DbServer) As ICollection(Of String)
   Function GetDatabaseList(connection As Galtario.Data.DbObjectConnection) As ICollection(Of String)
   ''' <summary>
   ''' As a Sub, any result has to be left on the passed connection.
   ''' </summary>
   Sub FindServerConnectionString(connection As Galtario.Data.DbObjectConnection)
   ''' <summary>
   ''' Any result likewise has to be written onto the passed connection.
   ''' </summary>
   Sub FindUserPassword(connection As Galtario.Data.DbObjectConnection)
   Function GetObjectsToChangeConnection(connection As Galtario.Data.DbObjectConnection) As ICollection(Of IChangeConnectionInfo)
   Function GetUrlList() As String()
End Interface
