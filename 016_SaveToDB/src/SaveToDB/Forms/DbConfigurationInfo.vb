Imports Microsoft.Office.Interop

''' <summary>
''' A row of the configuration grid of FormWorkbookInfo: a query list of the workbook with the
''' connection it uses and the object it shows.
''' </summary>
Public Class DbConfigurationInfo
    Public Property Server As String
    Public Property Database As String
    Public Property UserName As String
    Public Property Configuration As String
    Public Property QueryObject As String

    Friend Shared Sub LoadConfigurations(ByVal wb As Excel.Workbook, ByVal list As IList)
        If wb Is Nothing Then Return
        For Each dlo As SaveToDB.DbListObject In SaveToDB.DbListObjects.GetListObjects(wb)
            list.Add(New DbConfigurationInfo() With {
                .Server = dlo.Connection.ServerDisplayName,
                .Database = dlo.Connection.DatabaseOrFileName,
                .UserName = dlo.Connection.UserName,
                .Configuration = dlo.QueryList,
                .QueryObject = dlo.DisplayQueryObject})
        Next
    End Sub
End Class
