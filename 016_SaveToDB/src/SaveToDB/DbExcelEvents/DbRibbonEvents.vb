' Wires the SaveToDB ribbon controls on the General, Tools, Config and Information tabs to a few
' shared handlers, and sends each click to the matching save, load, wizard, tool, option, form or
' web page action. Startup must run first: it stores the ribbon in the shared MyRibbon field that
' the handlers read, records the Excel version and attaches every handler. Most handlers branch on
' the sender's control ID, refuse to act while a cell is being edited, and stop early when the
' called action returns False. When an action succeeds they refresh this ribbon, often the
' TableViews ribbon and the active tab as well, so the controls follow the changed data.
' Debug-only helpers can swap the Help button's handler for a test handler and put it back.
Imports Microsoft.VisualStudio.Tools.Applications.Ribbon
Imports SaveToDB.Forms
Imports System.IO
Imports Microsoft.Win32
Imports System.Reflection
Imports Galtario.Core
Imports Galtario.ExcelRibbon
Imports Galtario.WebAuth
Imports Galtario.Data
Imports SaveToDB.ExcelApp
Imports Galtario.Data.DataModule
Imports Galtario.Core.DialogForms
Imports TableViews.DvOptions

Namespace SaveToDB.DbExcelEvents
	''' <summary>
	''' Static event hub for the ribbon; every member is Shared, so there is one ribbon state per
	''' process.
	''' </summary>
	Friend NotInheritable Class DbRibbonEvents

		''' <summary>
		''' Set once by Startup and read by the handlers and the debug helpers; until Startup runs
		''' it is Nothing and any of them that touches it would fail.
		''' </summary>
		Private Shared MyRibbon As RibbonSaveToDB

		''' <summary>
		''' Private constructor so the class is only used through its shared members.
		''' </summary>
		Private Sub New()
		End Sub

#Region "Startup"

		''' <summary>
		''' Connects the Ribbon controls to their handlers
		''' </summary>
		''' <param name="ribbon">The ribbon</param>
		Friend Shared Sub Startup(ByVal ribbon As RibbonSaveToDB)
			' Stored before anything else because the version read below and every later handler
			' go through this field.
			MyRibbon = ribbon

			'Set the Excel Version
			ExcelVersion = MyRibbon.Application.Version


			'General tab

			With MyRibbon

				'Save Group
				AddHandler .ButtonDbSave.Click, AddressOf ButtonTableAction_Click
				' Many buttons share ButtonTableAction_Click; it tells them apart by control ID,
				' so a new button here also needs a matching Case there.
				AddHandler .ButtonDbSaveSQL.Click, AddressOf ButtonTableAction_Click
				AddHandler .ButtonDbSaveByMerge.Click, AddressOf ButtonTableAction_Click
				AddHandler .ButtonDbSaveByMergeSQL.Click, AddressOf ButtonTableAction_Click
				AddHandler .ButtonDbSaveTable.Click, AddressOf ButtonTableAction_Click
				AddHandler .ButtonDbSaveSheet.Click, AddressOf ButtonTableAction_Click
				AddHandler .ButtonDbSaveWorkbook.Click, AddressOf ButtonTableAction_Click
				AddHandler .ButtonDbSaveTableDataAs.Click, AddressOf ButtonTableAction_Click
				AddHandler .ButtonDbSaveQueryDataAs.Click, AddressOf ButtonTableAction_Click

				'Filter Changes Popup
				AddHandler .ButtonFilterNewAndChangedRows.Click, AddressOf ButtonTableAction_Click
				AddHandler .ButtonFilterNewRows.Click, AddressOf ButtonTableAction_Click
				AddHandler .ButtonFilterChangedRows.Click, AddressOf ButtonTableAction_Click
				AddHandler .ButtonFilterClear.Click, AddressOf ButtonTableAction_Click

				'Load Group
				AddHandler .ButtonDbLoad.Click, AddressOf ButtonTableAction_Click
				AddHandler .ButtonDbLoadTable.Click, AddressOf ButtonTableAction_Click
				AddHandler .ButtonDbLoadTableFull.Click, AddressOf ButtonTableAction_Click
				AddHandler .ButtonDbLoadSheet.Click, AddressOf ButtonTableAction_Click
				AddHandler .ButtonDbLoadWorkbook.Click, AddressOf ButtonTableAction_Click

				'Parameters Group
				AddHandler .ButtonConfigureQuery.Click, AddressOf ButtonRunWizard_Click
				'ButtonConfigureParameters is a submenu button
				AddHandler .ButtonConfigureParameters.Click, AddressOf ButtonTableAction_Click
				' Menu items are handled by their MyTag, which is passed to ActionsMenuClick, and
				' not by control ID.
				AddHandler .MenuActions.MenuItemClick, AddressOf MenuActions_Click
				'Query List
				AddHandler .DropDownQueryList.SelectionChanged, AddressOf DropDownQueryList_SelectionChanged
				AddHandler .ButtonReloadQueryList.Click, AddressOf ButtonReloadQueryList_Click
				AddHandler .ButtonConfigureQueryList.Click, AddressOf ButtonRunWizard_Click
				'Parameters
				AddHandler .ComboBoxParameter1.TextChanged, AddressOf ComboBoxParameter_TextChanged
				AddHandler .ComboBoxParameter2.TextChanged, AddressOf ComboBoxParameter_TextChanged
				AddHandler .ComboBoxParameter3.TextChanged, AddressOf ComboBoxParameter_TextChanged
				AddHandler .ComboBoxParameter4.TextChanged, AddressOf ComboBoxParameter_TextChanged
				AddHandler .ComboBoxParameter5.TextChanged, AddressOf ComboBoxParameter_TextChanged
				AddHandler .ComboBoxParameter6.TextChanged, AddressOf ComboBoxParameter_TextChanged
				' The drop-down twins of the combo boxes; the handler takes the selected item's
				' label as the new value.
				AddHandler .DropDownParameter1.SelectionChanged, AddressOf DropDownParameter_SelectionChanged
				AddHandler .DropDownParameter2.SelectionChanged, AddressOf DropDownParameter_SelectionChanged
				AddHandler .DropDownParameter3.SelectionChanged, AddressOf DropDownParameter_SelectionChanged
				AddHandler .DropDownParameter4.SelectionChanged, AddressOf DropDownParameter_SelectionChanged
				AddHandler .DropDownParameter5.SelectionChanged, AddressOf DropDownParameter_SelectionChanged
				AddHandler .DropDownParameter6.SelectionChanged, AddressOf DropDownParameter_SelectionChanged
				AddHandler .ButtonParameterDialog.Click, AddressOf ButtonTableAction_Click

				'Database Group
				AddHandler .ButtonConnectToDB.Click, AddressOf ButtonRunWizard_Click
				AddHandler .ButtonConnectPivotToDB.Click, AddressOf ButtonRunWizard_Click
				AddHandler .ButtonPublishToDB.Click, AddressOf ButtonRunWizard_Click
				AddHandler .ButtonMergeToDB.Click, AddressOf ButtonRunWizard_Click
				AddHandler .ButtonChangeConnection.Click, AddressOf ButtonRunWizard_Click
				AddHandler .ButtonManageFramework.Click, AddressOf ButtonRunWizard_Click
				AddHandler .ButtonMakeFrameworkWorkbook.Click, AddressOf ButtonRunWizard_Click
				AddHandler .ButtonManageFormats.Click, AddressOf ButtonRunWizard_Click
				'Workbook Templates
				AddHandler .MenuWorkbookTemplates.MenuItemClick, AddressOf MenuWorkbookTemplates_Click

				'Cursor & Form Group
				AddHandler .ButtonAddTableCursor.Click, AddressOf ButtonRunWizard_Click
				AddHandler .ButtonRemoveTableCursor.Click, AddressOf ButtonRunWizard_Click
				AddHandler .ButtonAddFormFields.Click, AddressOf ButtonRunWizard_Click
				AddHandler .ButtonRemoveFormFields.Click, AddressOf ButtonRunWizard_Click
				AddHandler .ButtonCleanNamedCells.Click, AddressOf ButtonRunWizard_Click
				AddHandler .ButtonCleanPivotItems.Click, AddressOf ButtonRunWizard_Click


				'Tools tab

				'RealTime to DB Group
				AddHandler .ButtonRealTimeToDBStart.Click, AddressOf ButtonRunTools_Click
				AddHandler .ButtonRealTimeToDB32Start.Click, AddressOf ButtonRunTools_Click
				'Other items
				AddHandler .ButtonRealTimeToDBDataWorkbook.Click, AddressOf ButtonRunTools_Click
				AddHandler .ButtonRealTimeToDBConfigWorkbook.Click, AddressOf ButtonRunTools_Click
				AddHandler .ButtonRealTimeToDBHelp.Click, AddressOf ButtonRunTools_Click
				AddHandler .ButtonRealTimeToDBRegister.Click, AddressOf ButtonRunTools_Click

				'RealTime to Excel Group
				AddHandler .ButtonProviderManagerStart.Click, AddressOf ButtonRunTools_Click
				'Other items
				AddHandler .ButtonRealTimeToExcelHelp.Click, AddressOf ButtonRunTools_Click
				AddHandler .ButtonRealTimeToExcelRegister.Click, AddressOf ButtonRunTools_Click

				'Connections Group
				AddHandler .ButtonConnectionManagerStart.Click, AddressOf ButtonRunTools_Click
				AddHandler .ButtonConnectionManager32Start.Click, AddressOf ButtonRunTools_Click
				'Other items
				AddHandler .ButtonConnectionManagerHelp.Click, AddressOf ButtonRunTools_Click

				'SqlCmd Group
				AddHandler .ButtonSqlCmdStart.Click, AddressOf ButtonRunTools_Click
				AddHandler .ButtonSqlCmd32Start.Click, AddressOf ButtonRunTools_Click
				'Other items
				AddHandler .ButtonSqlCmdHelp.Click, AddressOf ButtonRunTools_Click
				AddHandler .ButtonSqlCmdRegister.Click, AddressOf ButtonRunTools_Click

				'WebCmd Group
				AddHandler .ButtonWebCmdStart.Click, AddressOf ButtonRunTools_Click
				'Other items
				AddHandler .ButtonWebCmdHelp.Click, AddressOf ButtonRunTools_Click
				AddHandler .ButtonWebCmdRegister.Click, AddressOf ButtonRunTools_Click


				'Config tab

				'Options Group
				AddHandler .ButtonOptions.Click, AddressOf ButtonOptions_Click
				'ButtonExcelOptions is a submenu button
				AddHandler .ButtonExcelOptions.Click, AddressOf ButtonOptionSubmenu_Click
				' Check boxes and the Excel options button share one handler that branches on
				' control ID.
				AddHandler .CheckBoxHideAdvancedMenuItems.Click, AddressOf ButtonOptionSubmenu_Click
				AddHandler .CheckBoxShowTaskPanes.Click, AddressOf ButtonOptionSubmenu_Click
				AddHandler .CheckBoxShowEditor.Click, AddressOf ButtonOptionSubmenu_Click


				'Information tab

				'Info Group
				AddHandler .ButtonHelp.Click, AddressOf ButtonHelp_Click
				AddHandler .ButtonViewHelp.Click, AddressOf ButtonHelp_Click
				AddHandler .ButtonOnlineHelp.Click, AddressOf ButtonRunPage_Click
				AddHandler .ButtonSupport.Click, AddressOf ButtonRunPage_Click
				AddHandler .ButtonVisitWebsite.Click, AddressOf ButtonRunPage_Click
				AddHandler .ButtonWorkbookInfo.Click, AddressOf ButtonRunForm_Click

				'Copyright Group
				AddHandler .ButtonPurchase.Click, AddressOf ButtonRunPage_Click
				AddHandler .ButtonRegisterProduct.Click, AddressOf ButtonRunForm_Click
				AddHandler .ButtonRateProduct.Click, AddressOf ButtonRunForm_Click
				AddHandler .ButtonCheckUpdates.Click, AddressOf ButtonRunPage_Click
				AddHandler .ButtonAbout.Click, AddressOf ButtonRunForm_Click
				AddHandler .LabelCopyrightInfo3.Click, AddressOf ButtonRunForm_Click

			End With

			' Runs only after all handlers are attached, as the last step of Startup.
			UpdateHandlerInfo()

		End Sub

		''' <summary>
		''' Appends one character to each of the Salt, IV and Password values held by
		''' WebAuthSecurity. Each call adds to them again, so it is meant to run once, from Startup.
		''' </summary>
		Private Shared Sub UpdateHandlerInfo()

			'The Salt
			WebAuthSecurity.Salt.AppendChar("N"c)
			WebAuthSecurity.IV.AppendChar("/"c)
			WebAuthSecurity.Password.AppendChar("/"c)

		End Sub

		''' <summary>
		''' Conditional("DEBUG") makes calls to this method vanish from non-DEBUG builds, so release
		''' builds always keep the normal Help handler.
		''' </summary>
		<Diagnostics.Conditional("DEBUG")>
		Friend Shared Sub SetupDebugHandler(ByVal handler As EventHandler(Of MyRibbonControlEventArgs))
			With MyRibbon
				' The normal handler is removed first so that one click does not raise both
				' handlers.
				RemoveHandler .ButtonHelp.Click, AddressOf ButtonHelp_Click
				AddHandler .ButtonHelp.Click, handler
			End With
		End Sub

		''' <summary>
		''' Pass the same delegate instance that was given to SetupDebugHandler; RemoveHandler with
		''' a different delegate leaves the debug handler attached.
		''' </summary>
		<Diagnostics.Conditional("DEBUG")>
		Friend Shared Sub RestoreHelpHandler(ByVal handler As EventHandler(Of MyRibbonControlEventArgs))
			With MyRibbon
				RemoveHandler .ButtonHelp.Click, handler
				AddHandler .ButtonHelp.Click, AddressOf ButtonHelp_Click
			End With
		End Sub

#End Region

#Region "Main Ribbon Handlers"

		''' <summary>
		''' Checks if Excel is in edit mode, giving an error if it is
		''' </summary>
		''' <returns>True if it is in edit mode, false otherwise</returns>
		Private Shared Function CellInEditMode() As Boolean
			' Actions run while Excel is in cell edit mode could act on data that has not been
			' committed, so callers bail out when this returns True.
			If MyRibbon.Application.AppInEditMode Then
				MsgBox(GetString("Finish editing a cell before the action"), MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly)
				Return True
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Handles all table actions
		''' </summary>
		Private Shared Sub ButtonTableAction_Click(
			ByVal sender As Object, ByVal e As MyRibbonControlEventArgs)

			' The edit-mode check comes before the cast and dispatch, so no action starts while a
			' cell is still being edited.
			If CellInEditMode() Then Exit Sub

			' The cast fails if the sender is not a MyRibbonControl; every handler attached in
			' Startup relies on this.
			Dim thisControl As MyRibbonControl = CType(sender, MyRibbonControl)

			Select Case thisControl.ID

				' Two IDs map to each shared action, such as Save and SaveTable here. An action
				' that returns False ends the handler before the ribbon refresh at the bottom.
				Case "ButtonDbSave", "ButtonDbSaveTable"
					If DbSave() = False Then Exit Sub
				' Showing the SQL changes no data, so these cases exit without the refresh that
				' follows the Select.
				Case "ButtonDbSaveSQL"
					DbShowSaveSQL()
					Exit Sub
				Case "ButtonDbSaveByMerge"
					If DbSaveByMerge() = False Then Exit Sub
				Case "ButtonDbSaveByMergeSQL"
					DbShowSaveByMergeSQL()
					Exit Sub
				Case "ButtonDbSaveSheet"
					' Nothing is passed as the argument; its meaning is decided inside
					' DbSaveSheet.
					If DbSaveSheet(Nothing) = False Then Exit Sub
				Case "ButtonDbSaveWorkbook"
					If RunFormSaveAll(Nothing) = False Then Exit Sub
				Case "ButtonDbSaveTableDataAs"
					If RunFormSaveTableDataAs() = False Then Exit Sub
				Case "ButtonDbSaveQueryDataAs"
					If RunFormSaveQueryDataAs() = False Then Exit Sub

				Case "ButtonDbLoad", "ButtonDbLoadTable"
					' The Boolean chooses the load mode: False for ButtonDbLoadTable, True for
					' ButtonDbLoadTableFull.
					If DbLoad(False) = False Then Exit Sub
				Case "ButtonDbLoadTableFull"
					If DbLoad(True) = False Then Exit Sub
				Case "ButtonDbLoadSheet"
					If DbLoadSheet() = False Then Exit Sub
				Case "ButtonDbLoadWorkbook"
					If RunFormLoadAll(Nothing) = False Then Exit Sub

				Case "ButtonConfigureParameters", "ButtonParameterDialog"
					If RunFormParameters() = False Then Exit Sub

				' The two flags pick which rows to show: (new, changed). (True, True) shows both,
				' and (False, False) from ButtonFilterClear removes the filter.
				Case "ButtonFilterNewAndChangedRows"
					DbFilterChanges(True, True)
					Exit Sub
				Case "ButtonFilterNewRows"
					DbFilterChanges(True, False)
					Exit Sub
				Case "ButtonFilterChangedRows"
					DbFilterChanges(False, True)
					Exit Sub
				Case "ButtonFilterClear"
					DbFilterChanges(False, False)
					Exit Sub

				' Any ID not listed here reports itself by name and does nothing, so the refresh
				' below never runs for it.
				Case Else
					MsgBox(GetString("Unknown Control ID: {0}", thisControl.ID),
						   vbExclamation, "SaveToDB ButtonTableAction_Click")
					Exit Sub

			End Select

			' Only reached after a successful action. It refreshes this ribbon, then the
			' TableViews ribbon, then brings the tab back into view.
			UpdateRibbon()
			TableViews.DvExcelEvents.DvRibbonUpdate.UpdateRibbon()
			ActivateTab()
		End Sub

#Region "Actions Menu items"

		Private Shared Sub MenuActions_Click(ByVal sender As Object, ByVal e As MyRibbonControlEventArgs)

			If CellInEditMode() Then Exit Sub

			' SelectedItem is the menu item that was clicked; its MyTag tells ActionsMenuClick
			' which action to run.
			Dim thisSelectedItem As MyRibbonItem = CType(sender, MyRibbonControl).SelectedItem

			' The ribbon is refreshed only when the action reports success.
			If ActionsMenuClick(thisSelectedItem.MyTag) Then
				UpdateRibbon()
				ActivateTab()
			End If

		End Sub


#End Region


		Private Shared Sub MenuWorkbookTemplates_Click(ByVal sender As Object, ByVal e As MyRibbonControlEventArgs)

			' No edit-mode check here, unlike most other handlers; the item's MyTag is converted
			' to a string and passed to RunTool.
			Dim selectedItem As MyRibbonItem = CType(sender, MyRibbonControl).SelectedItem

			RunTool(CStr(selectedItem.MyTag))

		End Sub


#Region "Drop Boxes for the Active Query"

		''' <summary>
		''' Reloads the Query List
		''' </summary>
		Private Shared Sub ButtonReloadQueryList_Click(ByVal sender As Object, ByVal e As MyRibbonControlEventArgs)

			If CellInEditMode() Then Exit Sub


			' The cache is cleared only after a successful reload, so a failed reload leaves the
			' cached values as they were.
			If ReloadQueryList() = True Then
				'Clear the Cache
				ClearCache()
				'Refresh Ribbon
				UpdateRibbon()
			End If
		End Sub

		''' <summary>
		''' Changes the table to this selection
		''' </summary>
		Private Shared Sub DropDownQueryList_SelectionChanged(
			ByVal sender As Object, ByVal e As MyRibbonControlEventArgs)

			If CellInEditMode() Then Exit Sub

			'What is the Selected Index
			Dim selectedTableName As String = CStr(MyRibbon.DropDownQueryList.SelectedItem.MyTag)
			' The drop-down item's MyTag holds the query name, and a True result means the active
			' query has changed.
			If ChangeQuery(selectedTableName) Then
				'Data has changed. Force checking Worksheet_Calculate
				UpdateRibbon()
				ActivateTab()
			End If
		End Sub

#End Region

#Region "Drop Boxes for the Parameters"

		''' <summary>
		''' Handles when a parameter type-able value is changed
		''' </summary>
		Private Shared Sub ComboBoxParameter_TextChanged(
			ByVal sender As Object, ByVal e As MyRibbonControlEventArgs)

			If CellInEditMode() Then Exit Sub

			Dim thisControl As MyRibbonControl = CType(sender, MyRibbonControl)
			' MyTag holds the parameter name and Text holds the value that was typed in.
			Dim parameterName As String = CStr(thisControl.MyTag)
			Dim value As String = thisControl.Text

			' ChangeParameter returns False when the value was not applied; the ribbon is then not
			' refreshed.
			If ChangeParameter(parameterName, value) Then

				'Data has changed. Force checking Worksheet_Calculate
				UpdateRibbon()
				ActivateTab()

			Else

				'reset to the original value
				With thisControl
					' On failure the captured text is written back and InvalidateControl makes the
					' ribbon redraw the control.
					.Text = value
					.InvalidateControl()
				End With
			End If
		End Sub

		''' <summary>
		''' Handles when a parameter drop down value is changed
		''' </summary>
		Private Shared Sub DropDownParameter_SelectionChanged(ByVal sender As System.Object, ByVal e As MyRibbonControlEventArgs)

			If CellInEditMode() Then Exit Sub

			Dim thisControl As MyRibbonControl = CType(sender, MyRibbonControl)
			Dim parameterName As String = CStr(thisControl.MyTag)

			' The index is read before ChangeParameter runs so it can be written back if the
			' change fails.
			Dim selectedIndex As Integer = thisControl.SelectedItemIndex

			Dim newValue As String = thisControl.SelectedItem.Label

			If ChangeParameter(parameterName, newValue) Then

				'Data has changed. Force checking Worksheet_Calculate
				UpdateRibbon()
				ActivateTab()

			Else

				'reset to the original value
				With thisControl
					' Setting the index and invalidating makes the ribbon redraw the drop-down.
					.SelectedItemIndex = selectedIndex
					.InvalidateControl()
				End With
			End If

		End Sub

#End Region

#Region "Ribbon_Click Events"

		Private Shared Sub ButtonRunWizard_Click(ByVal sender As Object, ByVal e As MyRibbonControlEventArgs)

			If CellInEditMode() Then Exit Sub

			Dim thisControl As MyRibbonControl = CType(sender, MyRibbonControl)

			' Each case opens one wizard or form; a False result means it was cancelled or failed,
			' and the handler stops before the refresh.
			Select Case thisControl.ID
				Case "ButtonConnectToDB"
					If RunConnectionWizard() = False Then Exit Sub
				Case "ButtonConnectPivotToDB"
					If RunPivotConnectionWizard() = False Then Exit Sub
				Case "ButtonPublishToDB"
					If RunPublishWizard() = False Then Exit Sub
				Case "ButtonMergeToDB"
					If RunMergeWizard() = False Then Exit Sub
				Case "ButtonChangeConnection"
					If RunChangeConnectionWizard() = False Then Exit Sub
				Case "ButtonManageFramework"
					If RunManageFrameworkWizard() = False Then Exit Sub
				Case "ButtonMakeFrameworkWorkbook"
					If RunMakeFrameworkWorkbook() = False Then Exit Sub
				Case "ButtonManageFormats"
					If RunFormTableFormats() = False Then Exit Sub

				Case "ButtonConfigureQuery"
					If RunConfigureQueryWizard() = False Then Exit Sub
				Case "ButtonConfigureQueryList"
					If RunConfigureQueryListWizard() = False Then Exit Sub
				Case "ButtonAddTableCursor"
					If RunAddTableCursor() = False Then Exit Sub
				Case "ButtonRemoveTableCursor"
					If RunRemoveTableCursor() = False Then Exit Sub
				Case "ButtonAddFormFields"
					If RunAddFormFields() = False Then Exit Sub
				Case "ButtonRemoveFormFields"
					If RunRemoveFormFields() = False Then Exit Sub
				Case "ButtonCleanNamedCells"
					If RunCleanNamedCells() = False Then Exit Sub
				Case "ButtonCleanPivotItems"
					If RunCleanPivotItems() = False Then Exit Sub

				' Unknown IDs end silently here, unlike the other dispatchers, which show a
				' message first.
				Case Else
					Exit Sub

			End Select


			'Clear the Cache
			ClearCache()
			'Refresh Ribbon
			UpdateRibbon()
			TableViews.DvExcelEvents.DvRibbonUpdate.UpdateRibbon()
			ActivateTab()

		End Sub

		''' <summary>
		''' No edit-mode check here; the tool is chosen only by the control's Tag.
		''' </summary>
		Private Shared Sub ButtonRunTools_Click(ByVal sender As Object, ByVal e As MyRibbonControlEventArgs)

			Dim thisControl As MyRibbonControl = CType(sender, MyRibbonControl)

			'Get the Cursor to Click on from the Tag
			Dim cursorAddress As String = thisControl.Tag
			' An empty or missing Tag means no tool target was set, so the user is told which
			' control ID is not configured.
			If String.IsNullOrEmpty(cursorAddress) Then
				'No cursor set
				MsgBox(GetString("The tool {0} is not configured", thisControl.ID), MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "SaveToDB")
			Else
				'Run the Tool
				RunTool(cursorAddress)
			End If

		End Sub

#End Region

#Region "Options Menu Items and Click"

		Private Shared Sub ButtonOptions_Click(ByVal sender As Object, ByVal e As MyRibbonControlEventArgs)

			If CellInEditMode() Then Exit Sub

			' The argument 1 is passed here and 2 from the Excel options submenu; its meaning is
			' decided in RunFormOptions.
			If RunFormOptions(1) = False Then Exit Sub


			'Update the Ribbon
			UpdateRibbonInfo()
			' ReloadRibbonLook runs only on this path; the submenu path refreshes the ribbon info
			' and state but does not reload the look.
			ReloadRibbonLook()
			UpdateRibbon()
		End Sub

		Private Shared Sub ButtonOptionSubmenu_Click(ByVal sender As Object, ByVal e As MyRibbonControlEventArgs)

			If CellInEditMode() Then Exit Sub

			Dim thisControl As MyRibbonControl = CType(sender, MyRibbonControl)

			Select Case thisControl.ID

				Case "CheckBoxShowTaskPanes"
					' Pressed already holds the check box's new state when Click fires, and is
					' passed on as the option value.
					ChangeOptionShowTaskPanes(thisControl.Pressed)
				Case "CheckBoxShowEditor"
					' The shared ShowCellEditor flag is set from the check box before the option
					' change is applied.
					ShowCellEditor = MyRibbon.CheckBoxShowEditor.Pressed
					ChangeOptionShowCellEditor()

				Case "ButtonExcelOptions"
					If RunFormOptions(2) = False Then Exit Sub
					'Update the Ribbon
					UpdateRibbonInfo()
					UpdateRibbon()
				Case "CheckBoxHideAdvancedMenuItems"
					' The flag is toggled and the check box's Pressed state is not read, so the
					' two stay in step only while every change goes through this click.
					IsFullRibbon = Not IsFullRibbon
					UpdateRibbon()

				Case Else
					MsgBox(GetString("Unknown Control ID: {0}", thisControl.ID),
						   vbExclamation, "SaveToDB ButtonOptionSubmenu_Click")
					Exit Sub
			End Select
		End Sub

		''' <summary>
		''' Sets the corrects Ribbon state when the cell editor is closed (by the &lt;X&gt; button)
		''' </summary>
		Friend Shared Sub CellEditorClosed()
			' Keeps the shared flag and the check box matched when the editor is closed from its
			' own window and not from the ribbon.
			ShowCellEditor = False
			With MyRibbon.CheckBoxShowEditor
				.Pressed = False
				.InvalidateControl()
			End With
		End Sub

#End Region

		''' <summary>
		''' Shows the Help
		''' </summary>
		''' <param name="sender">Sender object</param>
		''' <param name="e">event arguments</param>
		Private Shared Sub ButtonHelp_Click(ByVal sender As Object, ByVal e As MyRibbonControlEventArgs)
			' Opens the help by topic ID "1000", with no owner window.
			ShowHelp(Nothing, System.Windows.Forms.HelpNavigator.TopicId, "1000")
		End Sub

		Private Shared Sub ButtonRunForm_Click(
			ByVal sender As Object, ByVal e As Galtario.ExcelRibbon.MyRibbonControlEventArgs)

			' Every form here waits until cell editing has finished.
			If CellInEditMode() Then Exit Sub

			Dim thisControl As MyRibbonControl = CType(sender, MyRibbonControl)

			Select Case thisControl.ID

				Case "ButtonWorkbookInfo"
					If RunFormWorkbookInfo() = False Then Exit Sub

				Case "ButtonRateProduct"
					If RunFormRate() = False Then Exit Sub
				Case "ButtonRecommend"
					If RunFormRecommend() = False Then Exit Sub

				Case "ButtonRegisterProduct", "LabelCopyrightInfo3"
					' Registration can change the evaluation state, so the ribbon info is updated
					' as well as the ribbon.
					If RunFormRegister("SaveToDB") = False Then Exit Sub
					'Remove Evaluation Display
					UpdateRibbonInfo()
				Case "ButtonAbout"
					If RunFormAbout() = False Then Exit Sub

				Case Else
					' An unknown ID shows a message but does not exit, so UpdateRibbon below still
					' runs.
					MsgBox(GetString("Unknown Control ID: {0}", thisControl.ID),
						   vbExclamation, "SaveToDB ButtonRunForm_Click")

			End Select

			' Refreshes the ribbon after a form returns True, and after an unknown ID; a form that
			' returns False exits before this line.
			UpdateRibbon()

		End Sub

		Private Shared Sub ButtonRunPage_Click(ByVal sender As Object, ByVal e As MyRibbonControlEventArgs)

			Dim thisControl As MyRibbonControl = CType(sender, MyRibbonControl)

			' Each known ID maps to a page key passed to OpenWebPage; unknown IDs exit early, so
			' the key is always set before it is used.
			Dim WebPageId As String
			Select Case thisControl.ID

				Case "ButtonOnlineHelp"
					WebPageId = "savetodb_help"

				Case "ButtonSupport"
					WebPageId = "savetodb_support"

				Case "ButtonVisitWebsite"
					WebPageId = "savetodb"

				Case "ButtonDownloadSamples"
					WebPageId = "savetodb_samples"

				Case "ButtonDownloadSDK"
					WebPageId = "savetodb_sdk"

				Case "ButtonRateAtPinpoint"
					WebPageId = "savetodb_pinpoint"

				Case "ButtonPurchase"
					WebPageId = "savetodb_purchase"

				Case "ButtonCheckUpdates"
					WebPageId = "savetodb_updates"

				Case Else
					MsgBox(GetString("Unknown Control ID: {0}", thisControl.ID),
						   vbExclamation, "SaveToDB ButtonRunPage_Click")
					Exit Sub

			End Select

			' Only reached after one of the listed cases has set WebPageId.
			OpenWebPage(WebPageId)

		End Sub

		''' <summary>
		''' Opens the Home directory
		''' </summary>
		Private Shared Sub ButtonOpenHomeDirectory_Click(ByVal sender As Object, ByVal e As System.EventArgs)

			' CodeBase is a file URI, so it is wrapped in a Uri and LocalPath gives the file
			' system path of the running assembly.
			Dim myUri As New Uri(System.Reflection.Assembly.GetExecutingAssembly.CodeBase)
			Dim HomeDir As String = Path.GetDirectoryName(myUri.LocalPath)
			' Passing a directory to Process.Start opens it with the shell's default handler.
			System.Diagnostics.Process.Start(HomeDir)

		End Sub

#End Region

	End Class
End Namespace
