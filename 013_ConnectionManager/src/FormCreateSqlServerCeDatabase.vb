' Dialog that gathers a file path, password, encryption mode, locale and case sensitivity for a
' new SQL Server Compact database, then builds a connection string and passes it to
' DbSqlCeHelper.CreateDatabase. Load binds the text boxes, collation combo and checkbox to the
' form's properties, so those properties carry the user's input. ButtonOK_Click runs its checks in
' a fixed order, resolves the full path, sets EncryptionMode, optionally deletes an existing file
' and only then reads ConnectionString. UpdateEncryptionMode keeps the encryption list consistent
' with whether a password is typed.
Imports System.IO
Imports System.ComponentModel
Imports System.Text
Imports System.Globalization
Imports System.Data.Common

Public Class FormCreateSqlServerCeDatabase

    Public Property Provider As DbProvider
    Public Property TopicId As String
    Public Property InitialDirectory As String
    Public Property Filter As String
    Public Property FileName As String
    Public Property Password As String
    Public Property IsCaseSensitive As Boolean
    ''' <summary>
    ''' LCID bound to the collation combo's SelectedValue; Load sets it to 1033 before binding.
    ''' </summary>
    Public Property Collation As Integer

    ''' <summary>
    ''' Every specific culture, sorted by English name; serves as the collation combo's data source
    ''' with LCID as the value.
    ''' </summary>
    Dim CollationsList As BindingList(Of CultureInfo) = New BindingList(Of CultureInfo)

    ''' <summary>
    ''' Set only in ButtonOK_Click, to Nothing when no password is given.
    ''' </summary>
    Public Property EncryptionMode As String

#Region "Helper functions"

    ''' <summary>
    ''' Example: "orders" with currentDirectory "C:\Data" becomes "orders.sdf", then
    ''' "C:\Data\orders.sdf". "a.b" keeps its extension, and a name with no directory stays relative
    ''' when currentDirectory is empty.
    ''' </summary>
    Private Shared Function GetFullFileName(ByVal fileName As String, ByVal currentDirectory As String) As String
        ' If the database name doesn't have an extension, append '.sdf'.
        ' We're only concerned here to append a '.sdf' if needed, but we're
        ' not going to trim the last extension of the DB path.
        If String.IsNullOrEmpty(Path.GetExtension(fileName)) Then
            fileName = Path.ChangeExtension(fileName, ".sdf")
        End If

        ' If the database name doesn't have a path specified, combine it with the
        ' path of the source database.
        If String.IsNullOrEmpty(Path.GetDirectoryName(fileName)) AndAlso Not String.IsNullOrEmpty(currentDirectory) Then
            fileName = Path.Combine(currentDirectory, fileName)
        End If

        Return fileName
    End Function

    ''' <summary>
    ''' Data Source and Password go through AppendKeyValuePair so it can quote values that would
    ''' break the syntax. LCID and Case Sensitive are formatted invariantly, e.g. ";LCID=1033;Case
    ''' Sensitive=False".
    ''' </summary>
    Public ReadOnly Property ConnectionString As String
        Get
            Dim builder = New StringBuilder()
            DbConnectionStringBuilder.AppendKeyValuePair(builder, "Data Source", Me.FileName)
            builder.AppendFormat(CultureInfo.InvariantCulture, ";LCID={0}", Me.Collation)
            builder.AppendFormat(CultureInfo.InvariantCulture, ";Case Sensitive={0}", Me.IsCaseSensitive)

            ' Encrypt, Encryption mode and Password are appended only with a non-empty password.
            ' EncryptionMode must already be set, which ButtonOK_Click does before reading this
            ' property.
            If Not String.IsNullOrEmpty(Me.Password) Then
                builder.Append(";Encrypt=True")
            End If

            If Not String.IsNullOrEmpty(Me.Password) Then
                builder.AppendFormat(CultureInfo.InvariantCulture, ";Encryption mode={0}", Me.EncryptionMode)
            End If

            If Not String.IsNullOrEmpty(Me.Password) Then
                DbConnectionStringBuilder.AppendKeyValuePair(builder, "Password", Me.Password)
            End If

            Return builder.ToString()
        End Get
    End Property

#End Region

#Region "Form Load"

    Private Sub FormCreateSqlServerCeDatabase_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Overwrites any Filter the caller assigned before showing the form.
        Filter = "Microsoft SQL Server Compact Databases (*.sdf)|*.sdf|All files (*.*)|*.*"
        ' Set before the bindings below, so the combo starts on this culture.
        Collation = 1033 'LCID of en-US

        LoadCollations()

        ComboBoxCollation.DataSource = CollationsList
        ComboBoxCollation.DisplayMember = "DisplayName"
        ComboBoxCollation.ValueMember = "LCID"

        ' The order matters: UpdateEncryptionMode treats index 0 as UNENCRYPTED and uses counts 3
        ' and 2 to tell whether it is present.
        ComboBoxEncryptionMode.Items.Add("UNENCRYPTED")
        ComboBoxEncryptionMode.Items.Add("Platform Default")
        ComboBoxEncryptionMode.Items.Add("Engine Default")

        ' These bindings write control values back into the properties, so FileName and Password
        ' follow what the user typed.
        TextBoxFileName.DataBindings.Add("Text", Me, "FileName")
        TextBoxPassword.DataBindings.Add("Text", Me, "Password")

        ComboBoxCollation.DataBindings.Add("SelectedValue", Me, "Collation")
        CheckBoxCaseSensitive.DataBindings.Add("Checked", Me, "IsCaseSensitive")

        ' If the bound LCID isn't in the list, fall back to the first culture.
        If ComboBoxCollation.SelectedIndex < 0 Then
            ComboBoxCollation.SelectedIndex = 0
        End If

        ' Syncs the encryption list with the initial, usually empty, password.
        UpdateEncryptionMode()

        ' localize
        LocalizationManager.Load(Me)
    End Sub

    Private Sub LoadCollations()
        Dim cultures = CultureInfo.GetCultures(CultureTypes.SpecificCultures)
        ' Sorting by EnglishName gives the combo an alphabetical order.
        Array.Sort(cultures, New NamePropertyComparer(Of CultureInfo)("EnglishName"))

        For Each c In cultures
            CollationsList.Add(c)
        Next
    End Sub

#End Region

#Region "Helper functions"

    Private Sub ButtonBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonBrowse.Click
        OpenFileDialog1.FileName = Me.FileName

        ' Priority: keep a directory the dialog already has, otherwise use the folder of the
        ' current FileName, otherwise the form's InitialDirectory. Invalid path characters are
        ' tested first because GetDirectoryName can throw on them.
        If (Not String.IsNullOrEmpty(OpenFileDialog1.InitialDirectory)) Then
        ElseIf Not String.IsNullOrEmpty(Me.FileName) AndAlso Me.FileName.IndexOfAny(Path.GetInvalidPathChars()) < 0 AndAlso Not String.IsNullOrEmpty(Path.GetDirectoryName(Me.FileName)) Then
            OpenFileDialog1.InitialDirectory = Path.GetDirectoryName(Me.FileName)
        Else
            OpenFileDialog1.InitialDirectory = Me.InitialDirectory
        End If

        OpenFileDialog1.Filter = Me.Filter
        OpenFileDialog1.FilterIndex = 1
        OpenFileDialog1.RestoreDirectory = False
        OpenFileDialog1.Multiselect = False
        ' Off so the user can name a file that doesn't exist yet.
        OpenFileDialog1.CheckFileExists = False

        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            Me.FileName = OpenFileDialog1.FileName

            ' Same .sdf rule as GetFullFileName, applied at once so the text box shows it.
            If String.IsNullOrEmpty(Path.GetExtension(Me.FileName)) Then
                Me.FileName = Path.ChangeExtension(Me.FileName, ".sdf")
            End If

            If Path.GetDirectoryName(Me.FileName) = Me.InitialDirectory Then
                TextBoxFileName.Text = Me.FileName
            Else
                TextBoxFileName.Text = Me.FileName
            End If
        End If
    End Sub

    ''' <summary>
    ''' No password: put UNENCRYPTED back at index 0 if missing and select it. Password present:
    ''' drop UNENCRYPTED if present, so index 0 becomes Platform Default. The count checks make
    ''' repeated calls harmless.
    ''' </summary>
    Private Sub UpdateEncryptionMode()
        If String.IsNullOrEmpty(TextBoxPassword.Text) Then
            If ComboBoxEncryptionMode.Items.Count = 2 Then
                ' restore UNENCRYPTED only if removed
                ComboBoxEncryptionMode.Items.Insert(0, "UNENCRYPTED")
            End If

            ComboBoxEncryptionMode.SelectedIndex = 0
        Else
            If ComboBoxEncryptionMode.Items.Count = 3 Then
                ' remove UNENCRYPTED only if not removed
                ComboBoxEncryptionMode.Items.RemoveAt(0)
            End If

            ComboBoxEncryptionMode.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Runs after the password box is validated, so the encryption list reflects the newly entered
    ''' text.
    ''' </summary>
    Private Sub TextBoxPassword_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxPassword.Validated
        UpdateEncryptionMode()
    End Sub

    ''' <summary>
    ''' Rejects empty names, any semicolon and invalid path characters. Splitting on those
    ''' characters and rejoining changes the string only if one was present. The FileInfo
    ''' constructor raises for malformed paths, and those exceptions map to False.
    ''' </summary>
    Private Shared Function IsValidFileName(ByVal fileName As String) As Boolean
        Try
            If String.IsNullOrEmpty(fileName) Then
                Return False
            End If

            ' the semicolon char can cause connection string syntax error if it exists in file name
            If fileName.IndexOfAny(New Char() {";"c}) >= 0 Then
                Return False
            End If

            If Not String.Equals(fileName, String.Join("", fileName.Split(Path.GetInvalidPathChars())), StringComparison.Ordinal) Then
                Return False
            End If

            Dim fileInfo = New FileInfo(fileName)

            If fileInfo Is Nothing Then
                Return False
            End If

            Return True
        Catch ex As ArgumentException
            Return False
        Catch ex As PathTooLongException
            Return False
        Catch ex As NotSupportedException
            Return False
        End Try
    End Function

#End Region

#Region "Validate data"

    ''' <summary>
    ''' Tests the text box text rather than the bound property.
    ''' </summary>
    Private Function CheckFileName() As Boolean
        If String.IsNullOrEmpty(TextBoxFileName.Text) Then
            MsgBox(LocalizationManager.GetString("The file name cannot be empty. Provide a file name to create a database."), MsgBoxStyle.Critical, Text)
            Return False
        ElseIf Not IsValidFileName(TextBoxFileName.Text) Then
            MsgBox(LocalizationManager.GetString("The file name is incorrect. Provide a valid file name to create a database."), MsgBoxStyle.Critical, Text)
            Return False
        End If

        Return True
    End Function

    Private Function CheckOverwriteFile() As Boolean
        ' Me.FileName is already the full path here. The message shows the text as typed, and the
        ' check applies only when overwriting is unchecked.
        If Not CheckBoxOverwriteFile.Checked AndAlso File.Exists(Me.FileName) Then
            MsgBox(LocalizationManager.GetString("File '{0}' already exist. Try using a different database name.", TextBoxFileName.Text), MsgBoxStyle.Critical, Text)
            Return False
        End If

        Return True
    End Function

    Private Function CheckPassword() As Boolean
        If Not String.Equals(TextBoxPassword.Text, TextBoxConfirmPassword.Text, StringComparison.Ordinal) Then
            MsgBox(LocalizationManager.GetString("The passwords you typed do not match. Type the new password in both text boxes."), MsgBoxStyle.Critical, Text)
            Return False
        End If

        Return True
    End Function

    Private Function ConfirmEmptyPassword() As Boolean
        ' Stops only when the password is empty and the user answers No.
        If String.IsNullOrEmpty(TextBoxPassword.Text) AndAlso MsgBox(LocalizationManager.GetString("Are you sure you want to create a database without password protection?"), MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo, Text) = MsgBoxResult.No Then
            Return False
        End If

        Return True
    End Function

#End Region

#Region "Main"

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOK.Click
        If Not CheckFileName() Then
            TextBoxFileName.Focus()
            Return
        End If

        ' Must come before CheckOverwriteFile so File.Exists tests the same path that will be
        ' created.
        Me.FileName = GetFullFileName(Me.FileName, Me.InitialDirectory)

        If Not CheckOverwriteFile() Then
            TextBoxFileName.Focus()
            Return
        End If

        If Not CheckPassword() Then
            TextBoxPassword.Focus()
            Return
        End If

        If Not ConfirmEmptyPassword() Then
            TextBoxPassword.Focus()
            Return
        End If

        ' SelectedItem is only read with a password, and then UpdateEncryptionMode has set index
        ' 0.
        Me.EncryptionMode = If(String.IsNullOrEmpty(Me.Password), Nothing, ComboBoxEncryptionMode.SelectedItem.ToString())

        ' An existing file is removed only on explicit overwrite, since CheckOverwriteFile already
        ' stopped the unchecked case.
        If CheckBoxOverwriteFile.Checked AndAlso File.Exists(Me.FileName) Then
            File.Delete(Me.FileName)
        End If

        ' On failure the dialog stays open. CreateDatabase has already shown the error.
        If CreateDatabase(Me.Provider.ProviderName, Me.ConnectionString) Then
            DialogResult = Windows.Forms.DialogResult.OK
            Close()
        End If
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click
        Close()
    End Sub

#End Region

#Region "Form Help"

    Private Sub Form_HelpButtonClicked(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.HelpButtonClicked
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, Me.TopicId)
        ' Cancelling suppresses the default help-cursor mode after showing the topic.
        e.Cancel = True
    End Sub

    Private Sub Form_HelpRequested(ByVal sender As Object, ByVal hlpevent As HelpEventArgs) Handles Me.HelpRequested
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, Me.TopicId)
        ' Marks the request handled so it doesn't go on to a parent control.
        hlpevent.Handled = True
    End Sub

#End Region

    ''' <summary>
    ''' Shows the helper's out message on failure and returns False, otherwise True.
    ''' </summary>
    Friend Function CreateDatabase(ByVal providerName As String, ByVal connectionString As String) As Boolean
        Dim message As String = Nothing

        If Not DbSqlCeHelper.CreateDatabase(providerName, connectionString, message) Then
            MsgBox(message, MsgBoxStyle.Critical, Text)
            Return False
        End If

        Return True
    End Function

End Class
