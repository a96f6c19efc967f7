Imports Excel = Microsoft.Office.Interop.Excel
Imports Galtario.Data
Imports Galtario.ConnectionWizard

Namespace SaveToDB
''' <summary>
''' Gives the connection wizard what the workbook knows: the servers, credentials, web addresses
''' and tables of its connected objects.
''' </summary>
Friend Class ConnectionWizardHelper
    Implements IConnectionWizardHelper

    ''' <summary>
    ''' The workbook whose objects answer the wizard; when it is Nothing, every list built from
    ''' ConnectedObjects is empty.
    ''' </summary>
    Friend Property Workbook As Excel.Workbook

    ''' <summary>
    ''' ToList turns the result into a fixed snapshot, so callers iterate a list instead of
    ''' re-running the filter over the workbook.
    ''' </summary>
    Private Function ConnectedObjects() As IList(Of DbListObject)
        If Workbook Is Nothing Then Return New List(Of DbListObject)
        Return WithConnection(DbListObjects.GetListObjects(Workbook)).ToList()
    End Function

    ''' <summary>The objects that have a connection (a plain Excel table has none).</summary>
    Friend Shared Function WithConnection(objects As IEnumerable(Of DbListObject)) As IEnumerable(Of DbListObject)
        ' Drops objects whose provider is still NotInitialized, so the other methods never see a
        ' table that has no connection.
        Return objects.Where(Function(d) d.Connection.Provider.ProviderClassType <> DbProviderClassType.NotInitialized)
    End Function

    ''' <summary>
    ''' Adds each server name once, for objects whose server type matches. Example: two tables on
    ''' srvA and one on srvB give {srvA, srvB}. List.Contains compares case-sensitively, so SRVA and
    ''' srvA would both be listed. A Nothing server returns an empty list.
    ''' </summary>
    Public Function GetServerList(server As DbServer) As ICollection(Of String) Implements IConnectionWizardHelper.GetServerList
        Dim list As New List(Of String)
        If server Is Nothing Then Return list
        For Each dlo As DbListObject In ConnectedObjects()
            If dlo.Connection.Provider.Server.ServerType = server.ServerType AndAlso Not list.Contains(dlo.Connection.Server) Then list.Add(dlo.Connection.Server)
        Next
        Return list
    End Function

    ''' <summary>
    ''' The database names come from the data loader for the given connection, not from the
    ''' workbook's objects.
    ''' </summary>
    Public Function GetDatabaseList(connection As DbObjectConnection) As ICollection(Of String) Implements IConnectionWizardHelper.GetDatabaseList
        Dim list As New List(Of String)
        DataLoader.GetDataLoader(connection, DbObjectFactory.GetObjectFactory, Nothing).LoadDatabases(list)
        Return list
    End Function

    ''' <summary>
    ''' Takes the user name and security mode of a workbook object on the same server.
    ''' </summary>
    Public Sub FindServerConnectionString(connection As DbObjectConnection) Implements IConnectionWizardHelper.FindServerConnectionString
        ' The first object on the same server wins; the password is left unchanged here.
        For Each dlo As DbListObject In ConnectedObjects()
            If DbObjectConnection.ServerEquals(dlo.Connection, connection) Then
                connection.IntegratedSecurity = dlo.Connection.IntegratedSecurity
                connection.UserName = dlo.Connection.UserName
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Delegates to DbExcelObjectTools with this helper's workbook.
    ''' </summary>
    Public Sub FindUserPassword(connection As DbObjectConnection) Implements IConnectionWizardHelper.FindUserPassword
        DbExcelObjectTools.FindUserPassword(Workbook, connection)
    End Sub

    ''' <summary>
    ''' Only connected tables are offered, each wrapped in a ChangeConnectionInfo.
    ''' </summary>
    Public Function GetObjectsToChangeConnection(connection As DbObjectConnection) As ICollection(Of IChangeConnectionInfo) Implements IConnectionWizardHelper.GetObjectsToChangeConnection
        Return ConnectedObjects().Where(Function(d) d.IsConnectedTable).Select(Function(d) CType(New ChangeConnectionInfo(d), IChangeConnectionInfo)).ToList()
    End Function

    ''' <summary>
    ''' The ObjectCode of each web object is returned as an address. Empty codes are skipped, and
    ''' Distinct removes duplicates using case-sensitive string equality.
    ''' </summary>
    Public Function GetUrlList() As String() Implements IConnectionWizardHelper.GetUrlList
        Return ConnectedObjects().Where(Function(d) d.ObjectType.IsWeb AndAlso Not String.IsNullOrEmpty(d.ObjectCode)).Select(Function(d) d.ObjectCode).Distinct().ToArray()
    End Function
End Class
End Namespace
