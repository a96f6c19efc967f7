' Drives the database connection dialog from Excel and then carries out the follow-up for the
' chosen mode. RunConnectionWizard first looks at the active sheet to find the table or connected
' object to work on, then fills the dialog's connection data and shows it. It uses
' FindConnectionData when no connected object is active and hands query insertion, query
' reconfiguration and publishing to FinishWizard. FinishWizard calls SelectCell to choose where a
' new query goes; SelectCell falls back to prompting through SelectRange and finishes with
' AdjustInsertCell. The class is compiled only when NO_DATABASE is not defined.
Imports System.ComponentModel
Imports Excel = Microsoft.Office.Interop.Excel
Imports Galtario.Data
Imports Galtario.Core
Imports Galtario.ConnectionWizard
Imports SaveToDB.AppReg

#If Not NO_DATABASE Then
Namespace SaveToDB.Forms
''' <summary>
''' Holds only shared members; the private constructor below blocks instances.
''' </summary>
Public NotInheritable Class DbConnectionWizard

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns True only when the dialog is confirmed and the follow-up action completes. Cancel,
    ''' failed checks, ManageFramework and COM errors all return False.
    ''' </summary>
    Friend Shared Function RunConnectionWizard(ByVal app As Excel.Application, _
                                               ByVal dialogMode As ConnectDialogMode) As Boolean
        ' Gathers the context the modes rely on: sd is the active connected object of the sheet,
        ' and lo is the table under the active cell, which is Nothing when the cell is outside a
        ' table.
        Dim ws As Excel.Worksheet = CType(app.ActiveSheet, Excel.Worksheet)
        Dim wb As Excel.Workbook = CType(ws.Parent, Excel.Workbook)
        Dim sd As DbListObject = DbListObjects.GetActiveDbListObject(ws)
        Dim lo As Excel.ListObject = app.ActiveCell.ListObject

        ' Checks the input for each mode and settles which table is used; modes not listed here go
        ' on with sd and lo as found.
        Select Case dialogMode

            ' Connect modes need no table here, because FinishWizard chooses the insert cell after
            ' the dialog.
            Case ConnectDialogMode.ConnectDB, ConnectDialogMode.ConnectPivotDB

            Case ConnectDialogMode.PublishWizard
                ' Order of choice: the table under the active cell, then the table of the active
                ' connected object if it is not a pivot, then the sheet's only table. For example,
                ' an active cell outside any table on a sheet with exactly one table and no usable
                ' connected object publishes that table.
                If Not lo Is Nothing Then
                ElseIf Not sd Is Nothing AndAlso Not sd.IsPivotTable Then
                    lo = sd.ListObject
                ElseIf ws.ListObjects.Count = 1 Then
                    lo = ws.ListObjects(1)
                End If
                If lo Is Nothing Then
                    ' Registers the longer message text under the short key before GetString looks
                    ' that key up on the next line.
                    LocalizationManager.AddString("Select a cell of a table to publish.", _
                                                  "Select a cell of an Excel table to publish.\r\n\r\nTo make an Excel table:\r\n" & _
                                                  "1. Select a region.\r\n" & _
                                                  "2. Select the Insert tab.\r\n" & _
                                                  "3. Click the Table button at the Tables group.")
                    MsgBox(LocalizationManager.GetString("Select a cell of a table to publish."), MsgBoxStyle.Information)
                    Return False
                End If
                ' DataBodyRange is Nothing for a table with no data rows, and publishing later
                ' copies the values of DataBodyRange.
                If lo.DataBodyRange Is Nothing Then
                    MsgBox(LocalizationManager.GetString("The table has no data to publish"), MsgBoxStyle.Information)
                    Return False
                End If

            Case ConnectDialogMode.MergeWizard
                ' Uses the same order of choice as publishing, but also takes sd from the chosen
                ' table so that the merge settings read and written later belong to that table; sd
                ' can end up Nothing for a plain Excel table.
                If Not lo Is Nothing Then
                    sd = DbListObjects.GetDbListObject(lo)
                ElseIf Not sd Is Nothing AndAlso Not sd.IsPivotTable Then
                    lo = sd.ListObject
                ElseIf ws.ListObjects.Count = 1 Then
                    lo = ws.ListObjects(1)
                    sd = DbListObjects.GetDbListObject(lo)
                End If
                If lo Is Nothing Then
                    MsgBox(LocalizationManager.GetString("Select a cell of a table to publish."), MsgBoxStyle.Information)
                    Return False
                End If

            Case ConnectDialogMode.ChangeConnection
                ' Changing connections needs at least one database query table in the workbook.
                If Not DbExcelObjectTools.HasDatabaseQueryTables(wb) Then
                    MsgBox(LocalizationManager.GetString("There are no tables in the active workbook to change connection strings."), MsgBoxStyle.Information)
                    Return False
                End If
                ' The dialog starts from the object that sd reports as connected, not from sd
                ' itself.
                If Not sd Is Nothing Then
                    sd = sd.ConnectedObject
                End If

        End Select

        Dim dbw As DbWorkbook = DbApplication.GetDbWorkbook(wb)

        Dim startAddress As String = Nothing
        Dim connectedInfo As DbConnectedObjectInfo = New DbConnectedObjectInfo(dbw)
        ' An active connected object supplies the connection as it is. Otherwise
        ' FindConnectionData fills it in and may set startAddress, which FinishWizard passes to
        ' SelectCell as the preferred insert address.
        If Not sd Is Nothing Then
            connectedInfo.CopyFromConnectedObject(sd, False)
        Else
            FindConnectionData(ws, connectedInfo, startAddress)
        End If

        Dim wizardHelper As New ConnectionWizardHelper
        wizardHelper.Workbook = wb

        ' Using disposes the form on every exit, including the early Return statements inside the
        ' Try.
        Using fc As New FormConnect()
            Try
                With fc
                    .DialogMode = dialogMode
                    Dim cd As DbConnectionData = .ConnectionData
                    With cd
                        .Factory = DbObjectFactory.GetObjectFactory
                        .Helper = wizardHelper
                        .DataCultureInfo = dbw.DataCultureInfo
                        .EnableAddIn = AddInGlobal.AddInEnabled(wb)
                        .InitialDirectory = wb.Path
                        .GenerateSingleLineSQL = DbRegistry.GenerateSingleLineSQL

                        .Connection.ExcelConnectionString = connectedInfo.Connection.ExcelConnectionString
                        .ObjectInfo.CopyFromObjectInfo(connectedInfo)
                        .QueryList = connectedInfo.QueryList
                        .QueryLocked = connectedInfo.QueryLocked
                        ' For HTTP and OData objects the object code is copied into the dialog's
                        ' Url only when it is non-empty, so an empty code leaves the dialog's Url
                        ' untouched.
                        If connectedInfo.ObjectType.IsHttp OrElse connectedInfo.ObjectType.IsOData Then
                            'copy SharePoint list URL
                            If Not String.IsNullOrEmpty(connectedInfo.ObjectCode) Then
                                cd.Url = connectedInfo.ObjectCode
                            End If
                        End If

                        Select Case dialogMode
                            Case ConnectDialogMode.PublishWizard
                                ' Shows the wait cursor while the table values are read; Finally
                                ' restores the default cursor even if reading fails.
                                app.Cursor = Excel.XlMousePointer.xlWait
                                Try
                                    'copy table data
                                    .SetPublishData(lo.DataBodyRange.GetRangeValueArray)
                                    ' Fills the dialog's column info list from the source table;
                                    ' FinishWizard later passes that same list to
                                    ' FormatNewListObject.
                                    PublishTable.Load(lo, .ColumnInfoList)
                                Finally
                                    app.Cursor = Excel.XlMousePointer.xlDefault
                                End Try
                            Case ConnectDialogMode.MergeWizard
                                'copy table data
                                .SetPublishData(lo.DataBodyRange.GetRangeValueArray)
                                .SetFieldColumns(DbChangeCache.GetFieldColumns(sd, lo.HeaderRowRange))
                                ' A merge destination stored on sd replaces the connection and
                                ' object taken from the connected object. ObjectCode is cleared so
                                ' that no code from the connected object is left with the new
                                ' schema and name.
                                If Not sd Is Nothing AndAlso Not String.IsNullOrEmpty(sd.MergeConnectionString) Then
                                    .Connection.ExcelConnectionString = sd.MergeConnectionString
                                    .ObjectInfo.ObjectType.TypeName = sd.MergeObjectTypeName
                                    .ObjectInfo.ObjectSchema = sd.MergeObjectSchema
                                    .ObjectInfo.ObjectName = sd.MergeObjectName
                                    .ObjectInfo.ObjectCode = Nothing
                                End If
                        End Select
                    End With

                    DbRegFunctions.SaveRegIniFile()   'using different threads for registry read/write

                    Try
                        ' Any result other than OK returns False. An exception thrown while the
                        ' dialog is shown also returns False without a message, so it never
                        ' reaches the COMException handler below.
                        If .ShowDialog() <> DialogResult.OK Then
                            Return False
                        End If
                    Catch ex As Exception
                        Return False
                    End Try

                    ' ChangeConnection, ManageFramework, MakeFrameworkWorkbook and MergeWizard all
                    ' return inside this Select. PublishWizard and the other modes go on to the
                    ' add-in setup and FinishWizard.
                    Select Case dialogMode
                        Case ConnectDialogMode.ChangeConnection
                            DbListObjects.SaveInWorkbook(wb)
                            Return True
                        Case ConnectDialogMode.ManageFramework
                            ' ManageFramework clears the loader cache and reports False even
                            ' though the dialog was confirmed.
                            DbLoader.ClearCache()
                            Return False
                        Case ConnectDialogMode.MakeFrameworkWorkbook
                            'clear cache, so a query always returns newest data
                            DbLoader.ClearCache()
                            With cd
                                ' A non-empty file name is replaced by FullFileName before it goes
                                ' to CreateConfigurationWorkbook; an empty name is passed on
                                ' unchanged.
                                If Not String.IsNullOrEmpty(.Connection.FileName) Then
                                    .Connection.FileName = .Connection.FullFileName
                                End If
                                MakeWorkbook.CreateConfigurationWorkbook(app, .Connection, .SheetObjectInfoList, .DataCultureInfo)
                            End With
                            Return True
                        Case ConnectDialogMode.PublishWizard
                            ' Forcing EnableAddIn makes the check below insert the managing sheet
                            ' when the workbook does not have the add-in enabled yet.
                            cd.EnableAddIn = True
                        Case ConnectDialogMode.MergeWizard
                            ' Stores the merge destination on sd so the next MergeWizard
                            ' starts from it, then persists it in the workbook.
                            If Not sd Is Nothing Then
                                sd.MergeConnectionString = cd.Connection.ExcelConnectionString
                                sd.MergeObjectTypeName = cd.ObjectInfo.ObjectType.TypeName
                                sd.MergeObjectSchema = cd.ObjectInfo.ObjectSchema
                                sd.MergeObjectName = cd.ObjectInfo.ObjectName
                                DbListObjects.SaveInWorkbook(wb)
                            End If
                            Return True
                        Case Else
                            'do nothing
                    End Select
                    ' Runs only when the workbook is not yet enabled and the dialog asks for it;
                    ' the managing sheet is inserted and then hidden.
                    If Not AddInGlobal.AddInEnabled(wb) AndAlso cd.EnableAddIn Then
                        'add the managing sheet
                        DbSheets.Insert(wb)
                        DbSheets.Show(wb) = False
                    End If

                    ' Copies the confirmed choices from the dialog, including AuthData, back into
                    ' connectedInfo, so FinishWizard works with them and not with the values shown
                    ' at the start.
                    connectedInfo.Connection.ExcelConnectionString = cd.Connection.ExcelConnectionString
                    connectedInfo.Connection.AuthData = cd.Connection.AuthData
                    connectedInfo.CopyFromObjectInfo(cd.ObjectInfo)
                    connectedInfo.QueryList = cd.QueryList
                    connectedInfo.QueryLocked = cd.QueryLocked

                    Return FinishWizard(dialogMode, ws, startAddress, sd, lo, connectedInfo, cd.ObjectInfoList, cd.ColumnInfoList)
                End With

            Catch cex As System.Runtime.InteropServices.COMException
                ' COM errors from the setup or the follow-up are shown with their stack trace, and
                ' the wizard returns False.
                MsgBox(cex.Message & ControlChars.NewLine & ControlChars.NewLine & cex.StackTrace, MsgBoxStyle.Exclamation, "SaveToDB Connection Wizard")
                Return False
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Carries out the action for the mode once the dialog is confirmed. Returns False when
    ''' parameter editing is cancelled, when no insert cell is chosen, or when publishing cannot
    ''' load object information; otherwise it returns True, including for modes that have no action
    ''' here.
    ''' </summary>
    Private Shared Function FinishWizard(ByVal dialogMode As ConnectDialogMode, _
                                         ByVal ws As Excel.Worksheet, _
                                         ByVal address As String, _
                                         ByVal sd As DbListObject, _
                                         ByVal lo As Excel.ListObject, _
                                         ByVal connectedInfo As DbConnectedObjectInfo, _
                                         ByVal objectInfoList As BindingList(Of IDbObjectInfo), _
                                         ByVal columnInfoList As BindingList(Of DbPublishColumnInfo)) As Boolean
        Dim app As Excel.Application = ws.Application
        Dim wb As Excel.Workbook = CType(ws.Parent, Excel.Workbook)

        ' The query list wizard changes the query definition as ConfigureQuery does.
        If dialogMode = ConnectDialogMode.ConfigureQueryList Then dialogMode = ConnectDialogMode.ConfigureQuery
        ' When the confirmed object differs from sd in schema, name, type or code, the query is
        ' inserted as a new one rather than changing sd: ConnectPivotDB if sd is a pivot table,
        ' ConnectDB otherwise.
        If dialogMode = ConnectDialogMode.ConfigureQuery Then 'When a local cached table is reloaded   
            If Not DbObjectInfo.EqualSchemaNameTypeCode(sd, connectedInfo) Then
                'obect is changed from the table to the pivot table
                'or reference of the table is changed
                If sd.IsPivotTable Then
                    dialogMode = ConnectDialogMode.ConnectPivotDB
                Else
                    dialogMode = ConnectDialogMode.ConnectDB
                End If
            End If
        End If

        Select Case dialogMode
            Case ConnectDialogMode.ConnectDB, ConnectDialogMode.ConnectPivotDB
                'add a query
                DbLoader.LoadObjectInformation(connectedInfo)
                connectedInfo.LoadLastParameters()
                If Not connectedInfo.EditParameters(True) Then
                    Return False
                End If

                ' The start address found by FindConnectionData, if any, is offered as the default
                ' insert cell.
                Dim cell As Excel.Range = SelectCell(dialogMode, ws, address, connectedInfo)
                If cell Is Nothing Then
                    Return False
                End If

                Select Case dialogMode
                    Case ConnectDialogMode.ConnectPivotDB
                        connectedInfo.TableType = DbConnectedObjectInfo.ExcelTableType.PivotTable
                    Case Else
                        connectedInfo.TableType = DbConnectedObjectInfo.ExcelTableType.Table
                End Select

                With connectedInfo
                    ' Saves the connection first; the object list is saved only when the query
                    ' list is not locked. The workbook options are then synced and the query list
                    ' reloaded, all before the table is inserted.
                    DbSaver.SaveLastConnection(wb, .Connection, .QueryList)
                    If Not .QueryLocked Then
                        DbSaver.SaveObjects(wb, .Connection, .QueryList, objectInfoList)
                    End If
                    'synchronize data file and active workbook
                    Dim dbw As DbWorkbook = DbApplication.GetDbWorkbook(wb)
                    dbw.SaveWorkbookOptions()

                    DbQueryList.ReloadObjectList(wb, .Connection, .QueryList, objectInfoList)
                End With

                ' cell.Address() gives the absolute A1 address of the chosen cell on ws.
                DbDataTable.InsertListObjectFromConnectDialog(ws, cell.Address(), connectedInfo)

            Case ConnectDialogMode.ConfigureQuery
                'change query definition
                sd.ChangeConnection(connectedInfo.Connection)    'change connection data
                If sd.ObjectType.IsDbComplexSelect Then
                Else
                    sd.QueryList = connectedInfo.QueryList
                    sd.QueryLocked = connectedInfo.QueryLocked

                    'change QueryTable options
                    If sd.HasDatabaseQueryTable AndAlso Not sd.ListObject Is Nothing Then
                        Dim qt As Excel.QueryTable = sd.ListObject.QueryTable
                        If Not qt Is Nothing Then
                            If Not qt.RowNumbers Then
                                '"RowNumbers" is set True if it is False
                                qt.RowNumbers = True
                            End If
                        End If
                    End If

                    ' Runs after QueryList and QueryLocked have been set on sd.
                    sd.ResetCommandText()
                End If
                ' Reloads the query list only when the query reload succeeds and the list is not
                ' locked.
                If DbDataTable.ReloadQuery(sd, True, False) Then
                    If Not sd.QueryLocked Then
                        DbQueryList.ReloadQueryList(sd.Workbook, sd.Connection, sd.QueryList)
                    End If
                End If

            Case ConnectDialogMode.PublishWizard
                'publish data
                ws = CType(CType(ws.Parent, Excel.Workbook).Sheets.Add(After:=ws, Type:=Excel.XlSheetType.xlWorksheet), Excel.Worksheet)
                ws.Activate()

                'add a query
                DbSaver.SaveLastConnection(wb, connectedInfo.Connection, connectedInfo.QueryList)
                If Not DbLoader.LoadObjectInformation(connectedInfo) Then
                    DbLoader.ShowLastMessage()
                    Return False
                End If

                'check a column at left of data columns
                Dim sourceListObject As Excel.ListObject = lo
                ' Places the new table where the source table starts. If the source has no row
                ' numbers and does not start in column A, the table moves one column left. For
                ' example, a source at C3 without row numbers gives $B$3 on the new sheet.
                Dim cell As Excel.Range = CType(lo.Range.Cells(1, 1), Excel.Range)
                If Not lo.HasRowNumbers AndAlso cell.Column > 1 Then
                    cell = CType(ws.Cells(cell.Row, cell.Column - 1), Excel.Range)
                End If
                address = cell.Address
                DbDataTable.InsertListObjectFromConnectDialog(ws, address, connectedInfo)
                ' Looks up the inserted table at that address. If none is found, formatting and
                ' the success message are skipped, and the call still returns True.
                lo = ws.Range(address).ListObject
                If Not lo Is Nothing Then
                    sd = DbListObjects.GetDbListObject(lo)

                    ' Screen updating is switched off only when it is on, and Finally restores the
                    ' earlier state.
                    Dim screenState As Boolean = app.ScreenUpdating
                    If screenState Then
                        app.ScreenUpdatingLogged("RunConnectionWizard", False)
                    End If
                    Try
                        PublishTable.FormatNewListObject(sourceListObject, lo, sd.QueryObject, columnInfoList)
                    Finally
                        app.ScreenUpdatingLogged("RunConnectionWizard", screenState)
                    End Try

                    MsgBox(LocalizationManager.GetString("Congratulations!\r\n" & _
                                                         "The data is published to the database\r\n" & _
                                                         "and you can use this new table to edit the data."), _
                           MsgBoxStyle.Information)
                End If
            Case Else
                'do nothing
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Starts from the last saved connection and falls back step by step. If the database
    ''' credentials are not OK, it uses any connected table on the sheet; failing that, named cells,
    ''' which may set startAddress; then, if the server credentials are still not OK, the first
    ''' pivot's connection. A provider whose server is not IsSaveToDB is replaced by the SQL Server
    ''' OLE DB provider on server ".", with integrated security, no database and an unlocked query
    ''' list.
    ''' </summary>
    Private Shared Sub FindConnectionData(ByVal ws As Excel.Worksheet, ByVal connectedInfo As DbConnectedObjectInfo, ByRef startAddress As String)
        With connectedInfo
            DbSaver.LoadLastConnection(.Workbook, .Connection, .QueryList)

            ' Looks up the password only when a user name is present.
            If Not String.IsNullOrEmpty(.Connection.UserName) Then
                DbExcelObjectTools.FindUserPassword(.Workbook, .Connection)
            End If
            If Not .Connection.IsDatabaseCredentialsOk Then
                Dim sd As DbListObject = DbListObjects.GetAnyListObject(ws)
                If Not sd Is Nothing Then
                    .CopyFromConnectedObject(sd, True)
                Else
                    DbExcelObjectTools.LoadObjectDataFromNamedCells(ws, connectedInfo, startAddress)

                    If Not .Connection.IsServerCredentialsOk Then
                        DbExcelObjectTools.FindFirstPivotConnectionData(ws, connectedInfo)
                    End If
                End If
            End If
            If Not .Connection.Provider.Server.IsSaveToDB Then
                .Connection.Provider = DbProviders.SqlServerOleDbProvider
                .Connection.Server = "."
                .Connection.Database = Nothing
                .Connection.IntegratedSecurity = True
                .QueryLocked = False
            End If
        End With
    End Sub

    ''' <summary>
    ''' With no start address it tries to reuse the existing object. For ConnectDB that is a table
    ''' under the active cell, or else the active connected table of the same kind with a matching
    ''' schema, name and type; ConnectPivotDB does the same with pivot tables. In all other cases,
    ''' and whenever an address is given, the simpler overload decides.
    ''' </summary>
    Private Shared Function SelectCell(ByVal dialogMode As ConnectDialogMode, ByVal ws As Excel.Worksheet, ByVal address As String, ByVal connectedInfo As DbConnectedObjectInfo) As Excel.Range
        If String.IsNullOrEmpty(address) Then
            Dim cell As Excel.Range = CType(ws.Application.ActiveCell, Excel.Range)
            Select Case dialogMode
                Case ConnectDialogMode.ConnectDB
                    'check a list object at the cell

                    Dim lo As Excel.ListObject = cell.ListObject
                    If Not lo Is Nothing Then
                        Return CType(lo.Range.Cells(1, 1), Excel.Range)
                    End If

                    'check the active table
                    Dim sd As DbListObject = DbListObjects.GetActiveDbListObject(ws)
                    If Not sd Is Nothing Then
                        If sd.TableType = DbConnectedObjectInfo.ExcelTableType.Table Then
                            If DbObjectInfo.EqualSchemaNameType(connectedInfo, sd) Then
                                Return CType(sd.Range.Cells(1, 1), Excel.Range)
                            End If
                        End If
                    End If
                Case ConnectDialogMode.ConnectPivotDB

                    'check a pivot table at the cell
                    Dim pt As Excel.PivotTable = cell.GetPivotTable
                    If Not pt Is Nothing Then
                        ' TableRange2 includes the page fields, so this returns the top-left cell
                        ' of the whole pivot report.
                        Return CType(pt.TableRange2.Cells(1, 1), Excel.Range)
                    End If

                    'check a pivot table
                    Dim sd As DbListObject = DbListObjects.GetActiveDbListObject(ws)
                    If Not sd Is Nothing Then
                        If sd.TableType = DbConnectedObjectInfo.ExcelTableType.PivotTable Then
                            If DbObjectInfo.EqualSchemaNameType(connectedInfo, sd) Then
                                Return CType(sd.Range.Cells(1, 1), Excel.Range)
                            End If
                        End If
                    End If
            End Select
        End If
        Return SelectCell(dialogMode, ws, address)
    End Function

    ''' <summary>
    ''' First chooses a cell without asking. If none fits, it keeps prompting through SelectRange
    ''' until the user picks a valid cell or cancels, which returns Nothing. The result always
    ''' passes through AdjustInsertCell.
    ''' </summary>
    Private Shared Function SelectCell(ByVal dialogMode As ConnectDialogMode, ByVal ws As Excel.Worksheet, ByVal address As String) As Excel.Range
        Dim app As Excel.Application = ws.Application
        Dim cell As Excel.Range = Nothing
        If String.IsNullOrEmpty(address) Then
            cell = CType(app.ActiveCell, Excel.Range)
            address = cell.Address

            Dim lo As Excel.ListObject = cell.ListObject
            ' A table under the cell is accepted only for ConnectDB and a pivot table only for
            ' ConnectPivotDB; the other kind clears cell, which forces a prompt.
            Dim pt As Excel.PivotTable = cell.GetPivotTable
            ' A table under the cell is accepted only for ConnectDB and a pivot table only for
            ' ConnectPivotDB. The other kind clears cell, which forces a prompt.
            If Not lo Is Nothing AndAlso dialogMode = ConnectDialogMode.ConnectDB Then  'ListObject is at the active cell
                cell = CType(lo.Range.Cells(1, 1), Excel.Range)
            ElseIf Not lo Is Nothing Then  'ListObject, but invalid type
                cell = Nothing
            ElseIf Not pt Is Nothing AndAlso dialogMode = ConnectDialogMode.ConnectPivotDB Then    'PivotTable is at the active cell
                cell = CType(pt.TableRange1.Cells(1, 1), Excel.Range)
            ElseIf Not pt Is Nothing Then 'PivotTable, but invalid type
                cell = Nothing
            Else
                ' When the cell is outside any table and the sheet has exactly one table and no
                ' pivots, a cell above or left of that table, within its span, snaps to the
                ' table's top-left. Example: table A5:D20 and active cell B2 gives row 2 < 5 and
                ' column 2 <= 1 + 4, so the cell becomes A5; active cell F10 fails both tests and
                ' forces a prompt.
                Dim pts As Excel.PivotTables = CType(ws.PivotTables(), Excel.PivotTables)
                If ws.ListObjects.Count = 1 AndAlso pts.Count = 0 Then
                    lo = ws.ListObjects.Item(1)
                    Dim rng As Excel.Range = lo.Range
                    If cell.Row < rng.Row AndAlso cell.Column <= rng.Column + rng.Columns.Count Then
                        cell = CType(rng.Cells(1, 1), Excel.Range)
                    ElseIf cell.Column < rng.Column AndAlso cell.Row <= rng.Row + rng.Rows.Count Then
                        cell = CType(rng.Cells(1, 1), Excel.Range)
                    Else
                        lo = Nothing
                        cell = Nothing
                    End If
                ElseIf pts.Count = 1 Then
                    pt = CType(pts.Item(1), Excel.PivotTable)
                    Dim rng As Excel.Range = pt.TableRange2
                    If cell.Row < rng.Row AndAlso cell.Column <= rng.Column + rng.Columns.Count Then
                        cell = CType(rng.Cells(1, 1), Excel.Range)
                    ElseIf cell.Column < rng.Column AndAlso cell.Row <= rng.Row + rng.Rows.Count Then
                        cell = CType(rng.Cells(1, 1), Excel.Range)
                    Else
                        pt = Nothing
                        cell = Nothing
                    End If
                Else
                    ' Any other mix of tables and pivots gives no default cell, so the user is
                    ' prompted.
                    cell = Nothing
                End If
            End If
        End If

        ' The prompt's default shows the snapped cell. When cell is Nothing, address keeps the
        ' active cell's address.
        If Not cell Is Nothing Then
            address = cell.Address()
        End If

        While cell Is Nothing
            cell = DbConnectionWizard.SelectRange(ws, address)
            If cell Is Nothing Then
                Return Nothing
            End If

            ' The user may pick a cell on another sheet; ws follows that sheet so the checks below
            ' look at the right sheet.
            If cell.Worksheet.Name() <> ws.Name Then
                'activate the sheet
                ws = cell.Worksheet
                ws.Activate()
            End If

            address = cell.Address()

            Dim lo As Excel.ListObject = cell.ListObject
            Dim pt As Excel.PivotTable = cell.GetPivotTable
            If Not lo Is Nothing AndAlso dialogMode = ConnectDialogMode.ConnectDB Then  'ListObject is at the active cell
                cell = CType(lo.Range.Cells(1, 1), Excel.Range)
            ElseIf Not lo Is Nothing Then  'ListObject, but invalid type
                MsgBox(LocalizationManager.GetString("Select a cell outside of a table."), MsgBoxStyle.Information)
                cell = Nothing
            ElseIf Not pt Is Nothing AndAlso dialogMode = ConnectDialogMode.ConnectPivotDB Then    'PivotTable is at the active cell
                cell = CType(pt.TableRange1.Cells(1, 1), Excel.Range)
            ElseIf Not pt Is Nothing Then 'PivotTable, but invalid type
                MsgBox(LocalizationManager.GetString("Select a cell outside of a pivot table."), MsgBoxStyle.Information)
                cell = Nothing
            Else
                'check whether the cell intersects with an existing ListObject
                Dim above As Boolean = False
                Dim objs As Excel.ListObjects = ws.ListObjects()
                For Each obj As Excel.ListObject In objs
                    Dim rng As Excel.Range = obj.Range
                    If cell.Row < rng.Row Then
                        above = True
                        Exit For
                    End If
                    If cell.Column < rng.Column Then
                        above = True
                        Exit For
                    End If
                Next
                'check whether the cell intersects with an existing PivotTable
                Dim pts As Excel.PivotTables = CType(ws.PivotTables(), Excel.PivotTables)
                For Each pivot As Excel.PivotTable In pts
                    Dim rng As Excel.Range = pivot.TableRange2
                    If cell.Row < rng.Row Then
                        above = True
                        Exit For
                    End If
                    If cell.Column < rng.Column Then
                        above = True
                        Exit For
                    End If
                Next

                If above Then
                    MsgBox(LocalizationManager.GetString("A new table must not intersect with existing tables.\r\n\r\n" & _
                                                         "Select a cell below or more to the right of existing tables."), _
                           MsgBoxStyle.Exclamation)
                    cell = Nothing
                End If
            End If
        End While

        ' Moves the accepted cell to the top-left of a table or pivot, or next to a hidden column,
        ' as AdjustInsertCell decides.
        cell = AdjustInsertCell(cell)
        Return cell
    End Function

    ''' <summary>
    ''' Works out the default cell and then asks the user for a range. An empty address means the
    ''' active cell, and an address without "!" is read on ws. For the "Sheet!Cell" form a missing
    ''' sheet is created after ws with that name, and a hidden sheet is made visible. Returns
    ''' Nothing on cancel or when the sheet cannot be created or renamed.
    ''' </summary>
    Friend Shared Function SelectRange(ByVal ws As Excel.Worksheet, ByVal address As String) As Excel.Range
        Dim app As Excel.Application = ws.Application
        Dim cell As Excel.Range
        If String.IsNullOrEmpty(address) Then
            cell = CType(app.ActiveCell, Excel.Range)
            address = cell.Address()
        Else
            If Not address.Contains("!") Then
                cell = ws.Range(address)
            Else
                Dim wb As Excel.Workbook = CType(ws.Parent, Excel.Workbook)
                Dim wsName As String = address.Substring(0, address.IndexOf("!"c))
                ' Strips the quotes from a quoted name; for example "'Data 1'!B2" gives the sheet
                ' "Data 1" and the address "B2".
                If wsName.StartsWith("'", StringComparison.OrdinalIgnoreCase) And wsName.EndsWith("'", StringComparison.OrdinalIgnoreCase) Then
                    wsName = wsName.Substring(1, wsName.Length - 2)
                End If
                address = address.Substring(address.IndexOf("!"c) + 1)
                If Not AddInGlobal.WorksheetExists(wb, wsName) Then
                    Try
                        ' Add(, ws) places the new sheet after ws. Because Excel activates the new
                        ' sheet, Finally reactivates ws.
                        Dim newSheet As Excel.Worksheet = CType(wb.Worksheets.Add(, ws, , ), Excel.Worksheet)
                        Try
                            newSheet.Name = wsName
                        Catch cex As System.Runtime.InteropServices.COMException
                            MsgBox(LocalizationManager.GetString("A sheet renaming to {0} is failed.\r\n" & _
                                                                 "Change a sheet name.", wsName), MsgBoxStyle.Exclamation)
                            Return Nothing
                        End Try
                    Catch cex As System.Runtime.InteropServices.COMException
                        MsgBox(LocalizationManager.GetString("A new sheet insert is failed.\r\n" & _
                                                             "Unlock a workbook structure change."), MsgBoxStyle.Exclamation)
                        Return Nothing
                    Finally
                        ws.Activate()
                    End Try
                Else
                    If CType(wb.Sheets(wsName), Excel.Worksheet).Visible <> Excel.XlSheetVisibility.xlSheetVisible Then
                        CType(wb.Sheets(wsName), Excel.Worksheet).Visible = Excel.XlSheetVisibility.xlSheetVisible
                    End If
                End If
                cell = CType(CType(wb.Sheets(wsName), Excel.Worksheet).Range(address), Excel.Range)
            End If
        End If
        If cell.Worksheet.Name <> ws.Name Then
            'activate the sheet
            ws = cell.Worksheet
            ws.Activate()
        End If

        ' Type 8 asks Excel's InputBox for a range reference; Cancel returns False rather than a
        ' Range, which IsReference rejects.
        Dim obj As Object = app.InputBox(LocalizationManager.GetString("Select a cell to insert a query"), , address, , , , , 8)
        If Not IsReference(obj) Then
            Return Nothing
        End If
        cell = CType(obj, Excel.Range)
        Return cell
    End Function

    ''' <summary>
    ''' Returns the top-left cell of a table or pivot under the cell. Otherwise it returns the
    ''' cell's first cell, except when the column to the left is hidden and is the first column of
    ''' an existing table. In that case row 1 of that hidden column is returned; for example D5,
    ''' with hidden column C as a table's first column, gives C1.
    ''' </summary>
    Friend Shared Function AdjustInsertCell(ByVal cell As Excel.Range) As Excel.Range
        If Not cell.ListObject Is Nothing Then
            Return CType(cell.ListObject.Range.Cells(1, 1), Excel.Range)
        End If

        Dim ws As Excel.Worksheet = cell.Worksheet
        Dim pivotCount As Integer = CType(ws.PivotTables, Excel.PivotTables).Count

        If pivotCount > 0 Then
            Dim pt As Excel.PivotTable = cell.GetPivotTable
            If Not pt Is Nothing Then
                Return CType(pt.TableRange1.Cells(1, 1), Excel.Range)
            End If
        End If

        Dim loCount As Integer = ws.ListObjects.Count
        ' With no tables or pivots on the sheet, the first cell of the selection is used as it is.
        If loCount = 0 AndAlso pivotCount = 0 Then
            'empty sheet
            Return CType(cell.Cells(1, 1), Excel.Range)
        End If

        If cell.Column = 1 Then
            'first column - no column for row numbers
            Return CType(cell.Cells(1, 1), Excel.Range)
        End If

        ' A visible column on the left can hold row numbers, so the cell stays where it is.
        If Not CBool(CType(ws.Cells(1, cell.Column - 1), Excel.Range).EntireColumn.Hidden) Then
            'free column at left
            Return CType(cell.Cells(1, 1), Excel.Range)
        End If

        'check an existing table
        Dim app As Excel.Application = cell.Application
        Dim leftColumn As Excel.Range = CType(ws.Cells(1, cell.Column - 1), Excel.Range)
        For Each lo As Excel.ListObject In ws.ListObjects
            If Not app.Intersect(leftColumn.EntireColumn, CType(lo.Range.Columns(1), Excel.Range)) Is Nothing Then
                'an existing table
                Return leftColumn
            End If
        Next

        'free column at left
        Return CType(cell.Cells(1, 1), Excel.Range)
    End Function

End Class
End Namespace
#End If
