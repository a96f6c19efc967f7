' Loads the connection strings of a chosen config file into a DataTable for editing and writes the
' edited table back. Enabled entries live in the standard connectionStrings section and disabled
' ones in a disabledConnectionStrings section of the same type, and a row's Enabled column decides
' which section it belongs to. OpenConfiguration fills the table and calls AcceptChanges.
' SaveConfiguration relies on that: it compares each row's original and current values and its
' RowState to update, move, delete or add entries, then reloads the table from the file. The
' protection provider name is passed by reference between the two, so a protected file is
' protected again when saved.
Imports System.Collections.Generic
Imports System.Configuration
Imports System.Data

Public NotInheritable Class ConnectionConfiguration
    Private Sub New()
    End Sub
    Private Const ConnectionStringsSectionName As String = "connectionStrings"
    Private Const DisableConnectionStringsSectionName As String = "disabledConnectionStrings"
    ''' <summary>
    ''' Provider names as registered in configProtectedData. Only the user-level one is added to the
    ''' file, by AddUserProtectProvider, before it is used.
    ''' </summary>
    Friend Const DataProtectionConfigurationProvider As String = "DataProtectionConfigurationProvider"
    Friend Const UserProtectionConfigurationProvider As String = "UserDataProtectionConfigurationProvider"
    Friend Shared Property AppTitle As String = "gConnectionManager"

    ''' <summary>
    ''' Returns True when the table holds the file's entries, or when fileName is empty and the
    ''' table is left empty. Returns False after showing a message when the file can't be read. On
    ''' an empty name, protectionProviderName keeps the value the caller passed.
    ''' </summary>
    Friend Shared Function OpenConfiguration(fileName As String, dt As DataTable, ByRef protectionProviderName As String) As Boolean
        ' The table is cleared first, so a failed open leaves it empty rather than holding the
        ' previous file's rows.
        InitializeTable(dt)
        If String.IsNullOrEmpty(fileName) Then
            Return True
        End If
        ' Reset so that AddConnections records the provider of the first protected section it
        ' meets.
        protectionProviderName = Nothing
        Try
            Dim fileMap = New System.Configuration.ExeConfigurationFileMap()
            fileMap.ExeConfigFilename = fileName
            Dim config = ConfigurationManager.OpenMappedExeConfiguration(fileMap, ConfigurationUserLevel.None)

            Dim mainSection As ConnectionStringsSection
            ' Reading ConnectionStrings decrypts the section. A ConfigurationErrorsException here
            ' is taken to mean the section is protected with keys this machine or user cannot use.
            Try
                mainSection = config.ConnectionStrings
            Catch ex As ConfigurationErrorsException
                MsgBox(LocalizationManager.GetString("The file is encrypted.\r\nIt can't be opened on this machine or under this user account."), MsgBoxStyle.Exclamation, AppTitle)
                Return False
            End Try

            Dim disabledSection = FindDisableConnectionStringsSection(config, DisableConnectionStringsSectionName)

            ' Enabled rows are added before disabled ones, so a protected main section sets the
            ' provider name ahead of the disabled section.
            AddConnections(dt, mainSection, True, protectionProviderName)
            AddConnections(dt, disabledSection, False, protectionProviderName)
            ' Marks every loaded row Unchanged and stores its values as Original.
            ' SaveConfiguration needs these to find each row's entry in the file by the name and
            ' section it was loaded with.
            dt.AcceptChanges()
            Return True
        Catch ex As ConfigurationErrorsException
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, AppTitle)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Rewrites the file in place from the table's changes, keeping the entries the table doesn't
    ''' know. Every outcome, including an exception, ends by reloading the table with
    ''' OpenConfiguration.
    ''' </summary>
    Friend Shared Sub SaveConfiguration(fileName As String, dt As DataTable, ByRef protectionProviderName As String)
        If String.IsNullOrEmpty(fileName) Then
            Return
        End If

        ' Keys are the section and name a row had when it was loaded, such as
        ' "connectionStrings+Main", so renamed or moved rows still match their old entry. Added
        ' rows have no Original version and are left out here; the add loop below writes them.
        Dim deletedRows As New Dictionary(Of String, DataRow)()
        For Each row As DataRow In dt.Rows

            Select Case row.RowState
                Case DataRowState.Unchanged, DataRowState.Deleted, DataRowState.Modified

                    deletedRows(If(CBool(row("Enabled", DataRowVersion.Original)), _
                        ConnectionStringsSectionName, DisableConnectionStringsSectionName) & _
                        "+" & row("Name", DataRowVersion.Original).ToString()) = row

            End Select
        Next
        Try
            Dim fileMap = New System.Configuration.ExeConfigurationFileMap()
            fileMap.ExeConfigFilename = fileName

            Dim config = ConfigurationManager.OpenMappedExeConfiguration(fileMap, ConfigurationUserLevel.None)

            ' Only the user-level provider needs registering in the file. Empty, machine-level or
            ' other names go straight to ProtectSection later.
            If String.IsNullOrEmpty(protectionProviderName) Then
            ElseIf String.Equals(protectionProviderName, DataProtectionConfigurationProvider) Then
            ElseIf String.Equals(protectionProviderName, UserProtectionConfigurationProvider) Then
                AddUserProtectProvider(config)
            Else
            End If

            ' If the main section can't be read, it is removed and fetched again, so the save can
            ' go on without its unreadable contents.
            Dim mainSection As ConnectionStringsSection = Nothing
            Try
                mainSection = config.ConnectionStrings
            Catch ex As ConfigurationException
                config.Sections.Remove(ConnectionStringsSectionName)
                mainSection = config.ConnectionStrings
            End Try
            Dim disabledSection = FindDisableConnectionStringsSection(config, DisableConnectionStringsSectionName)
            ' The disabled section is created when missing so that disabled rows have a place to
            ' go. It is dropped again before saving if it ends up empty.
            If disabledSection Is Nothing Then
                disabledSection = New ConnectionStringsSection()
                config.Sections.Add(DisableConnectionStringsSectionName, disabledSection)
            End If
            ' Holds the section+name keys already written, compared case-insensitively, so that
            ' the add loop doesn't write them a second time.
            Dim processedNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

            For Each section In {mainSection, disabledSection}
                Dim sectionName = section.SectionInformation.SectionName
                ' A provider name encrypts both sections on save. With no name, any existing
                ' protection is removed and the sections are written as plain text.
                If Not String.IsNullOrEmpty(protectionProviderName) Then
                    section.SectionInformation.ProtectSection(protectionProviderName)
                ElseIf section.SectionInformation.IsProtected Then
                    section.SectionInformation.UnprotectSection()
                End If

                ' Walks backward because RemoveAt shifts later indexes; a forward walk would skip
                ' the entry after each removal.
                For k As Integer = section.ConnectionStrings.Count - 1 To 0 Step -1
                    Dim connection = section.ConnectionStrings(k)
                    ' Save only the connection strings from this config file (Mono leaves Source
                    ' empty; IsPresent tells the file's own entries from inherited ones)
                    If String.IsNullOrEmpty(connection.ElementInformation.Source) AndAlso Not connection.ElementInformation.IsPresent Then
                        Continue For
                    End If
                    ' Mono writes a section's entries only if one of them was set, else the section leaves
                    ' the file: each entry of the file is set to itself.
                    connection.Name = connection.Name
                    Dim row As DataRow = Nothing
                    ' Entries that no row was loaded from stay as they are and are marked done.
                    If Not (deletedRows.TryGetValue(sectionName & "+" & connection.Name, row)) Then
                        processedNames.Add(sectionName & "+" & connection.Name)
                    ElseIf row.RowState = DataRowState.Deleted Then
                        section.ConnectionStrings.RemoveAt(k)
                    ElseIf Not String.Equals(If(CBool(row("Enabled", DataRowVersion.Current)), _
                    ConnectionStringsSectionName, DisableConnectionStringsSectionName), _
                    sectionName, StringComparison.OrdinalIgnoreCase) Then
                        ' The row's Enabled flag now points to the other section, so the entry is
                        ' removed here and the add loop recreates it there. For example, a loaded
                        ' row Main switched to disabled matches connectionStrings+Main and is
                        ' removed from the main section. Because disabledConnectionStrings+Main is
                        ' not yet processed, it is then added to the disabled section.
                        section.ConnectionStrings.RemoveAt(k)
                    ElseIf row.RowState = DataRowState.Modified Then
                        ' An edited row updates its entry in place, so the entry keeps its
                        ' position in the file. A value the configuration rejects is reported and
                        ' the loop goes on.
                        Try
                            connection.Name = CStr(row("Name"))
                            connection.ProviderName = CStr(row("ProviderName"))
                            connection.ConnectionString = CStr(row("ConnectionString"))
                            processedNames.Add(sectionName & "+" & connection.Name)
                        Catch ex As ConfigurationErrorsException
                            MsgBox(ex.Message)
                        End Try
                    Else
                        processedNames.Add(sectionName & "+" & connection.Name)
                    End If
                Next
            Next

            ' Adds every row whose section+name was not written above: new rows, rows moved
            ' between sections, and rows whose edit was rejected. Each key is marked after its row
            ' is added, so two rows with the same name in one section produce a single entry.
            For Each row As DataRow In dt.Rows
                If row.RowState = DataRowState.Deleted Then
                    Continue For
                End If
                Dim section = If(CBool(row("Enabled")), mainSection, disabledSection)
                If Not processedNames.Contains(section.SectionInformation.SectionName & _
                    "+" & CStr(row("Name"))) AndAlso row.RowState <> DataRowState.Deleted Then
                    Dim newConnection = New ConnectionStringSettings(CStr(row("Name")), CStr(row("ConnectionString")), CStr(row("ProviderName")))
                    section.ConnectionStrings.Add(newConnection)
                    processedNames.Add(section.SectionInformation.SectionName & "+" & newConnection.Name)
                End If
            Next
            ' An empty disabled section is removed so that the file carries no empty
            ' disabledConnectionStrings element.
            If disabledSection.ConnectionStrings.Count = 0 Then
                config.Sections.Remove(DisableConnectionStringsSectionName)
            End If
            config.Save()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try
        ' Reloading resets RowStates and IDs and shows the file as it now stands, whether or not
        ' the save succeeded.
        OpenConfiguration(fileName, dt, protectionProviderName)
    End Sub
    ''' <summary>
    ''' Registers the user-scoped DPAPI provider under UserDataProtectionConfigurationProvider in
    ''' the file's configProtectedData section. Setting useMachineProtection to false ties
    ''' encryption to the current user account. Any existing entry of that name is removed first so
    ''' that Add doesn't clash with it. A ConfigurationErrorsException leaves the file without the
    ''' provider.
    ''' </summary>
    Friend Shared Sub AddUserProtectProvider(config As System.Configuration.Configuration)
        Try
            Dim configProtectedData = CType(config.GetSection("configProtectedData"), ProtectedConfigurationSection)
            Dim provider = New ProviderSettings(UserProtectionConfigurationProvider, "System.Configuration.DpapiProtectedConfigurationProvider")
            provider.Parameters("description") = "Uses CryptProtectData and CryptUnProtectData Windows APIs to encrypt and decrypt"
            provider.Parameters("useMachineProtection") = "false"
            provider.Parameters("keyEntropy") = ""
            configProtectedData.Providers.Remove(UserProtectionConfigurationProvider)
            configProtectedData.Providers.Add(provider)
        Catch ex As ConfigurationErrorsException
        End Try
    End Sub

    ''' <summary>
    ''' Returns the section only when it reads cleanly and is a ConnectionStringsSection. An
    ''' unreadable section is removed from the configuration and Nothing is returned, so a later
    ''' save creates it afresh.
    ''' </summary>
    Private Shared Function FindDisableConnectionStringsSection(config As System.Configuration.Configuration, sectionName As String) As ConnectionStringsSection
        Dim obj As Object
        Try
            obj = config.GetSection(sectionName)
        Catch ex As ConfigurationErrorsException
            config.Sections.Remove(sectionName)
            Return Nothing
        End Try
        If (obj IsNot Nothing) AndAlso TypeOf obj Is ConnectionStringsSection Then
            Return CType(obj, ConnectionStringsSection)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Appends one row for each entry declared in this file, skipping entries that have no Source
    ''' and are not present, as the save loop does. Rows that break the table's constraints, such as
    ''' a null in a column that allows none, are dropped without notice.
    ''' </summary>
    Private Shared Sub AddConnections(dt As DataTable, section As ConnectionStringsSection, isEnabled As Boolean, ByRef protectionProviderName As String)
        If section Is Nothing Then
            Return
        End If
        ' Only the first protected section seen sets the provider name; a name already set is not
        ' overwritten.
        If section.SectionInformation.IsProtected Then
            If String.IsNullOrEmpty(protectionProviderName) Then
                protectionProviderName = section.SectionInformation.ProtectionProvider.Name
            End If
        End If
        If section.ConnectionStrings Is Nothing Then
            Return
        End If
        For Each connection As ConnectionStringSettings In section.ConnectionStrings
            If String.IsNullOrEmpty(connection.ElementInformation.Source) AndAlso Not connection.ElementInformation.IsPresent Then
                Continue For
            End If
            Dim rowConnection = dt.NewRow()
            rowConnection("Enabled") = isEnabled
            rowConnection("Name") = connection.Name
            rowConnection("ProviderName") = connection.ProviderName
            rowConnection("ConnectionString") = connection.ConnectionString
            Try
                dt.Rows.Add(rowConnection)
            Catch ex As ConstraintException
            Catch ex As NoNullAllowedException
            End Try

        Next
    End Sub
    ''' <summary>
    ''' Returns baseName if no live row uses it, or else baseName with the smallest free suffix from
    ''' 1 to 10000. With Connection and Connection1 taken, the result is Connection2. Names compare
    ''' case-sensitively, and if all 10000 suffixes are used, baseName itself is returned.
    ''' </summary>
    Friend Shared Function GetNewName(dt As DataTable, columnName As String, baseName As String) As String
        Dim names As HashSet(Of String)

        names = New HashSet(Of String)()
        For Each row As DataRow In dt.Rows
            ' Rows deleted since the load (e.g. cut) stay in the table until the save.
            If row.RowState <> DataRowState.Deleted AndAlso Not (IsDBNull(row(columnName))) Then
                names.Add(CStr(row(columnName)))
            End If
        Next


        If Not names.Contains(baseName) Then
            Return baseName
        Else
            For i = 1 To 10000
                If Not names.Contains(baseName & i.ToString("G", System.Globalization.CultureInfo.InvariantCulture)) Then
                    Return baseName & i.ToString("G", System.Globalization.CultureInfo.InvariantCulture)
                End If
            Next
        End If

        Return baseName
    End Function

    ''' <summary>
    ''' Rows are cleared on every call, but the schema is built only when the table has no columns,
    ''' so a table reused across opens keeps its columns.
    ''' </summary>
    Private Shared Sub InitializeTable(dt As DataTable)
        dt.Clear()
        If dt.Columns.Count > 0 Then
            Return
        End If
        dt.Columns.AddRange({New DataColumn("ID", System.Type.GetType("System.Int32")),
                             New DataColumn("Enabled", System.Type.GetType("System.Boolean")),
                             New DataColumn("Name", System.Type.GetType("System.String")),
                             New DataColumn("ProviderName", System.Type.GetType("System.String")),
                             New DataColumn("ConnectionString", System.Type.GetType("System.String"))})
        ' ID is the auto-numbered primary key, so two rows can share a name. Enabled defaults to
        ' False, and no column accepts nulls.
        dt.Columns(0).AutoIncrement = True
        dt.Columns(1).DefaultValue = False
        For Each column As DataColumn In dt.Columns
            column.AllowDBNull = False
        Next
        dt.PrimaryKey = {dt.Columns(0)}
    End Sub
End Class
