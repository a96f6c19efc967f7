''' <summary>
''' Class used to get server list, database list and find user passwords for Connection Wizard.
''' </summary>
Friend Class ConnectionWizardHelper
    Implements IConnectionWizardHelper

    ''' <summary>
    ''' Returns suggested server names for the wizard's server field, chosen by server type. A null
    ''' server, or any type other than the three handled cases, yields an empty list rather than
    ''' Nothing.
    ''' </summary>
    Friend Function GetServerList(ByVal server As DbServer) As ICollection(Of String) Implements IConnectionWizardHelper.GetServerList
        Dim res = New List(Of String)()
        If (server Is Nothing) Then
            Return res
        End If

        Select Case server.ServerType
            Case DbServerType.SqlServer
                ' For SqlServer the list holds the local default instance, the named SQLEXPRESS
                ' instance and a LocalDB instance, in that order.
                res.AddRange({".", ".\SQLEXPRESS", "(localdb)\v11.0"})
                Exit Select
            Case DbServerType.MySql
                res.AddRange({"localhost"})
                Exit Select
            Case DbServerType.PostgreSQL
                res.AddRange({"localhost"})
                Exit Select
        End Select

        Return res
    End Function

    ''' <summary>
    ''' Always returns a new empty list whatever the connection holds, so the wizard gets no
    ''' database suggestions from this helper.
    ''' </summary>
    Friend Function GetDatabaseList(ByVal connection As DbObjectConnection) As ICollection(Of String) Implements IConnectionWizardHelper.GetDatabaseList
        Return New List(Of String)()
    End Function

    ''' <summary>
    ''' Fills in a default user name only when the connection has none, so a name the user already
    ''' typed is never overwritten. For example, an empty UserName on a MySql connection becomes
    ''' "root".
    ''' </summary>
    Friend Sub FindServerConnectionString(ByVal connection As DbObjectConnection) Implements IConnectionWizardHelper.FindServerConnectionString
        If (connection Is Nothing) Then
            Return
        End If

        Select Case connection.Provider.Server.ServerType
            Case DbServerType.SqlServer
                ' Leave as is
                Exit Select
            Case DbServerType.MySql
                If (String.IsNullOrEmpty(connection.UserName)) Then
                    connection.UserName = "root"
                End If
                Exit Select
            Case DbServerType.PostgreSQL
                If (String.IsNullOrEmpty(connection.UserName)) Then
                    connection.UserName = "postgres"
                End If
                Exit Select
        End Select
    End Sub

    Friend Sub FindUserPassword(ByVal connection As DbObjectConnection) Implements IConnectionWizardHelper.FindUserPassword
        ' No need to search password
    End Sub

    Friend Function GetObjectsToChangeConnection(ByVal connection As DbObjectConnection) As ICollection(Of IChangeConnectionInfo) Implements IConnectionWizardHelper.GetObjectsToChangeConnection
        Return New List(Of IChangeConnectionInfo)()
    End Function

    ''' <summary>
    ''' Callers receive Nothing, not an empty array, so they must test for Nothing before iterating.
    ''' </summary>
    Public Function GetUrlList() As String() Implements IConnectionWizardHelper.GetUrlList
        ' No URLs
        Return Nothing
    End Function
End Class
