' Shows a read-only, tabbed summary of what the active Excel workbook holds for the add-in:
' connection configurations, connected tables, database objects saved per query list, and event
' handlers per table. Each tab's grid is filled only the first time that tab is selected, with the
' grid's DataSource serving as the "already loaded" flag, and the form is then resized to fit the
' visible grid. The objects tab is fed by the shared LoadObjects, which reads stored list names,
' decodes each one with ParseHeader into a connection and query list, and collects the objects
' saved for it. Application must be set before the form loads, because every loader reads its
' active workbook.
Imports Galtario.Core
Imports Galtario.ExcelStorage
Imports Galtario.Data
Imports System.ComponentModel
Imports Microsoft.Office.Interop

Namespace SaveToDB.Forms
Friend Class FormWorkbookInfo

    ''' <summary>
    ''' Must be assigned before the form is shown; Form_Load and every loader dereference it.
    ''' </summary>
    Friend Property Application As Excel.Application

    ' Form
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The wait cursor covers localization and the first grid load; the Finally block restores
        ' it even if loading throws.
        Application.Cursor = Excel.XlMousePointer.xlWait
        Try
            LocalizationManager.Load(Me)
            LoadConfigurations()
            ' The configurations tab is the initial tab, so its grid is loaded and sized here, not
            ' through TabControl_Selecting.
            FormService.ResizeFormByDataGridView(Me, TableConfigurations)
        Finally
            Application.Cursor = Excel.XlMousePointer.xlDefault
        End Try
    End Sub

    ' TabControl
    Private Sub TabControl_Selecting(sender As Object, e As TabControlCancelEventArgs) Handles TabControl.Selecting
        ' Selecting fires before the page is shown, so the grid is already bound when it appears;
        ' each loader returns at once after its first run.
        Select Case e.TabPage.Name
            Case TabPageConfigurations.Name
                LoadConfigurations()
            Case TabPageDataTables.Name
                LoadDataTables()
            Case TabPageDatabaseObjects.Name
                LoadQueryLists()
            Case TabPageEventHandlers.Name
                LoadHandlers()
        End Select
    End Sub

    Private Sub TabControl_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl.SelectedIndexChanged
        ' Resizing waits until the selection has actually changed, so it sizes the form to the
        ' grid that is now visible.
        Select Case TabControl.SelectedTab.Name
            Case TabPageConfigurations.Name
                FormService.ResizeFormByDataGridView(Me, TableConfigurations)
            Case TabPageDataTables.Name
                FormService.ResizeFormByDataGridView(Me, TableDataTables)
            Case TabPageDatabaseObjects.Name
                FormService.ResizeFormByDataGridView(Me, TableDatabaseObjects)
            Case TabPageEventHandlers.Name
                FormService.ResizeFormByDataGridView(Me, TableHandlers)
        End Select
    End Sub

    ' Grids
    Private Sub DataGridView_Leave(sender As Object, e As EventArgs) Handles TableDatabaseObjects.Leave, TableDataTables.Leave, TableHandlers.Leave
        ' Drops the highlighted rows when focus moves away; the configurations grid is not wired
        ' to this handler.
        CType(sender, DataGridView).ClearSelection()
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        ' Nothing on the form is editable, so Cancel and OK both just close it.
        Me.Close()
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        Me.Close()
    End Sub

    Private Sub LoadConfigurations()
        ' DataSource is set before the configurations are read, so even an empty result counts as
        ' loaded and is not fetched again.
        If TableConfigurations.DataSource Is Nothing Then
            TableConfigurations.AutoGenerateColumns = False
            TableConfigurations.DataSource = BindingSourceConfigurations
            ' Fills the binding source's list in place; rows reach the grid through the binding
            ' already set above.
            DbConfigurationInfo.LoadConfigurations(Application.ActiveWorkbook, _
                   BindingSourceConfigurations.List)
        End If
    End Sub

    Private Sub LoadDataTables()
        If TableDataTables.DataSource Is Nothing Then
            For Each list As DbListObject In DbListObjects.GetListObjects(Application.ActiveWorkbook)
                ' Only tables bound to a database connection are listed; all other list objects
                ' are skipped.
                If Not list.IsConnectedTable Then Continue For
                ' Rows are anonymous objects, so the grid can show only the columns defined on it
                ' whose property names match these members.
                BindingSourceDbListObjectGridInfo.List.Add( _
                    New With { _
                        .SheetName = list.Worksheet.Name, _
                        .QueryObject = list.DisplayQueryObject, _
                        .TranslatedType = list.TranslatedType, _
                        .DisplayIsEditable = If(list.IsEditable, LocalizationManager.GetString("Yes"), ""), _
                        .QueryList = list.QueryList, _
                        .UserName = list.Connection.UserName, _
                        .Server = list.Connection.ServerDisplayName, _
                        .Database = list.Connection.DatabaseOrFileName, _
                        .Provider = list.Connection.Provider.ProviderID})
            Next
            ' DataSource is assigned after all rows are added, so the grid binds once to the
            ' finished list.
            TableDataTables.AutoGenerateColumns = False
            TableDataTables.DataSource = BindingSourceDbListObjectGridInfo
        End If
    End Sub

    Private Sub LoadQueryLists()
        If TableDatabaseObjects.DataSource Is Nothing Then
            ' Rows come from the shared LoadObjects, which can also be called without this form.
            LoadObjects(Application.ActiveWorkbook, BindingSourceDbObjectGridInfo.List)
            TableDatabaseObjects.AutoGenerateColumns = False
            TableDatabaseObjects.DataSource = BindingSourceDbObjectGridInfo
        End If
    End Sub

    ''' <summary>
    ''' Appends one DbObjectGridInfo per saved object to list and never clears it; when the add-in
    ''' is disabled for the workbook, list is left untouched.
    ''' </summary>
    Friend Shared Sub LoadObjects(wb As Excel.Workbook, list As IList)
        If Not AddInGlobal.AddInEnabled(wb) Then Return

        Dim wsInfo As DbWorkbook = DbApplication.GetDbWorkbook(wb)
        Dim connectedObjectInfo As DbConnectedObjectInfo
        Dim objectInfo As Galtario.Data.DbObjectInfo
        Dim workbookObjects As List(Of Galtario.Data.DbObjectInfo)
        Dim provider As Galtario.Data.DbProvider = Nothing
        Dim server As String = Nothing
        Dim database As String = Nothing
        Dim queryList As String = Nothing
        Dim headers As List(Of String)

        workbookObjects = New List(Of Galtario.Data.DbObjectInfo)
        ' Each name returned here encodes a database, a query list and a server, which ParseHeader
        ' decodes.
        headers = WorkbookAsDB.GetListNameList(wb, "SaveToDB_Data", "Objects of query object [")
        For i As Integer = 0 To headers.Count - 1
            ' provider, server, database and queryList are ByRef outputs overwritten on every
            ' pass, so no value carries over from the previous header.
            ParseHeader(wb, headers(i), provider, server, database, queryList)
            connectedObjectInfo = New DbConnectedObjectInfo(wsInfo)
            With connectedObjectInfo
                .Connection.Provider = provider
                .Connection.Server = server
                ' The decoded database part is stored as a database name or as a file name,
                ' depending on what the provider's server supports; if it supports neither, it is
                ' not stored.
                If provider.Server.IsDatabaseSupported Then
                    .Connection.Database = database
                ElseIf provider.Server.IsFileNameSupported Then
                    .Connection.FileName = database
                End If
                .QueryList = queryList
            End With

            ' The buffer is reused across headers, so it is cleared to keep one header's objects
            ' from being listed under the next.
            workbookObjects.Clear()
            DbSaver.LoadObjects(wb, connectedObjectInfo.Connection, _
                                connectedObjectInfo.QueryList, workbookObjects)
            For j As Integer = 0 To workbookObjects.Count - 1
                objectInfo = workbookObjects(j)
                ' Edit procedures that hold inline SQL text show as the "<sql code>" marker
                ' instead of the code; an object is flagged editable when it is a table, an OData
                ' object, or has an insert procedure.
                list.Add(New DbObjectGridInfo() With { _
                         .QueryList = queryList, _
                         .QueryObject = provider.Server.GetQueryObject(objectInfo.ObjectSchema, objectInfo.ObjectName), _
                         .ObjectSaveKey = DbConnectedObjectInfo.GetObjectSaveKey(objectInfo, connectedObjectInfo.Connection), _
                         .TranslatedType = objectInfo.TranslatedType, _
                         .DisplayIsEditable = If(objectInfo.ObjectType.IsDbTable OrElse objectInfo.ObjectType.IsOData OrElse _
                                                 Not String.IsNullOrEmpty(objectInfo.InsertProcedure), LocalizationManager.GetString("Yes"), String.Empty), _
                         .ServerKey = connectedObjectInfo.Connection.ServerKey, _
                         .ServerType = connectedObjectInfo.Connection.Provider.Server.ServerType, _
                         .Server = connectedObjectInfo.Connection.ServerDisplayName, _
                         .ServerDatabaseKey = connectedObjectInfo.Connection.ServerDatabaseKey, _
                         .Database = database, _
                         .InsertProcedure = If(DbSqlParser.IsSqlCode(objectInfo.InsertProcedure), "<sql code>", objectInfo.InsertProcedure), _
                         .UpdateProcedure = If(DbSqlParser.IsSqlCode(objectInfo.UpdateProcedure), "<sql code>", objectInfo.UpdateProcedure), _
                         .DeleteProcedure = If(DbSqlParser.IsSqlCode(objectInfo.DeleteProcedure), "<sql code>", objectInfo.DeleteProcedure), _
                         .EditProcedureType = objectInfo.EditProcedureType, _
                         .TranslatedName = objectInfo.TranslatedName, _
                         .TranslatedDesc = objectInfo.TranslatedDescription _
                 })
            Next
        Next
    End Sub

    ''' <summary>
    ''' Splits a header of the form "...[db.list] [type.server]". For "[Db.Sch.List] [Kind.Host]",
    ''' database is "Db", queryList is "Sch.List", and server is "Kind.Host". If "Kind" parses as a
    ''' DbServerType, server becomes "Host" and the provider is looked up; otherwise the SQL Server
    ''' OLE DB provider is used and server stays "Kind.Host".
    ''' </summary>
    Private Shared Sub ParseHeader(wb As Excel.Workbook, header As String, _
                            ByRef provider As DbProvider, _
                            ByRef server As String, _
                            ByRef database As String, _
                            ByRef queryList As String)
        Dim value As String
        Dim serverType As DbServerType

        value = header
        value = value.Substring(value.IndexOf("["c) + 1)
        ' A database name starting with a quote may contain dots, so it ends at the closing quote
        ' followed by a dot; searching from index 1 skips the opening quote.
        If value.StartsWith("""", StringComparison.Ordinal) AndAlso value.IndexOf(""".", 1, StringComparison.Ordinal) > 0 Then
            value = value.Substring(1)
            database = value.Substring(0, value.IndexOf(""".", StringComparison.Ordinal))
            ' Adding 2 skips both the closing quote and the dot.
            value = value.Substring(value.IndexOf(""".", StringComparison.Ordinal) + 2)
        Else
            database = value.Substring(0, value.IndexOf("."c))
            value = value.Substring(value.IndexOf("."c) + 1)
        End If
        ' The query list runs to the first closing bracket, so it keeps its own dots, such as a
        ' schema prefix.
        queryList = value.Substring(0, value.IndexOf("]"c))
        value = value.Substring(value.IndexOf("["c) + 1)
        server = value.Substring(0, value.IndexOf("]"c))

        ' With no dot, or only a leading dot, there is no server-type prefix, so the SQL Server
        ' OLE DB provider is the default and server is kept whole.
        If server.IndexOf("."c) <= 0 Then
            provider = DbProviders.SqlServerOleDbProvider
            Return
        End If
        ' The type prefix is matched to the enum case-insensitively; an unknown prefix falls back
        ' to the default provider and leaves server unstripped.
        If Not [Enum].TryParse(server.Substring(0, server.IndexOf("."c)), True, serverType) Then
            provider = DbProviders.SqlServerOleDbProvider
            Return
        End If
        server = server.Substring(server.IndexOf("."c) + 1)
        ' A server given as a "DSN=" string resolves its provider from that string alone; any
        ' other server is resolved against the workbook by type and name.
        If server.StartsWith("DSN=", StringComparison.OrdinalIgnoreCase) Then
            provider = DbProviders.GetProvider(server)
        Else
            provider = DbExcelObjectTools.FindProvider(wb, serverType, server)
        End If
    End Sub

    Private Sub LoadHandlers()
        If TableHandlers.DataSource Is Nothing Then
            For Each list As DbListObject In DbListObjects.GetListObjects(Application.ActiveWorkbook)
                ' A table with several handlers yields one row per handler, each repeating the
                ' table's sheet, query object and connection.
                For Each handler As DbHandlerInfo In list.Handlers
                    BindingSourceDbHandlerGridInfo.List.Add(New DbHandlerGridInfo() With { _
                                                            .SheetName = list.Worksheet.Name, _
                                                            .QueryObject = list.DisplayQueryObject, _
                                                            .Server = list.Connection.ServerDisplayName, _
                                                            .Database = list.Connection.DatabaseOrFileName, _
                                                            .ObjectSchema = handler.ObjectSchema, _
                                                            .ObjectName = handler.ObjectName, _
                                                            .ColumnName = handler.ColumnName, _
                                                            .EventName = handler.EventName, _
                                                            .HandlerSchema = handler.HandlerSchema, _
                                                            .HandlerName = handler.HandlerName, _
                                                            .HandlerType = handler.HandlerType.TypeName, _
                                                            .TargetSheet = handler.TargetSheet, _
                                                            .TranslatedHandlerName = handler.TranslatedHandlerName, _
                                                            .TranslatedHandlerDescription = handler.TranslatedHandlerDescription, _
                                                            .MenuOrder = handler.MenuOrder, _
                                                            .EditParameters = handler.EditParameters _
                                                    })
                Next
            Next
            TableHandlers.AutoGenerateColumns = False
            TableHandlers.DataSource = BindingSourceDbHandlerGridInfo
        End If
    End Sub

    ' Help
    Private Function GetTopicID() As String
        ' Maps the visible tab to a help topic ID; the configurations tab and any unknown tab fall
        ' to Case Else, which returns the data tables topic.
        Select Case TabControl.SelectedTab.Name
            Case "TabPageDataTables"
                Return "1013"
            Case TabPageDatabaseObjects.Name
                Return "1014"
            Case "TabPageEventHandlers"
                Return "1015"
            Case Else
                Return "1013"
        End Select
    End Function

    Private Sub Form_HelpButtonClicked(sender As Object, e As CancelEventArgs) Handles Me.HelpButtonClicked
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, GetTopicID())
        ' Cancelling stops the form from entering the standard "What's This?" pointer mode after
        ' the help has been opened.
        e.Cancel = True
    End Sub

    Private Sub Form_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, GetTopicID())
        ' Marking the request handled keeps it from also reaching parent controls.
        hlpevent.Handled = True
    End Sub

    Private Sub ButtonHelp_Click(sender As Object, e As EventArgs) Handles ButtonHelp.Click
        ' The help button and F1 open the same tab-dependent topic, so all three entry points stay
        ' consistent.
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, GetTopicID())
    End Sub

End Class
End Namespace
