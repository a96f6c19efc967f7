' Drives a wizard page that lets the user install or remove the SaveToDB framework on the
' connected database. Reload binds the object grid and language combo once, then refreshes the
' framework object list from file and database. It enables only the actions whose script exists
' for the server type and chosen language, and preselects remove when any framework object is
' already found. Confirm, called on Next, runs UpdateSQL to put the chosen script and a
' confirmation message into ConnectionData, and lets the wizard go on only when a script was set.
' Reload must run before Confirm, since only Reload gives the language combo its values.
Imports Galtario.Core
Imports System.ComponentModel
Imports System.Globalization

Public Class PageFramework

    ''' <summary>
    ''' Resizes  the form according to the visible fields of this page.
    ''' </summary>
    Friend Overrides Sub AutoResize()
        FormService.ResizeFormByDataGridView(ParentForm, TableFrameworkObjects)
    End Sub

    ''' <summary>
    ''' When user clicks Next button this method validates and save
    ''' the settings on the page method the settings on the object, 
    ''' the method should return false is validation fails.
    ''' </summary>
    ''' <returns>False if vaidation fails, othwise true</returns>
    Friend Overrides Function Confirm() As Boolean
        UpdateSQL()

        ' An empty SQL means the chosen action has no script for this server and language, so the
        ' page blocks the Next step.
        Return Not String.IsNullOrEmpty(ConnectionData.SQL)
    End Function

    Friend Overrides Sub Reload()
        ' The grid has no data source only on the first call, so the bindings and the language
        ' list are built once; later calls just clear the object list before refilling it.
        If TableFrameworkObjects.DataSource Is Nothing Then

            ' Keeps the grid to its predefined columns instead of adding one per DbSheetConfig
            ' property.
            TableFrameworkObjects.AutoGenerateColumns = False
            TableFrameworkObjects.DataSource = SheetObjectInfoList
            ComboBoxFrameworkLanguage.DataSource = LanguageList
            ComboBoxFrameworkLanguage.DisplayMember = "DisplayName"
            ' SelectedValue is therefore a two-letter code such as "en", which the script loaders
            ' below take as the language.
            ComboBoxFrameworkLanguage.ValueMember = "TwoLetterISOLanguageName"

            ' find all the languages we have SaveToDB framework for and add them to the list
            Dim englishFound As Boolean = False
            For Each culture As CultureInfo In LocalizationManager.InstalledCultures()
                ' A culture is offered only if an install script exists for it on this server
                ' type.
                If Not String.IsNullOrEmpty(ManageFramework.LoadFrameworkInstallSQL(ConnectionData.Connection.Provider.Server, culture.TwoLetterISOLanguageName)) Then
                    LanguageList.Add(culture)

                    If (String.Equals(culture.TwoLetterISOLanguageName, "en", StringComparison.OrdinalIgnoreCase)) Then
                        englishFound = True
                    End If
                End If
            Next

            ' English is always offered and, when added here, is placed first in the list.
            If Not englishFound Then
                LanguageList.Insert(0, New CultureInfo("en-Us"))
            End If

        Else
            SheetObjectInfoList.Clear()
        End If

        ' The list is refilled from the framework definition file for this server type, then
        ' updated from the connected database; the Found flag read below decides the default
        ' action.
        ManageFramework.LoadFrameworkObjectsFromFile(ConnectionData.Connection.Provider.Server, SheetObjectInfoList)
        ManageFramework.UpdateObjectInfoFromDatabase(ConnectionData.Connection, SheetObjectInfoList)

        Dim anyObjectFound As Boolean = False
        For Each element As DbSheetConfig In SheetObjectInfoList
            If element.Found Then
                anyObjectFound = True
                Exit For
            End If
        Next

        Dim cultureName As String = ComboBoxFrameworkLanguage.SelectedValue.ToString()

        RadioButtonInstallFramework6.Enabled = Not String.IsNullOrEmpty(ManageFramework.LoadFrameworkInstallSQL(ConnectionData.Connection.Provider.Server, cultureName))
        RadioButtonInstallFramework4.Enabled = Not String.IsNullOrEmpty(ManageFramework.LoadFramework4InstallSQL(ConnectionData.Connection.Provider.Server, cultureName))
        RadioButtonRemoveFramework.Enabled = Not String.IsNullOrEmpty(ManageFramework.LoadFrameworkRemoveSQL(ConnectionData.Connection.Provider.Server, cultureName))

        ' For example, a database with no framework objects and an install script preselects
        ' install; one with a found object and a remove script preselects remove; otherwise
        ' install is checked even when it is disabled.
        If Not anyObjectFound AndAlso RadioButtonInstallFramework6.Enabled Then
            RadioButtonInstallFramework6.Checked = True
        ElseIf anyObjectFound AndAlso RadioButtonRemoveFramework.Enabled Then
            RadioButtonRemoveFramework.Checked = True
        Else
            RadioButtonInstallFramework6.Checked = True
        End If

        ' The page counts as complete when at least one action has a script for the chosen
        ' language.
        StepComplete = RadioButtonInstallFramework6.Enabled OrElse RadioButtonInstallFramework4.Enabled OrElse RadioButtonRemoveFramework.Enabled
    End Sub

    Friend ReadOnly Property SheetObjectInfoList() As BindingList(Of DbSheetConfig) = New BindingList(Of DbSheetConfig)
    Friend ReadOnly Property LanguageList() As BindingList(Of CultureInfo) = New BindingList(Of CultureInfo)

    Private Sub UpdateSQL()
        ' name of the database to be used in message box
        Dim databaseName As String
        ' For example, with no Database name but a FileName set, the message names the file; the
        ' server name is the last fallback.
        If Not String.IsNullOrEmpty(ConnectionData.Connection.Database) Then
            databaseName = ConnectionData.Connection.Database
        ElseIf Not String.IsNullOrEmpty(ConnectionData.Connection.FileName) Then
            databaseName = ConnectionData.Connection.FileName
        Else
            databaseName = ConnectionData.Connection.Server
        End If

        Dim cultureName As String = ComboBoxFrameworkLanguage.SelectedValue.ToString()

        ' Only the checked option writes the SQL and the message; with none checked,
        ' ConnectionData keeps its earlier values.
        If RadioButtonInstallFramework6.Checked Then
            ConnectionData.SQL = ManageFramework.LoadFrameworkInstallSQL(ConnectionData.Connection.Provider.Server, cultureName)
            ConnectionData.ScriptExecuteConfirmMessage = LocalizationManager.GetString("Are you sure you want to install SaveToDB Framework to {0}?", databaseName)
        ElseIf RadioButtonInstallFramework4.Checked Then
            ConnectionData.SQL = ManageFramework.LoadFramework4InstallSQL(ConnectionData.Connection.Provider.Server, cultureName)
            ConnectionData.ScriptExecuteConfirmMessage = LocalizationManager.GetString("Are you sure you want to install SaveToDB Framework to {0}?", databaseName)
        ElseIf RadioButtonRemoveFramework.Checked Then
            ConnectionData.SQL = ManageFramework.LoadFrameworkRemoveSQL(ConnectionData.Connection.Provider.Server, cultureName)
            ConnectionData.ScriptExecuteConfirmMessage = LocalizationManager.GetString("Are you sure you want to remove SaveToDB Framework from {0}?", databaseName)
        End If
    End Sub
End Class
