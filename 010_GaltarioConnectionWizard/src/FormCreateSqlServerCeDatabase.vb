Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports Galtario.Core
Imports Galtario.Data

Public Class FormCreateSqlServerCeDatabase

#Region " Properties "

    Public Property Provider As DbProvider

    Public Property TopicId As String

    Public Property InitialDirectory As String

    Public Property Filter As String

    Public Property FileName As String

    Public Property Password As String

    Public Property IsCaseSensitive As Boolean

    Public Property Collation As Integer

    Public Property EncryptionMode As String

    ''' <summary>
    ''' Adds ".sdf" first, then the directory. Example: "orders" with "C:\Data" gives
    ''' "C:\Data\orders.sdf". With an empty currentDirectory a bare name stays relative.
    ''' </summary>
    Private Shared Function GetFullFileName(ByVal fileName As String, ByVal currentDirectory As String) As String

        ' Get the actual file name. If the fileName does not has extension or directory information we
        ' need to add it here to support file names entered by users with filters and default directory.

        ' If the file name contain a '.' the user has specified an extension.
        If String.IsNullOrEmpty(Path.GetExtension(fileName)) Then ' There is no extension in the filename
            ' Also covers a name ending in '.', for which GetExtension returns an empty string:
            ' "orders." becomes "orders.sdf".
            fileName = Path.ChangeExtension(fileName, ".sdf")
        End If

        ' If the user hasn't specified directory.
        If String.IsNullOrEmpty(Path.GetDirectoryName(fileName)) AndAlso Not String.IsNullOrEmpty(currentDirectory) Then
            ' ...use the directory for this database type connection.
            fileName = Path.Combine(currentDirectory, fileName)
        End If

        Return fileName

    End Function

    ''' <summary>
    ''' Gets the connection string.
    ''' </summary>
    ''' <value>
    ''' The connection string to use to open the connection.
    ''' </value>
    Public ReadOnly Property ConnectionString() As String
        Get

            ' Read by ButtonOK_Click after FileName has been made a full path. Example: FileName
            ' C:\Data\a.sdf, Collation 1033, case insensitive, no password gives "Data
            ' Source='C:\Data\a.sdf';LCID=1033;Case Sensitive=False".
            Dim builder As New StringBuilder()

            builder.AppendFormat(CultureInfo.InvariantCulture, "Data Source='{0}'", FileName.Replace("'", "''"))
            builder.AppendFormat(CultureInfo.InvariantCulture, ";LCID={0}", Collation)
            builder.AppendFormat(CultureInfo.InvariantCulture, ";Case Sensitive={0}", IsCaseSensitive)
            ' The three encryption keys appear only together, and only when Password is non-empty,
            ' so an unprotected database gets no Encrypt, mode or password keys.
            If Not String.IsNullOrEmpty(Password) Then
                builder.Append(";Encrypt=True")
            End If
            If Not String.IsNullOrEmpty(Password) Then
                builder.AppendFormat(CultureInfo.InvariantCulture, ";Encryption mode={0}", EncryptionMode)
            End If
            If Not String.IsNullOrEmpty(Password) Then
                builder.AppendFormat(CultureInfo.InvariantCulture, ";Password='{0}'", Password.Replace("'", "''"))
            End If

            Return builder.ToString()

        End Get
    End Property

#End Region

#Region " Events "

    ''' <summary>
    ''' Handles the Load event of the form.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    Private Sub FormCreateSqlServerCeDatabase_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Filter
        Filter = "Microsoft SQL Server Compact Databases (*.sdf)|*.sdf|All files (*.*)|*.*"
        ' Set before the SelectedValue binding below, so the combo starts on this LCID.
        Collation = 1033 '(en-US)

        ' Collations.
        LoadCollations()
        ' DataSource and ValueMember are set before SelectedValue is bound, otherwise the bound
        ' LCID cannot be matched to an item.
        ComboBoxCollation.DataSource = CollationsList
        ComboBoxCollation.DisplayMember = "DisplayName"
        ComboBoxCollation.ValueMember = "LCID"

        ' Encryption mode.
        ComboBoxEncryptionMode.Items.Add("UNENCRYPTED")
        ComboBoxEncryptionMode.Items.Add("Platform Default")
        ComboBoxEncryptionMode.Items.Add("Engine Default")

        ' Bind settings data to the controls.
        TextBoxFileName.DataBindings.Add("Text", Me, "FileName")
        ' Only the first password box is bound. CheckPassword compares the two boxes' Text
        ' directly.
        TextBoxPassword.DataBindings.Add("Text", Me, "Password")
        ComboBoxCollation.DataBindings.Add("SelectedValue", Me, "Collation")
        CheckBoxCaseSensitive.DataBindings.Add("Checked", Me, "IsCaseSensitive")
        ' If the bound LCID matches no listed culture, nothing is selected; fall back to the first
        ' entry.
        If ComboBoxCollation.SelectedIndex < 0 Then
            ComboBoxCollation.SelectedIndex = 0
        End If

        ' Runs after binding so the mode list reflects the bound Password.
        UpdateEncryptionMode()

        ' Localizes the form. The localize call also applies any settings bound with data.
        LocalizationManager.Load(Me)

    End Sub

    ''' <summary>
    ''' Handles the Click event of the ButtonBrowse control.
    ''' </summary>
    ''' <param name="sender">The <see cref="System.Object"/> instance containing the event data.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    Private Sub ButtonBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowse.Click

        ' If we're browsing right now we need to handle the Filters and other stuff
        ' to use the right extensions.
        OpenFileDialog1.FileName = FileName
        ' Use the initial directory only if there is no directory information in the filename.
        If String.IsNullOrEmpty(OpenFileDialog1.InitialDirectory) Then
            ' Invalid path characters are tested before Path.GetDirectoryName is called, because on this framework
            ' GetDirectoryName throws ArgumentException for invalid path characters; OrElse stops
            ' evaluation before that call.
            If String.IsNullOrEmpty(FileName) _
                OrElse FileName.IndexOfAny(Path.GetInvalidPathChars()) >= 0 _
                OrElse String.IsNullOrEmpty(Path.GetDirectoryName(FileName)) Then
                OpenFileDialog1.InitialDirectory = InitialDirectory
            Else
                OpenFileDialog1.InitialDirectory = Path.GetDirectoryName(FileName)
            End If
        End If
        OpenFileDialog1.Filter = Filter
        OpenFileDialog1.FilterIndex = 1
        OpenFileDialog1.RestoreDirectory = False
        OpenFileDialog1.Multiselect = False
        ' The dialog is used to name a new file, so the file must not need to exist.
        OpenFileDialog1.CheckFileExists = False

        ' Show the dialog.
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then

            ' Update the file name.
            ' Fix the return file. Use SDF if it does not have an extension.
            FileName = OpenFileDialog1.FileName
            If String.IsNullOrEmpty(Path.GetExtension(FileName)) Then
                FileName = Path.ChangeExtension(FileName, ".sdf")
            End If
            If Path.GetDirectoryName(FileName) = InitialDirectory Then
                TextBoxFileName.Text = FileName
            Else
                TextBoxFileName.Text = FileName
            End If

        End If

    End Sub

    ''' <summary>
    ''' Handles the Validated event of the TextBoxPassword control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    Private Sub TextBoxPassword_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxPassword.Validated

        ' Validated fires when focus leaves the password box, so the list of modes follows the
        ' typed password.
        UpdateEncryptionMode()

    End Sub

    ''' <summary>
    ''' Handles the Click event of the ButtonOK control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOK.Click

        ' Check file name.
        If Not CheckFileName() Then
            TextBoxFileName.Focus()
            Exit Sub
        End If

        ' Get the full path name.
        FileName = GetFullFileName(FileName, InitialDirectory)

        ' Check overwrite option.
        If Not CheckOverwriteFile() Then
            TextBoxFileName.Focus()
            Exit Sub
        End If

        ' Check password confirmation.
        If Not CheckPassword() Then
            TextBoxPassword.Focus()
            Exit Sub
        End If

        ' Confirm no password.
        If Not ConfirmEmptyPassword() Then
            TextBoxPassword.Focus()
            Exit Sub
        End If

        ' Update encryption mode setting if no password is provided.
        EncryptionMode = If(String.IsNullOrEmpty(Password), Nothing, ComboBoxEncryptionMode.SelectedItem.ToString())

        ' Delete the destination file if it already exists.
        If CheckBoxOverwriteFile.Checked AndAlso File.Exists(FileName) Then
            ' Reached only after every check passed and the full path is known, so File.Exists
            ' tests the same file the connection string names.
            File.Delete(FileName)
        End If

        ' Create the database file.
        If CreateDatabase(Provider.ProviderName, ConnectionString) Then
            ' Setting DialogResult lets the caller of ShowDialog see OK. Cancel closes with
            ' DialogResult.Cancel from the designer.
            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Handles the Click event of the ButtonCancel control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Handles the HelpButtonClicked event of the form.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.ComponentModel.CancelEventArgs"/> instance containing the event data.</param>
    Private Sub Form_HelpButtonClicked(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.HelpButtonClicked

        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, TopicId)
        ' Cancelling stops the form entering its pointer help mode after the help topic is shown.
        e.Cancel = True

    End Sub

    ''' <summary>
    ''' Handles the HelpRequested event of the form.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="hlpevent">The <see cref="System.Windows.Forms.HelpEventArgs"/> instance containing the event data.</param>
    Private Sub Form_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested

        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, TopicId)
        ' Handled stops the request from being passed on to parent controls.
        hlpevent.Handled = True

    End Sub

#End Region

#Region " Methods "

    Friend Function CreateDatabase(ByVal providerName As String, ByVal connectionString As String) As Boolean

        Dim originalErrorMessage As String = Nothing

        ' On failure the helper fills originalErrorMessage, which is shown as is. Returning False
        ' keeps the dialog open.
        If Not DbSqlCeHelper.CreateDatabase(providerName, connectionString, originalErrorMessage) Then

            MsgBox(originalErrorMessage, MsgBoxStyle.Critical, Text)
            Return False

        End If

        Return True

    End Function

#End Region

#Region " Private "

    Private CollationsList As New BindingList(Of CultureInfo)
    Private Sub LoadCollations()

        ' Only specific cultures are listed, each with its own LCID for the connection string.
        Dim orderedcultures As CultureInfo() = CultureInfo.GetCultures(CultureTypes.SpecificCultures)
        Array.Sort(Of CultureInfo)(orderedcultures, New NamePropertyComparer(Of CultureInfo)("EnglishName"))
        For Each item As CultureInfo In orderedcultures
            CollationsList.Add(item)
        Next

    End Sub

    Private Shared Function IsValidFileName(ByVal fileName As String) As Boolean

        Try

            ' Check for null or empty strings
            If String.IsNullOrEmpty(fileName) Then
                Return False
            End If

            ' Check for invalid characters - strip off any semicolons
            ' because System.Data.SqlClient.SqlConnectionStringBuilder
            ' allows for encapsulating semicolons in double quotes
            If fileName.IndexOfAny({";"c}) >= 0 Then
                Return False
            End If

            ' Check for invalid characters
            If Not String.Equals(fileName, String.Join("", fileName.Split(Path.GetInvalidPathChars)), StringComparison.Ordinal) Then
                Return False
            End If

            ' Check for a valid file name. This step will throw 
            ' an exception if the file name is not in a known format.
            If (New FileInfo(fileName)) Is Nothing Then
                Return False
            End If

            Return True

        Catch ex As ArgumentException

        Catch ex As PathTooLongException

        Catch ex As NotSupportedException

        End Try

        ' Reached only after one of the caught exceptions.
        Return False

    End Function

    Private Function CheckFileName() As Boolean

        ' Checks that filename is not empty and a valid file name.
        If String.IsNullOrEmpty(TextBoxFileName.Text) Then
            MsgBox(LocalizationManager.GetString("The file name cannot be empty. Provide a file name to create a database."), MsgBoxStyle.Critical, Text)
            Return False
        End If

        ' Validates the text box contents, before any ".sdf" or directory is added.
        If Not IsValidFileName(TextBoxFileName.Text) Then
            MsgBox(LocalizationManager.GetString("The file name is incorrect. Provide a valid file name to create a database."), MsgBoxStyle.Critical, Text)
            Return False
        End If

        Return True

    End Function

    Private Function CheckOverwriteFile() As Boolean

        ' Checks that the file not already exists if the user hasn't asked to overwrite it.
        If Not CheckBoxOverwriteFile.Checked AndAlso File.Exists(FileName) Then
            MsgBox(LocalizationManager.GetString("File '{0}' already exist. Try using a different database name.", TextBoxFileName.Text), MsgBoxStyle.Critical, Text)
            Return False
        End If

        Return True

    End Function

    Private Function CheckPassword() As Boolean

        ' Checks the passwords match.
        If Not String.Equals(TextBoxPassword.Text, TextBoxConfirmPassword.Text, StringComparison.Ordinal) Then
            MsgBox(LocalizationManager.GetString("The passwords you typed do not match. Type the new password in both text boxes."), MsgBoxStyle.Critical, Text)
            Return False
        End If

        Return True

    End Function

    Private Function ConfirmEmptyPassword() As Boolean

        ' If the user did not specify a password we still want to warn him that this is a bad use
        ' and that a password should be set for the database to encrypt it.
        If String.IsNullOrEmpty(TextBoxPassword.Text) Then

            ' "No" returns False so the click is abandoned. "Yes" continues with EncryptionMode
            ' cleared.
            Dim result As MsgBoxResult = MsgBox(LocalizationManager.GetString("Are you sure you want to create a database without password protection?"), MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, Text)
            If result = MsgBoxResult.No Then
                Return False ' Ask again.
            End If

        End If

        Return True

    End Function

    ''' <summary>
    ''' Item count tells whether "UNENCRYPTED" sits at index 0: three items means present, two means
    ''' removed. Index 0 is then "UNENCRYPTED" with an empty password and "Platform Default"
    ''' otherwise. Adding or removing items in Load breaks these counts.
    ''' </summary>
    Private Sub UpdateEncryptionMode()

        ' The user may choose not to use password protection for the database.
        If String.IsNullOrEmpty(TextBoxPassword.Text) Then

            ' If a 'unencrypted' should be offered a choice.
            If ComboBoxEncryptionMode.Items.Count = 2 Then
                ComboBoxEncryptionMode.Items.Insert(0, "UNENCRYPTED")
            End If
            ComboBoxEncryptionMode.SelectedIndex = 0

        Else

            ' If a 'unencrypted' should not be offered.
            If ComboBoxEncryptionMode.Items.Count = 3 Then
                ComboBoxEncryptionMode.Items.RemoveAt(0)
            End If
            ComboBoxEncryptionMode.SelectedIndex = 0

        End If

    End Sub

#End Region

End Class
