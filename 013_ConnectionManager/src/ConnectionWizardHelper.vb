''' <summary>
''' Implements the connection wizard helper interface by having each privately implemented interface
''' member forward to a Friend method of the same name. Code in the assembly can call the class
''' directly and get the same results as callers that go through the interface. GetServerList
''' suggests server names based on the server's type. FindServerConnectionString fills in a default
''' user name for some server types when none is set.
''' </summary>
Friend Class ConnectionWizardHelper
    Implements IConnectionWizardHelper

    ''' <summary>
    ''' A new list is built on every call. A server type with no matching Case gives an empty list,
    ''' as does a Nothing server. For example, SqlServer yields three entries: the default local
    ''' instance, a named express instance and a localdb instance.
    ''' </summary>
    Friend Function GetServerList(server As DbServer) As ICollection(Of String)
        Dim lst = New List(Of String)()
        If server Is Nothing Then Return lst

        Select Case server.ServerType
            Case DbServerType.SqlServer
                lst.AddRange(New String() {".", ".\SQLEXPRESS", "(localdb)\v11.0"})
            Case DbServerType.MySql
                lst.AddRange(New String() {"localhost"})
            Case DbServerType.PostgreSQL
                lst.AddRange(New String() {"localhost"})
        End Select

        Return lst
    End Function

    Private Function IConnectionWizardHelper_GetServerList(server As DbServer) As ICollection(Of String) Implements IConnectionWizardHelper.GetServerList
        Return GetServerList(server)
    End Function

    Friend Function GetDatabaseList(connection As DbObjectConnection) As ICollection(Of String)
        Return New List(Of String)()
    End Function

    Private Function IConnectionWizardHelper_GetDatabaseList(connection As DbObjectConnection) As ICollection(Of String) Implements IConnectionWizardHelper.GetDatabaseList
        Return GetDatabaseList(connection)
    End Function

    Friend Sub FindServerConnectionString(connection As DbObjectConnection)
        If connection Is Nothing Then
            Return
        End If

        ' Only the connection itself is checked for Nothing, so Provider and Provider.Server must
        ' already be set.
        Select Case connection.Provider.Server.ServerType
            ' The SqlServer case is empty on purpose, so its user name is left as it is.
            Case DbServerType.SqlServer
            Case DbServerType.MySql
                ' The default is applied only when no name is set, so a name the user typed is
                ' kept. For example, a MySql connection with UserName "" becomes "root".
                If String.IsNullOrEmpty(connection.UserName) Then
                    connection.UserName = "root"
                End If

            Case DbServerType.PostgreSQL
                If String.IsNullOrEmpty(connection.UserName) Then
                    connection.UserName = "postgres"
                End If
        End Select
    End Sub

    Private Sub IConnectionWizardHelper_FindServerConnectionString(connection As DbObjectConnection) Implements IConnectionWizardHelper.FindServerConnectionString
        FindServerConnectionString(connection)
    End Sub

    Friend Sub FindUserPassword(connection As DbObjectConnection)
    End Sub

    Private Sub IConnectionWizardHelper_FindUserPassword(connection As DbObjectConnection) Implements IConnectionWizardHelper.FindUserPassword
        FindUserPassword(connection)
    End Sub

    Friend Function GetObjectsToChangeConnection(connection As DbObjectConnection) As ICollection(Of IChangeConnectionInfo)
        Return New List(Of IChangeConnectionInfo)()
    End Function

    Private Function IConnectionWizardHelper_GetObjectsToChangeConnection(connection As DbObjectConnection) As ICollection(Of IChangeConnectionInfo) Implements IConnectionWizardHelper.GetObjectsToChangeConnection
        Return GetObjectsToChangeConnection(connection)
    End Function

    Public Function GetUrlList() As String() Implements IConnectionWizardHelper.GetUrlList
        Return Nothing
    End Function
End Class
