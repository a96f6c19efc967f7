' Runs a two-step connection wizard dialog: the user picks a provider, then enters connection
' details. Both pages share the form's single DbConnectionData and receive callbacks for
' refreshing the buttons and showing help. The order of Pages drives Back and Next navigation, and
' SelectedPage and PageSelectedIndex set each other so they stay in step. On load, a provider step
' that is already complete sends the user straight to the connection page. Each page is
' auto-resized once, and the record of resized pages is cleared when the user leaves the
' connection page.
Imports System.ComponentModel
Imports System.Drawing.Design

Public Class FormConnect

  ''' <summary>
  ''' Every page is given this same instance in LoadPage, so values entered on one page are visible
  ''' to the other page and to the caller after the dialog closes.
  ''' </summary>
  Public Property ConnectionData() As New DbConnectionData

  Private TabProvider As New PageProvider
  Private TabConnectDB As New PageConnectDB
  ''' <summary>
  ''' Holds the navigation order that LoadModePages fills. Back, Next and UpdateButtons all work by
  ''' index into this list.
  ''' </summary>
  Private Pages As New List(Of PageBase)

  Private Sub LoadPages()
    For Each page As PageBase In New PageBase() {TabProvider, TabConnectDB}
      LoadPage(page)
    Next
  End Sub

  Private Sub LoadPage(ByVal page As PageBase)
    page.ConnectionData = Me.ConnectionData
    page.UpdateButtons = AddressOf UpdateButtons
    page.ShowHelp = AddressOf ShowHelp

    page.Dock = DockStyle.Fill
    ' Pages start hidden, and the load and navigation handlers show only the selected one.
    page.Visible = False

    Me.PanelMiddle.Controls.Add(page)
  End Sub

  Private _SelectedPage As PageBase
  Public Property SelectedPage() As PageBase
    Get
      Return _SelectedPage
    End Get
    Set(ByVal value As PageBase)
      _SelectedPage = value
      ' Looks up the index of the assigned page so that the index-based button logic matches the
      ' page.
      _PageSelectedIndex = Pages.IndexOf(_SelectedPage)
    End Set
  End Property

  Private _PageSelectedIndex As Integer
  Public Property PageSelectedIndex() As Integer
    Get
      Return _PageSelectedIndex
    End Get
    Set(ByVal value As Integer)
      _PageSelectedIndex = value
      ' An index outside 0 to Pages.Count - 1 makes the list indexer throw.
      _SelectedPage = Pages(_PageSelectedIndex)
    End Set
  End Property

  Private Sub LoadModePages()
    Pages.Clear()
    Pages.AddRange(New PageBase() {TabProvider, TabConnectDB})

    ' The wizard starts on the provider page at index 0.
    SelectedPage = Pages(0)
  End Sub

  Private Sub UpdateLabels()
    Dim pageName = SelectedPage.Name

    If pageName = TabProvider.Name Then
      Me.LabelPageName.Text = LocalizationManager.GetString("Select Provider")
      Me.LabelPageInfo.Text = LocalizationManager.GetString("Select an appropriate provider to connect to a data source")

    ElseIf pageName = TabConnectDB.Name Then
      Me.LabelPageName.Text = LocalizationManager.GetString("Connect to Database")
      Me.LabelPageInfo.Text = LocalizationManager.GetString("Enter the information required to connect to a database")
    End If
  End Sub

  Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    Me.LoadPages()
    ' Pages must be filled and a page selected here, because UpdateLabels, UpdateButtons and
    ' ResizeTab below all read SelectedPage.
    Me.LoadModePages()

    ' The provider list is filled before TabProvider.Reload, so the page sees the providers when
    ' it reloads.
    Me.LoadProviders()
    TabProvider.Reload()

    LocalizationManager.Load(Me)
    Me.Text = "gConnectionManager"
    ' When a provider is already chosen, the connection page is reloaded and shown first. The
    ' Finally block puts the cursor back even if Reload throws.
    If TabProvider.StepComplete Then
      Me.Cursor = Cursors.WaitCursor
      Try
        TabConnectDB.Reload()
      Finally
        Me.Cursor = Cursors.Default
      End Try
      SelectedPage = TabConnectDB
    End If

    UpdateLabels()
    UpdateButtons()
    SelectedPage.Visible = True

    ResizeTab()
  End Sub

  Friend Sub LoadProviders()
    ' The list is loaded only once, so later calls return without changing it.
    If TabProvider.ProviderList.Count > 0 Then Return

    Me.Cursor = Cursors.WaitCursor
    Try
      LoadProviders(TabProvider.ProviderList)
    Finally
      Me.Cursor = Cursors.Default
    End Try
  End Sub

  ''' <summary>
  ''' Providers are sorted before filtering, so the entries added to the list keep the comparer's
  ''' order.
  ''' </summary>
  Friend Shared Sub LoadProviders(ByVal list As IList)
    Dim providerList As New List(Of DbProvider)()
    providerList.AddRange(DbProviders.ProviderList())
    providerList.Sort(New DbProviderComparer())

    ' Add the generic managed ADO.NET SQLServer provider here
    DbProviders.SqlServerNetProvider.ShowInConnectionWizard = True
    ' A provider is added only when all three flags pass. Setting the flag above means that
    ' provider, if it is in the list, needs only to be installed and allowed in the publish
    ' wizard.
    For Each provider As DbProvider In providerList
      ' Add installed providers that are allowed to show up by default
      If provider.ShowInConnectionWizard AndAlso provider.Installed AndAlso provider.ShowInPublishWizard Then
        list.Add(New DbProviderInfo(provider))
      End If
    Next
  End Sub

  Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click
    Me.Close()
  End Sub

  ''' <summary>
  ''' Holds the names of pages already auto-resized, which ResizeTab uses to skip them.
  ''' </summary>
  Private ResizedTabs As HashSet(Of String) = New HashSet(Of String)()

  Private Sub ButtonBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonBack.Click
    Select Case SelectedPage.Name
      Case TabConnectDB.Name
        ResizedTabs.Clear()
    End Select

    ' After the decrement, the page just left sits at PageSelectedIndex + 1, and that page is
    ' hidden below.
    PageSelectedIndex -= 1
    Select Case SelectedPage.Name
    End Select

    UpdateLabels()
    UpdateButtons()

    Pages.Item(PageSelectedIndex + 1).Visible = False
    SelectedPage.Visible = True

    ResizeTab()
  End Sub

  Private Sub ButtonNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonNext.Click
    ' If Confirm fails, the user stays on the current page and nothing changes.
    If Not SelectedPage.Confirm() Then Return

    Select Case SelectedPage.Name
      Case TabProvider.Name

      Case TabConnectDB.Name
        ResizedTabs.Clear()

    End Select

    PageSelectedIndex += 1
    Select Case SelectedPage.Name
      Case TabProvider.Name


      Case TabConnectDB.Name


    End Select

    ' The new page is reloaded so that it reflects the data confirmed on the previous page.
    SelectedPage.Reload()

    UpdateLabels()
    UpdateButtons()

    ' The page just left sits at PageSelectedIndex - 1.
    Pages.Item(PageSelectedIndex - 1).Visible = False
    SelectedPage.Visible = True

    ResizeTab()
  End Sub

  Private Sub ButtonFinish_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonFinish.Click
    If Not SelectedPage.Confirm() Then
      ' Resetting DialogResult to None keeps the dialog open when confirmation fails.
      Me.DialogResult = DialogResult.None
      Return
    End If
    Me.Close()
  End Sub

  Private Sub ResizeTab()
    Dim name = SelectedPage.Name
    ' Each page name is resized at most once until ResizedTabs is cleared.
    If ResizedTabs.Contains(name) Then
      Return
    End If

    ResizedTabs.Add(name)
    SelectedPage.AutoResize()
  End Sub

  Private Sub UpdateButtons()
    ' With two pages: on index 0, Back is off, and Next is on once the step is complete with a
    ' next step. On index 1, Next is off because 1 < 1 is false, and Finish turns on once the step
    ' is complete.
    Me.ButtonBack.Enabled = (Me.PageSelectedIndex > 0)
    Me.ButtonNext.Enabled = (Me.SelectedPage.StepComplete) AndAlso (Me.PageSelectedIndex < Pages.Count - 1) AndAlso Me.SelectedPage.HasNextStep
    Me.ButtonFinish.Enabled = (Me.SelectedPage.StepComplete) AndAlso ((Me.PageSelectedIndex = Pages.Count - 1) OrElse (Not Me.SelectedPage.HasNextStep))
  End Sub

  Private Sub ShowHelp()
    AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, GetTopicID)
  End Sub

  ''' <summary>
  ''' On the connection page OData uses the general topic; any other server type not listed throws
  ''' UnsupportedDbFeaturesException.
  ''' </summary>
  Private Function GetTopicID() As String
    ' Any page other than the connection page also gets the general topic "1001".
    If SelectedPage.Name = TabConnectDB.Name AndAlso
       Not Me.ConnectionData.Connection.Provider.Server.IsOData Then
      ' Return different topic IDs for different providers.
      Select Case Me.ConnectionData.Connection.Provider.Server.ServerType
        Case DbServerType.SqlServer
          Return "1021"
        Case DbServerType.Oracle
          Return "1022"
        Case DbServerType.DB2
          Return "1023"
        Case DbServerType.SqlServerCE
          Return "1024"
        Case DbServerType.MySql
          Return "1025"
        Case DbServerType.NuoDB
          Return "1028"
        Case Else
          Throw New UnsupportedDbFeaturesException(Me.ConnectionData.Connection.Provider.Server.ServerType)
      End Select
    Else
      Return "1001"
    End If
  End Function

  Private Sub Form_HelpButtonClicked(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.HelpButtonClicked
    ShowHelp()

    ' Cancelling stops the form's default context-help mode, so only the help topic opens.
    e.Cancel = True
  End Sub

  ''' <summary>
  ''' Shows the help for the Connection Manager dialog
  ''' </summary>
  Private Sub Form_HelpRequested(ByVal sender As System.Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
    ShowHelp()

    ' Marking the request handled stops it from passing on to parent controls.
    hlpevent.Handled = True
  End Sub

  Private Sub ButtonHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonHelp.Click
    ShowHelp()
  End Sub

End Class
