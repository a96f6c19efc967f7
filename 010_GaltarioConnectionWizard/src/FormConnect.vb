' Drives a multi-page connection and publishing wizard: one form hosts every page control in a
' middle panel and shows only the page at the current index of an ordered page list. The dialog
' mode, read through the shared connection data, picks which pages go into that list, which
' caption and labels appear, and which providers are offered. Form_Load calls LoadPages before
' LoadModePages, then fills the provider list and swaps in the right connect page. It may then
' jump ahead to a later page when the data is already complete. Back, Next and Finish step through
' the list, and every page calls back into the form through delegates to refresh buttons, run
' scripts and show help.
Imports System
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows.Forms
Imports Galtario.Core
Imports Galtario.Data
Imports Galtario.WebAuth

Public Class FormConnect
  ''' <summary>
  ''' The mode lives in ConnectionData rather than a field of its own, so every page holding the
  ''' same ConnectionData instance sees the same mode.
  ''' </summary>
  Public Property DialogMode() As ConnectDialogMode
    Get
      Return ConnectionData.DialogMode
    End Get
    Set(value As ConnectDialogMode)
      ConnectionData.DialogMode = value
    End Set
  End Property

  ''' <summary>
  ''' Created up front so DialogMode can be read and set before the form loads; LoadPage hands this
  ''' instance to each page, so pages read and write the same object the form does.
  ''' </summary>
  Public Property ConnectionData() As DbConnectionData = New DbConnectionData()

  ''' <summary>
  ''' Builds a throwaway wizard whose page controls are loaded, so the localization save sees every
  ''' page and not just the bare form.
  ''' </summary>
  Public Shared Sub SaveLanguage()
    ' LoadPages runs here without Form_Load, so it must not depend on anything Form_Load sets up.
    Dim forms() As Form = New Form() {New FormConnect()}
    CType(forms(0), FormConnect).LoadPages()
    For Each form As Form In forms
      Try
        ' The Finally disposes each form even when saving fails.
        LocalizationManager.Save(form)
      Finally
        form.Dispose()
      End Try
    Next
  End Sub

  ''' <summary>
  ''' A single instance of each page is created with the form and reused across mode changes, so
  ''' page state survives moving back and forth.
  ''' </summary>
  Dim TabMode As New PageMode
  Dim TabIntro As New PageIntro
  Dim TabProvider As New PageProvider
  Dim TabConnectDB As New PageConnectDB
  Dim TabConnectWeb As New PageConnectWeb
  Dim TabConnectText As New PageConnectText
  Dim TabObject As New PageObject
  Dim TabTargetTable As New PageTargetTable
  Dim TabChange As New PageChange
  Dim TabDesign As New PageDesign
  Dim TabNames As New PageNames
  Dim TabSql As New PageSql
  Dim TabSqlResults As New PageSqlResults
  Dim TabFramework As New PageFramework
  Dim TabMakeWorkbook As New PageMakeWorkbook

  ''' <summary>
  ''' The connect step currently in use: TabConnectDB, TabConnectWeb or TabConnectText.
  ''' LoadModePages places it in the page list and SelectConnectPage replaces it by index.
  ''' </summary>
  Dim PageConnect As PageBase
  ''' <summary>
  ''' Ordered pages of the current mode; PageSelectedIndex points into this list, and Back/Next move
  ''' by one step within it.
  ''' </summary>
  Dim Pages As New List(Of PageBase)

  ''' <summary>
  ''' Must run before LoadModePages, because it gives PageConnect its first value and adds every
  ''' page to the panel hidden.
  ''' </summary>
  Private Sub LoadPages()
    PageConnect = TabConnectDB
    TabMode.StepComplete = True
    TabIntro.StepComplete = True
    ' Gives the web connect page its query-expansion routine as a delegate rather than a direct
    ' call.
    TabConnectWeb.Preparer = AddressOf HttpParser.ExpandHttpQuery2
    If ConnectionData.DialogMode = ConnectDialogMode.LogOnHttpQuery Then
      'hide previous page on logging
      TabConnectWeb.NextStepDisabled = True
    End If
    ' Every page is wired and added to the panel, even pages the current mode never lists, so a
    ' later mode change only rebuilds the Pages list.
    For Each page As PageBase In {TabMode, TabIntro, TabProvider, TabConnectDB, _
                                  TabConnectWeb, TabConnectText, TabObject, _
                                  TabTargetTable, TabChange, TabDesign, _
                                  TabNames, TabSql, TabSqlResults, _
                                  TabFramework, TabMakeWorkbook}
      LoadPage(page)
    Next
  End Sub

  ''' <summary>
  ''' Wires a page to the shared data and to this form's callbacks. The page starts hidden, and only
  ''' the page shown by Form_Load, Back, Next or ExecuteScript becomes visible.
  ''' </summary>
  Private Sub LoadPage(page As PageBase)
    page.ConnectionData = ConnectionData
    ' Pages call these delegates to refresh the Back/Next/Finish state and to run scripts or show
    ' help without a reference to the form.
    page.UpdateButtons = AddressOf UpdateButtons
    page.ExecuteScript = AddressOf ExecuteScript
    page.ShowHelp = AddressOf ShowHelp
    page.Dock = DockStyle.Fill
    page.Visible = False
    Me.PanelMiddle.Controls.Add(page)
  End Sub

  ''' <summary>
  ''' Setting a page also syncs the index. A page missing from Pages gives an index of -1 from
  ''' IndexOf.
  ''' </summary>
  Public Property SelectedPage() As PageBase
    Get
      Return _SelectedPage
    End Get
    Set(value As PageBase)
      _SelectedPage = value
      ' ExecuteScript relies on this sync when it jumps straight to TabSqlResults.
      _PageSelectedIndex = Pages.IndexOf(_SelectedPage)
    End Set
  End Property
  Private _SelectedPage As PageBase

  ''' <summary>
  ''' Setting the index looks up the page in Pages, so an index outside the list throws; Back and
  ''' Next rely on UpdateButtons to keep it in range.
  ''' </summary>
  Public Property PageSelectedIndex() As Integer
    Get
      Return _PageSelectedIndex
    End Get
    Set(value As Integer)
      _PageSelectedIndex = value
      _SelectedPage = Pages(_PageSelectedIndex)
    End Set
  End Property
  Dim _PageSelectedIndex As Integer

  Private Sub LoadModePages()
    ' True only when the mode page is still first and a real mode has been chosen, which is the
    ' case when Next is pressed on the mode page. The mode page is then kept first, so Back can
    ' return to it.
    Dim isModePageLoaded As Boolean = Pages.Count() > 0 AndAlso Pages(0).Name = TabMode.Name AndAlso Not DialogMode = Galtario.ConnectionWizard.ConnectDialogMode.NotInitialized
    Pages.Clear()
    ' For example, choosing ConnectDB on the mode page gives Pages = TabMode, TabProvider,
    ' PageConnect, TabObject. ButtonNext then moves from index 0 to TabProvider at index 1.
    If isModePageLoaded Then
      Pages.Add(TabMode)
    End If
    Select Case DialogMode
      Case ConnectDialogMode.NotInitialized
        ' Only reached with no mode chosen, when isModePageLoaded is False, so TabMode is not
        ' added twice; PageConnect here is still TabConnectDB from LoadPages.
        Pages.AddRange({TabMode, PageConnect})
      Case ConnectDialogMode.ConnectDB, ConnectDialogMode.ConfigureQuery, _
           ConnectDialogMode.ConfigureQueryList, ConnectDialogMode.ConnectPivotDB
        'show provider page
        Pages.AddRange({TabProvider, PageConnect, TabObject})
      Case ConnectDialogMode.ConfigureHttpQuery
        'hide provider pages
        Pages.AddRange({PageConnect, TabObject})
      Case ConnectDialogMode.LogOnHttpQuery
        'hide previous pages
        Pages.AddRange({PageConnect})
      Case ConnectDialogMode.ChangeConnection
        Pages.AddRange({TabProvider, PageConnect, TabChange})
      Case ConnectDialogMode.PublishWizard
        Pages.AddRange({TabIntro, TabProvider, PageConnect, TabDesign, _
                        TabNames, TabSql, TabSqlResults})
      Case ConnectDialogMode.ManageFramework
        'hide names page for framework
        Pages.AddRange({TabProvider, PageConnect, TabFramework, TabSql, TabSqlResults})
      Case ConnectDialogMode.MakeFrameworkWorkbook
        'hide names, design, framework, and other connection pages
        Pages.AddRange({TabProvider, PageConnect, TabMakeWorkbook})
      Case ConnectDialogMode.MergeWizard
        Pages.AddRange({TabProvider, PageConnect, TabTargetTable, TabSql, TabSqlResults})
      Case Else
        Throw New ArgumentException(String.Format(CultureInfo.InvariantCulture, _
                                    "Unhandled {0} in LoadModePages", DialogMode))
    End Select
    ' Resets the selection to the first page of the new list and resyncs the index.
    SelectedPage = Pages(0)
  End Sub

  ''' <summary>
  ''' PageConnect must be in the list, otherwise nothing changes. The server kind of the chosen
  ''' provider picks the page: OData gives the web page, Text gives the text page, and anything else
  ''' gives the database page.
  ''' </summary>
  Private Sub SelectConnectPage()
    'replace PageConnectDB by PageConnectWeb when needed
    Dim index As Integer = Pages.IndexOf(PageConnect)
    If index >= 0 Then
      If ConnectionData.Connection.Provider.Server.IsOData Then
        PageConnect = TabConnectWeb
      ElseIf ConnectionData.Connection.Provider.Server.IsText Then
        PageConnect = TabConnectText
      Else
        PageConnect = TabConnectDB
      End If
      ' The page is replaced in place, so the indexes of the other pages and the current selection
      ' index stay valid.
      Pages(index) = PageConnect
    End If
  End Sub

  ''' <summary>
  ''' Modes not listed here, such as NotInitialized, leave the caption as the localized form text.
  ''' </summary>
  Private Sub SetFormCaption()
    Select Case DialogMode
      Case ConnectDialogMode.ConnectDB
        Text = LocalizationManager.GetString("Data Connection Wizard")
      Case ConnectDialogMode.ConnectPivotDB
        Text = LocalizationManager.GetString("Pivot Data Connection Wizard")
      Case ConnectDialogMode.ConfigureQuery, ConnectDialogMode.ConfigureQueryList
        Text = LocalizationManager.GetString("Configure Query Wizard")
      Case ConnectDialogMode.ConfigureHttpQuery
        Text = LocalizationManager.GetString("Configure HTTP Query Wizard")
      Case ConnectDialogMode.LogOnHttpQuery
        Text = LocalizationManager.GetString("HTTP Query Wizard")
      Case ConnectDialogMode.ChangeConnection
        Text = LocalizationManager.GetString("Change Connection Wizard")
      Case ConnectDialogMode.PublishWizard
        Text = LocalizationManager.GetString("Publish Wizard")
      Case ConnectDialogMode.MergeWizard
        Text = LocalizationManager.GetString("Data Merge Wizard")
      Case ConnectDialogMode.ManageFramework
        Text = LocalizationManager.GetString("SaveToDB Framework Installer")
      Case ConnectDialogMode.MakeFrameworkWorkbook
        Text = LocalizationManager.GetString("Configuration Workbook Generator")
    End Select
  End Sub

  ''' <summary>
  ''' Labels are chosen by page name, so each page needs a distinct Name for this and the Back/Next
  ''' switches to work.
  ''' </summary>
  Private Sub UpdateLabels()
    Select Case SelectedPage.Name
      Case TabMode.Name
        LabelPageName.Text = LocalizationManager.GetString("Select Wizard Mode")
        LabelPageInfo.Text = LocalizationManager.GetString("Select the wizard mode")
      Case TabIntro.Name
        LabelPageName.Text = LocalizationManager.GetString("Publish Wizard Steps")
        LabelPageInfo.Text = LocalizationManager.GetString("Read the steps and click Next")
      Case TabProvider.Name
        LabelPageName.Text = LocalizationManager.GetString("Select Provider")
        LabelPageInfo.Text = LocalizationManager.GetString("Select an appropriate provider to connect to a data source")
      Case TabConnectDB.Name
        LabelPageName.Text = LocalizationManager.GetString("Connect to Database")
        LabelPageInfo.Text = LocalizationManager.GetString("Enter the information required to connect to a database")
      Case TabConnectWeb.Name
        LabelPageName.Text = LocalizationManager.GetString("Connect to Web Data Source")
        LabelPageInfo.Text = LocalizationManager.GetString("Enter the information required to connect to a web data source")
      Case TabConnectText.Name
        LabelPageName.Text = LocalizationManager.GetString("Connect to Text File")
        LabelPageInfo.Text = LocalizationManager.GetString("Enter the information required to connect to a text file")
      Case TabObject.Name
        LabelPageName.Text = LocalizationManager.GetString("Select Object")
        LabelPageInfo.Text = LocalizationManager.GetString("Select Query List and the object to connect")
      Case TabTargetTable.Name
        LabelPageName.Text = LocalizationManager.GetString("Select Table")
        LabelPageInfo.Text = LocalizationManager.GetString("Select a table to merge data")
      Case TabChange.Name
        LabelPageName.Text = LocalizationManager.GetString("Select Objects to Change Connection Strings")
        LabelPageInfo.Text = LocalizationManager.GetString("Select the required objects to change connection strings and click Finish")
      Case TabDesign.Name
        LabelPageName.Text = LocalizationManager.GetString("Design Destination Database Table")
        LabelPageInfo.Text = LocalizationManager.GetString("Enter destination table column names and types")
      Case TabNames.Name
        LabelPageName.Text = LocalizationManager.GetString("Define Table's Schema and Name")
        LabelPageInfo.Text = LocalizationManager.GetString("Enter a destination table schema and name")
      Case TabSql.Name
        LabelPageName.Text = LocalizationManager.GetString("Verify and Execute Script")
        ' With no schemas loaded on the names page and a server that requires one, the publish
        ' script can only be copied, not run, so the info text says so.
        If DialogMode = ConnectDialogMode.PublishWizard AndAlso TabNames.SchemaList.Count = 0 AndAlso ConnectionData.Connection.Provider.Server.IsSchemaRequired Then
          LabelPageInfo.Text = LocalizationManager.GetString("You haven't rigths to create tables. You can copy and send it to a database administrator")
        Else
          LabelPageInfo.Text = LocalizationManager.GetString("Verify the script and click Execute")
        End If
      Case TabSqlResults.Name
        LabelPageName.Text = LocalizationManager.GetString("Verify Script Results")
        If DialogMode = ConnectDialogMode.PublishWizard Then
          LabelPageInfo.Text = LocalizationManager.GetString("Verify the script results and click Finish to insert a new data table")
        ElseIf DialogMode = ConnectDialogMode.ManageFramework Then
          LabelPageInfo.Text = LocalizationManager.GetString("Verify the script results. You may also go back to check framework objects")
        Else
          LabelPageInfo.Text = LocalizationManager.GetString("Verify the script results")
        End If
      Case TabFramework.Name
        LabelPageName.Text = LocalizationManager.GetString("Choose Operation and Language")
        LabelPageInfo.Text = LocalizationManager.GetString("Choose an operation to perform and a framework language")
      Case TabMakeWorkbook.Name
        LabelPageName.Text = LocalizationManager.GetString("Check Configuration Objects")
        LabelPageInfo.Text = LocalizationManager.GetString("Check configuration objects and click Finish to generate a configuration workbook")
    End Select
  End Sub

  ''' <summary>
  ''' The order matters: pages must exist before the mode list is built, and the provider must be
  ''' set before SelectConnectPage reads its server kind.
  ''' </summary>
  Private Sub Form_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
    Select Case DialogMode
      ' HTTP modes force the web provider, so the provider and connect-page logic below treat the
      ' connection as web.
      Case ConnectDialogMode.ConfigureHttpQuery, ConnectDialogMode.LogOnHttpQuery
        'change provider temporary
        ConnectionData.Connection.Provider = DbProviders.WebProvider
    End Select

    Me.ButtonSqlCode.Visible = False
    LoadPages()
    LoadModePages()
    LoadProviders()
    TabProvider.Reload()
    SelectConnectPage()
    ' True only in the workbook-generator mode; every other mode clears it.
    ConnectionData.KeepDatabasePath = _
      ConnectionData.DialogMode = ConnectDialogMode.MakeFrameworkWorkbook

    'localize form
    LocalizationManager.Load(Me)
    SetFormCaption()

    'get provider list
    Select Case DialogMode
      Case ConnectDialogMode.ConnectDB, ConnectDialogMode.ConfigureQuery, _
           ConnectDialogMode.ConfigureQueryList, _
           ConnectDialogMode.ConnectPivotDB
        'connect both provider and database in one wizard
        TabObject.CreatedFromExistingObject = Not String.IsNullOrEmpty(ConnectionData.QueryList)
        ' When the provider is already known, the wizard tries the connection right away and skips
        ' ahead when the connect step reports itself complete.
        If TabProvider.StepComplete Then
          Me.Cursor = Cursors.WaitCursor
          Try
            PageConnect.Reload()
          Finally
            Me.Cursor = Cursors.Default
          End Try
          ' The web connect page is shown even when it is incomplete.
          If PageConnect.StepComplete OrElse TypeOf PageConnect Is PageConnectWeb Then
            SelectedPage = PageConnect
            ' Query-list configuration goes one step further, to the object page, and also shows
            ' the SQL button that ButtonNext otherwise turns on for that page.
            If DialogMode = ConnectDialogMode.ConfigureQueryList Then
              TabObject.Reload()
              SelectedPage = TabObject
              ButtonSqlCode.Visible = True
            End If
          End If
        End If

      Case ConnectDialogMode.ConfigureHttpQuery, ConnectDialogMode.LogOnHttpQuery
        'show configuration page
        If ConnectionData.Connection.Provider.ProviderClassType <> DbProviderClassType.Web Then
          ConnectionData.Connection.ExcelConnectionString = DbProviders.WebProvider.ProviderName
          SelectConnectPage()
        End If
        'reset http object type name since BuildObjectName could be call before..
        If Not ConnectionData.ObjectInfo.ObjectType.IsWeb Then
          ConnectionData.ObjectInfo.ObjectType.TypeName = "HTTP"
        End If
        TabObject.CreatedFromExistingObject = Not String.IsNullOrEmpty(ConnectionData.QueryList)
        Me.Cursor = Cursors.WaitCursor
        Try
          PageConnect.Reload()
        Finally
          Me.Cursor = Cursors.Default
        End Try
        SelectedPage = PageConnect

      Case ConnectDialogMode.ChangeConnection
        If TabProvider.StepComplete Then
          Me.Cursor = Cursors.WaitCursor
          Try
            PageConnect.Reload()
          Finally
            Me.Cursor = Cursors.Default
          End Try
          SelectedPage = PageConnect
        End If

      Case ConnectDialogMode.MergeWizard
        If TabProvider.StepComplete Then
          Me.Cursor = Cursors.WaitCursor
          Try
            PageConnect.Reload()
          Finally
            Me.Cursor = Cursors.Default
          End Try
          ' The merge wizard skips to the target-table page only when the connection succeeded.
          ' Setting SelectedPage to each page in turn keeps the index in step, so Back can walk
          ' through them.
          If PageConnect.StepComplete Then
            SelectedPage = PageConnect
            TabTargetTable.Reload()
            SelectedPage = TabTargetTable
          End If
        End If

      ' With no mode chosen, only the mode page is loaded; the mode-specific pages are set up once
      ' Next is pressed.
      Case ConnectDialogMode.NotInitialized
        TabMode.Reload()
    End Select

    ' Only the selected page is made visible; resizing happens once per page name, through
    ' ResizedTabs.
    UpdateLabels()
    UpdateButtons()
    Me.SelectedPage.Visible = True
    ResizeTab()
  End Sub

  Friend Sub LoadProviders()
    ' A list that is already filled is kept as is, so repeated calls never add duplicate entries.
    If TabProvider.ProviderList.Count() > 0 Then
      'list already loaded
      Exit Sub
    End If
    Me.Cursor = Cursors.WaitCursor
    Try
      Select Case ConnectionData.DialogMode
        Case ConnectDialogMode.ConfigureQuery, ConnectDialogMode.ConfigureQueryList
          'load information about specified source database
          LoadProvidersToConfigure(TabProvider.ProviderList, ConnectionData.Connection)

        Case ConnectDialogMode.PublishWizard, ConnectDialogMode.ChangeConnection, ConnectDialogMode.MergeWizard
          LoadProviders(TabProvider.ProviderList, True)

        Case ConnectDialogMode.MakeFrameworkWorkbook
          LoadProvidersForManageFramework(TabProvider.ProviderList, "framework-objects.txt")

        Case ConnectDialogMode.ManageFramework
          LoadProvidersForManageFramework(TabProvider.ProviderList, "framework-workbook.txt")

        Case Else
          LoadProviders(TabProvider.ProviderList, False)
      End Select
    Finally
      Me.Cursor = Cursors.Default
    End Try
  End Sub

  ''' <summary>
  ''' Works on a sorted copy of the global provider list. A provider is listed only when shown in
  ''' the wizard and installed; with isPublishSupported it must also support the publish wizard.
  ''' </summary>
  Friend Shared Sub LoadProviders(list As IList, isPublishSupported As Boolean)
    'load provider list for publishing
    Dim providers As New List(Of DbProvider)
    providers.AddRange(DbProviders.ProviderList)
    providers.Sort(New DbProviderComparer)
    For Each provider In providers
      If provider.ShowInConnectionWizard AndAlso provider.Installed Then
        If Not isPublishSupported OrElse provider.ShowInPublishWizard Then
          list.Add(New DbProviderInfo(provider))
        End If
      End If
    Next
  End Sub

  ''' <summary>
  ''' Lists providers of the connection's server type. A DSN provider or one that is not installed
  ''' is still listed if it is the connection's own provider (IDs compared ignoring case), so the
  ''' current choice stays selectable.
  ''' </summary>
  Friend Shared Sub LoadProvidersToConfigure(list As IList, connection As DbObjectConnection)
    'load provider list to configure specified list
    Dim providers As New List(Of DbProvider)
    providers.AddRange(DbProviders.ProviderList)
    providers.Sort(New DbProviderComparer)
    For Each provider In providers
      If provider.ShowInConnectionWizard _
        AndAlso provider.Server.ServerType = connection.Provider.Server.ServerType Then
        If Not provider.IsDsn OrElse _
          String.Equals(connection.Provider.ProviderID, provider.ProviderID, _
                        StringComparison.OrdinalIgnoreCase) Then
          If provider.Installed OrElse _
            String.Equals(connection.Provider.ProviderID, provider.ProviderID, _
                          StringComparison.OrdinalIgnoreCase) Then
            list.Add(New DbProviderInfo(provider))
          End If
        End If
      End If
    Next
  End Sub

  ''' <summary>
  ''' Lists shown, installed providers whose server has a non-empty framework file name for the
  ''' given file, so servers without framework scripts are left out.
  ''' </summary>
  Friend Shared Sub LoadProvidersForManageFramework(list As IList, fileName As String)
    'load provider list to install or update framework objects
    Dim providers As New List(Of DbProvider)
    providers.AddRange(DbProviders.ProviderList)
    providers.Sort(New DbProviderComparer)
    For Each provider In providers
      If provider.ShowInConnectionWizard AndAlso _
        Not String.IsNullOrEmpty((ManageFramework.GetFrameworkFileName(provider.Server, fileName))) AndAlso _
        provider.Installed Then
        list.Add(New DbProviderInfo(provider))
      End If
    Next
  End Sub

  Private Sub ButtonSqlCode_Click(sender As System.Object, e As System.EventArgs) Handles ButtonSqlCode.Click
    TabObject.ButtonSqlClick()
  End Sub

  Private Sub ButtonCancel_Click(sender As System.Object, e As System.EventArgs) Handles ButtonCancel.Click
    Me.Close()
  End Sub

  ''' <summary>
  ''' Leaving a connect page clears ResizedTabs, so every page is auto-resized again once reached.
  ''' </summary>
  Private Sub ButtonBack_Click(sender As System.Object, e As System.EventArgs) Handles ButtonBack.Click
    'hide previous page
    Select Case SelectedPage.Name
      Case TabConnectDB.Name
        ResizedTabs.Clear()
      Case TabConnectWeb.Name
        ResizedTabs.Clear()
      Case TabConnectText.Name
        ResizedTabs.Clear()
      Case TabObject.Name
        Me.ButtonSqlCode.Visible = False
    End Select

    'show previous page 
    PageSelectedIndex -= 1
    Select Case SelectedPage.Name
      Case TabNames.Name
        TabNames.Reload()
      Case TabFramework.Name
        TabFramework.Reload()
    End Select
    UpdateLabels()
    UpdateButtons()
    ' The page at index + 1 is the one just left.
    Pages(PageSelectedIndex + 1).Visible = False
    Me.SelectedPage.Visible = True
    ResizeTab()
  End Sub

  ''' <summary>
  ''' Names of pages already auto-resized; cleared whenever a connect page is left, so layouts are
  ''' redone after connection details change.
  ''' </summary>
  Private ResizedTabs As New HashSet(Of String)

  Private Sub ButtonNext_Click(sender As System.Object, e As System.EventArgs) Handles ButtonNext.Click
    ' The current page validates its own input; on failure the wizard stays on that page with
    ' nothing else changed.
    If Not SelectedPage.Confirm() Then
      'incorrect input data
      Exit Sub
    End If

    'hide current page
    Select Case SelectedPage.Name
      Case TabMode.Name
        Select Case DialogMode
          Case ConnectDialogMode.ConfigureHttpQuery, ConnectDialogMode.LogOnHttpQuery
            'change provider temporary
            ConnectionData.Connection.Provider = DbProviders.WebProvider
        End Select
        ' Rebuilds Pages for the chosen mode with TabMode kept at index 0, so the increment below
        ' lands on the mode's first real page.
        LoadModePages()
        SelectConnectPage()
        SetFormCaption()
      Case TabIntro.Name
        'this page doesn't contain any control
      Case TabProvider.Name
        ' The provider was just confirmed, so the following connect slot is switched to the page
        ' that matches its server kind before moving on.
        SelectConnectPage()
      Case TabConnectDB.Name
        ResizedTabs.Clear()
      Case TabConnectWeb.Name
        ResizedTabs.Clear()
      Case TabConnectText.Name
        ResizedTabs.Clear()
      Case TabObject.Name
      Case TabTargetTable.Name
      Case TabChange.Name
      Case TabDesign.Name
      Case TabNames.Name
      Case TabFramework.Name
      Case TabMakeWorkbook.Name
      Case TabSql.Name
      Case TabSqlResults.Name
    End Select

    'show next page
    PageSelectedIndex += 1
    Select Case SelectedPage.Name
      Case TabIntro.Name
      Case TabProvider.Name
      Case TabConnectDB.Name
      Case TabConnectWeb.Name
      Case TabConnectText.Name
      Case TabObject.Name
        Me.ButtonSqlCode.Visible = True
      Case TabTargetTable.Name
      Case TabChange.Name
      Case TabDesign.Name
        CancelButton = Nothing 'disable Esc key
      Case TabNames.Name
      Case TabFramework.Name
      Case TabMakeWorkbook.Name
      Case TabSql.Name
      Case TabSqlResults.Name
    End Select
    ' Every page is reloaded on entry going forward, while Back reloads only the names and
    ' framework pages.
    SelectedPage.Reload()
    UpdateLabels()
    UpdateButtons()
    ' Hides the page just left, which is the one before the new index.
    Pages(PageSelectedIndex - 1).Visible = False
    SelectedPage.Visible = True
    ResizeTab()
  End Sub

  ''' <summary>
  ''' The button's dialog result ends the modal dialog; resetting it to None on failed validation
  ''' keeps the form open.
  ''' </summary>
  Private Sub ButtonFinish_Click(sender As System.Object, e As System.EventArgs) Handles ButtonFinish.Click
    If Not SelectedPage.Confirm() Then
      'incorrect input data
      Me.DialogResult = DialogResult.None
      Exit Sub
    End If
    ' Only the change-connection mode applies its changes here; the other modes leave work to the
    ' caller through ConnectionData.
    If DialogMode = ConnectDialogMode.ChangeConnection Then
      TabChange.ExecuteChangeConnectionString()
    End If

    'dialog result is set by the button: it closes form automatically
    Me.Close()
  End Sub

  ''' <summary>
  ''' Auto-resizes a page only the first time it is shown after ResizedTabs was last cleared; the
  ''' object page's selected row is always scrolled into view.
  ''' </summary>
  Private Sub ResizeTab()
    Dim pageName As String = Me.SelectedPage.Name
    If Not ResizedTabs.Contains(pageName) Then
      ResizedTabs.Add(pageName)
      Me.SelectedPage.AutoResize()
    End If
    If Me.SelectedPage.Name = TabObject.Name Then
      TabObject.MakeSelectedRowVisible()
    End If
  End Sub


  ''' <summary>
  ''' For example, with three pages at index 2 and the step complete, Back is on, Next is off and
  ''' Finish is on. A page with no next step can also finish before the last index.
  ''' </summary>
  Private Sub UpdateButtons()
    ButtonBack.Enabled = PageSelectedIndex > 0
    ButtonNext.Enabled = SelectedPage.StepComplete AndAlso _
      PageSelectedIndex < (Pages.Count() - 1) AndAlso SelectedPage.HasNextStep
    ButtonFinish.Enabled = SelectedPage.StepComplete AndAlso _
      (PageSelectedIndex = (Pages.Count() - 1) OrElse Not SelectedPage.HasNextStep)
  End Sub

  ''' <summary>
  ''' Called by pages through the ExecuteScript delegate. It clears earlier results and marks the
  ''' script and the results step as not done, then shows the results page before running.
  ''' </summary>
  Private Sub ExecuteScript()
    TabSqlResults.Reload()
    TabSqlResults.TextBoxSqlResult.Text = String.Empty
    ConnectionData.ScriptExecuted = False
    TabSqlResults.StepComplete = False

    'Show results page
    Me.SelectedPage.Visible = False
    ' Setting SelectedPage also updates the index, so Back from the results returns to the page
    ' before TabSqlResults in Pages.
    Me.SelectedPage = TabSqlResults
    UpdateLabels()
    UpdateButtons()
    Me.SelectedPage.Visible = True

    ' Server info messages are sent to the results page as they arrive. On failure the last loader
    ' message is appended and the step stays incomplete, so Finish stays disabled.
    If Not DbLoader.ExecuteNonQuery(ConnectionData.Connection, _
      ConnectionData.SQL, AddressOf TabSqlResults.InfoMessageHandler) Then
      TabSqlResults.AddSqlResultMessage(DbLoader.LastMessage)
    Else
      ConnectionData.ScriptExecuted = True
      TabSqlResults.StepComplete = True
    End If
    ' Called again because StepComplete may have changed during execution.
    UpdateButtons()
  End Sub

  Private Sub ShowHelp()
    AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, GetTopicID())
  End Sub

  ''' <summary>
  ''' On the connect page the topic follows the server type, and any server type not listed throws.
  ''' On every other page it follows the dialog mode.
  ''' </summary>
  Private Function GetTopicID() As String
    If Me.SelectedPage.Name = PageConnect.Name Then
      'return ID of topic with specific information for this provider
      Select Case ConnectionData.Connection.Provider.Server.ServerType
        Case DbServerType.SqlServer : Return "1021"
        Case DbServerType.Oracle : Return "1024"
        Case DbServerType.Text : Return "1026"
        Case DbServerType.OData : Return "1029"

        Case Else
          Throw New UnsupportedDbFeaturesException(ConnectionData.Connection.Provider.Server.ServerType)
      End Select
    Else
      Select Case DialogMode
        Case ConnectDialogMode.ConnectDB, ConnectDialogMode.ConnectPivotDB
          'show general "Select Source Database" topic
          Return "1001"
        Case ConnectDialogMode.PublishWizard
          Return "1004"
        Case ConnectDialogMode.ChangeConnection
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
          'return general "Select Source Database" topic ID
          Return "1001"
      End Select
    End If
  End Function

  Private Sub Form_HelpButtonClicked(sender As System.Object, e As CancelEventArgs) Handles Me.HelpButtonClicked
    ShowHelp()
    ' Cancelling stops the default help handling after the wizard's own help is shown.
    e.Cancel = True
  End Sub

  Private Sub Form_HelpRequested(sender As System.Object, hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
    ShowHelp()
    ' Marks the request handled so it is not passed on to parent controls.
    hlpevent.Handled = True
  End Sub

  Private Sub ButtonHelp_Click(sender As System.Object, e As System.EventArgs) Handles ButtonHelp.Click
    ShowHelp()
  End Sub

End Class
