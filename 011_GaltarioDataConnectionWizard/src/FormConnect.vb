' Drives a multi-step wizard dialog whose pages all receive the form's ConnectionData and report
' back through the UpdateButtons, ExecuteScript and ShowHelp delegates. Form_Load and the PageMode
' step call LoadModePages, which picks the ordered page list for the current DialogMode.
' SelectConnectPage then places the database or web connect page into that list according to the
' provider. Back and Next move PageSelectedIndex one step and swap page visibility. UpdateButtons
' enables navigation from the selected page's StepComplete and HasNextStep flags. Labels, caption
' and help topic are all chosen from the selected page name and the mode.
Imports System.ComponentModel
Imports Galtario.Globalization
Imports Galtario.Help

Partial Public Class FormConnect

	''' <summary>
	''' Stored in ConnectionData rather than a field of its own, so assigning a different
	''' ConnectionData also changes the mode the form sees.
	''' </summary>
	Public Property DialogMode As ConnectDialogMode
		Get
			Return ConnectionData.DialogMode
		End Get
		Set(value As ConnectDialogMode)
			ConnectionData.DialogMode = value
		End Set
	End Property

	''' <summary>
	''' Backing field for ConnectionData, created with the form so DialogMode and the pages have an
	''' object to work with even when the caller never assigns one.
	''' </summary>
	Dim _ConnectionData As New DbConnectionData

	Public Property ConnectionData As DbConnectionData
		Get
			Return _ConnectionData
		End Get
		Set(value As DbConnectionData)
			_ConnectionData = value
		End Set
	End Property

	''' <summary>
	''' Builds a throwaway form with all pages attached so LocalizationManager.Save can see every
	''' page's controls, then disposes it even if the save throws.
	''' </summary>
	Public Shared Sub SaveLanguage()
		For Each F As Form In {New FormConnect}
			DirectCast(F, FormConnect).LoadPages()
			Try
				LocalizationManager.Save(F)
			Finally
				F.Dispose()
			End Try
		Next
	End Sub

	Private PageMode As New PageMode
	Private PageIntro As New PageIntro
	Private PageProvider As New PageProvider
	Private PageConnectDB As New PageConnectDB
	Private PageConnectWeb As New PageConnectWeb
	Private PageObject As New PageObject
	Private PageChange As New PageChange
	Private PageDesign As New PageDesign
	Private PageNames As New PageNames
	Private PageSql As New PageSql
	Private PageSqlResults As New PageSqlResults
	Private PageFramework As New PageFramework
	Private PageMakeWorkbook As New PageMakeWorkbook
	''' <summary>
	''' Holds whichever connect page is current, PageConnectDB or PageConnectWeb; it stays Nothing
	''' until LoadPages runs.
	''' </summary>
	Private PageConnect As PageBase
	''' <summary>
	''' Ordered steps for the current mode; PageSelectedIndex indexes into this list, not into
	''' PanelMiddle.Controls.
	''' </summary>
	Private Pages As New List(Of PageBase)

	''' <summary>
	''' Must run before LoadModePages and SelectConnectPage, because those use PageConnect and the
	''' pages must already be docked in PanelMiddle.
	''' </summary>
	Private Sub LoadPages()
		' Sets the default connect page so the loop below adds PageConnectDB; PageConnectWeb is
		' listed separately, so both connect pages end up in PanelMiddle.
		PageConnect = PageConnectDB
		'non initialized
		PageMode.StepComplete = True
		PageIntro.StepComplete = True
		For Each C As PageBase In {PageMode, PageIntro, PageProvider, PageConnect, PageConnectWeb,
								   PageObject,
								   PageChange,
								   PageDesign, PageNames, PageSql, PageSqlResults,
								   PageFramework,
								   PageMakeWorkbook}
			LoadPage(C)
		Next
	End Sub

	''' <summary>
	''' Wires a page to the form's shared data and callbacks and adds it hidden; only the selected
	''' page is made visible later.
	''' </summary>
	Private Sub LoadPage(page As PageBase)
		page.ConnectionData = ConnectionData
		page.UpdateButtons = AddressOf UpdateButtons
		page.ExecuteScript = AddressOf ExecuteScript
		page.ShowHelp = AddressOf ShowHelp
		page.Dock = DockStyle.Fill
		page.Visible = False
		PanelMiddle.Controls.Add(page)
	End Sub

	Dim _SelectedPage As PageBase
	Dim _PageSelectedIndex As Integer

	''' <summary>
	''' Setting a page also looks up its position; a page not in Pages gives index -1.
	''' </summary>
	Public Property SelectedPage As PageBase
		Get
			Return _SelectedPage
		End Get
		Set(value As PageBase)
			_SelectedPage = value
			_PageSelectedIndex = Pages.IndexOf(_SelectedPage)
		End Set
	End Property

	''' <summary>
	''' Setting an index looks up the page, so a value outside 0 to Pages.Count - 1 throws from the
	''' List indexer; UpdateButtons keeps Back and Next inside that range.
	''' </summary>
	Public Property PageSelectedIndex As Integer
		Get
			Return _PageSelectedIndex
		End Get
		Set(value As Integer)
			_PageSelectedIndex = value
			_SelectedPage = Pages(_PageSelectedIndex)
		End Set
	End Property

	''' <summary>
	''' Rebuilds Pages for the current DialogMode and selects the first one.
	''' </summary>
	Private Sub LoadModePages()
		' True when PageMode was the first step and a real mode has since been set. For example,
		' NotInitialized gives [PageMode, PageConnect]; after ConnectDB is chosen this becomes
		' [PageMode, PageProvider, PageConnect, PageObject], so Back can return to mode selection.
		Dim wasSelected = Pages.Count > 0 AndAlso
						  Pages(0).Name = PageMode.Name AndAlso
						  DialogMode <> ConnectDialogMode.NotInitialized
		Pages.Clear()
		If wasSelected Then Pages.Add(PageMode)

		Select Case DialogMode
			Case ConnectDialogMode.NotInitialized
				Pages.AddRange({PageMode, PageConnect})
			Case ConnectDialogMode.ConnectDB, ConnectDialogMode.ConfigureQuery,
				ConnectDialogMode.ConfigureQueryList
				Pages.AddRange({PageProvider, PageConnect, PageObject})
			Case ConnectDialogMode.ConfigureHttpQuery
				Pages.AddRange({PageConnect, PageObject})
			Case ConnectDialogMode.LogonHttpQuery
				Pages.AddRange({PageConnect})
			Case ConnectDialogMode.ChangeConnectionStrings
				Pages.AddRange({PageProvider, PageConnect, PageChange})
			Case ConnectDialogMode.PublishWizard
				Pages.AddRange(
					{PageIntro, PageProvider, PageConnect, PageDesign, PageNames, PageSql, PageSqlResults})
			Case ConnectDialogMode.ManageFramework
				Pages.AddRange({PageProvider, PageConnect, PageFramework, PageSql, PageSqlResults})
			Case ConnectDialogMode.MakeFrameworkWorkbook
				Pages.AddRange({PageProvider, PageConnect, PageMakeWorkbook})
			' Any mode without a page list here stops the form, because an empty Pages would leave
			' nothing to select.
			Case Else
				Throw New ArgumentException(
					String.Format(System.Globalization.CultureInfo.InvariantCulture,
								  "Unhandled {0} in LoadModePages", DialogMode))
		End Select
		' Resets the selection to the start of the new list; ButtonNext_Click then adds one,
		' landing on the first page after PageMode.
		SelectedPage = Pages(0)
	End Sub

	''' <summary>
	''' Swaps the connect step in place, keeping its position in Pages, so the database or web page
	''' matches the provider's server type.
	''' </summary>
	Private Sub SelectConnectPage()
		Dim index = Pages.IndexOf(PageConnect)
		' Modes whose list has no connect step are left alone.
		If index < 0 Then Return
		If ConnectionData.Connection.Provider.Server.IsOData Then
			PageConnect = PageConnectWeb
		Else
			PageConnect = PageConnectDB
		End If
		' IndexOf used the previous PageConnect, so this replaces the old connect page with the
		' new one in the same slot.
		Pages(index) = PageConnect
	End Sub

	''' <summary>
	''' NotInitialized has no case, so the caption keeps its designer text until a mode is chosen.
	''' </summary>
	Private Sub SetFormCaption()
		Select Case DialogMode
			Case ConnectDialogMode.ConnectDB
				Text = LocalizationManager.GetString("Data Connection Wizard")
			Case ConnectDialogMode.ConfigureQuery, ConnectDialogMode.ConfigureQueryList
				Text = LocalizationManager.GetString("Configure Query Wizard")
			Case ConnectDialogMode.ConfigureHttpQuery
				Text = LocalizationManager.GetString("Configure HTTP Query Wizard")
			Case ConnectDialogMode.LogonHttpQuery
				Text = LocalizationManager.GetString("HTTP Query Wizard")
			Case ConnectDialogMode.ChangeConnectionStrings
				Text = LocalizationManager.GetString("Connection Configuration Wizard")
			Case ConnectDialogMode.PublishWizard
				Text = LocalizationManager.GetString("Publish Wizard")
			Case ConnectDialogMode.ManageFramework
				Text = LocalizationManager.GetString("SaveToDB Framework Installer")
			Case ConnectDialogMode.MakeFrameworkWorkbook
				Text = LocalizationManager.GetString("SaveToDB Configuration Workbook Generator")
		End Select
	End Sub

	''' <summary>
	''' Matches on page Name, so each page needs a distinct Name; PageConnectDB and PageConnectWeb
	''' get their own texts.
	''' </summary>
	Private Sub UpdateLabels()
		Select Case SelectedPage.Name
			Case PageMode.Name
				LabelPageName.Text = LocalizationManager.GetString("Select Wizard Mode")
				LabelPageInfo.Text = LocalizationManager.GetString("Select the wizard mode")
			Case PageIntro.Name
				LabelPageName.Text = LocalizationManager.GetString("Publish Wizard Steps")
				LabelPageInfo.Text = LocalizationManager.GetString("Read the steps and click Next")
			Case PageProvider.Name
				LabelPageName.Text = LocalizationManager.GetString("Select Provider")
				LabelPageInfo.Text =
					LocalizationManager.GetString("Select an appropriate provider to connect a data source")
			Case PageConnectDB.Name
				LabelPageName.Text = LocalizationManager.GetString("Connect Database")
				LabelPageInfo.Text =
					LocalizationManager.GetString("Enter the information required to connect a database")
			Case PageConnectWeb.Name
				LabelPageName.Text = LocalizationManager.GetString("Connect Web Data Source")
				LabelPageInfo.Text =
					LocalizationManager.GetString("Enter the information required to connect a web data source")
			Case PageObject.Name
				LabelPageName.Text = LocalizationManager.GetString("Select Object")
				LabelPageInfo.Text = LocalizationManager.GetString(
					"Select Query List and the object to connect")
			Case PageChange.Name
				LabelPageName.Text = LocalizationManager.GetString("Select Objects to Change Connection Strings")
				LabelPageInfo.Text =
					LocalizationManager.GetString(
						"Select the required objects to change connection strings and click Finish")
			Case PageDesign.Name
				LabelPageName.Text = LocalizationManager.GetString("Design Destination Database Table")
				LabelPageInfo.Text = LocalizationManager.GetString("Enter destination table column names and types")
			Case PageNames.Name
				LabelPageName.Text = LocalizationManager.GetString("Define Table's Schema and Name")
				LabelPageInfo.Text = LocalizationManager.GetString("Enter a destination table schema and name")
			Case PageSql.Name
				LabelPageName.Text = LocalizationManager.GetString("Verify and Execute Script")
				' In the publish wizard, an empty schema list on a server that requires schemas
				' shows the copy-the-script hint instead of the execute hint.
				If DialogMode = ConnectDialogMode.PublishWizard AndAlso
				   PageNames.SchemaList.Count = 0 AndAlso
				   ConnectionData.Connection.Provider.Server.IsSchemaRequired Then
					LabelPageInfo.Text =
						LocalizationManager.GetString(
							"You haven't rigths to create tables. You can copy and send it to a database administrator")
				Else
					LabelPageInfo.Text = LocalizationManager.GetString("Verify the script and click Execute")
				End If
			Case PageSqlResults.Name
				LabelPageName.Text = LocalizationManager.GetString("Verify Script Results")
				If DialogMode = ConnectDialogMode.PublishWizard Then
					LabelPageInfo.Text =
						LocalizationManager.GetString(
							"Verify the script results and click Finish to insert a new data table")
				Else
					LabelPageInfo.Text =
						LocalizationManager.GetString(
							"Verify the script results. You may also go back to check framework objects")
				End If
			Case PageFramework.Name
				LabelPageName.Text = LocalizationManager.GetString("Choose Operation and Language")
				LabelPageInfo.Text =
					LocalizationManager.GetString("Choose an operation to perform and a framework language")
			Case PageMakeWorkbook.Name
				LabelPageName.Text = LocalizationManager.GetString("Check Configuration Objects")
				LabelPageInfo.Text =
					LocalizationManager.GetString(
						"Check configuration objects and click Finish to generate a configuration workbook")
		End Select
	End Sub

	''' <summary>
	''' Order matters here: pages are created and listed first, then the connect page is chosen, and
	''' only after that is the start page picked for the mode.
	''' </summary>
	Private Sub Form_Load(sender As Object, e As EventArgs) _
		Handles MyBase.Load

		' HTTP modes are forced to the OData provider before the pages load, so SelectConnectPage
		' picks PageConnectWeb.
		Select Case DialogMode
			Case ConnectDialogMode.LogonHttpQuery, ConnectDialogMode.ConfigureHttpQuery
				ConnectionData.Connection.Provider = DbProviderFactory.ODataProvider
		End Select
		LoadPages()
		LoadModePages()
		PageProvider.Reload()
		SelectConnectPage()
		LocalizationManager.Load(Me)
		SetFormCaption()

		Select Case DialogMode
			' When saved connection data already completes earlier steps, the wizard opens further
			' in; because the SelectedPage setter updates the index, Back still reaches the
			' skipped pages.
			Case ConnectDialogMode.ConnectDB, ConnectDialogMode.ConfigureQuery, ConnectDialogMode.ConfigureQueryList
				PageObject.CreatedFromExistingObject = Not String.IsNullOrEmpty(ConnectionData.QueryList)
				If PageProvider.StepComplete Then
					PageConnect.Reload()
					If PageConnect.StepComplete Then
						SelectedPage = PageConnect
						' A query list configuration goes straight on to object selection once the
						' connection itself is complete.
						If DialogMode = ConnectDialogMode.ConfigureQueryList Then
							PageObject.Reload()
							SelectedPage = PageObject
						End If
					End If
				End If

			Case ConnectDialogMode.ConfigureHttpQuery, ConnectDialogMode.LogonHttpQuery
				' A provider other than a data service is replaced by the OData provider name as
				' the connection string, and the connect page is re-chosen to match.
				If ConnectionData.Connection.Provider.ProviderClassType <> DbProviderClassType.DataService Then
					ConnectionData.Connection.ConnectionString = DbProviderFactory.ODataProvider.ProviderName
					SelectConnectPage()
				End If
				' A non-web object type is reset to "HTTP" for these modes.
				If Not ConnectionData.ObjectInfo.ObjectType.IsWeb Then
					ConnectionData.ObjectInfo.ObjectType.TypeName = "HTTP"
				End If
				PageObject.CreatedFromExistingObject = Not String.IsNullOrEmpty(ConnectionData.QueryList)
				PageConnect.Reload()
				SelectedPage = PageConnect

			Case ConnectDialogMode.ChangeConnectionStrings
				If PageProvider.StepComplete Then
					PageConnect.Reload()
					SelectedPage = PageConnect
				End If

			Case ConnectDialogMode.PublishWizard
				'nop

			Case ConnectDialogMode.ManageFramework
				'nop

			Case ConnectDialogMode.MakeFrameworkWorkbook
				'nop

			Case ConnectDialogMode.NotInitialized
				PageMode.Reload()
		End Select

		' The selected page is only made visible and resized after labels and buttons reflect it.
		UpdateLabels()
		UpdateButtons()
		SelectedPage.Visible = True
		ResizeTab()
	End Sub

	Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
		Me.Close()
	End Sub

	''' <summary>
	''' Clears the resize cache when leaving a connect page, moves back one step and reloads a few
	''' target pages. It then hides the page it left, which sits at the new index + 1.
	''' </summary>
	Private Sub ButtonBack_Click(sender As Object, e As EventArgs) Handles ButtonBack.Click
		Select Case SelectedPage.Name
			Case PageIntro.Name
			Case PageProvider.Name
			Case PageConnectDB.Name
				' Forgetting which pages were resized makes ResizeTab call AutoResize again the
				' next time each page is shown.
				ResizedTabs.Clear()
			Case PageConnectWeb.Name
				ResizedTabs.Clear()
			Case PageChange.Name
			Case PageDesign.Name
			Case PageNames.Name
			Case PageFramework.Name
			Case PageMakeWorkbook.Name
			Case PageSql.Name
			Case PageSqlResults.Name
		End Select

		PageSelectedIndex -= 1

		Select Case SelectedPage.Name
			Case PageIntro.Name
			Case PageProvider.Name
			Case PageConnectDB.Name
			Case PageConnectWeb.Name
			Case PageChange.Name
			Case PageDesign.Name
			Case PageNames.Name
				' These pages are rebuilt when returned to, so they reflect changes made on later
				' steps.
				PageNames.Reload()
			Case PageFramework.Name
				PageFramework.Reload()
			Case PageMakeWorkbook.Name
			Case PageSql.Name
			Case PageSqlResults.Name
			Case PageDesign.Name
		End Select

		UpdateLabels()
		UpdateButtons()
		Pages(PageSelectedIndex + 1).Visible = False
		SelectedPage.Visible = True
		ResizeTab()
	End Sub

	''' <summary>
	''' Moves one step forward only if the current page accepts its input. From PageMode it first
	''' rebuilds the page list for the chosen mode.
	''' </summary>
	Private Sub ButtonNext_Click(sender As Object, e As EventArgs) Handles ButtonNext.Click
		If Not SelectedPage.Confirm Then Return
		Select Case SelectedPage.Name
			Case PageMode.Name
				Select Case DialogMode
					Case ConnectDialogMode.LogonHttpQuery, ConnectDialogMode.ConfigureHttpQuery
						ConnectionData.Connection.Provider = DbProviderFactory.ODataProvider
				End Select
				' The rebuilt list keeps PageMode at index 0, so the increment below moves to the
				' first page of the new mode.
				LoadModePages()
				SelectConnectPage()
				SetFormCaption()
			Case PageIntro.Name
			Case PageProvider.Name
				' A provider choice can change the server type, so the connect step is swapped
				' before it is shown.
				SelectConnectPage()
			Case PageConnectDB.Name
				ResizedTabs.Clear()
			Case PageConnectWeb.Name
				ResizedTabs.Clear()
			Case PageChange.Name
			Case PageDesign.Name
			Case PageNames.Name
			Case PageFramework.Name
			Case PageMakeWorkbook.Name
			Case PageSql.Name
			Case PageSqlResults.Name
		End Select

		PageSelectedIndex += 1

		Select Case SelectedPage.Name
			Case PageIntro.Name
			Case PageProvider.Name
			Case PageConnectDB.Name
			Case PageConnectWeb.Name
			Case PageChange.Name
			Case PageDesign.Name
				' Clearing CancelButton means the Escape key no longer closes the form from this
				' step on.
				CancelButton = Nothing
			Case PageNames.Name
			Case PageFramework.Name
			Case PageMakeWorkbook.Name
			Case PageSql.Name
			Case PageSqlResults.Name

			Case PageDesign.Name

		End Select

		' Every page reached by Next reloads, so it sees data entered on earlier steps.
		SelectedPage.Reload()
		UpdateLabels()
		UpdateButtons()
		' The page being left is at the new index - 1; for example, moving from 2 to 3 hides
		' Pages(2).
		Pages(PageSelectedIndex - 1).Visible = False
		SelectedPage.Visible = True
		ResizeTab()
	End Sub

	''' <summary>
	''' Only the connection string change mode does extra work here; every mode then closes the
	''' form.
	''' </summary>
	Private Sub ButtonFinish_Click(sender As Object, e As EventArgs) Handles ButtonFinish.Click
		If Not SelectedPage.Confirm Then
			' Resets DialogResult so a rejected Confirm does not return a result; the form stays
			' open.
			Me.DialogResult = DialogResult.None
			Return
		End If
		With ConnectionData
			Select Case DialogMode
				Case ConnectDialogMode.ConnectDB
				Case ConnectDialogMode.ConfigureQuery, ConnectDialogMode.ConfigureQueryList,
					ConnectDialogMode.ConfigureHttpQuery, ConnectDialogMode.LogonHttpQuery
				Case ConnectDialogMode.ChangeConnectionStrings
					PageChange.ExecuteChangeConnectionString()
				Case ConnectDialogMode.PublishWizard

			End Select
		End With
		Me.Close()
	End Sub

	''' <summary>
	''' Names of pages already auto-sized.
	''' </summary>
	Dim ResizedTabs As New HashSet(Of String)

	''' <summary>
	''' Calls AutoResize at most once per page name until ResizedTabs is cleared.
	''' </summary>
	Private Sub ResizeTab()
		Dim name = SelectedPage.Name
		If ResizedTabs.Contains(name) Then
			Return
		End If
		ResizedTabs.Add(name)
		SelectedPage.AutoResize()
	End Sub

	''' <summary>
	''' Also passed to every page as a delegate, so pages can refresh the buttons when their
	''' StepComplete changes.
	''' </summary>
	Private Sub UpdateButtons()
		ButtonBack.Enabled = PageSelectedIndex > 0
		' Next needs a finished step, a following page and a page that says it has a next step.
		' For example, on the last of seven publish pages (index 6) Next is off.
		ButtonNext.Enabled = SelectedPage.StepComplete AndAlso
							 PageSelectedIndex < Pages.Count - 1 AndAlso
							 SelectedPage.HasNextStep
		' Finish is on for a finished step that is either last or has no next step, so a mode can
		' end early, such as before PageObject.
		ButtonFinish.Enabled = SelectedPage.StepComplete AndAlso
							   (PageSelectedIndex = Pages.Count - 1 OrElse Not SelectedPage.HasNextStep)
	End Sub

	''' <summary>
	''' The same topic lookup serves the help button, the title bar help button, F1 and the pages'
	''' ShowHelp delegate.
	''' </summary>
	Private Sub ShowHelp()
		AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, GetTopicID())
	End Sub

	''' <summary>
	''' Outside the connect page, modes with no case, including both HTTP modes and NotInitialized,
	''' fall back to the default topic.
	''' </summary>
	Private Function GetTopicID() As String
		' The connect page has a help topic per database server type. OData uses the mode topic;
		' any other server type throws.
		If SelectedPage.Name = PageConnect.Name AndAlso
		   Not ConnectionData.Connection.Provider.Server.IsOData Then
			Select Case ConnectionData.Connection.Provider.Server.ServerType
				Case DbServerType.Oracle
					Return "1021"
				Case DbServerType.MySql
					Return "1022"
				Case DbServerType.PostgreSql
					Return "1023"
				Case DbServerType.SqlAzure
					Return "1024"
				Case DbServerType.SqlServer
					Return "1025"
				Case DbServerType.SqlServerCe
					Return "1026"
				Case Else
					Throw New UnsupportedDbFeaturesException(ConnectionData.Connection.Provider.Server.ServerType)
			End Select
		End If
		Select Case DialogMode
			Case ConnectDialogMode.ConnectDB
				Return "1001"
			Case ConnectDialogMode.PublishWizard
				Return "1004"
			Case ConnectDialogMode.ChangeConnectionStrings
				Return "1005"
			Case ConnectDialogMode.ConfigureQuery
				Return "1001"
			Case ConnectDialogMode.ConfigureQueryList
				Return "1001"
			Case ConnectDialogMode.ManageFramework
				Return "1034"
			Case ConnectDialogMode.MakeFrameworkWorkbook
				Return "1035"
			Case Else
				Return "1001"
		End Select

	End Function

	Private Sub Form_HelpButtonClicked(sender As Object, e As CancelEventArgs) Handles Me.HelpButtonClicked
		ShowHelp()
		' Cancelling the event stops the default WinForms help button behavior after the help
		' topic is shown.
		e.Cancel = True
	End Sub

	Private Sub Form_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
		ShowHelp()
		' Marks the request handled so it does not bubble to parent controls.
		hlpevent.Handled = True
	End Sub


	Private Sub ButtonHelp_Click(sender As Object, e As EventArgs) Handles ButtonHelp.Click
		ShowHelp()
	End Sub

End Class
