' Wizard page where the user picks a script language and chooses to install or remove a database
' framework, and which then turns that choice into an SQL script. Reload fills the language list
' only on first use, loads the framework objects from file, checks them against the connected
' database, then enables and preselects the install or remove option. Confirm calls UpdateSQL,
' which writes the script and a confirmation message into ConnectionData. The page advances only
' when a script was produced. The two bound lists must be filled before the combo box's
' SelectedValue is read.
Imports Galtario.Data.ConnectionWizard.PageFramework
Imports System.ComponentModel
Imports System.Globalization

''' <summary>
''' Wizard page type that handles framework install/remove
''' </summary>
Public Class PageFramework
    Inherits PageBase

    Public Sub New()
        InitializeComponent()
    End Sub

    Friend Overrides Sub AutoResize()
        Forms.FormService.ResizeFormByDataGridView(Me.ParentForm, TableFrameworkObjects)
    End Sub

    ''' <summary>
    ''' Method is called when a user clicks the next/finish button
    ''' </summary>
    ''' <remarks></remarks>
    Friend Overrides Function Confirm() As Boolean

        UpdateSQL()
        ' Returns False when the chosen action has no script for this server and language, which
        ' keeps the wizard on this page.
        Return Not String.IsNullOrEmpty(ConnectionData.SQL)

    End Function

    Friend Overrides Sub Reload()

        'initial creation - add binding list
        If TableFrameworkObjects.DataSource Is Nothing Then

            ' Turning off column generation limits the grid to the columns defined in the
            ' designer.
            TableFrameworkObjects.AutoGenerateColumns = False
            TableFrameworkObjects.DataSource = SheetObjectInfoList

            'set up language info
            ComboBoxFrameworkLanguage.DataSource = LanguageList
            ComboBoxFrameworkLanguage.DisplayMember = "DisplayName"
            ComboBoxFrameworkLanguage.ValueMember = "TwoLetterISOLanguageName"

            Dim EnglishAdded As Boolean = False
            For Each LocalCulture As CultureInfo In Globalization.LocalizationManager.InstalledCultures
                ' A culture is offered only if an install script exists for it on the current
                ' server type.
                If Not String.IsNullOrEmpty(ManageFramework.LoadFrameworkInstallSQL(ConnectionData.Connection.Provider.Server, LocalCulture.TwoLetterISOLanguageName)) Then
                    LanguageList.Add(LocalCulture)
                    If String.Equals(LocalCulture.TwoLetterISOLanguageName, "en", StringComparison.OrdinalIgnoreCase) Then EnglishAdded = True
                End If
            Next
            ' English is added at the front when no English script was found, so the language list
            ' is never empty.
            If EnglishAdded = False Then LanguageList.Insert(0, New CultureInfo("en-Us"))

        Else

            'clear list - this will make it so the grayed out lines don't show up anymore
            SheetObjectInfoList.Clear()

        End If

        'parse initial SQL
        ManageFramework.LoadFrameworkObjectsFromFile(ConnectionData.Connection.Provider.Server, SheetObjectInfoList)
        ' The Found flags read below come from these two calls on the freshly cleared list.
        ManageFramework.UpdateObjectInfoFromDatabase(ConnectionData.Connection, SheetObjectInfoList)

        'turn on/off UI based on language choice
        Dim IsInstalled As Boolean = False
        ' A single found object is enough to treat the framework as installed.
        For Each ObjInfo As DbSheetConfig In SheetObjectInfoList
            If ObjInfo.Found Then
                IsInstalled = True
                Exit For
            End If
        Next
        Dim LanguageCode As String = ComboBoxFrameworkLanguage.SelectedValue.ToString
        RadioButtonInstallFramework.Enabled = Not String.IsNullOrEmpty(ManageFramework.LoadFrameworkInstallSQL(ConnectionData.Connection.Provider.Server, LanguageCode))
        RadioButtonRemoveFramework.Enabled = Not String.IsNullOrEmpty(ManageFramework.LoadFrameworkRemoveSQL(ConnectionData.Connection.Provider.Server, LanguageCode))
        ' If the framework is installed but no remove script exists, the last branch checks
        ' Install, even when Install is disabled.
        If IsInstalled = False AndAlso RadioButtonInstallFramework.Enabled = True Then
            RadioButtonInstallFramework.Checked = True
        ElseIf IsInstalled = True AndAlso RadioButtonRemoveFramework.Enabled = True Then
            RadioButtonRemoveFramework.Checked = True
        Else
            RadioButtonInstallFramework.Checked = True
        End If
        ' The step can finish when at least one action has a script.
        Me.StepComplete = RadioButtonInstallFramework.Enabled OrElse RadioButtonRemoveFramework.Enabled

    End Sub
    
    Friend ReadOnly Property SheetObjectInfoList As BindingList(Of DbSheetConfig) = New BindingList(Of DbSheetConfig)

    Friend ReadOnly Property LanguageList As BindingList(Of CultureInfo) = New BindingList(Of CultureInfo)()

    Private Sub UpdateSQL()

        Dim DatabaseName As String
        ' Picks the name shown in the confirmation message, in this order: database name, then
        ' file name, then server.
        If Not String.IsNullOrEmpty(ConnectionData.Connection.Database) Then
            DatabaseName = ConnectionData.Connection.Database
        ElseIf Not String.IsNullOrEmpty(ConnectionData.Connection.FileName) Then
            DatabaseName = ConnectionData.Connection.FileName
        Else
            DatabaseName = ConnectionData.Connection.Server
        End If

        Dim LanguageCode As String = ComboBoxFrameworkLanguage.SelectedValue.ToString

        ' If neither option is checked, SQL and the message keep their earlier values.
        If RadioButtonInstallFramework.Checked Then
            ConnectionData.SQL = ManageFramework.LoadFrameworkInstallSQL(ConnectionData.Connection.Provider.Server, LanguageCode)
            ConnectionData.ScriptExecuteConfirmMessage = Globalization.LocalizationManager.GetString("Are you sure you want to install SaveToDB Framework to {0}?", DatabaseName)
        ElseIf RadioButtonRemoveFramework.Checked Then
            ConnectionData.SQL = ManageFramework.LoadFrameworkRemoveSQL(ConnectionData.Connection.Provider.Server, LanguageCode)
            ConnectionData.ScriptExecuteConfirmMessage = Globalization.LocalizationManager.GetString("Are you sure you want to remove SaveToDB Framework from {0}?", DatabaseName)
        End If

    End Sub

End Class
