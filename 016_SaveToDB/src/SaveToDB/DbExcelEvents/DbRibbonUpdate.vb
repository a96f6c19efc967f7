' Keeps the add-in's ribbon controls in step with Excel's active workbook, sheet, selection and
' registration state. Startup stores the ribbon and hands DbApp the parameterless UpdateRibbon as
' its refresh callback; it must run before any other member, since every member works through
' MyRibbon. Selection changes go to UpdateRibbonOnSelectionChange, which flips a few buttons
' cheaply and calls the full UpdateRibbon only when the selection moves to a different table or
' pivot. UpdateRibbon pulls query data from DbApp.GetRibbonData and rebuilds the query list,
' parameter boxes and actions menu. ChangeState applies named groups of enabled settings, several
' of which chain into others, and ChangeRibbonLook shows or hides advanced items according to
' IsFullRibbon; shared fields cache what was last shown so repeated work can be skipped.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

Imports Galtario.Core
Imports Galtario.WebAuth
Imports Galtario.Data.SqlCmdSyntax
Imports Galtario.ConnectionWizard.ConnectionEditor
Imports Galtario.ConnectionWizard.Common
Imports Galtario.ExcelRibbon

Imports SaveToDB.AppReg
Imports SaveToDB.AppControl
Imports SaveToDB.ExcelApp
Imports SaveToDB.ExcelApp.DbSql

Namespace SaveToDB.DbExcelEvents
    Friend NotInheritable Class DbRibbonUpdate

        ''' <summary>
        ''' Named diagnostic switch; its state comes from the application's diagnostics
        ''' configuration under "DebugDbRibbonUpdate".
        ''' </summary>
        Private Shared Property DebugEvents As New BooleanSwitch("DebugDbRibbonUpdate", "Debug DbRibbonUpdate")

        ''' <summary>
        ''' The private constructor prevents instances, so the class is used only through its shared
        ''' members.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Set by Startup and Nothing until then; every other member dereferences it.
        ''' </summary>
        Private Shared MyRibbon As RibbonSaveToDB
        ''' <summary>
        ''' Backing field for IsFullRibbon. ReloadRibbonLook writes it directly so that loading the
        ''' registry value does not write the same value back through the setter.
        ''' </summary>
        Private Shared _IsFullRibbon As Boolean = False

        ''' <summary>
        ''' The setter stores the inverted value in the registry as HideAdvancedMenuItems, then
        ''' reapplies item visibility at once, so a change persists and shows immediately.
        ''' </summary>
        Friend Shared Property IsFullRibbon() As Boolean
            Get
                Return _IsFullRibbon
            End Get
            Set(ByVal value As Boolean)
                _IsFullRibbon = value
                SaveToDB.AppReg.DbRegistry.HideAdvancedMenuItems = (Not value)
                ChangeRibbonLook()
            End Set
        End Property

        ''' <summary>
        ''' Starts True and is cleared only by UpdateRibbonInfo, when DaysLeft is not zero. While it
        ''' is True, UpdateRibbon disables sheet save and load and applies the DB-off state instead
        ''' of fetching data.
        ''' </summary>
        Private Shared IsRibbonOff As Boolean = True
        ''' <summary>
        ''' True once UpdateRibbonOff has applied the disabled DB state, so repeated calls return at
        ''' once. UpdateRibbon sets it back to False after fetching data, which lets UpdateRibbonOff
        ''' run again.
        ''' </summary>
        Private Shared IsDbRibbonOff As Boolean = False
        ''' <summary>
        ''' Name of the table, pivot or query that the ribbon was last refreshed for.
        ''' UpdateRibbonOnSelectionChange compares it with the selected object to decide whether a
        ''' full refresh is needed.
        ''' </summary>
        Private Shared LastListObjectName As String = Nothing
        ''' <summary>
        ''' Key of the entries currently in DropDownQueryList. UpdateRibbon rebuilds the dropdown
        ''' only when GetRibbonData reports a different key, compared case-insensitively.
        ''' </summary>
        Private Shared LastQueryListKey As String = String.Empty
        ''' <summary>
        ''' Re-entrancy flag for the two-argument UpdateRibbon. It is set before the work starts and
        ''' cleared in its Finally block.
        ''' </summary>
        Private Shared RibbonUpdating As Boolean = False

        Friend Shared Sub Startup(ByVal ribbon As RibbonSaveToDB)
            MyRibbon = ribbon
            ' Registering the callback lets DbApp trigger a full refresh, which reads the active
            ' sheet itself, without knowing about this class.
            SaveToDB.ExcelApp.DbApp.SetUpdateRibbonProcedure(AddressOf UpdateRibbon)
        End Sub

        ''' <summary>
        ''' Each value selects one case in ChangeState, and the values mostly come in enable and
        ''' disable pairs. PivotTableIsActive and NotRegistered only chain into other cases.
        ''' </summary>
        Private Enum RibbonState
            NotRegistered
            WorkbookActivated
            WorkbookDeactivated
            WorksheetIsActive
            WorksheetIsNothing
            ListObjectIsActive
            ListObjectIsNothing
            DbFeaturesEnabled
            DbFeaturesDisabled
            WizardsEnabled
            WizardsDisabled
            FormWizardEnabled
            FormWizardDisabled
            PivotTableIsActive
        End Enum

        ''' <summary>
        ''' The order matters. Templates and external tools fill their menus first, so that
        ''' ReloadRibbonLook, run last, can compute those menus' visibility from their contents and
        ''' the full-ribbon setting. UpdateRibbonInfo sits in between to set the registration state.
        ''' </summary>
        Friend Shared Sub UpdateRibbonStartupInfo()

            WebAuthSecurity.Salt.AppendChar("A"c)
            WebAuthSecurity.IV.AppendChar("="c)
            DbRibbonUpdate.UpdateWorkbookTemplates()
            DbRibbonUpdate.UpdateRibbonInfo()
            DbRibbonUpdate.UpdateExternalToolsVisibility()

            ' The check box mirrors the stored cell-editor option at startup.
            MyRibbon.CheckBoxShowEditor.Pressed = TableViews.DvOptions.ShowCellEditor

            DbRibbonUpdate.ReloadRibbonLook()
        End Sub

        Friend Shared Sub ReloadRibbonLook()

            ' The registry holds the inverse of IsFullRibbon. The check box is pressed when
            ' advanced items are hidden.
            Dim HideMenuItems = SaveToDB.AppReg.DbRegistry.HideAdvancedMenuItems
            _IsFullRibbon = (Not HideMenuItems)
            MyRibbon.CheckBoxHideAdvancedMenuItems.Pressed = (Not _IsFullRibbon)
            DbRibbonUpdate.ChangeRibbonLook()
        End Sub

        Private Shared Sub UpdateExternalToolsVisibility()

            ' CodeBase is a file URI. LocalPath turns it into a file-system path, so tools are
            ' looked for in the add-in's own folder.
            Dim myPath As New Uri(Assembly.GetExecutingAssembly().CodeBase)
            Dim dir As String = Path.GetDirectoryName(myPath.LocalPath)
            With DbRibbonUpdate.MyRibbon

                .MenuRealTimeToDB.Image = My.Resources.RealTimeToDB
                .ButtonRealTimeToDBStart.Image = My.Resources.RealTimeToDB
                .ButtonRealTimeToDB32Start.Image = My.Resources.RealTimeToDB

                .MenuRealTimeToExcel.Image = My.Resources.RealTimeToExcel

                .MenuConnectionManager.Image = My.Resources.gConnectionManager
                .ButtonConnectionManagerStart.Image = My.Resources.gConnectionManager
                .ButtonConnectionManager32Start.Image = My.Resources.gConnectionManager

                .MenuSqlCmd.Image = My.Resources.cmd
                .ButtonSqlCmdStart.Image = My.Resources.cmd
                .ButtonSqlCmd32Start.Image = My.Resources.cmd

                .MenuWebCmd.Image = My.Resources.cmd
                .ButtonWebCmdStart.Image = My.Resources.cmd

                ' The 32-bit start buttons appear only when the matching executable sits next to
                ' the add-in.
                .ButtonRealTimeToDB32Start.Visible = File.Exists(Path.Combine(dir, "RealTimeToDB32.exe"))
                .ButtonConnectionManager32Start.Visible = File.Exists(Path.Combine(dir, "gConnectionManager32.exe"))
                .ButtonSqlCmd32Start.Visible = File.Exists(Path.Combine(dir, "gsqlcmd32.exe"))

                ' Each tool menu is shown only if its executable or library exists in that folder.
                ' For example, with only gsqlcmd.exe present, MenuSqlCmd is the only visible tool
                ' menu.
                .MenuRealTimeToDB.Visible = File.Exists(Path.Combine(dir, "RealTimeToDB.exe"))
                .MenuRealTimeToExcel.Visible = File.Exists(Path.Combine(dir, "RealTimeToExcel.dll"))
                .ButtonProviderManagerStart.Visible = File.Exists(Path.Combine(dir, "gProviderManager.exe"))
                .MenuConnectionManager.Visible = File.Exists(Path.Combine(dir, "gConnectionManager.exe"))
                .MenuSqlCmd.Visible = File.Exists(Path.Combine(dir, "gsqlcmd.exe"))
                .MenuWebCmd.Visible = File.Exists(Path.Combine(dir, "gwebcmd.exe"))

                ' The parent menu appears when at least one of the five tool menus is visible.
                ' ChangeRibbonLook later also requires the full ribbon.
                .MenuExternalTools.Visible = .MenuRealTimeToDB.Visible _
                    OrElse .MenuRealTimeToExcel.Visible _
                    OrElse .MenuConnectionManager.Visible _
                    OrElse .MenuSqlCmd.Visible _
                    OrElse .MenuWebCmd.Visible

            End With
        End Sub

        Friend Shared Sub UpdateWorkbookTemplates()

            ' A registry path takes priority. When it is empty, the Templates folder beside the
            ' add-in assembly is used.
            Dim TemplateFolder As String = SaveToDB.AppReg.DbRegistry.TemplatePath
            If String.IsNullOrEmpty(TemplateFolder) Then
                Dim myPath As New Uri(Assembly.GetExecutingAssembly().CodeBase)
                Dim dir As String = Path.GetDirectoryName(myPath.LocalPath)
                TemplateFolder = dir & "\Templates"
            End If

            If Directory.Exists(TemplateFolder) Then
                Dim i As Integer
                ' Slots indexed by folder depth, 101 of them, so nesting below the root can go at
                ' most 100 levels. opened(0) is True so that the root never gets a submenu header.
                Dim folders(100) As String
                Dim opened(100) As Boolean
                i = 0
                folders(0) = TemplateFolder
                opened(0) = True
                ProcessWorkbookTemplateFolder(folders, opened, i)
            End If

            ' Hides the menu when no template or folder entry was added.
            If DbRibbonUpdate.MyRibbon.MenuWorkbookTemplates.Items.Count = 0 Then
                DbRibbonUpdate.MyRibbon.MenuWorkbookTemplates.Visible = False
            End If
        End Sub

        ''' <summary>
        ''' Walks the tree depth-first and adds the entries for subfolders before the current
        ''' folder's own .xlsx files. Folder headers are added lazily, only when a folder or one of
        ''' its descendants holds files. For root\A\a.xlsx and root\r.xlsx the items become: start
        ''' "A", "a.xlsx", end, "r.xlsx".
        ''' </summary>
        Friend Shared Sub ProcessWorkbookTemplateFolder(ByRef folders() As String, ByRef opened() As Boolean, ByVal level As Integer)
            ' level is passed ByVal, so this increment addresses the child slot only within this
            ' call.
            level += 1
            For Each dir As String In Directory.GetDirectories(folders(level - 1))
                folders(level) = dir
                opened(level) = False
                ProcessWorkbookTemplateFolder(folders, opened, level)
            Next
            ' Back to this folder's own slot after the subfolders are done.
            level -= 1
            Dim SpList() As String = Directory.GetFiles(folders(level), "*.xlsx", SearchOption.TopDirectoryOnly)
            ' The first files found below unopened ancestors open every pending header from the
            ' shallowest down. For root\B\C\c.xlsx with B holding no files, this adds start "B"
            ' and then start "C".
            If SpList.Length > 0 AndAlso Not opened(level) Then
                For j As Integer = 1 To level
                    If Not opened(j) Then
                        ' The label is the folder's own name, taken as the path after its parent's
                        ' path and the separator.
                        Dim label As String = folders(j).Substring(folders(j - 1).Length + 1)
                        Dim TemplateMenu As MyRibbonItem = New MyRibbonItem(label) With {.IsMenuStart = True}
                        With TemplateMenu
                            .ImageMso = "Folder"
                        End With
                        DbRibbonUpdate.MyRibbon.MenuWorkbookTemplates.Items.Add(TemplateMenu)
                        opened(j) = True
                    End If
                Next
            End If

            For Each FileName As String In SpList
                ' The label is the file name with its extension, relative to its folder. MyTag
                ' keeps the full path.
                Dim label As String = FileName.Substring(folders(level).Length + 1)
                Dim TemplateButton As New MyRibbonItem(label)
                With TemplateButton
                    .MyTag = FileName
                    .ImageMso = "FileSaveAsExcelXlsx"
                End With
                DbRibbonUpdate.MyRibbon.MenuWorkbookTemplates.Items.Add(TemplateButton)
            Next

            ' Closes only folders that were opened, and never the root. Because opened is set only
            ' when a header is added, every end item matches a start item, and a folder with no
            ' files anywhere below it adds neither.
            If opened(level) AndAlso level > 0 Then
                Dim TemplateMenuEnd As MyRibbonItem = New MyRibbonItem(folders(level)) With {.IsMenuEnd = True}
                DbRibbonUpdate.MyRibbon.MenuWorkbookTemplates.Items.Add(TemplateMenuEnd)
            End If
        End Sub

        Friend Shared Sub UpdateRibbonInfo()
            ' Deactivating first leaves the ribbon disabled until the registration checks below
            ' have run.
            DeactivateRibbon()

            DbRegFunctions.CheckActivationCode()

            Dim RegVersion As Integer = DbRegFunctions.RegVersion
            Dim DaysLeft As Integer = DbRegFunctions.GetDaysLeft()

            ' A negative RegVersion skips auto-registration. ChangeGroupInfo then decides how the
            ' info group shows that state.
            If RegVersion >= 0 Then
                SaveToDB.ExcelApp.DbApp.RunAutoRegister()
            End If

            ChangeGroupInfo(RegVersion, DaysLeft)

            ' With no days left IsRibbonOff is left unchanged, so the ribbon stays off after the
            ' deactivation above. Any other value turns it on for later updates.
            If DaysLeft = 0 Then
                Exit Sub
            End If

            IsRibbonOff = False

        End Sub

        Friend Shared Sub ClearCache()
            ' Resetting the key makes the next UpdateRibbon rebuild the query dropdown whenever
            ' GetRibbonData returns any other key.
            LastQueryListKey = String.Empty
        End Sub

        ''' <summary>
        ''' Applies the disabled DB state once, then skips further calls until UpdateRibbon clears
        ''' IsDbRibbonOff.
        ''' </summary>
        Private Shared Sub UpdateRibbonOff(ByVal ws As Microsoft.Office.Interop.Excel.Worksheet)

            If IsDbRibbonOff Then
                Exit Sub
            End If

            ' Forgetting the key means the dropdown, which DbFeaturesDisabled empties, is rebuilt
            ' when DB features return.
            LastQueryListKey = Nothing

            IsDbRibbonOff = True
            ' Must come before the DbFeaturesDisabled call, because that case copies
            ' ButtonDbSave.Enabled into ButtonDbSaveTable. Save stays available only on a
            ' worksheet named SaveToDB_SQLDebug.
            DbRibbonUpdate.MyRibbon.ButtonDbSave.Enabled = (Not ws Is Nothing AndAlso ws.Name = "SaveToDB_SQLDebug")

            DbRibbonUpdate.ChangeState(DbRibbonUpdate.RibbonState.DbFeaturesDisabled, False)

            DbRibbonUpdate.MyRibbon.Invalidate()
        End Sub

        ''' <summary>
        ''' Handles a selection change with as little work as possible. A sheet with no tables or
        ''' pivots is ignored. With exactly one table, or exactly one pivot, only the publish
        ''' buttons are toggled. Otherwise the table or pivot under the selection is compared with
        ''' LastListObjectName, and the full UpdateRibbon runs only when that object changes.
        ''' </summary>
        Friend Shared Sub UpdateRibbonOnSelectionChange(ByVal ws As Microsoft.Office.Interop.Excel.Worksheet, ByVal target As Microsoft.Office.Interop.Excel.Range)

            Dim wc As New WorksheetContext(ws)
            If wc.ListObjectsCount = 0 AndAlso wc.PivotTablesCount = 0 Then
                Exit Sub
            ElseIf wc.ListObjectsCount = 1 AndAlso wc.PivotTablesCount = 0 Then
                ' Runs only when the pivot state has disabled the publish buttons. If they are
                ' already enabled, nothing changes.
                If Not IsRibbonOff AndAlso Not DbRibbonUpdate.MyRibbon.ButtonPublishToDB.Enabled Then
                    DbRibbonUpdate.ChangeState(DbRibbonUpdate.RibbonState.ListObjectIsActive, True)
                    Exit Sub
                End If
            ElseIf wc.ListObjects.Count = 0 AndAlso wc.PivotTables.Count = 1 Then
                ' The mirror case: the buttons are switched to the pivot state only if they are
                ' still enabled.
                If Not IsRibbonOff AndAlso DbRibbonUpdate.MyRibbon.ButtonPublishToDB.Enabled Then
                    DbRibbonUpdate.ChangeState(DbRibbonUpdate.RibbonState.PivotTableIsActive, True)
                    Exit Sub
                End If
            Else
                Dim lo As Microsoft.Office.Interop.Excel.ListObject = Nothing
                Dim pt As Microsoft.Office.Interop.Excel.PivotTable = Nothing
                Dim loName As String = Nothing
                Dim ptName As String = Nothing
                If wc.ListObjectsCount > 0 Then
                    ' Range.ListObject gives the table that holds the selection, or Nothing.
                    lo = target.ListObject
                End If
                If Not lo Is Nothing Then
                    loName = lo.Name
                End If
                ' The same table is still selected, so only the publish buttons need re-enabling
                ' after a pivot visit. No full refresh takes place.
                If Not lo Is Nothing AndAlso loName = LastListObjectName Then
                    If Not DbRibbonUpdate.MyRibbon.ButtonPublishToDB.Enabled Then
                        DbRibbonUpdate.ChangeState(DbRibbonUpdate.RibbonState.ListObjectIsActive, True)
                        Exit Sub
                    End If
                Else
                    If wc.PivotTablesCount > 0 Then
                        ' The pivot is looked up only when the table check did not match, so lo
                        ' and pt can both be set when the selection is in a different table.
                        pt = wc.GetPivotTable(target)
                    End If
                    If Not pt Is Nothing Then
                        ptName = pt.Name
                    End If
                    If Not pt Is Nothing AndAlso ptName = LastListObjectName Then
                        If DbRibbonUpdate.MyRibbon.ButtonPublishToDB.Enabled Then
                            DbRibbonUpdate.ChangeState(DbRibbonUpdate.RibbonState.PivotTableIsActive, True)
                            Exit Sub
                        End If
                    Else
                        ' The selection left every table and pivot.
                        If lo Is Nothing AndAlso pt Is Nothing Then

                            If IsDbRibbonOff Then
                                Exit Sub
                            End If

                            ' An empty LastListObjectName means no object-specific state is
                            ' showing, so nothing needs undoing.
                            If String.IsNullOrEmpty(LastListObjectName) Then
                                Exit Sub
                            End If

                            ' Publish buttons are disabled when they were on, repainted only if
                            ' the sheet still has a default DB table. In that case DB features
                            ' stay as they are. Otherwise the DB features are switched off.
                            Dim HasObject As Boolean = ExcelApp.DbApp.HasDefaultDbListObject(wc)
                            If DbRibbonUpdate.MyRibbon.ButtonPublishToDB.Enabled Then
                                DbRibbonUpdate.ChangeState(DbRibbonUpdate.RibbonState.ListObjectIsNothing, HasObject)
                            End If
                            If HasObject Then
                                LastListObjectName = Nothing
                                Exit Sub
                            End If

                            LastListObjectName = Nothing

                            DbRibbonUpdate.UpdateRibbonOff(ws)
                            Exit Sub
                        Else
                            ' A different table or pivot: full refresh, reusing the context
                            ' already built. The name stored afterwards replaces the one
                            ' UpdateRibbon set, and the pivot name wins when both were found.
                            DbRibbonUpdate.UpdateRibbon(ws, wc)
                            If Not pt Is Nothing Then
                                DbRibbonUpdate.LastListObjectName = ptName
                            Else
                                DbRibbonUpdate.LastListObjectName = loName
                            End If
                            Exit Sub
                        End If
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' This is the callback registered with DbApp. It first re-enables workbook-level features
        ''' when a workbook is open and the ribbon is on.
        ''' </summary>
        Friend Shared Sub UpdateRibbon()
            Dim xlapp As Microsoft.Office.Interop.Excel.Application = MyRibbon.Application

            If Not xlapp.ActiveWorkbook Is Nothing AndAlso Not DbRibbonUpdate.IsRibbonOff Then
                DbRibbonUpdate.ChangeState(DbRibbonUpdate.RibbonState.WorkbookActivated, False)
            End If

            Dim obj As Object
            Dim ws As Microsoft.Office.Interop.Excel.Worksheet = Nothing

            obj = xlapp.ActiveSheet
            ' No sheet, or a non-worksheet sheet such as a chart, leaves ws as Nothing, which the
            ' next call treats as "no worksheet".
            If obj Is Nothing Then
            ElseIf Galtario.ExcelCore.ExcelFunctions.GetSheetType(obj) = Microsoft.Office.Interop.Excel.XlSheetType.xlWorksheet Then
                ws = CType(obj, Microsoft.Office.Interop.Excel.Worksheet)
            End If
            UpdateRibbon(ws)
        End Sub

        Friend Shared Sub DeactivateRibbon()
            ' Disables workbook-level items and wizards, then refreshes with no sheet. That leads
            ' to either the off branch or the WorksheetIsNothing state.
            DbRibbonUpdate.ChangeState(DbRibbonUpdate.RibbonState.WorkbookDeactivated, False)
            DbRibbonUpdate.UpdateRibbon(CType(Nothing, Microsoft.Office.Interop.Excel.Worksheet))
        End Sub

        Friend Shared Sub UpdateRibbon(ByVal ws As Microsoft.Office.Interop.Excel.Worksheet)
            UpdateRibbon(ws, Nothing)
        End Sub

        ''' <summary>
        ''' The main refresh. It exits early when already running or when the ribbon is off, sets
        ''' worksheet-level buttons, fetches query data, and then either switches DB features off or
        ''' fills the query list, parameters and actions. wc may be Nothing and is then built from
        ''' ws.
        ''' </summary>
        Friend Shared Sub UpdateRibbon(ByVal ws As Microsoft.Office.Interop.Excel.Worksheet, ByVal wc As WorksheetContext)

            If RibbonUpdating Then
                Exit Sub
            End If

            ' Returns before RibbonUpdating is set, so the flag never stays True on this path.
            If IsRibbonOff Then
                With DbRibbonUpdate.MyRibbon
                    .ButtonDbSaveSheet.Enabled = False
                    .ButtonDbLoadSheet.Enabled = False
                End With
                UpdateRibbonOff(ws)
                Exit Sub
            End If

            RibbonUpdating = True

            If ws Is Nothing Then
                DbRibbonUpdate.ChangeState(DbRibbonUpdate.RibbonState.WorksheetIsNothing, False)
            Else
                If wc Is Nothing Then
                    wc = New WorksheetContext(ws)
                End If
                ' Publish is enabled when the active cell is inside a table or the sheet has
                ' exactly one table. This must precede WorksheetIsActive, which copies this value
                ' into the merge and save-as buttons.
                MyRibbon.ButtonPublishToDB.Enabled = (wc.Application.ActiveCell.ListObject IsNot Nothing OrElse wc.ListObjectsCount = 1)
                DbRibbonUpdate.ChangeState(DbRibbonUpdate.RibbonState.WorksheetIsActive, False)
            End If


            Dim LastQueryName As String = Nothing
            Dim IsDbRibbonActive As Boolean = False
            Dim queryListKey As String
            Dim AllowSave As Boolean
            Dim AllowSaveByMerge As Boolean
            Dim NotAllowInsert As Boolean
            Dim NotAllowEdit As Boolean
            Dim AllowSaveSheet As Boolean
            Dim AllowLoad As Boolean
            Dim ListPaneAllowed As Boolean
            Dim HasNewRows As Boolean
            Dim HasChangedRows As Boolean
            Dim NotAllowQueryList As Boolean
            Dim selectedItemIndex As Integer

            Dim queryList As New List(Of KeyValuePair(Of String, String))
            Dim paramList As New List(Of DbRibbonParameterInfo)
            Dim actionList As New List(Of DbRibbonActionInfo)

            Try
                ' An empty dropdown sends Nothing instead of the cached key. If GetRibbonData
                ' leaves the key unchanged, it then differs from any cached non-null key and the
                ' list is rebuilt.
                queryListKey = If(DbRibbonUpdate.MyRibbon.DropDownQueryList.Items.Count = 0, Nothing, DbRibbonUpdate.LastQueryListKey)

                If ws IsNot Nothing Then
                    ' With no worksheet nothing is fetched, so every flag keeps its default False
                    ' and the inactive branch below runs.
                    ExcelApp.DbApp.GetRibbonData(wc, LastQueryName, IsDbRibbonActive, NotAllowInsert, NotAllowEdit, AllowSave, AllowSaveByMerge, AllowLoad, AllowSaveSheet, ListPaneAllowed, HasNewRows, HasChangedRows, NotAllowQueryList, queryListKey, queryList, selectedItemIndex, paramList, actionList)
                End If

                With MyRibbon
                    .IsDbRibbonActive = IsDbRibbonActive

                    .ButtonDbSaveSheet.Enabled = AllowSaveSheet
                    .ButtonDbLoadSheet.Enabled = AllowLoad
                    ' Both groups stay visible in the full ribbon. Otherwise they appear only when
                    ' loading is allowed.
                    .GroupTableData.Visible = (AllowLoad OrElse IsFullRibbon)
                    .GroupSaveToDB.Visible = (AllowLoad OrElse IsFullRibbon)
                    .ButtonDbSaveByMerge.Enabled = AllowSaveByMerge
                    .CheckBoxShowTaskPanes.Pressed = ListPaneAllowed
                End With

                ' Cleared before the check so that UpdateRibbonOff below is not skipped by its own
                ' guard.
                DbRibbonUpdate.IsDbRibbonOff = False
                If Not DbRibbonUpdate.MyRibbon.IsDbRibbonActive Then
                    DbRibbonUpdate.LastListObjectName = Nothing
                    UpdateRibbonOff(ws)
                    MyRibbon.Invalidate()
                    Exit Sub
                Else
                    DbRibbonUpdate.LastListObjectName = LastQueryName
                    With MyRibbon
                        .ButtonDbSave.Enabled = AllowSave
                        ' Parameters can be configured when editing is allowed or when there is at
                        ' least one parameter.
                        .ButtonConfigureParameters.Enabled = (Not NotAllowEdit OrElse paramList.Count > 0)
                        .DropDownQueryList.Enabled = (Not NotAllowQueryList)
                        .ButtonDbSaveTableDataAs.Enabled = (Not NotAllowInsert)
                        .ButtonFilterNewRows.Enabled = HasNewRows
                        .ButtonFilterChangedRows.Enabled = HasChangedRows
                        ' The combined filter needs both kinds of rows, while Clear needs at least
                        ' one kind.
                        .ButtonFilterNewAndChangedRows.Enabled = (HasNewRows AndAlso HasChangedRows)
                        .ButtonFilterClear.Enabled = (HasNewRows OrElse HasChangedRows)
                    End With

                    ' DbFeaturesEnabled reads ButtonDbSave, ButtonDbSaveByMerge and
                    ' DropDownQueryList.Enabled, so it must follow the assignments above.
                    DbRibbonUpdate.ChangeState(DbRibbonUpdate.RibbonState.DbFeaturesEnabled, False)

                    ' The dropdown is rebuilt only when the key changes, and holds at most 1000
                    ' entries. A list of 1500 queries shows the first 1000. The key becomes the
                    ' label text and the value goes to MyTag.
                    If Not String.Equals(LastQueryListKey, queryListKey, System.StringComparison.OrdinalIgnoreCase) Then
                        DbRibbonUpdate.LastQueryListKey = queryListKey
                        DbRibbonUpdate.MyRibbon.DropDownQueryList.Items.Clear()
                        Dim n As Integer = queryList.Count
                        If n > 1000 Then
                            n = 1000
                        End If
                        For i As Integer = 0 To n - 1
                            Dim Entry As KeyValuePair(Of String, String) = queryList.Item(i)
                            Dim combobuttons As New MyRibbonItem()
                            combobuttons.Label = Entry.Value
                            combobuttons.MyTag = Entry.Key
                            DbRibbonUpdate.MyRibbon.DropDownQueryList.Items.Add(combobuttons)
                        Next
                    End If

                    ' The selection is applied on every refresh, even when the items were kept.
                    DbRibbonUpdate.MyRibbon.DropDownQueryList.SelectedItemIndex = selectedItemIndex

                    ' j indexes the paired ComboBoxParameters and DropDownParameters slots. Each
                    ' parameter uses one slot, and any parameters beyond the number of slots are
                    ' not shown.
                    Dim j As Integer = 0

                    For Each item As DbRibbonParameterInfo In paramList

                        If j = DbRibbonUpdate.MyRibbon.ComboBoxParameters.Length Then
                            Exit For
                        End If

                        Dim c As MyRibbonControl
                        ' Fixed-value parameters use the dropdown and hide the combo box in the
                        ' same slot. The dropdown is enabled when there is more than one value, or
                        ' a single value whose key differs from the current text, since a lone
                        ' value equal to the text offers no choice.
                        If item.IsFixedValues Then
                            c = CType(DbRibbonUpdate.MyRibbon.DropDownParameters(j), MyRibbonControl)
                            c.Enabled = (item.Values.Count > 1 OrElse (item.Values.Count = 1 AndAlso Not item.Values(0).Key = item.Text))
                            DbRibbonUpdate.MyRibbon.ComboBoxParameters(j).Visible = False
                        Else
                            c = CType(DbRibbonUpdate.MyRibbon.ComboBoxParameters(j), MyRibbonControl)
                            c.Text = item.Text
                            DbRibbonUpdate.MyRibbon.DropDownParameters(j).Visible = False
                        End If

                        With c
                            .Visible = True
                            .MyTag = item.MyTag
                            ' Labels from the fourth parameter on get two leading spaces. At j =
                            ' 3, the label "Id" becomes "  Id: ".
                            .Label = If(j < 3, "", "  ") & item.Label & ": "
                            .ScreenTip = item.Label
                            .SuperTip = item.SuperTip

                            .Items.Clear()
                            Dim SelIndex As Integer = -1
                            ' Lists are capped at 999 items. 1000 values show 999, and 999 values
                            ' show all of them.
                            Dim n As Integer = If(item.Values.Count >= 1000, 999, item.Values.Count)
                            For i As Integer = 0 To n - 1
                                Dim Entry As KeyValuePair(Of String, Object) = item.Values(i)
                                Dim combobuttons As New MyRibbonItem(Entry.Key)
                                combobuttons.MyTag = item.Values(i).Value
                                .Items.Add(combobuttons)
                                ' The current value is found by matching an item's label to
                                ' item.Text. If several match, the last one is selected.
                                If String.Equals(combobuttons.Label, item.Text) Then
                                    SelIndex = i
                                End If
                            Next
                            ' When the current text is not among the items, it is added as its own
                            ' item. An empty list takes it as item 0. A leading blank item keeps
                            ' its place and the text goes at index 1: ["", "A", "B"] with text "C"
                            ' becomes ["", "C", "A", "B"], with index 1 selected. Otherwise the
                            ' text goes to the top.
                            If SelIndex >= 0 Then
                                .SelectedItemIndex = SelIndex
                            Else
                                Dim combobutton As MyRibbonItem = New MyRibbonItem(item.Text)
                                If .Items.Count = 0 Then
                                    .Items.Add(combobutton)
                                    .SelectedItemIndex = 0
                                ElseIf .Items.Item(0).Label = String.Empty AndAlso .Items.Count = 1 Then
                                    .Items.Add(combobutton)
                                    .SelectedItemIndex = 1
                                ElseIf .Items.Item(0).Label = String.Empty Then
                                    .Items.Insert(1, combobutton)
                                    .SelectedItemIndex = 1
                                Else
                                    .Items.Insert(0, combobutton)
                                    .SelectedItemIndex = 0
                                End If
                            End If
                        End With

                        j += 1
                    Next

                    ' Hides and clears the unused slots. With 2 parameters and 5 slots, slots 2 to
                    ' 4 are reset.
                    For i As Integer = j To (DbRibbonUpdate.MyRibbon.ComboBoxParameters.Length - 1)
                        With CType(DbRibbonUpdate.MyRibbon.ComboBoxParameters(i), MyRibbonControl)
                            .Visible = False
                            .Text = Nothing
                        End With
                        With CType(DbRibbonUpdate.MyRibbon.DropDownParameters(i), MyRibbonControl)
                            .Visible = False
                            .Text = Nothing
                        End With
                    Next

                    With MyRibbon
                        ' Group visibility follows the first parameter slot, in either of its two
                        ' forms.
                        .GroupQueryParameters.Visible = (.ComboBoxParameter1.Visible OrElse .DropDownParameter1.Visible)
                        .MenuActions.Items.Clear()
                        ' The actions menu is rebuilt from scratch on every active refresh and
                        ' hidden when there are no actions.
                        If actionList.Count = 0 Then
                            .MenuActions.Visible = False
                        Else
                            .MenuActions.Visible = True
                            For Each item As DbRibbonActionInfo In actionList
                                With item
                                    Dim menubutton As New MyRibbonItem(.Label)
                                    ' A separator entry keeps only its label and the separator
                                    ' flag. Image, tips and tag are set only for real actions.
                                    If .IsSeparator Then
                                        menubutton.IsMenuSeparator = True
                                    Else
                                        menubutton.ImageMso = .ImageMso
                                        menubutton.ScreenTip = .ScreenTip
                                        ' CRLF is replaced first so that a pair becomes one
                                        ' "&#13;" rather than two. For example, "a" & vbCrLf & "b"
                                        ' becomes "a&#13;b".
                                        menubutton.SuperTip = If(String.IsNullOrEmpty(.SuperTip), Nothing, .SuperTip.Replace(vbCrLf, "&#13;").Replace(vbCr, "&#13;").Replace(vbLf, "&#13;"))
                                        menubutton.MyTag = .MyTag
                                    End If
                                    DbRibbonUpdate.MyRibbon.MenuActions.Items.Add(menubutton)
                                End With
                            Next
                        End If

                        ' One full invalidate repaints all the changes above at once.
                        .Invalidate()
                    End With

                End If

            Finally
                ' Runs on every exit after the flag was set, including exceptions from
                ' GetRibbonData, so later refreshes are never blocked.
                RibbonUpdating = False
            End Try

        End Sub

        Friend Shared Sub ActivateTab()
            ' The tab is selected only when the version string compares above "12.0" and the
            ' ribbon UI object has been set.
            If MyRibbon.Application.Version > "12.0" AndAlso Not (DbRibbonUpdate.MyRibbon.RibbonUI Is Nothing) Then
                DbRibbonUpdate.MyRibbon.RibbonUI.ActivateTabQ("TabSaveToDB", "SaveToDB")
            End If
        End Sub

        ''' <summary>
        ''' Picks the info-group message. Zero days left is checked first and also disables features
        ''' through NotRegistered. A negative version hides the group, one day gives "expires
        ''' today", and under ten days shows the count, with visibility taken from the ShowInfoGroup
        ''' registry value, default True. Any other case hides the group. For example, daysLeft = 5
        ''' with version 0 shows "expires in 5 days".
        ''' </summary>
        Friend Shared Sub ChangeGroupInfo(ByVal version As Integer, ByVal daysLeft As Integer)

            With MyRibbon
                If daysLeft = 0 Then
                    DbRibbonUpdate.ChangeState(DbRibbonUpdate.RibbonState.NotRegistered, False)
                    .GroupInfo.Visible = True
                    .LabelCopyrightInfo3.Label = " " & LocalizationManager.GetString("Trial period has expired")
                    .LabelCopyrightInfo3.Label &= vbCr & LocalizationManager.GetString("Register SaveToDB for free")
                ElseIf version < 0 Then
                    .GroupInfo.Visible = False
                ElseIf daysLeft = 1 Then
                    .GroupInfo.Visible = True
                    .LabelCopyrightInfo3.Label = " " & LocalizationManager.GetString("Trial period expires today")
                    .LabelCopyrightInfo3.Label &= vbCr & LocalizationManager.GetString("Register SaveToDB for free")
                ElseIf daysLeft < 10 Then
                    .GroupInfo.Visible = CBool(AppReg.DbRegistry.GetValue("ShowInfoGroup", True))
                    .LabelCopyrightInfo3.Label = LocalizationManager.GetString("Trial period expires in {0} days", daysLeft)
                    .LabelCopyrightInfo3.Label &= vbLf & LocalizationManager.GetString("Register SaveToDB for free")
                Else
                    .GroupInfo.Visible = False
                End If
            End With
        End Sub

        ''' <summary>
        ''' Applies one named group of enabled settings. Several cases chain into others:
        ''' WorkbookActivated leads to WizardsEnabled and then FormWizardEnabled, and NotRegistered
        ''' leads to DbFeaturesDisabled, ListObjectIsNothing and WorkbookDeactivated. The invalidate
        ''' flag repaints only the individual buttons of the table and form-wizard cases, and full
        ''' invalidation is left to callers.
        ''' </summary>
        Private Shared Sub ChangeState(ByVal state As RibbonState, ByVal invalidate As Boolean)

            With MyRibbon

                Select Case state

                    Case RibbonState.WizardsDisabled
                        .ButtonWorkbookInfo.Enabled = False
                        .MenuWizards.Enabled = False
                        .ButtonConnectToDB.Enabled = False
                        .ButtonConnectPivotToDB.Enabled = False
                        .ButtonPublishToDB.Enabled = False
                        .ButtonMergeToDB.Enabled = False
                        .ButtonChangeConnection.Enabled = False
                        .ButtonManageFramework.Enabled = False
                        .ButtonMakeFrameworkWorkbook.Enabled = False
                        .ButtonManageFormats.Enabled = False
                        .MenuAddWindow.Enabled = False

                        ' Form-wizard buttons follow the wizard state, and the same invalidate
                        ' flag is passed on.
                        DbRibbonUpdate.ChangeState(DbRibbonUpdate.RibbonState.FormWizardDisabled, invalidate)

                        .CheckBoxShowTaskPanes.Enabled = False
                        .CheckBoxShowEditor.Enabled = False

                    Case RibbonState.WizardsEnabled
                        .ButtonWorkbookInfo.Enabled = True
                        .MenuWizards.Enabled = True
                        .ButtonConnectToDB.Enabled = True
                        .ButtonConnectPivotToDB.Enabled = True
                        .ButtonPublishToDB.Enabled = True
                        .ButtonMergeToDB.Enabled = True
                        .ButtonChangeConnection.Enabled = True
                        .ButtonManageFramework.Enabled = True
                        .ButtonMakeFrameworkWorkbook.Enabled = True
                        .ButtonManageFormats.Enabled = True
                        .MenuAddWindow.Enabled = True

                        DbRibbonUpdate.ChangeState(DbRibbonUpdate.RibbonState.FormWizardEnabled, invalidate)

                        .CheckBoxShowTaskPanes.Enabled = True
                        .CheckBoxShowEditor.Enabled = True

                    Case RibbonState.DbFeaturesDisabled
                        ' Mirrors ButtonDbSave, so callers must set that button first, as
                        ' UpdateRibbonOff and NotRegistered do.
                        .ButtonDbSaveTable.Enabled = .ButtonDbSave.Enabled
                        .ButtonDbSaveSQL.Enabled = False
                        .ButtonDbSaveByMergeSQL.Enabled = .ButtonDbSaveByMerge.Enabled
                        .ButtonDbSaveQueryDataAs.Enabled = False

                        .ButtonFilterNewAndChangedRows.Enabled = False
                        .ButtonFilterNewRows.Enabled = False
                        .ButtonFilterChangedRows.Enabled = False
                        .ButtonFilterClear.Enabled = False

                        .ButtonDbLoad.Enabled = False
                        .ButtonDbLoadTable.Enabled = False
                        .ButtonDbLoadTableFull.Enabled = False

                        .ButtonConfigureQuery.Enabled = False

                        .ButtonConfigureParameters.Enabled = False

                        .MenuActions.Visible = False

                        ' In the simplified ribbon the query list group is hidden entirely. In the
                        ' full ribbon it stays visible but disabled and emptied.
                        .GroupQueryList.Visible = DbRibbonUpdate.IsFullRibbon
                        .LabelQueryList.Enabled = False
                        .DropDownQueryList.Items.Clear()
                        .DropDownQueryList.Enabled = False
                        .ButtonReloadQueryList.Enabled = False
                        .ButtonConfigureQueryList.Enabled = False
                        .GroupQueryParameters.Visible = False

                        .CheckBoxShowTaskPanes.Visible = DbRibbonUpdate.IsFullRibbon

                    Case RibbonState.DbFeaturesEnabled
                        .ButtonDbSaveTable.Enabled = .ButtonDbSave.Enabled
                        .ButtonDbSaveSQL.Enabled = .ButtonDbSave.Enabled
                        .ButtonDbSaveByMergeSQL.Enabled = .ButtonDbSaveByMerge.Enabled
                        .ButtonDbSaveQueryDataAs.Enabled = True

                        .ButtonDbLoad.Enabled = True
                        ' ButtonDbLoad was just enabled, so these three controls always end up
                        ' enabled in this case.
                        .ButtonDbLoadTable.Enabled = .ButtonDbLoad.Enabled
                        .ButtonDbLoadTableFull.Enabled = .ButtonDbLoad.Enabled

                        .ButtonConfigureQuery.Enabled = .ButtonDbLoad.Enabled

                        ' The query list group shows when its dropdown is usable, or always in the
                        ' full ribbon.
                        .GroupQueryList.Visible = (.DropDownQueryList.Enabled OrElse DbRibbonUpdate.IsFullRibbon)
                        .LabelQueryList.Enabled = .DropDownQueryList.Enabled
                        .ButtonReloadQueryList.Enabled = .DropDownQueryList.Enabled
                        .ButtonConfigureQueryList.Enabled = True

                        .CheckBoxShowTaskPanes.Visible = True

                    Case RibbonState.ListObjectIsActive
                        .ButtonPublishToDB.Enabled = True
                        .ButtonMergeToDB.Enabled = True
                        .ButtonDbSaveTableDataAs.Enabled = True
                        If invalidate Then
                            .ButtonPublishToDB.InvalidateControl()
                            .ButtonMergeToDB.InvalidateControl()
                            .ButtonDbSaveTableDataAs.InvalidateControl()
                        End If

                        DbRibbonUpdate.ChangeState(DbRibbonUpdate.RibbonState.FormWizardEnabled, invalidate)

                    Case RibbonState.ListObjectIsNothing
                        .ButtonPublishToDB.Enabled = False
                        .ButtonMergeToDB.Enabled = False
                        .ButtonDbSaveTableDataAs.Enabled = False
                        If invalidate Then
                            .ButtonPublishToDB.InvalidateControl()
                            .ButtonMergeToDB.InvalidateControl()
                            .ButtonDbSaveTableDataAs.InvalidateControl()
                        End If

                        DbRibbonUpdate.ChangeState(DbRibbonUpdate.RibbonState.FormWizardDisabled, invalidate)

                    Case RibbonState.PivotTableIsActive
                        ' A selected pivot gets the same button state as having no table selected.
                        DbRibbonUpdate.ChangeState(DbRibbonUpdate.RibbonState.ListObjectIsNothing, invalidate)

                    Case RibbonState.NotRegistered
                        ' Save is disabled before DbFeaturesDisabled copies its state into
                        ' ButtonDbSaveTable.
                        .ButtonDbSave.Enabled = False
                        DbRibbonUpdate.ChangeState(DbRibbonUpdate.RibbonState.DbFeaturesDisabled, False)
                        DbRibbonUpdate.ChangeState(DbRibbonUpdate.RibbonState.ListObjectIsNothing, False)
                        DbRibbonUpdate.ChangeState(DbRibbonUpdate.RibbonState.WorkbookDeactivated, False)

                    Case RibbonState.WorksheetIsActive
                        .ButtonConnectToDB.Enabled = True
                        .ButtonChangeConnection.Enabled = True
                        ' Depends on ButtonPublishToDB having been set by the caller, as
                        ' UpdateRibbon does just before.
                        .ButtonMergeToDB.Enabled = .ButtonPublishToDB.Enabled
                        .ButtonDbSaveTableDataAs.Enabled = .ButtonPublishToDB.Enabled
                        .ButtonConnectPivotToDB.Enabled = True
                        If .ButtonPublishToDB.Enabled Then
                            DbRibbonUpdate.ChangeState(DbRibbonUpdate.RibbonState.FormWizardEnabled, invalidate)
                        Else
                            DbRibbonUpdate.ChangeState(DbRibbonUpdate.RibbonState.FormWizardDisabled, invalidate)
                        End If

                        .CheckBoxShowTaskPanes.Enabled = True
                        .CheckBoxShowEditor.Enabled = True

                    ' With no worksheet, all sheet-level creation and publishing buttons and both
                    ' task check boxes are disabled.
                    Case RibbonState.WorksheetIsNothing
                        .ButtonConnectToDB.Enabled = False
                        .ButtonChangeConnection.Enabled = False
                        .ButtonPublishToDB.Enabled = False
                        .ButtonMergeToDB.Enabled = False
                        .ButtonDbSaveTableDataAs.Enabled = False
                        .ButtonConnectPivotToDB.Enabled = False

                        DbRibbonUpdate.ChangeState(DbRibbonUpdate.RibbonState.FormWizardDisabled, invalidate)

                        .CheckBoxShowTaskPanes.Enabled = False
                        .CheckBoxShowEditor.Enabled = False

                    Case RibbonState.WorkbookActivated
                        .ButtonDbSaveWorkbook.Enabled = True
                        .ButtonDbLoadWorkbook.Enabled = True
                        .ButtonCleanNamedCells.Enabled = True
                        .ButtonCleanPivotItems.Enabled = True

                        DbRibbonUpdate.ChangeState(DbRibbonUpdate.RibbonState.WizardsEnabled, False)

                    Case RibbonState.WorkbookDeactivated
                        .ButtonDbSaveWorkbook.Enabled = False
                        .ButtonDbLoadWorkbook.Enabled = False
                        .ButtonCleanNamedCells.Enabled = False
                        .ButtonCleanPivotItems.Enabled = False

                        DbRibbonUpdate.ChangeState(DbRibbonUpdate.RibbonState.WizardsDisabled, False)

                    Case RibbonState.FormWizardEnabled
                        .ButtonAddTableCursor.Enabled = True
                        .ButtonRemoveTableCursor.Enabled = True
                        .ButtonAddFormFields.Enabled = True
                        .ButtonRemoveFormFields.Enabled = True
                        If invalidate Then
                            .ButtonAddTableCursor.InvalidateControl()
                            .ButtonRemoveTableCursor.InvalidateControl()
                            .ButtonAddFormFields.InvalidateControl()
                            .ButtonRemoveFormFields.InvalidateControl()
                        End If

                    Case RibbonState.FormWizardDisabled
                        .ButtonAddTableCursor.Enabled = False
                        .ButtonRemoveTableCursor.Enabled = False
                        .ButtonAddFormFields.Enabled = False
                        .ButtonRemoveFormFields.Enabled = False
                        If invalidate Then
                            .ButtonAddTableCursor.InvalidateControl()
                            .ButtonRemoveTableCursor.InvalidateControl()
                            .ButtonAddFormFields.InvalidateControl()
                            .ButtonRemoveFormFields.InvalidateControl()
                        End If

                End Select

            End With
        End Sub

        ''' <summary>
        ''' Shows advanced items only in the full ribbon, then invalidates the whole ribbon. Enabled
        ''' states are left untouched.
        ''' </summary>
        Friend Shared Sub ChangeRibbonLook()

            With DbRibbonUpdate.MyRibbon
                .ButtonDbSaveSQL.Visible = DbRibbonUpdate.IsFullRibbon
                .ButtonDbSaveByMerge.Visible = DbRibbonUpdate.IsFullRibbon
                .ButtonDbSaveByMergeSQL.Visible = DbRibbonUpdate.IsFullRibbon

                .ButtonDbSaveTable.Visible = DbRibbonUpdate.IsFullRibbon
                .ButtonDbSaveSheet.Visible = DbRibbonUpdate.IsFullRibbon
                .ButtonDbSaveWorkbook.Visible = DbRibbonUpdate.IsFullRibbon
                .ButtonDbSaveTableDataAs.Visible = DbRibbonUpdate.IsFullRibbon
                .ButtonDbSaveQueryDataAs.Visible = DbRibbonUpdate.IsFullRibbon

                .ButtonDbLoadTable.Visible = DbRibbonUpdate.IsFullRibbon
                .ButtonDbLoadTableFull.Visible = DbRibbonUpdate.IsFullRibbon
                .ButtonDbLoadSheet.Visible = DbRibbonUpdate.IsFullRibbon
                .ButtonDbLoadWorkbook.Visible = DbRibbonUpdate.IsFullRibbon

                .ButtonConfigureQuery.Visible = DbRibbonUpdate.IsFullRibbon
                .ButtonConfigureParameters.Visible = DbRibbonUpdate.IsFullRibbon

                .ButtonPublishToDB.Visible = DbRibbonUpdate.IsFullRibbon
                .ButtonMergeToDB.Visible = DbRibbonUpdate.IsFullRibbon
                .ButtonChangeConnection.Visible = DbRibbonUpdate.IsFullRibbon

                .ButtonManageFramework.Visible = DbRibbonUpdate.IsFullRibbon
                .ButtonMakeFrameworkWorkbook.Visible = DbRibbonUpdate.IsFullRibbon
                .ButtonManageFormats.Visible = DbRibbonUpdate.IsFullRibbon

                .MenuWindowWizard.Visible = DbRibbonUpdate.IsFullRibbon
                .MenuFormWizard.Visible = DbRibbonUpdate.IsFullRibbon
                .MenuPivotWizard.Visible = DbRibbonUpdate.IsFullRibbon

                ' Requires the full ribbon and at least one tool menu that
                ' UpdateExternalToolsVisibility found on disk.
                .MenuExternalTools.Visible = DbRibbonUpdate.IsFullRibbon AndAlso (.MenuRealTimeToDB.Visible OrElse .MenuRealTimeToExcel.Visible OrElse _
                    .MenuConnectionManager.Visible OrElse .MenuSqlCmd.Visible OrElse .MenuWebCmd.Visible)

                ' Shown only in the full ribbon and only when UpdateWorkbookTemplates added at
                ' least one entry.
                .MenuWorkbookTemplates.Visible = DbRibbonUpdate.IsFullRibbon AndAlso .MenuWorkbookTemplates.Items.Count > 0

                .ButtonExcelOptions.Visible = DbRibbonUpdate.IsFullRibbon
                .CheckBoxShowEditor.Visible = DbRibbonUpdate.IsFullRibbon

                .GroupHelp.Visible = DbRibbonUpdate.IsFullRibbon

                .Invalidate()
            End With

        End Sub

    End Class
End Namespace
