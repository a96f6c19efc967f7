Imports Excel = Microsoft.Office.Interop.Excel
Imports Galtario.Data

Namespace SaveToDB
''' <summary>
''' Finds connection data in a workbook: in its query tables, named cells, pivot caches and the
''' connected objects of the open workbooks.
''' </summary>
Friend NotInheritable Class DbExcelObjectTools
    Private Sub New()
    End Sub

    Friend Shared Function HasDatabaseQueryTables(ByVal wb As Excel.Workbook) As Boolean
        ' Tables of .NET providers are plain tables: they count as the connected objects the wizard lists.
        If DbListObjects.GetListObjects(wb).Any(Function(d) d.IsConnectedTable) Then Return True
        For Each ws As Excel.Worksheet In wb.Worksheets
            For Each lo As Excel.ListObject In ws.ListObjects
                If lo.HasDatabaseQueryTable() Then Return True
            Next
            For Each pt As Excel.PivotTable In CType(ws.PivotTables(), Excel.PivotTables)
                If pt.HasDatabaseQueryTable() Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Passwords are not stored in workbooks; one given for the same server and user in this
    ''' session is taken.
    ''' </summary>
    Friend Shared Sub FindUserPassword(ByVal wb As Excel.Workbook, ByVal connection As DbObjectConnection)
        If wb Is Nothing OrElse Not String.IsNullOrEmpty(connection.Password) Then Return
        For Each book As Excel.Workbook In wb.Application.Workbooks
            For Each dlo As DbListObject In DbListObjects.GetListObjects(book)
                If DbObjectConnection.ServerEquals(dlo.Connection, connection) AndAlso dlo.Connection.UserName = connection.UserName _
                    AndAlso Not String.IsNullOrEmpty(dlo.Connection.Password) Then
                    connection.Password = dlo.Connection.Password
                    Return
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Takes the connection string and the object from the sheet's SaveToDB_ConnectionString and
    ''' SaveToDB_Object cells.
    ''' </summary>
    Friend Shared Sub LoadObjectDataFromNamedCells(ByVal ws As Excel.Worksheet, ByVal ci As DbConnectedObjectInfo, ByRef startAddress As String)
        If Not DbNamedCells.HasNamedCell(ws, "SaveToDB_ConnectionString") Then Return
        Dim connectionString As String = CStr(ws.Range("SaveToDB_ConnectionString").Value)
        If String.IsNullOrEmpty(connectionString) Then Return
        ci.Connection.ExcelConnectionString = connectionString
        If DbNamedCells.HasNamedCell(ws, "SaveToDB_Object") Then
            Dim cell As Excel.Range = ws.Range("SaveToDB_Object")
            ci.QueryObject = CStr(cell.Value)
            startAddress = cell.Address
        End If
    End Sub

    Friend Shared Sub FindFirstPivotConnectionData(ByVal ws As Excel.Worksheet, ByVal ci As DbConnectedObjectInfo)
        For Each pt As Excel.PivotTable In CType(ws.PivotTables(), Excel.PivotTables)
            If pt.HasDatabaseQueryTable() Then
                ci.Connection.ExcelConnectionString = CStr(pt.PivotCache().Connection)
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' The provider of a workbook object on the server, else the SQL Server OLE DB provider.
    ''' </summary>
    Friend Shared Function FindProvider(ByVal wb As Excel.Workbook, ByVal serverType As DbServerType, ByVal server As String) As DbProvider
        For Each dlo As DbListObject In DbListObjects.GetListObjects(wb)
            Dim provider As DbProvider = dlo.Connection.Provider
            If provider.Server.ServerType = serverType AndAlso String.Equals(dlo.Connection.Server, server, StringComparison.OrdinalIgnoreCase) Then Return provider
        Next
        Return DbProviders.SqlServerOleDbProvider
    End Function

End Class
End Namespace
