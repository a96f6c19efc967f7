' Edits a table of named database connection strings (name, provider, connection string, enabled
' flag) that ConnectionConfiguration loads from and saves to a configuration file, with an
' optional protection provider. At load, the form reads the command line, builds the one DataTable
' that the grid is bound to for its whole life, applies the interface language and opens the file.
' The user edits rows directly, through the connection wizard dialog or through the clipboard, and
' Save writes the table back with the provider chosen in the toolbar combo. Whenever the table is
' refilled, the grid is unbound and rebound. Under Mono, EnterCell, RowLeave and RefillGrid share
' NewRowView so that a real table row stands behind the grid's new row.
Option Strict On
Option Explicit On
Imports System.Data
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports System.Data.Common
Imports Microsoft.Win32

Public Class FormConnectionManager
    ''' <summary>
    ''' Set only by the /runas switch. OpenFile skips its administrator prompt when this is set, so
    ''' a process restarted with /runas does not ask again even if it still lacks the privileges.
    ''' </summary>
    Private _RequestRunAsAdmin As Boolean
    Private Property RequestRunAsAdmin() As Boolean
        Get
            Return _RequestRunAsAdmin
        End Get
        Set(ByVal value As Boolean)
            _RequestRunAsAdmin = value
        End Set
    End Property

    ''' <summary>
    ''' Window title captured in Load after the x64/x86 suffix is added. The FileName setter and
    ''' every message box caption build on it.
    ''' </summary>
    Private InitialText As String

    Private _FileName As String
    ''' <summary>
    ''' Setting a name gives a title such as "Title x64 - app.config" and shows the full path in the
    ''' status bar. Setting Nothing or "" restores the bare title and clears the status bar.
    ''' InitialText must already be set when this runs.
    ''' </summary>
    Friend Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            _FileName = value
            If String.IsNullOrEmpty(_FileName) Then
                Me.Text = InitialText
                Me.ToolStripStatusLabel1.Text = Nothing
            Else
                Me.Text = InitialText & " - " & Path.GetFileName(_FileName)
                Me.ToolStripStatusLabel1.Text = _FileName
            End If
        End Set
    End Property

    Private _HelpFile As String
    ''' <summary>
    ''' Filled from the /helpfile= switch. LoadLanguage passes it on to decide how the help file is
    ''' found.
    ''' </summary>
    Friend Property HelpFile() As String
        Get
            Return _HelpFile
        End Get
        Set(ByVal value As String)
            _HelpFile = value
        End Set
    End Property

    ''' <summary>
    ''' Created once in Load and never replaced. OpenFile, SaveFile and New refill or clear it in
    ''' place, so the grid binding and the RowChanged handler stay attached to the same object.
    ''' </summary>
    Private WithEvents _ConnectionStrings As DataTable
    Public ReadOnly Property ConnectionStrings() As DataTable
        Get
            Return _ConnectionStrings
        End Get
    End Property

    Private _ProtectionProviderNameAtOpen As String
    ''' <summary>
    ''' Provider the file had when it was last opened. Its setter rebuilds the combo's optional
    ''' fourth item, so it must be assigned after ProtectionProviderName has been updated.
    ''' </summary>
    Friend Property ProtectionProviderNameAtOpen() As String
        Get
            Return _ProtectionProviderNameAtOpen
        End Get
        Set(ByVal value As String)
            _ProtectionProviderNameAtOpen = value
            Me.UpdateProtectionProviderControl()
        End Set
    End Property

    Private _ProtectionProviderName As String
    ''' <summary>
    ''' Provider reported by the last open and recorded by the last save.
    ''' UpdateProtectionProviderControl selects the combo item that matches it.
    ''' </summary>
    Friend Property ProtectionProviderName() As String
        Get
            Return _ProtectionProviderName
        End Get
        Set(ByVal value As String)
            _ProtectionProviderName = value
        End Set
    End Property

    Private DoNotShowConnectionWizard As Boolean = False

    ''' <summary>
    ''' Mono: the table row behind the grid's new row while it is typed in (see EnterCell).
    ''' </summary>
    Private NewRowView As DataRowView
    ''' <summary>
    ''' The three columns whose empty new-row values EnterCell and RowLeave switch between DBNull
    ''' and "".
    ''' </summary>
    Private Shared ReadOnly NewRowColumns() As String = {"Name", "ProviderName", "ConnectionString"}


#Region "UserSettings"

    ''' <summary>
    ''' Per-user registry key that holds the chosen interface language across runs.
    ''' </summary>
    Private Shared KeyName As String = "HKEY_CURRENT_USER\Software\Galtario\gConnectionManager\2.0"

    ''' <summary>
    ''' Registry.GetValue returns Nothing when the key does not exist yet. SetValue creates the key
    ''' on first write.
    ''' </summary>
    Friend Shared Property DisplayLanguage() As String
        Get
            Return CType(Registry.GetValue(KeyName, "DisplayLanguage", Nothing), String)
        End Get
        Set(ByVal value As String)
            Registry.SetValue(KeyName, "DisplayLanguage", value)
        End Set
    End Property

#End Region

#Region "ReadCommandLine"

    ''' <summary>
    ''' args(0) is the program path and is skipped. Only the first non-switch argument becomes the
    ''' file name. A one-character argument, even "/" or "-", counts as a file name, and so does an
    ''' argument that names an existing file (an absolute path starts with "/" on Linux).
    ''' </summary>
    Private Sub ReadCommandLineArgs()
        ' Command-line arguments, including the program path at index 0.
        Dim args() As String = Environment.GetCommandLineArgs()

        Dim optSwitchList As New List(Of String)()
        Dim optNoSwitchList As New List(Of String)()

        Dim i As Int32
        For i = 1 To args.Length() - 1
            ' One-character arguments and existing file paths are checked first, so "/" or an
            ' absolute Linux path is not taken for a switch.
            If args(i).Length() = 1 OrElse File.Exists(args(i)) Then
                optNoSwitchList.Add(args(i))
            ElseIf args(i).StartsWith("/", StringComparison.Ordinal) OrElse args(i).StartsWith("-", StringComparison.Ordinal) Then
                optSwitchList.Add(args(i))
            Else
                optNoSwitchList.Add(args(i))
            End If
        Next i

        ' Later non-switch arguments are ignored. For example, "a.config b.config" opens a.config
        ' only.
        If optNoSwitchList.Count > 0 Then Me.FileName = optNoSwitchList(0)

        For Each opt As String In optSwitchList

            ' Switch names are compared without case, so "/RunAs" and "-runas" both match.
            Dim switchName As String = opt.Substring(1).ToUpperInvariant()

            If switchName = "RUNAS" Then
                Me.RequestRunAsAdmin = True
            ElseIf opt.StartsWith("/helpfile=", StringComparison.OrdinalIgnoreCase) Then
                If opt.Length() > 10 Then Me.HelpFile = opt.Substring(10)
            End If

        Next opt

    End Sub

#End Region

    ''' <summary>
    ''' Startup order matters here. InitialText must exist before the command line sets FileName,
    ''' the table must exist before it is bound, the language must be loaded before UpdateControls
    ''' and OpenFile show localized text, and the form state is restored before the file is read.
    ''' </summary>
    Private Sub FormConnectionManager_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' The process bitness is added to the title, so the same build shows x64 or x86.
        Me.Text = Me.Text & " " & If(Environment.Is64BitProcess, "x64", "x86")
        Me.InitialText = Me.Text
        ConnectionConfiguration.AppTitle = Me.InitialText

        Me.ToolStrip1.Renderer = New CustomToolStripProfessionalRenderer()

        Me.ToolStripStatusLabel1.Text = Nothing
        ' Item 0 means unprotected. OpenFile selects the matching item later.
        Me.ToolStripComboBoxProtection.SelectedIndex = 0

        Me._ConnectionStrings = New DataTable("ConnectionStrings")
        Me._ConnectionStrings.Locale = Globalization.CultureInfo.InvariantCulture
        ' Only the columns defined on the form are shown, bound by their DataPropertyName, and no
        ' extra columns appear for the table's fields.
        Me.TableConnections.AutoGenerateColumns = False
        ' Every Enabled cell uses the nested CheckBoxCell, which gives True/False text to the
        ' clipboard and commits clicks at once.
        Me.ColumnEnable.CellTemplate = New CheckBoxCell()

        Me.ReadCommandLineArgs()

        Me.TableConnections.DataSource = Me.ConnectionStrings

        ' Mono's GetPreferredWidth gives only the column's minimum width: the header's width is the least.
        For Each column As DataGridViewColumn In Me.TableConnections.Columns
            ' Columns are sized while the table is still empty, before OpenFile fills it.
            column.Width = Math.Max(column.GetPreferredWidth(DataGridViewAutoSizeColumnMode.AllCells, False), column.HeaderCell.PreferredSize.Width)
        Next column

        Try
            ' A small font for the narrow Change column. If the runtime rejects the font with an
            ' ArgumentException, the column keeps its default style.
            Me.ColumnChange.DefaultCellStyle.Font = _
                New Font("Microsoft Sans Serif", 6.75!, _
                    FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        Catch ex As ArgumentException
            'System.ArgumentException: Указанный объект, вероятно, является стандартным объектом, освобожденным объектом или объектом, созданным с помощью метода Graphics
        End Try
        Me.ColumnChange.Width = 25

        If Not String.IsNullOrEmpty(Me.FileName) Then
            ' Both file dialogs start in the folder of the file named on the command line.
            Me.OpenFileDialog1.InitialDirectory = Path.GetDirectoryName(Me.FileName)
            Me.SaveFileDialog1.InitialDirectory = Path.GetDirectoryName(Me.FileName)
        End If

        Me.LoadLanguage()

        Me.UpdateControls()

        FormSettings.LoadFormState(Me)

        ' OpenFile returns False only when the app is being restarted with administrator rights.
        ' In that case the grid is not focused.
        If Me.OpenFile() Then Me.TableConnections.Select()

    End Sub

    ''' <summary>
    ''' Loads the help file and the language file, applies the strings to the form, and ticks the
    ''' language menu item whose two-letter code matches the loaded culture. For example, "fr-FR"
    ''' ticks French.
    ''' </summary>
    Private Sub LoadLanguage()

        FormConnectionManager.LoadLanguage(Me.HelpFile)

        ' чтение строк интерфейса
        LocalizationManager.Load(Me)

        ' The English texts of the first three items are the lookup keys of their translations.
        Dim protectionKeys() As String = {"Unprotected", "User protected", "Machine protected"}
        ' Only the three fixed items are translated. A fourth item holding a custom provider name
        ' keeps that name.
        For i As Int32 = 0 To protectionKeys.Length - 1
            Me.ToolStripComboBoxProtection.Items(i) = _
                LocalizationManager.GetString(protectionKeys(i))
        Next i

        Dim langName As String = LocalizationManager.CultureInfo.TwoLetterISOLanguageName
        Me.MenuItemLanguageEnglish.Checked = String.Equals(langName, "en", StringComparison.OrdinalIgnoreCase)
        Me.MenuItemLanguageFrench.Checked = String.Equals(langName, "fr", StringComparison.OrdinalIgnoreCase)
        Me.MenuItemLanguageItalian.Checked = String.Equals(langName, "it", StringComparison.OrdinalIgnoreCase)
        Me.MenuItemLanguageRussian.Checked = String.Equals(langName, "ru", StringComparison.OrdinalIgnoreCase)

    End Sub

    ''' <summary>
    ''' Culture lookup order: the registry value first, then the "appCulture" app setting. The first
    ''' time the registry is empty, it is filled with the app setting or with "en-US". cultureName
    ''' itself is not changed in that case, so a first run with no app setting uses the current
    ''' culture, and later runs use "en-US".
    ''' </summary>
    Friend Shared Function GetAppCulture() As Globalization.CultureInfo

        Dim cultureName As String = DisplayLanguage

        If String.IsNullOrEmpty(cultureName) Then
            cultureName = ConfigurationHelper.GetAppSettingsString("appCulture", Nothing)
            If Not String.IsNullOrEmpty(cultureName) Then
                DisplayLanguage = cultureName
            Else
                DisplayLanguage = "en-US"
            End If
        End If

        If String.IsNullOrEmpty(cultureName) Then
            Return Globalization.CultureInfo.CurrentCulture

        Else
            Try
                ' An unknown culture name such as "xx-YY" throws CultureNotFoundException and
                ' falls back to the current culture.
                Return Globalization.CultureInfo.GetCultureInfo(cultureName)
            Catch ex As Globalization.CultureNotFoundException
                Return Globalization.CultureInfo.CurrentCulture
            End Try
        End If

    End Function

    ''' <summary>
    ''' Loads the help and language resources from the folder that holds the executing assembly.
    ''' </summary>
    Friend Shared Sub LoadLanguage(ByVal helpFilePath As String)

        Dim appCulture As Globalization.CultureInfo = FormConnectionManager.GetAppCulture()
        ' CodeBase is a URI, so LocalPath turns it into a file-system path before the directory is
        ' taken.
        Dim assemblyUri As New Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase)
        Dim appDirectory As String = Path.GetDirectoryName(assemblyUri.LocalPath)

        If String.IsNullOrEmpty(helpFilePath) Then
            ' With no /helpfile switch, the help base name is the assembly's file name without its
            ' extension.
            helpFilePath = Path.GetFileNameWithoutExtension(assemblyUri.LocalPath)
            AppHelp.Load(appDirectory, helpFilePath, appCulture)
        Else
            If File.Exists(helpFilePath) Then
                ' An existing file is used as given, with no culture lookup.
                AppHelp.HelpFile = helpFilePath
            Else
                If helpFilePath.EndsWith(".chm", StringComparison.OrdinalIgnoreCase) Then
                    ' A missing "Guide.chm" becomes the base name "Guide", which AppHelp.Load
                    ' resolves for the app culture in the app folder.
                    helpFilePath = helpFilePath.Substring(0, helpFilePath.Length() - 4)
                End If
                AppHelp.Load(appDirectory, helpFilePath, appCulture)
            End If

        End If

        LocalizationManager.Path = appDirectory & "\Languages"
        ' Language files are looked up in the Languages subfolder under the "gConnectionManager-"
        ' prefix for the chosen culture.
        LocalizationManager.Load("gConnectionManager-", appCulture)

    End Sub

    ''' <summary>
    ''' The user can cancel the close when asked to save. The pending grid edit is cancelled and the
    ''' window state is saved whenever the grid is bound, even if the close is cancelled.
    ''' </summary>
    Private Sub FormConnectionManager_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing

        If Not Me.ConfirmFileClose Then e.Cancel = True

        If Me.TableConnections.DataSource IsNot Nothing Then
            With CType(Me.TableConnections.BindingContext(Me.TableConnections.DataSource), System.Windows.Forms.CurrencyManager)
                .CancelCurrentEdit()
            End With

            FormSettings.SaveFormState(Me)

        End If

    End Sub

    ''' <summary>
    ''' Reopen needs a file name. Cut needs whole selected rows or an active cell editor, and the
    ''' toolbar button follows the menu item.
    ''' </summary>
    Private Sub UpdateControls()
        Me.MenuItemFileReopen.Enabled = Not String.IsNullOrEmpty(Me.FileName)
        Me.MenuItemEditCut.Enabled = _
            (Me.TableConnections.SelectedRows.Count > 0 OrElse (Me.TableConnections.IsCurrentCellInEditMode AndAlso Me.TableConnections.EditingControl IsNot Nothing))
        Me.ButtonEditCut.Enabled = Me.MenuItemEditCut.Enabled
    End Sub

    ''' <summary>
    ''' The combo holds three fixed items and, only when the opened file used another provider, a
    ''' fourth item showing that provider's name. Its selection follows ProtectionProviderName.
    ''' </summary>
    Private Sub UpdateProtectionProviderControl()

        If (GetProtectionProviderIndex(Me.ProtectionProviderNameAtOpen) = 3) Then
            If (Me.ToolStripComboBoxProtection.Items.Count = 3) Then
                Me.ToolStripComboBoxProtection.Items.Add(Me.ProtectionProviderNameAtOpen)
            Else
                Me.ToolStripComboBoxProtection.Items(3) = Me.ProtectionProviderNameAtOpen
            End If
        Else
            If (Me.ToolStripComboBoxProtection.Items.Count = 4) Then
                Me.ToolStripComboBoxProtection.Items.RemoveAt(3)
            End If
        End If

        Me.ToolStripComboBoxProtection.SelectedIndex = GetProtectionProviderIndex(Me.ProtectionProviderName)

    End Sub

    ''' <summary>
    ''' Maps a combo index back to a provider name. Index 3 returns the custom name kept from the
    ''' open. Index -1 (no selection) and any unknown index give Nothing, which means unprotected.
    ''' </summary>
    Private Shared Function GetProtectionProviderName(ByVal index As Integer, ByVal customProvider As String) As String

        Select Case index
            Case 0
                Return Nothing
            Case 1
                Return ConnectionConfiguration.UserProtectionConfigurationProvider
            Case 2
                Return ConnectionConfiguration.DataProtectionConfigurationProvider
            Case 3
                Return customProvider
            Case Else
                Return Nothing
        End Select

    End Function

    ''' <summary>
    ''' Inverse of GetProtectionProviderName. Nothing or "" gives 0, the two known providers give 1
    ''' and 2, and any other name gives 3.
    ''' </summary>
    Private Shared Function GetProtectionProviderIndex(ByVal providerName As String) As Integer

        If String.IsNullOrEmpty(providerName) Then
            Return 0
        ElseIf String.Equals(providerName, ConnectionConfiguration.UserProtectionConfigurationProvider) Then
            Return 1
        ElseIf String.Equals(providerName, ConnectionConfiguration.DataProtectionConfigurationProvider) Then
            Return 2
        Else ' Other providers
            Return 3
        End If

    End Function

    ''' <summary>
    ''' Returns False only after a successful restart as administrator. Any other outcome, including
    ''' a failed open, returns True.
    ''' </summary>
    Private Function OpenFile() As Boolean

        Dim isAdmin As Boolean = AdminHelper.IsRunAsAdmin()

        ' The prompt is shown only when the file needs administrator rights, this process lacks
        ' them, and /runas was not passed.
        If AdminHelper.IsAdminRequired(Me.FileName) AndAlso Not isAdmin AndAlso Not Me.RequestRunAsAdmin Then
            ' Any answer but No tries the restart. If the user answers No or the restart fails,
            ' the file is still opened without the rights.
            If MsgBox(LocalizationManager.GetString("Administrator privileges are required to edit this configuration file.\r\nWould you like to restart the app with the admin privileges?"), CType((MsgBoxStyle.Question + MsgBoxStyle.YesNo), MsgBoxStyle), Me.InitialText) <> MsgBoxResult.No Then
                ' The restarted process gets the quoted file name plus /runas, so
                ' ReadCommandLineArgs reopens the same file and skips this prompt.
                If AdminHelper.RestartAsAdmin("""" & Me.FileName & """ /runas") Then
                    Application.Exit()
                    Return False
                End If
            End If
        End If

        ' A failed open clears FileName, which also resets the title and the status bar. The grid
        ' is unbound while the table is refilled and then bound afresh: Mono's grid maps its
        ' columns when bound, and its old binding adds rows of its own or hides the last one.
        ' Mono's grid sizes its AllCells and Fill columns only in its layout.
        Me.TableConnections.DataSource = Nothing
        ' A failed open clears FileName, which also resets the title and the status bar.
        If Not ConnectionConfiguration.OpenConfiguration(Me.FileName, Me.ConnectionStrings, Me.ProtectionProviderName) Then Me.FileName = Nothing
        ' A fresh BindingContext discards the currency manager of the previous binding before the
        ' table is bound again.
        Me.TableConnections.BindingContext = New BindingContext()
        Me.TableConnections.DataSource = Me.ConnectionStrings
        Me.TableConnections.PerformLayout()

        ' Assigned after the open so that the combo is rebuilt for the provider just read.
        Me.ProtectionProviderNameAtOpen = Me.ProtectionProviderName

        Return True

    End Function

    ''' <summary>
    ''' Returns True when the caller may discard the table's contents. Unchanged tables pass without
    ''' a prompt, and so does a table whose change check throws a DataException.
    ''' </summary>
    Private Function ConfirmFileClose() As Boolean

        Try
            If Me.ConnectionStrings Is Nothing OrElse Me.ConnectionStrings.GetChanges() Is Nothing Then Return True
        Catch exc As DataException
            Return True
        End Try

        ' OkCancel (1) plus AbortRetryIgnore (2) sums to 3, the YesNoCancel style, so the answers
        ' are Yes, No and Cancel.
        Dim result As MsgBoxResult = _
            MsgBox(LocalizationManager.GetString("Do you want to save the changes?"), CType(MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Question, MsgBoxStyle), Me.InitialText)

        Select Case result
            Case MsgBoxResult.Cancel

                ' Cancel stops the caller. No discards the changes, and Yes saves before going
                ' on (a file never saved through Save As, whose cancel also stops the caller).
                Return False
            Case MsgBoxResult.Yes

                ' A save that fails or a Save As that is cancelled leaves FileName empty for an
                ' unsaved document, and the next check then stops the caller.
                If String.IsNullOrEmpty(Me.FileName) Then Me.SaveAs() Else Me.SaveFile()
                If String.IsNullOrEmpty(Me.FileName) Then Return False

            Case MsgBoxResult.No
            Case Else

        End Select

        Return True

    End Function

    ''' <summary>
    ''' Commits the grid's pending edit, saves with the provider selected in the combo, and rebinds
    ''' the grid to the reloaded table.
    ''' </summary>
    Private Sub SaveFile()

        Try
            With CType(Me.TableConnections.BindingContext(Me.TableConnections.DataSource), CurrencyManager)
                ' A failure to commit the pending edit is ignored, and the save goes on with what
                ' the table holds.
                .EndCurrentEdit()
            End With
        Catch exc As Exception
        End Try

        ' Index 3 stands for the custom provider found at open, so its name comes from
        ' ProtectionProviderNameAtOpen.
        Dim providerName As String = GetProtectionProviderName(Me.ToolStripComboBoxProtection.SelectedIndex, Me.ProtectionProviderNameAtOpen)
        ' Unbound while the save reloads the table (see OpenFile).
        Me.TableConnections.DataSource = Nothing
        ConnectionConfiguration.SaveConfiguration(Me.FileName, Me.ConnectionStrings, providerName)
        Me.TableConnections.BindingContext = New BindingContext()
        Me.TableConnections.DataSource = Me.ConnectionStrings
        ' Only the current provider is updated, not ProtectionProviderNameAtOpen, so the custom
        ' fourth item stays in the combo after saving.
        Me.ProtectionProviderName = providerName

    End Sub

    ''' <summary>
    ''' Opens the wizard on one grid row and writes the result back. Returns False only when the
    ''' dialog is not confirmed with OK.
    ''' </summary>
    Private Overloads Function RunChangeConnectionForm(ByVal rowIndex As Int32) As Boolean

        ' DBNull cells come through as Nothing, so the wizard starts empty for a new row.
        Dim providerName As String = GetCellStringValue(Me.TableConnections.Rows(rowIndex).Cells(Me.ColumnProviderName.Index).Value)
        Dim connectionString As String = GetCellStringValue(Me.TableConnections.Rows(rowIndex).Cells(Me.ColumnConnectionString.Index).Value)
        If Not RunChangeConnectionForm(providerName, connectionString) Then Return False

        Me.TableConnections.Rows(rowIndex).Cells(Me.ColumnProviderName.Index).Value = providerName
        Me.TableConnections.Rows(rowIndex).Cells(Me.ColumnConnectionString.Index).Value = connectionString
        ' A connection set through the wizard is always marked enabled.
        Me.TableConnections.Rows(rowIndex).Cells(Me.ColumnEnable.Index).Value = True

        ' A row still without a name gets one generated from the base "New" by GetNewName.
        If GetCellStringValue(Me.TableConnections.Rows(rowIndex).Cells(Me.ColumnName.Index).Value) Is Nothing Then
            Me.TableConnections.Rows(rowIndex).Cells(Me.ColumnName.Index).Value = _
                ConnectionConfiguration.GetNewName(Me.ConnectionStrings, "Name", "New")
        End If

        ' The grid's placeholder row is committed here, so the wizard result becomes a real table
        ' row.
        If rowIndex = Me.TableConnections.NewRowIndex Then
            With CType(Me.TableConnections.BindingContext(Me.TableConnections.DataSource), CurrencyManager)
                .EndCurrentEdit()
            End With
        End If

        Return True

    End Function

    ''' <summary>
    ''' Shows FormConnect preset with the given provider and connection string. Only on OK are the
    ''' two ByRef arguments replaced with the provider and connection string the dialog ends with.
    ''' </summary>
    Private Overloads Shared Function RunChangeConnectionForm(ByRef providerName As String, ByRef connectionString As String) As Boolean

        Dim connectForm As FormConnect = Nothing

        Try
            connectForm = New FormConnect()
            Dim connectionData As DbConnectionData = connectForm.ConnectionData

            connectionData.Connection.SetConnectionString(providerName, connectionString)

            If connectForm.ShowDialog() <> DialogResult.OK Then Return False

            providerName = connectionData.Connection.DatabaseProvider.ProviderName
            connectionString = connectionData.Connection.DatabaseConnectionString

        Catch exc As ArgumentException
            MsgBox(exc.Message)
        Catch exc As DataException
            MsgBox(exc.Message)
        Finally
            If connectForm IsNot Nothing Then connectForm.Dispose()
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Turns a grid cell value into a string. Nothing and DBNull both become Nothing, and any other
    ''' value goes through CStr.
    ''' </summary>
    Private Shared Function GetCellStringValue(ByVal value As Object) As String

        If value Is Nothing OrElse IsDBNull(value) Then
            Return Nothing
        Else
            Return CStr(value)
        End If

    End Function

    Private Sub TableConnections_CellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs) Handles TableConnections.CellPainting

        If e.RowIndex >= 0 AndAlso e.ColumnIndex = Me.ColumnChange.Index Then

            If e.RowIndex < Me.TableConnections.RowCount - 1 Then
            End If

        End If

    End Sub

    ''' <summary>
    ''' For data rows, the Change and Enabled columns show their column tooltip on every cell. Other
    ''' columns get no tooltip from this handler.
    ''' </summary>
    Private Sub TableConnections_CellToolTipTextNeeded(ByVal sender As Object, ByVal e As DataGridViewCellToolTipTextNeededEventArgs) Handles TableConnections.CellToolTipTextNeeded

        If e.RowIndex >= 0 Then

            Select Case e.ColumnIndex
                Case Me.ColumnChange.Index, Me.ColumnEnable.Index
                    e.ToolTipText = Me.TableConnections.Columns(e.ColumnIndex).ToolTipText
            End Select

        End If

    End Sub

    ''' <summary>
    ''' Each entered data cell goes through EnterCell first, so under Mono a table row exists behind
    ''' the new row before editing starts.
    ''' </summary>
    Private Sub TableConnections_CellEnter(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles TableConnections.CellEnter

        If e.RowIndex >= 0 Then
            Me.EnterCell(e)

            Select Case e.ColumnIndex
                Case Me.ColumnProviderName.Index, Me.ColumnConnectionString.Index

                    If e.RowIndex <> Me.TableConnections.NewRowIndex Then
                        With CType(Me.TableConnections.Rows(e.RowIndex).DataBoundItem, DataRowView)
                            If Not (.IsNew) Then
                            End If
                        End With
                    End If
            End Select

        End If


    End Sub

    ''' <summary>
    ''' Mono's grid enters its new row before a table row stands behind it (Windows adds one first), and its own
    ''' AddNew then fails ("Column 'Name' does not allow nulls"). The row is added here, with the new row hidden
    ''' meanwhile, so that a fresh new row follows it. Mono commits it as soon as another row is entered:
    ''' TableConnections_RowLeave gives its empty cells "" for that, emptied again while it stays current; a
    ''' row left with nothing typed in it is dropped, one left with no name is named as the wizard names it.
    ''' </summary>
    Private Sub EnterCell(ByVal e As DataGridViewCellEventArgs)
        ' The Mono.Runtime type exists only under Mono, so on Windows .NET this method does
        ' nothing.
        If Type.GetType("Mono.Runtime") Is Nothing Then Exit Sub
        Dim row As DataGridViewRow = Me.TableConnections.Rows(e.RowIndex)
        ' The pending new row is being re-entered. Values that RowLeave turned into "" go back to
        ' DBNull while the row is still uncommitted.
        If Me.NewRowView IsNot Nothing AndAlso row.DataBoundItem Is Me.NewRowView Then
            For Each name As String In NewRowColumns
                If Me.NewRowView.IsNew AndAlso "".Equals(Me.NewRowView(name)) Then Me.NewRowView(name) = DBNull.Value
            Next
            Exit Sub
        ElseIf Me.NewRowView IsNot Nothing Then
            ' Another row was entered, so the pending row is settled. This is skipped when the row
            ' has already been cancelled (new and detached).
            If Me.NewRowView.IsNew OrElse Me.NewRowView.Row.RowState <> DataRowState.Detached Then
                ' All three cells "" means nothing was typed, so the row is cancelled if still new
                ' or deleted if already committed.
                If NewRowColumns.All(Function(name) "".Equals(Me.NewRowView(name))) Then
                    If Me.NewRowView.IsNew Then Me.NewRowView.CancelEdit() Else Me.NewRowView.Row.Delete()
                ElseIf "".Equals(Me.NewRowView("Name")) Then
                    Me.NewRowView.Row("Name") = ConnectionConfiguration.GetNewName(Me.ConnectionStrings, "Name", "New")
                End If
            End If
            Me.NewRowView = Nothing
            ' The refill is posted so that it runs after the grid has finished the current cell
            ' change.
            Me.BeginInvoke(New MethodInvoker(AddressOf Me.RefillGrid))
        End If
        ' Only the grid's new row, which has no bound item yet, gets a table row added here.
        If Me.TableConnections.DataSource Is Nothing OrElse row.DataBoundItem IsNot Nothing Then Exit Sub
        Me.TableConnections.AllowUserToAddRows = False
        With CType(Me.TableConnections.BindingContext(Me.TableConnections.DataSource), CurrencyManager)
            .AddNew()
            Me.NewRowView = CType(.Current, DataRowView)
            Me.TableConnections.AllowUserToAddRows = True
            ' AddNew puts the new item at the manager's current position. The same column is
            ' re-entered on that row, which raises CellEnter again and goes through the re-entry
            ' branch above.
            Me.TableConnections.CurrentCell = Me.TableConnections(e.ColumnIndex, .Position)
        End With
    End Sub

    ''' <summary>
    ''' Each row added to the table while the grid is bound posts a refill, which removes extra rows
    ''' that Mono's grid may have added.
    ''' </summary>
    Private Sub ConnectionStrings_RowChanged(ByVal sender As Object, ByVal e As DataRowChangeEventArgs) Handles _ConnectionStrings.RowChanged
        If e.Action = DataRowAction.Add AndAlso Me.TableConnections.DataSource IsNot Nothing Then Me.BeginInvoke(New MethodInvoker(AddressOf Me.RefillGrid))
    End Sub

    ''' <summary>
    ''' Mono's grid keeps rows of its own (no table row behind them) when the row behind its new row is committed
    ''' or dropped: the grid is filled again, on the same cell.
    ''' </summary>
    Private Sub RefillGrid()
        ' Nothing to do when the grid has at most one row more than the view. For example, a 3-row
        ' view with 4 grid rows returns here, but 5 grid rows trigger a refill.
        If Me.TableConnections.Rows.Count <= Me.ConnectionStrings.DefaultView.Count + 1 Then Exit Sub
        Dim newRowView As DataRowView = Me.NewRowView
        Dim cell As Point = Me.TableConnections.CurrentCellAddress
        ' NewRowView is cleared during rebinding, so any CellEnter raised by the rebinding does
        ' not settle the pending row. It is restored afterwards.
        Me.NewRowView = Nothing
        Me.TableConnections.DataSource = Nothing
        Me.TableConnections.BindingContext = New BindingContext()
        Me.TableConnections.DataSource = Me.ConnectionStrings
        Me.NewRowView = newRowView
        ' The previous cell is restored only if its row still exists after the refill.
        If cell.Y >= 0 AndAlso cell.Y < Me.TableConnections.Rows.Count Then Me.TableConnections.CurrentCell = Me.TableConnections(cell.X, cell.Y)
    End Sub

    ''' <summary>
    ''' Runs for every row left. Only a still-uncommitted pending row has its DBNull cells set to
    ''' "".
    ''' </summary>
    Private Sub TableConnections_RowLeave(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles TableConnections.RowLeave
        If Me.NewRowView Is Nothing OrElse Not Me.NewRowView.IsNew Then Exit Sub
        For Each name As String In NewRowColumns
            If IsDBNull(Me.NewRowView(name)) Then Me.NewRowView(name) = ""
        Next
    End Sub

    ''' <summary>
    ''' A click on a data row's Change column opens the connection wizard for that row.
    ''' </summary>
    Private Sub TableConnections_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles TableConnections.CellClick

        If e.RowIndex >= 0 Then

            If e.ColumnIndex = Me.ColumnChange.Index Then
                Me.RunChangeConnectionForm(e.RowIndex)
            End If

        End If

    End Sub

    Private Sub TableConnections_EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs) Handles TableConnections.EditingControlShowing
        Me.UpdateControls()
    End Sub

    Private Sub TableConnections_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles TableConnections.CellEndEdit
        Me.UpdateControls()
    End Sub

    ''' <summary>
    ''' Constraint and non-null failures during a commit are shown in a message box and not thrown.
    ''' Other data errors keep the grid's default handling.
    ''' </summary>
    Private Sub TableConnections_DataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs) Handles TableConnections.DataError
        Select Case e.Context
            Case DataGridViewDataErrorContexts.Commit
                If TypeOf (e.Exception) Is ConstraintException OrElse TypeOf (e.Exception) Is NoNullAllowedException Then
                    MsgBox(e.Exception.Message, MsgBoxStyle.Critical, Me.InitialText)
                    e.ThrowException = False
                End If
        End Select
    End Sub

    ''' <summary>
    ''' A valid, non-DBNull value in a bound column clears any error previously set on that column
    ''' of the row.
    ''' </summary>
    Private Sub TableConnections_CellValidated(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles TableConnections.CellValidated

        Dim cell As DataGridViewCell = CType(sender, DataGridView).Rows(e.RowIndex).Cells(e.ColumnIndex)
        If Not String.IsNullOrEmpty(cell.OwningColumn.DataPropertyName) AndAlso Not IsDBNull(cell.Value) AndAlso cell.OwningRow.DataBoundItem IsNot Nothing Then
            CType(cell.OwningRow.DataBoundItem, DataRowView).Row.SetColumnError(cell.OwningColumn.DataPropertyName, Nothing)
        End If

    End Sub

    Private Sub TableConnections_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TableConnections.SelectionChanged
        Me.UpdateControls()
    End Sub

    ''' <summary>
    ''' A checkbox click is committed at once, and its row edit ended, so Enabled changes without
    ''' leaving the cell. Once a provider or connection string edit is committed, a row that has
    ''' both values but no name gets a generated one (also at CellEndEdit: Mono's grid raises no
    ''' CurrentCellDirtyStateChanged).
    ''' </summary>
    Private Sub TableConnections_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TableConnections.CurrentCellDirtyStateChanged, TableConnections.CellEndEdit

        Dim grid As DataGridView = CType(sender, DataGridView)

        If grid.IsCurrentCellDirty Then
            ' Only check box columns are committed at once. A text edit stays dirty until the cell
            ' is left.
            If TypeOf (grid.Columns(grid.CurrentCell.ColumnIndex)) Is DataGridViewCheckBoxColumn Then
                grid.CommitEdit(DataGridViewDataErrorContexts.Commit)
                Dim rowView As DataRowView = CType(Me.TableConnections.CurrentRow.DataBoundItem, DataRowView)
                If rowView IsNot Nothing Then
                    rowView.Row.EndEdit()
                End If
            End If
        Else
            ' The cell is no longer dirty, so its value has been committed. A row gets a generated
            ' name only when Name is DBNull and both Provider and ConnectionString hold values.
            Select Case grid.CurrentCell.ColumnIndex
                Case Me.ColumnProviderName.Index, Me.ColumnConnectionString.Index
                    If IsDBNull(grid.Item(Me.ColumnName.Index, grid.CurrentCell.RowIndex).Value) _
                        AndAlso Not IsDBNull(grid.Item(Me.ColumnProviderName.Index, grid.CurrentCell.RowIndex).Value) _
                        AndAlso Not IsDBNull(grid.Item(Me.ColumnConnectionString.Index, grid.CurrentCell.RowIndex).Value) _
                    Then
                        Dim connectionTable As DataTable = CType(grid.DataSource, DataTable)
                        grid.Item(Me.ColumnName.Index, grid.CurrentCell.RowIndex).Value = _
                            ConnectionConfiguration.GetNewName(connectionTable, "Name", "New")
                    End If
                Case Else
            End Select

        End If

    End Sub


#Region "File"

    ''' <summary>
    ''' After confirmation, empties the table and forgets the file name.
    ''' </summary>
    Private Sub MenuItemFileNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemFileNew.Click, ButtonFileNew.Click

        If Not Me.ConfirmFileClose Then Exit Sub

        Me.ConnectionStrings.Clear()
        ' Accepting the cleared state leaves no pending changes, so the next ConfirmFileClose
        ' passes without asking.
        Me.ConnectionStrings.AcceptChanges()

        Me.FileName = Nothing
        Me.UpdateControls()

    End Sub

#Region "Open"

    ''' <summary>
    ''' After confirmation, lets the user pick a file and loads it. Cancelling the dialog keeps the
    ''' current file and table.
    ''' </summary>
    Private Sub MenuItemFileOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemFileOpen.Click, ButtonFileOpen.Click

        If Not Me.ConfirmFileClose Then Exit Sub

        If File.Exists(Me.FileName) Then
            Me.OpenFileDialog1.FileName = Me.FileName
            ' Only this second assignment is kept. The dialog shows just the file name, and
            ' InitialDirectory supplies the folder.
            Me.OpenFileDialog1.FileName = Path.GetFileName(Me.FileName)
            Me.OpenFileDialog1.InitialDirectory = Path.GetDirectoryName(Me.FileName)
        ElseIf String.IsNullOrEmpty(Me.OpenFileDialog1.InitialDirectory) Then
            Me.OpenFileDialog1.InitialDirectory = Environment.CurrentDirectory
        End If

        ' About 100 ms after the dialog opens, Home then Shift+End selects the text of the file
        ' name box. The timer stops after its first tick.
        Dim selectTextTimer As System.Windows.Forms.Timer = New System.Windows.Forms.Timer
        selectTextTimer.Interval = 100
        AddHandler selectTextTimer.Tick, Sub(timerSender As Object, timerArgs As EventArgs)
                                             SendKeys.Send("{HOME}+{END}")
                                             selectTextTimer.Stop()
                                         End Sub
        selectTextTimer.Start()

        If Me.OpenFileDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        Me.FileName = Me.OpenFileDialog1.FileName

        Me.OpenFile()
        Me.UpdateControls()

    End Sub

#End Region

    ''' <summary>
    ''' Reloads the current file from disk without ConfirmFileClose, so unsaved edits are replaced.
    ''' </summary>
    Private Sub MenuItemFileReopen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemFileReopen.Click
        Me.OpenFile()
    End Sub


    ''' <summary>
    ''' A document that has never been saved goes through Save As, so the user can pick a file name.
    ''' </summary>
    Private Sub MenuItemFileSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemFileSave.Click, ButtonFileSave.Click

        If String.IsNullOrEmpty(Me.FileName) Then
            Me.SaveAs()
        Else
            Me.SaveFile()
        End If

    End Sub

    Private Sub MenuItemFileSaveAs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemFileSaveAs.Click
        Me.SaveAs()
    End Sub


    ''' <summary>
    ''' The dialog starts on the current file when there is one. Any result other than Cancel takes
    ''' the chosen name and saves to it.
    ''' </summary>
    Private Sub SaveAs()

        If Not String.IsNullOrEmpty(Me.FileName) Then
            Me.SaveFileDialog1.FileName = Me.FileName
            Me.SaveFileDialog1.InitialDirectory = Path.GetDirectoryName(Me.FileName)
        ElseIf String.IsNullOrEmpty(Me.OpenFileDialog1.InitialDirectory) Then
            Me.SaveFileDialog1.InitialDirectory = Environment.CurrentDirectory
        End If

        If Me.SaveFileDialog1.ShowDialog() <> DialogResult.Cancel Then
            Me.FileName = Me.SaveFileDialog1.FileName
            Me.SaveFile()
        End If
    End Sub


    Private Sub MenuItemFileExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemFileExit.Click
        Me.Close()
    End Sub

#End Region

#Region "HelpAbout"

    ''' <summary>
    ''' The About dialog is shown modally and disposed even if showing it throws.
    ''' </summary>
    Private Sub MenuItemHelpAbout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemHelpAbout.Click

        Dim aboutForm As Form = Nothing

        Try
            aboutForm = New FormAbout()
            aboutForm.ShowDialog()
        Finally
            If aboutForm IsNot Nothing Then
                aboutForm.Dispose()
            End If
        End Try

    End Sub


#End Region

#Region "Edit"

    ''' <summary>
    ''' In an active text editor, only the selected text is cut. Otherwise the selected rows are
    ''' copied to the clipboard, then deleted from the table.
    ''' </summary>
    Private Sub MenuItemEditCut_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonEditCut.Click, MenuItemEditCut.Click

        If Me.TableConnections.IsCurrentCellInEditMode AndAlso Me.TableConnections.EditingControl IsNot Nothing Then
            Dim editBox As TextBox = CType(Me.TableConnections.EditingControl, TextBox)
            If editBox IsNot Nothing Then editBox.Cut()
            Exit Sub
        End If

        If Me.TableConnections.SelectedRows.Count <= 0 Then Exit Sub

        ' Rows are copied before they are removed. The placeholder row is never removed, so cell
        ' (0, 0) still exists afterwards. The table row is deleted (Mono's grid would remove a
        ' bound row from itself only).
        FormConnectionManager.CopyToClipboard(Me.TableConnections)
        For Each row As DataGridViewRow In Me.TableConnections.SelectedRows
            If Not row.IsNewRow Then CType(row.DataBoundItem, DataRowView).Delete()
        Next row
        Me.TableConnections.ClearSelection()
        ' The selection moves to the first cell, so a selection remains after the deleted rows are
        ' gone.
        Me.TableConnections(0, 0).Selected = True

    End Sub


    ''' <summary>
    ''' In an active text editor, only the selected text is copied. Otherwise the grid selection is
    ''' copied.
    ''' </summary>
    Private Sub MenuItemEditCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonEditCopy.Click, MenuItemEditCopy.Click

        If Me.TableConnections.IsCurrentCellInEditMode AndAlso Me.TableConnections.EditingControl IsNot Nothing Then
            Dim editBox As TextBox = CType(Me.TableConnections.EditingControl, TextBox)
            If editBox IsNot Nothing Then editBox.Copy()
            Exit Sub
        End If

        FormConnectionManager.CopyToClipboard(Me.TableConnections)

    End Sub


    ''' <summary>
    ''' In an active text editor, the text is pasted into it. Otherwise the clipboard text is pasted
    ''' as tab-separated rows.
    ''' </summary>
    Private Sub MenuItemEditPaste_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonEditPaste.Click, MenuItemEditPaste.Click

        If Me.TableConnections.IsCurrentCellInEditMode AndAlso Me.TableConnections.EditingControl IsNot Nothing Then
            Dim editBox As TextBox = CType(Me.TableConnections.EditingControl, TextBox)
            If editBox IsNot Nothing Then editBox.Paste()
            Exit Sub
        End If

        Me.PasteFromClipboard(Me.TableConnections)

    End Sub

    Private Sub MenuItemSelectAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemSelectAll.Click

        If Me.TableConnections.IsCurrentCellInEditMode AndAlso Me.TableConnections.EditingControl IsNot Nothing Then
            Dim editBox As TextBox = CType(Me.TableConnections.EditingControl, TextBox)
            If editBox IsNot Nothing Then editBox.SelectAll()
            Exit Sub
        End If

        ' Windows' SelectAll selects the rows of this RowHeaderSelect grid, so a copy takes them whole; Mono's selects each cell.
        For Each row As DataGridViewRow In Me.TableConnections.Rows
            row.Selected = True
        Next row

    End Sub


    ''' <summary>
    ''' Whole selected rows are copied as tab-separated text from GetTextForClipboard. A plain cell
    ''' selection uses the grid's own clipboard content. A clipboard that cannot be opened
    ''' (ExternalException) leaves the clipboard unchanged without an error.
    ''' </summary>
    Private Shared Sub CopyToClipboard(ByVal table As DataGridView)

        If table.SelectedCells.Count = 0 Then Exit Sub

        If table.SelectedRows.Count > 0 Then

            Dim clipboardText As String = FormConnectionManager.GetTextForClipboard(table)
            Try
                If Not String.IsNullOrEmpty(clipboardText) Then Clipboard.SetText(clipboardText)
            Catch exc As Runtime.InteropServices.ExternalException
            End Try

        Else
            Dim data As DataObject = table.GetClipboardContent()
            If data IsNot Nothing Then
                Try
                    Clipboard.SetDataObject(data)
                Catch exc As Runtime.InteropServices.ExternalException
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes tab-separated clipboard rows into the grid, starting at the top-left selected cell,
    ''' names every pasted row, and commits the result.
    ''' </summary>
    Private Sub PasteFromClipboard(ByRef table As DataGridView)

        If table.SelectedCells.Count = 0 Then Exit Sub

        Dim columnCount As Int32 = 0
        Dim clipboardData As List(Of List(Of String)) = ParseClipboardText(Clipboard.GetText(), columnCount)
        Dim topLeftCell As DataGridViewCell = GetTopLeftCell(table)
        ' Mono's row header click leaves the current cell where it was: the new row is entered here, so a table row stands behind it (EnterCell).
        If topLeftCell.RowIndex = table.NewRowIndex Then
            table.CurrentCell = topLeftCell
            topLeftCell = table.CurrentCell
        End If

        ' Columns are counted from the top-left cell. With 4 grid columns, pasting 3 columns from
        ' column index 1 gives 1 + 3 = 4 and is allowed, while starting from index 2 gives 5 and
        ' is refused.
        If topLeftCell.ColumnIndex + columnCount > table.Columns.Count Then
            MsgBox(LocalizationManager.GetString("Pasted data have more columns that required"), MsgBoxStyle.Critical, Me.InitialText)
            Exit Sub
        End If

        Dim manager As CurrencyManager = CType(table.BindingContext(table.DataSource), CurrencyManager)

        Dim connectionTable As DataTable = CType(table.DataSource, DataTable)
        ' BeginLoadData suspends constraint checks and index updates until EndLoadData, so rows
        ' can be incomplete while they are written cell by cell.
        connectionTable.BeginLoadData()
        ' Raised while the paste runs and lowered at the end.
        Me.DoNotShowConnectionWizard = True

        For i As Int32 = 0 To clipboardData.Count - 1
            ' The grid row after the table's rows is the new-row placeholder (Mono's grid adds a blank
            ' row after it when a new row is committed). When several rows are pasted, a real
            ' row is added before writing into it. A single pasted row is committed by
            ' EndCurrentEdit further down.
            If topLeftCell.RowIndex + i = manager.Count AndAlso clipboardData.Count > 1 Then
                manager.AddNew()
            End If

            For j As Int32 = 0 To clipboardData(i).Count - 1
                table(topLeftCell.ColumnIndex + j, topLeftCell.RowIndex + i).Value = clipboardData(i)(j)
            Next
            ' Each pasted row gets a name from GetNewName: "New" as the base when the name is
            ' empty, otherwise the pasted name. The name is read from the row's data, as Mono's
            ' grid gives no cell values for the new row.
            Dim rowView As DataRowView = CType(table.Rows(topLeftCell.RowIndex + i).DataBoundItem, DataRowView)
            ' GetNewName is called even for a pasted name, so a name already in the table can be
            ' replaced by a generated one.
            If IsDBNull(rowView("Name")) Then
                table(Me.ColumnName.Index, topLeftCell.RowIndex + i).Value = _
                    ConnectionConfiguration.GetNewName(connectionTable, "Name", "New")
            Else
                table(Me.ColumnName.Index, topLeftCell.RowIndex + i).Value = _
                    ConnectionConfiguration.GetNewName(connectionTable, "Name", CStr(rowView("Name")))
            End If
        Next

        Try
            ' Constraint violations in the pasted rows surface here as a DataException and are
            ' shown to the user.
            connectionTable.EndLoadData()
        Catch exc As DataException
            MsgBox(exc.Message, MsgBoxStyle.Critical, Me.InitialText)
        End Try

        If clipboardData.Count = 1 Then
            Try
                manager.EndCurrentEdit()
            Catch exc As DataException
                MsgBox(exc.Message, MsgBoxStyle.Critical, Me.InitialText)
            End Try
        End If

        Me.DoNotShowConnectionWizard = False

    End Sub
    ''' <summary>
    ''' Takes the smallest row index and the smallest column index separately. Selected cells at
    ''' (row 2, col 1) and (row 0, col 3) give the cell at row 0, col 1, which need not be selected
    ''' itself. Returns Nothing when nothing is selected.
    ''' </summary>
    Private Shared Function GetTopLeftCell(ByVal table As DataGridView) As DataGridViewCell

        If table.SelectedCells.Count = 0 Then Return Nothing

        Dim rowIndex As Int32 = table.Rows.Count - 1
        Dim columnIndex As Int32 = table.Columns.Count - 1

        For Each cell As DataGridViewCell In table.SelectedCells
            If cell.RowIndex < rowIndex Then rowIndex = cell.RowIndex
            If cell.ColumnIndex < columnIndex Then columnIndex = cell.ColumnIndex
        Next cell

        Return table.Rows(rowIndex).Cells(columnIndex)

    End Function

    ''' <summary>
    ''' Splits text into rows on CR and LF, dropping empty entries, so blank lines vanish and CRLF
    ''' counts as one break. Each row is split on tabs. For example, "a\tb\r\nc\r\n" gives [[a, b],
    ''' [c]]. columnCount is raised to the widest row and never lowered, so callers pass 0.
    ''' </summary>
    Friend Shared Function ParseClipboardText(ByVal clipboardText As String, ByRef columnCount As Int32) As List(Of List(Of String))
        Dim byrows As List(Of List(Of String)) = New List(Of List(Of String))()
        Dim rows() As String = clipboardText.Split(New Char() {ControlChars.Lf, ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries)

        For i As Int32 = 0 To rows.Length - 1
            byrows.Add(New List(Of String))
            Dim cols() As String = rows(i).Split(New Char() {ControlChars.Tab})
            If columnCount < cols.Length Then columnCount = cols.Length
            For j As Int32 = 0 To cols.Length - 1
                byrows(i).Add(cols(j))
            Next j
        Next i

        Return byrows

    End Function

    ''' <summary>
    ''' Builds tab-separated lines from the selected rows, one line per row, using only columns of
    ''' the four built-in types. The exact type names are compared, so subclasses of those column
    ''' types are left out.
    ''' </summary>
    Friend Shared Function GetTextForClipboard(ByVal table As DataGridView) As String

        Dim builder As New StringBuilder()

        Dim textColumns As New List(Of Int32)
        For Each column As DataGridViewColumn In table.Columns
            Select Case column.GetType().ToString()
                Case "System.Windows.Forms.DataGridViewCheckBoxColumn", _
                     "System.Windows.Forms.DataGridViewComboBoxColumn", _
                     "System.Windows.Forms.DataGridViewLinkColumn", _
                     "System.Windows.Forms.DataGridViewTextBoxColumn"
                    textColumns.Add(column.Index)
            End Select
        Next column

        ' SelectedRows is walked from its last entry to its first, and the placeholder new row is
        ' skipped.
        For i As Int32 = table.SelectedRows.Count - 1 To 0 Step -1
            Dim row As DataGridViewRow = table.SelectedRows(i)
            If row.IsNewRow Then Continue For
            For j As Int32 = 0 To textColumns.Count - 2
                ' A Nothing value appends no text, which leaves an empty field between the tabs.
                builder.Append(row.Cells(textColumns(j)).Value)
                builder.Append(ControlChars.Tab)
            Next j
            builder.Append(row.Cells(textColumns(textColumns.Count - 1)).Value)
            builder.AppendLine()

        Next i

        Return builder.ToString()

    End Function

#End Region


#Region "Language"

    ''' <summary>
    ''' Each language item stores its culture in the registry, then reloads the help, the strings
    ''' and the menu check marks.
    ''' </summary>
    Private Sub MenuItemLanguageEnglish_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemLanguageEnglish.Click
        FormConnectionManager.DisplayLanguage = "en-US"
        Me.LoadLanguage()
    End Sub

    Private Sub MenuItemLanguageFrench_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemLanguageFrench.Click
        FormConnectionManager.DisplayLanguage = "fr-FR"
        Me.LoadLanguage()
    End Sub

    Private Sub MenuItemLanguageItalian_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemLanguageItalian.Click
        FormConnectionManager.DisplayLanguage = "it-IT"
        Me.LoadLanguage()
    End Sub

    Private Sub MenuItemLanguageRussian_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemLanguageRussian.Click
        FormConnectionManager.DisplayLanguage = "ru-RU"
        Me.LoadLanguage()
    End Sub

#End Region

#Region "FormHelp"

    ''' <summary>
    ''' The menu, the title-bar help button and F1 all open the same help topic.
    ''' </summary>
    Private Sub MenuItemHelpContents_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemHelpContents.Click
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, "1200")
    End Sub


    Private Sub Form_HelpButtonClicked(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.HelpButtonClicked
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, "1200")
        ' Cancelling stops the form from entering its context-help mode after the help opens.
        e.Cancel = True
    End Sub


    Private Sub Form_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, "1200")
        ' Handled stops the help request from going further.
        hlpevent.Handled = True
    End Sub


#End Region


    ''' <summary>
    ''' The Enabled column's cell. Copied to the clipboard it gives True or False, and a click on it
    ''' is committed at once, as with Windows' check box cell; Mono's gives empty text for a value
    ''' that is not a string, and its grid leaves the click uncommitted until the cell is left.
    ''' </summary>
    Private Class CheckBoxCell
        Inherits DataGridViewCheckBoxCell

        ''' <summary>
        ''' For clipboard content only, the base formatted value is converted with CStr, so a
        ''' checked cell copies as "True" and an unchecked one as "False". Other contexts get the
        ''' base value unchanged.
        ''' </summary>
        Protected Overrides Function GetFormattedValue(ByVal value As Object, ByVal rowIndex As Int32, ByRef cellStyle As DataGridViewCellStyle, _
            ByVal valueTypeConverter As System.ComponentModel.TypeConverter, ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, _
            ByVal context As DataGridViewDataErrorContexts) As Object

            Dim formattedValue As Object = MyBase.GetFormattedValue(value, rowIndex, cellStyle, valueTypeConverter, formattedValueTypeConverter, context)
            If (context And DataGridViewDataErrorContexts.ClipboardContent) <> 0 Then Return CStr(formattedValue)
            Return formattedValue
        End Function

        ' Mono's grid raises no CurrentCellDirtyStateChanged, so a click is committed here, as the form's
        ' handler commits it on Windows.
        Protected Overrides Sub OnContentClick(ByVal e As DataGridViewCellEventArgs)
            MyBase.OnContentClick(e)
            Me.DataGridView.CommitEdit(DataGridViewDataErrorContexts.Commit)
            Dim rowView As DataRowView = CType(Me.DataGridView.CurrentRow.DataBoundItem, DataRowView)
            If rowView IsNot Nothing Then
                rowView.Row.EndEdit()
            End If
        End Sub
    End Class

End Class
