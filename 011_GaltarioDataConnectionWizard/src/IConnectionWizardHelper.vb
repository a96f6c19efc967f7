''' <summary>
''' Server-specific lookups for the wizard. FindServerConnectionString and FindUserPassword
''' return nothing; they report their results by setting properties on the connection passed in,
''' so callers read that connection afterwards.
''' </summary>
Public Interface IConnectionWizardHelper

    ''' <summary> Populate combo-box with servers </summary>
    Function GetServerList(server As DbServer) As ICollection(Of String)

    ''' <summary>Populate combo-box with databases</summary>
    Function GetDatabaseList(connection As DbObjectConnection) As ICollection(Of String)

    ''' <summary>
    ''' Get server connection string for provided server name
    '''  ConnectionString must be set with current connection string
    '''  Server property must be set to server name.
    '''  ServerConnectionString must set with matching connection string
    ''' </summary>
    Sub FindServerConnectionString(connection As DbObjectConnection)

    ''' <summary>
    ''' Read SQL user settings for current connection.
    ''' </summary>
    Sub FindUserPassword(connection As DbObjectConnection)

    ''' <summary>
    ''' Find the list of objects that must change Connection
    ''' </summary>
    Function GetObjectsToChangeConnection(connection As DbObjectConnection) As ICollection(Of IChangeConnectionInfo)

    ''' <summary>
    ''' Get list of available service URLs
    ''' </summary>
    Function GetUrlList() As String()

End Interface
