' Loads the connectionStrings and disabledConnectionStrings sections of a chosen configuration
' file into a DataTable and writes the edited table back to that file. OpenConfiguration fills the
' table and calls AcceptChanges. SaveConfiguration relies on that: it uses each row's Original
' version to find the file entry the row came from, then removes, updates, keeps or adds entries.
' After saving it reopens the file, so the table again mirrors the file. The protection provider
' name is passed ByRef through both paths. Opening sets it from the first protected section it
' finds, and saving applies it to both sections, or removes protection when it is empty.
Imports System.ComponentModel
Imports System.Configuration
Imports System.IO

Public NotInheritable Class ConnectionConfiguration
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Used as the caption of the message boxes shown by this class.
    ''' </summary>
    Friend Shared Property AppTitle As String = "gConnectionManager"
    Private Const ConnectionStringsSectionName As String = "connectionStrings"
    ''' <summary>
    ''' Holds connections that are switched off; rows whose Enabled column is False are stored here
    ''' instead of in connectionStrings.
    ''' </summary>
    Private Const DisableConnectionStringsSectionName As String = "disabledConnectionStrings"
    ''' <summary>
    ''' Provider names must match the names used in the file's configProtectedData section; the
    ''' user-level provider is registered on demand by AddUserProtectProvider.
    ''' </summary>
    Friend Const DataProtectionConfigurationProvider As String = "DataProtectionConfigurationProvider"
    Friend Const UserProtectionConfigurationProvider As String = "UserDataProtectionConfigurationProvider"

#Region "Open"

    ' Open (load) the given file name to the connection data table.
    Friend Shared Function OpenConfiguration(ByVal fileName As String, ByVal dt As DataTable, ByRef protectionProviderName As String) As Boolean
        ' The table is cleared, and its schema created if needed, before the empty-name check, so
        ' an empty name still leaves an empty, usable table.
        InitializeTable(dt)
        If String.IsNullOrEmpty(fileName) Then
            Return True
        End If

        ' Reset only once a file is actually opened, so AddConnections can fill it from the first
        ' protected section it meets.
        protectionProviderName = Nothing
        Try
            Dim map As New ExeConfigurationFileMap() With {.ExeConfigFilename = fileName}
            Dim config As Configuration = ConfigurationManager.OpenMappedExeConfiguration(map, ConfigurationUserLevel.None)

            ' Retrieves the connection strings section. If the file is encrypted and can't be opened,
            ' warn the user and stop.
            Dim csSection As ConnectionStringsSection
            Try
                ' Reading a protected section decrypts it, which throws when the key belongs to
                ' another machine or user account.
                csSection = config.ConnectionStrings
            Catch e As ConfigurationErrorsException
                MsgBox(LocalizationManager.GetString("The file is encrypted.\r\nIt can't be opened on this machine or under this user account."),
                       MsgBoxStyle.Exclamation, AppTitle)
                Return False
            End Try

            ' The enabled section is read before the disabled one, so its protection provider
            ' takes precedence.
            Dim disableCsSection As ConnectionStringsSection = FindDisableConnectionStringsSection(config, DisableConnectionStringsSectionName)
            AddConnections(dt, csSection, True, protectionProviderName)
            AddConnections(dt, disableCsSection, False, protectionProviderName)
            ' Marks every loaded row as Unchanged, which gives each row an Original version that
            ' SaveConfiguration uses to match the row to its entry in the file.
            dt.AcceptChanges()

            Return True
        Catch e As ConfigurationErrorsException
            ' Any other configuration error is reported and the function returns False.
            MsgBox(e.Message, MsgBoxStyle.Exclamation, AppTitle)
        End Try

        Return False
    End Function

#End Region

#Region "Save"

    ' Save to the given file name.
    Friend Shared Sub SaveConfiguration(ByVal fileName As String, ByVal dt As DataTable,
                                   ByRef protectionProviderName As String)
        If String.IsNullOrEmpty(fileName) Then
            Return
        End If

        ' Index the rows loaded from the file by their original section and name.
        Dim modifiedRowsLookup As New Dictionary(Of String, DataRow)()
        ' Added rows have no Original version and are excluded; they are written by the final add
        ' loop.
        For Each row As DataRow In dt.Rows
            Select Case row.RowState
                Case DataRowState.Unchanged, DataRowState.Deleted, DataRowState.Modified
                    ' The key uses the section and name the row had when it was loaded, for
                    ' example "connectionStrings+Sales", so renamed or moved rows still match
                    ' their old file entry.
                    Dim sectionName As String = If(CType(row("Enabled", DataRowVersion.Original), Boolean), ConnectionStringsSectionName, DisableConnectionStringsSectionName)
                    modifiedRowsLookup(sectionName + "+" + row("Name", DataRowVersion.Original).ToString()) = row
            End Select
        Next

        Try
            ' Open the configuration file; if the connection strings section can't be read, overwrite it.
            Dim map As New ExeConfigurationFileMap() With {.ExeConfigFilename = fileName}
            Dim config As Configuration = ConfigurationManager.OpenMappedExeConfiguration(map, ConfigurationUserLevel.None)

            ' Only the user-level DPAPI provider needs registering in the file; any other name is
            ' used as it stands.
            If Not String.IsNullOrEmpty(protectionProviderName) AndAlso
                Not String.Equals(protectionProviderName, DataProtectionConfigurationProvider) AndAlso
                String.Equals(protectionProviderName, UserProtectionConfigurationProvider) Then
                AddUserProtectProvider(config)
            End If

            Dim csSection As ConnectionStringsSection = Nothing
            Try
                ' If the section can't be read, for example because it was encrypted elsewhere, it
                ' is removed and re-read, which gives an empty section that the table's rows then
                ' refill.
                csSection = config.ConnectionStrings
            Catch e As ConfigurationException
                config.Sections.Remove(ConnectionStringsSectionName)
                csSection = config.ConnectionStrings
            End Try

            ' Find the disabled section and if it does not exist, create one.
            Dim disableCsSection As ConnectionStringsSection =
                    FindDisableConnectionStringsSection(config,
                                                              DisableConnectionStringsSectionName)
            ' A missing disabled section is created so that disabled rows have somewhere to go; it
            ' is removed again before saving if it stays empty.
            If disableCsSection Is Nothing Then
                disableCsSection = New ConnectionStringsSection()
                config.Sections.Add(DisableConnectionStringsSectionName, disableCsSection)
            End If

            ' Keep a hash table to find whether an element was already modified or not.
            Dim modifiedNamesLookup As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

            ' Both sections are processed the same way, and the names set records every
            ' "section+name" pair that already exists in the file after this pass.
            For Each section As ConnectionStringsSection In New ConnectionStringsSection() {csSection, disableCsSection}
                Dim saveSectionName As String = section.SectionInformation.SectionName

                ' Protection is applied to both sections; an empty provider name removes any
                ' existing protection, so the file is saved unencrypted.
                If Not String.IsNullOrEmpty(protectionProviderName) Then
                    section.SectionInformation.ProtectSection(protectionProviderName)
                Else
                    If section.SectionInformation.IsProtected Then
                        section.SectionInformation.UnprotectSection()
                    End If
                End If

                ' Iterates backwards so that RemoveAt does not shift the indexes still to be
                ' visited.
                For i As Integer = section.ConnectionStrings.Count - 1 To 0 Step -1
                    Dim csElement As ConnectionStringSettings = section.ConnectionStrings(i)

                    ' Do not touch connection strings from the root config file.
                    If Not String.IsNullOrEmpty(csElement.ElementInformation.Source) Then
                        Dim modifiedRow As DataRow = Nothing

                        ' If this row in the config file did not come from the table original rows, then it was added
                        ' by some other application, so keep it.
                        If Not modifiedRowsLookup.TryGetValue(saveSectionName + "+" + csElement.Name, modifiedRow) Then
                            ' Entries that were not loaded into the table are kept untouched and
                            ' recorded, so that a new row with the same name is not added twice.
                            modifiedNamesLookup.Add(saveSectionName + "+" + csElement.Name)
                            Continue For
                        End If

                        ' If it was deleted or moved to the other section then remove the row.
                        If modifiedRow.RowState = DataRowState.Deleted OrElse
                            Not String.Equals(
                                If(CType(modifiedRow("Enabled", DataRowVersion.Current), Boolean),
                                   ConnectionStringsSectionName,
                                   DisableConnectionStringsSectionName),
                                saveSectionName, StringComparison.OrdinalIgnoreCase) Then
                            ' A row whose Enabled value changed is removed here and then re-added
                            ' to the other section by the add loop below.
                            section.ConnectionStrings.RemoveAt(i)
                            Continue For
                        End If

                        ' If it was modified then reflect the changes in the connection string object.
                        If modifiedRow.RowState = DataRowState.Modified Then
                            Try
                                ' The entry is updated in place, and the new name is recorded so
                                ' the add loop does not append a copy.
                                csElement.Name = CStr(modifiedRow("Name"))
                                csElement.ProviderName = CStr(modifiedRow("ProviderName"))
                                csElement.ConnectionString = CStr(modifiedRow("ConnectionString"))
                                modifiedNamesLookup.Add(saveSectionName + "+" + csElement.Name)
                            Catch e As ConfigurationErrorsException
                                ' A rejected value is reported, and the loop goes on with the next
                                ' entry.
                                MsgBox(e.Message)
                            End Try
                        Else
                            ' Unchanged rows keep their entry as it is.
                            modifiedNamesLookup.Add(saveSectionName + "+" + csElement.Name)
                        End If
                    End If
                Next
            Next

            ' Add the rows that are not currently present. If they were deleted again then discard.
            For Each modifiedRow As DataRow In dt.Rows
                ' Deleted rows have no Current values to read, so they are skipped.
                If Not modifiedRow.RowState = DataRowState.Deleted Then
                    Dim section As ConnectionStringsSection = If(CBool(modifiedRow("Enabled")), csSection, disableCsSection)
                    ' A row is added when its current "section+name" pair is not yet in the file;
                    ' this covers new rows and rows moved between sections.
                    If Not modifiedNamesLookup.Contains(section.SectionInformation.SectionName + "+" + CStr(modifiedRow("Name"))) AndAlso
                        modifiedRow.RowState <> DataRowState.Deleted Then
                        Dim item As New ConnectionStringSettings(CStr(modifiedRow("Name")), CStr(modifiedRow("ConnectionString")), CStr(modifiedRow("ProviderName")))
                        section.ConnectionStrings.Add(item)
                        modifiedNamesLookup.Add(section.SectionInformation.SectionName + "+" + item.Name)
                    End If
                End If
            Next

            ' If the disabled section has 0 items then remove the section.
            If disableCsSection.ConnectionStrings.Count = 0 Then
                ' Avoids leaving an empty disabledConnectionStrings element in the file.
                config.Sections.Remove(DisableConnectionStringsSectionName)
            End If

            ' Any failure in the steps above, including this save, is shown to the user instead of
            ' being thrown.
            config.Save()
        Catch e As Exception
            MsgBox(e.Message, MsgBoxStyle.Exclamation)
        End Try

        ' Reloading gives the table fresh IDs and Unchanged states that match what is now in the
        ' file, and it refreshes the protection provider name.
        OpenConfiguration(fileName, dt, protectionProviderName)
    End Sub

    ''' <summary>
    ''' Registers a DPAPI provider under the user provider name in configProtectedData so that
    ''' sections can be protected with it; configuration errors are ignored.
    ''' </summary>
    Friend Shared Sub AddUserProtectProvider(config As Configuration)
        Try
            Dim section As ProtectedConfigurationSection = CType(config.GetSection("configProtectedData"), ProtectedConfigurationSection)
            Dim provider As New ProviderSettings(UserProtectionConfigurationProvider, "System.Configuration.DpapiProtectedConfigurationProvider")
            provider.Parameters("description") = "Uses CryptProtectData and CryptUnProtectData Windows APIs to encrypt and decrypt"
            ' False selects the current user's key instead of the machine key, so only the same
            ' user account can decrypt the sections.
            provider.Parameters("useMachineProtection") = "false"
            provider.Parameters("keyEntropy") = ""
            ' The old entry is removed first so that adding the provider does not create a
            ' duplicate name.
            section.Providers.Remove(UserProtectionConfigurationProvider)
            section.Providers.Add(provider)
        Catch e As ConfigurationErrorsException
        End Try
    End Sub

    ''' <summary>
    ''' Returns the named section only when it reads as a ConnectionStringsSection, and Nothing
    ''' otherwise.
    ''' </summary>
    Private Shared Function FindDisableConnectionStringsSection(ByVal config As Configuration, ByVal sectionName As String) As ConnectionStringsSection
        Dim section As Object
        Try
            section = config.GetSection(sectionName)
        Catch e As ConfigurationErrorsException
            ' An unreadable section is removed from the configuration, so SaveConfiguration will
            ' replace it with a new empty one.
            config.Sections.Remove(sectionName)
            Return Nothing
        End Try
        If section IsNot Nothing AndAlso TypeOf section Is ConnectionStringsSection Then Return DirectCast(section, ConnectionStringsSection)
        Return Nothing
    End Function

    ''' <summary>
    ''' Appends one row per connection entry defined in the file itself, tagged with the given
    ''' Enabled flag, and does nothing when the section is Nothing.
    ''' </summary>
    Private Shared Sub AddConnections(ByVal dt As DataTable, ByVal section As ConnectionStringsSection,
                                     ByVal isEnabled As Boolean, ByRef protectionProviderName As String)
        If section IsNot Nothing Then
            ' Records the provider only when none is set yet, so the first protected section wins.
            If section.SectionInformation.IsProtected AndAlso String.IsNullOrEmpty(protectionProviderName) Then
                protectionProviderName = section.SectionInformation.ProtectionProvider.Name
            End If
            If section.ConnectionStrings IsNot Nothing Then
                For Each item As ConnectionStringSettings In section.ConnectionStrings
                    ' Do not show global settings.
                    If Not String.IsNullOrEmpty(item.ElementInformation.Source) Then
                        ' Entries with an empty Source are inherited from a parent configuration
                        ' file and are not shown.
                        Dim row As DataRow = dt.NewRow()
                        row("Enabled") = isEnabled
                        row("Name") = item.Name
                        row("ProviderName") = item.ProviderName
                        row("ConnectionString") = item.ConnectionString
                        Try
                            ' A row that breaks the table's rules, such as a null value, is
                            ' silently left out.
                            dt.Rows.Add(row)
                        Catch e As ConstraintException
                        Catch e As NoNullAllowedException
                        End Try
                    End If
                Next
            End If
        End If
    End Sub

#End Region

#Region "Recursos"

    ''' <summary>
    ''' Returns baseName if no live row uses it; otherwise it appends the first free number, so with
    ''' "Conn" and "Conn1" taken it returns "Conn2".
    ''' </summary>
    Friend Shared Function GetNewName(ByVal dt As DataTable, ByVal columnName As String,
                                      ByVal baseName As String) As String
        Dim nameList As New HashSet(Of String)
        For Each row As DataRow In dt.Rows
            If row.RowState <> DataRowState.Deleted AndAlso Not IsDBNull(row(columnName)) Then
                nameList.Add(CStr(row(columnName)))
            End If
        Next
        If Not nameList.Contains(baseName) Then Return baseName

        ' The comparison is case-sensitive, and if all 10000 numbered names are taken, the base
        ' name is returned unchanged.
        For i As Integer = 1 To 10000
            If Not nameList.Contains(baseName + i.ToString("G", System.Globalization.CultureInfo.InvariantCulture)) Then
                Return baseName + i.ToString("G", System.Globalization.CultureInfo.InvariantCulture)
            End If
        Next
        Return baseName
    End Function

    Private Shared Sub InitializeTable(ByVal dt As DataTable)
        ' Clear removes rows but keeps columns, so the schema is built only the first time.
        dt.Clear()
        If dt.Columns.Count = 0 Then
            dt.Columns.AddRange(New DataColumn() {New DataColumn("ID", Type.GetType("System.Int32")),
                                                     New DataColumn("Enabled", Type.GetType("System.Boolean")),
                                                     New DataColumn("Name", Type.GetType("System.String")),
                                                     New DataColumn("ProviderName", Type.GetType("System.String")),
                                                     New DataColumn("ConnectionString", Type.GetType("System.String"))})
            ' ID is an auto-increment primary key, so rows added by AddConnections get distinct
            ' keys without setting ID, and every column rejects nulls.
            dt.Columns(0).AutoIncrement = True
            dt.Columns(1).DefaultValue = False
            For Each column As DataColumn In dt.Columns
                column.AllowDBNull = False
            Next
            dt.PrimaryKey = New DataColumn() {dt.Columns(0)}
        End If
    End Sub

#End Region
End Class
