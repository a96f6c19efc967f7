Imports System.Windows.Forms

''' <summary>
''' Defines a set of properties that are needed to change a connection
''' for each individual object.
''' </summary>
Public Interface IChangeConnectionInfo
  ''' <summary>
  ''' The only writable member. After GetObjectsToChangeConnection returns these objects, the caller
  ''' sets Apply and then calls ChangeConnection.
  ''' </summary>
  Property Apply() As Boolean
  ReadOnly Property SheetName() As String
  ReadOnly Property ListObjectName() As String
  ReadOnly Property Server() As String
  ReadOnly Property Database() As String
  ReadOnly Property UserName() As String
  ReadOnly Property QueryObject() As String
  Sub ChangeConnection(ByVal connection As DbObjectConnection)
End Interface

''' <summary>
''' DbConnectionData assigns a ConnectionWizardHelper by default, and callers can supply their own
''' implementation through its Helper property.
''' </summary>
Public Interface IConnectionWizardHelper
  ''' <summary>
  ''' Gets the servers in the CodeBase then the odbc data sources prefixed with
  ''' an '@'.
  ''' </summary>
  Function GetServerList(ByVal server As DbServer) As ICollection(Of String)

  ''' <summary>
  ''' Gets the database list of the current server.
  ''' </summary>
  Function GetDatabaseList(ByVal connection As DbObjectConnection) As ICollection(Of String)

  ''' <summary>
  ''' Environment variable and finding the @ as a combo. The environment variable must be of the form
  ''' [xxx]=datasource;database; security info. @ is followed by the data source name. 
  ''' </summary>
  Sub FindServerConnectionString(ByVal connection As DbObjectConnection)

  ''' <summary>
  ''' Attempts to find the user password.  Will only set the password if currently blank
  ''' and there is a match based on UserName and Server.
  ''' </summary>
  Sub FindUserPassword(ByVal connection As DbObjectConnection)

  ''' <summary>
  ''' When the connection is changed the objects will need to be updated in the workbook.
  ''' Those objects are returned here.  The caller will set the apply flag and then call
  ''' ChangeConnection.
  ''' </summary>
  Function GetObjectsToChangeConnection(ByVal connection As DbObjectConnection) As ICollection(Of IChangeConnectionInfo)

  ''' <summary>
  ''' Returns a list of urls for lists.
  ''' </summary>
  Function GetUrlList() As String()

End Interface
