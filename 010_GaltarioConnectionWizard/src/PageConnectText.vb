Imports System.ComponentModel
Imports System.Text
Imports Galtario.Core
Imports Galtario.Data

''' <summary>
''' A wizard page that sets up a connection to a text file. Reload builds a code-page combo holding
''' an Auto entry plus each system encoding, shows the stored file name and code page, and tests the
''' connection. Typing a file name, or choosing one with Browse, updates
''' ConnectionData.Connection.FileName; while the page is visible, typing starts a new test. Each
''' test sets StepComplete. Confirm returns StepComplete and, for text providers, first writes the
''' code page and fixed object settings into the shared ConnectionData.
''' </summary>
Public Class PageConnectText

    Friend Overrides Sub AutoResize()
        'no autoresize
    End Sub

    Friend Overrides Function Confirm() As Boolean
        Dim data As DbConnectionData = Me.ConnectionData

        If Me.ConnectionData.Connection.Provider.Server.IsText Then
            ' The Auto entry has value 0 and is stored as an empty string. Any other choice is
            ' stored as its decimal text, for example 65001 becomes "65001", which Reload parses
            ' back.
            data.Connection.CodePage = If(CInt(ComboBoxCodePage.SelectedValue) = 0, _
                                           String.Empty, CStr(ComboBoxCodePage.SelectedValue))
            data.EnableAddIn = True
            data.ObjectInfo.ObjectSchema = Nothing
            data.ObjectInfo.ObjectName = Nothing
            ' A text source has no schema or object name, so the file name serves as the object
            ' code.
            data.ObjectInfo.ObjectCode = data.Connection.FileName
            data.ObjectInfo.ObjectType.TypeName = "TEXT"
            data.QueryList = "(Default)"
            data.QueryLocked = True

        End If
        ' This does not run a new test. It returns the result of the most recent TestConnection,
        ' and it does so even when the provider is not a text provider.
        Return Me.StepComplete
    End Function

    Friend Overrides Sub Reload()
        BindControls()
        TextBoxFileName.Text = ConnectionData.Connection.FileName
        ' If the stored code page is empty or not numeric, this stays 0, and the combo selects the
        ' Auto entry.
        Dim codePage As Integer = 0
        If Not String.IsNullOrEmpty(ConnectionData.Connection.CodePage) Then
            If Not Integer.TryParse(ConnectionData.Connection.CodePage, codePage) Then
                codePage = 0
            End If
        End If

        ComboBoxCodePage.SelectedValue = codePage

        HasNextStep = False

        TestConnection()

    End Sub


    Private Sub PageConnectText_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        If Me.Visible Then
            ' The window is shrunk back to its minimum size every time this page is shown.
            Me.ParentForm.Size = Me.ParentForm.MinimumSize
        End If
    End Sub

    Friend Class CodePageInfo
        Public Property CodePage As Integer
        Public Property CodePageName As String
    End Class

    Friend Property CodePageList As BindingList(Of PageConnectText.CodePageInfo)

    Private Sub BindControls()
        ' The encoding list is built only once and reused on later reloads. The combo is still
        ' rebound on every reload.
        If CodePageList Is Nothing Then
            CodePageList = New BindingList(Of CodePageInfo)

            CodePageList.Add(New CodePageInfo() With {.CodePage = 0, .CodePageName = LocalizationManager.GetString("Auto")})

            For Each enc As EncodingInfo In Encoding.GetEncodings()
                CodePageList.Add(New CodePageInfo() With {.CodePage = enc.CodePage, .CodePageName = enc.DisplayName})
            Next enc
        End If

        ComboBoxCodePage.DataSource = CodePageList
        ComboBoxCodePage.ValueMember = "CodePage"
        ComboBoxCodePage.DisplayMember = "CodePageName"

    End Sub

    Private Function TestConnection() As DbExecuteStatus
        Dim result As DbExecuteStatus
        With Me
            .Cursor = Cursors.WaitCursor
            Try
                result = DbLoader.TestConnection(ConnectionData.Connection, True, 0)
            Finally
                .Cursor = Cursors.Default
            End Try
            ' StepComplete becomes true only for an Ok result. If the test throws, the cursor is
            ' still restored, but StepComplete keeps its previous value.
            StepComplete = (result = DbExecuteStatus.Ok)
            Return result
        End With
    End Function

    Private Sub ButtonBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowse.Click
        Dim fileName As String = TextBoxFileName.Text

        OpenFileDialog1.FileName = fileName

        ' The initial directory is chosen only while it is still empty. It comes from the typed
        ' path when that path is valid and has a directory part. Otherwise it falls back to
        ' ConnectionData.InitialDirectory; for example, "data.csv" alone falls back.
        If String.IsNullOrEmpty(OpenFileDialog1.InitialDirectory) Then
            If String.IsNullOrEmpty(fileName) _
                OrElse
                    fileName.IndexOfAny(System.IO.Path.GetInvalidPathChars()) >= 0 _
                    OrElse
                    String.IsNullOrEmpty(System.IO.Path.GetDirectoryName(fileName)) Then
                OpenFileDialog1.InitialDirectory = ConnectionData.InitialDirectory
            Else
                OpenFileDialog1.InitialDirectory = System.IO.Path.GetDirectoryName(fileName)
            End If
        End If


        OpenFileDialog1.Filter = LocalizationManager.GetString(ConnectionData.Connection.Provider.Server.FileNameFilter)
        OpenFileDialog1.FilterIndex = PageConnectText.GetFilterIndex(OpenFileDialog1.Filter, OpenFileDialog1.FileName)

        OpenFileDialog1.RestoreDirectory = False
        OpenFileDialog1.Multiselect = False

        OpenFileDialog1.CheckFileExists = True
        OpenFileDialog1.ValidateNames = False

        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then

            fileName = OpenFileDialog1.FileName

            ' A file inside the initial directory is stored as its bare name, except in
            ' MakeFrameworkWorkbook mode. The directory is compared both with and without a
            ' trailing backslash.
            If System.IO.Path.GetDirectoryName(fileName) = (ConnectionData.InitialDirectory) _
                            OrElse System.IO.Path.GetDirectoryName(fileName) = (ConnectionData.InitialDirectory + "\") Then
                If (ConnectionData.DialogMode <> ConnectDialogMode.MakeFrameworkWorkbook) Then
                    ConnectionData.Connection.FileName = System.IO.Path.GetFileName(fileName)
                Else
                    ConnectionData.Connection.FileName = fileName

                End If

            Else
                ConnectionData.Connection.FileName = fileName

            End If

            TextBoxFileName.Text = ConnectionData.Connection.FileName


        End If

    End Sub

    ''' <summary>
    ''' Returns the 1-based index of the first pattern that contains the file's extension. For
    ''' "Text|*.txt|CSV|*.csv|All|*.*" and "a.csv", the patterns sit at 1, 3 and 5; the match is at
    ''' 3, so the index is (3+1)\2 = 2. With no match, the *.* pair is used, or 1 if there is none.
    ''' A file with no extension matches the first pattern.
    ''' </summary>
    Friend Shared Function GetFilterIndex(ByVal filter As String, ByVal fileName As String) As Integer
        'Each record on the file dialog other than All is made by <Filter Text>|<Extension>
        'So, the Filter Index is the position of the Filter Text

        Dim result As Integer

        If String.IsNullOrEmpty(filter) OrElse String.IsNullOrEmpty(fileName) Then
            Return 1
        End If

        Dim filters() As String = filter.Split(New String() {"|"}, StringSplitOptions.None)

        Dim extension As String = System.IO.Path.GetExtension(fileName)
        For i As Integer = 1 To filters.Length - 1 Step 2
            If (filters(i).IndexOf(extension, StringComparison.OrdinalIgnoreCase) >= 0) Then
                result = ((i + 1) \ 2)
                Return result
            End If
        Next i
        'not found, look for *.*
        extension = "*.*"
        For i As Integer = 1 To filters.Length - 1 Step 2
            If (filters(i).IndexOf(extension, StringComparison.OrdinalIgnoreCase) >= 0) Then
                result = ((i + 1) \ 2)
                Return result
            End If
        Next i

        Return 1
    End Function

    Private Sub ButtonTestConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonTestConnection.Click
        Dim status As DbExecuteStatus = TestConnection()

        If status = DbExecuteStatus.Ok Then
            MsgBox(LocalizationManager.GetString("Test connection succeeded."), MsgBoxStyle.Information, Me.ParentForm.Text)
        Else
            ' On failure the message comes from DbLoader.LastMessage.
            MsgBox(DbLoader.LastMessage(), MsgBoxStyle.Exclamation, Me.ParentForm.Text)
        End If
    End Sub

    Private Sub TextBoxFileName_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxFileName.TextChanged
        ' The check on Visible skips tests while the page is hidden. While it is visible, every
        ' edit stores the name and runs a full connection test.
        If (Me.Visible) Then
            ConnectionData.Connection.FileName = TextBoxFileName.Text
            TestConnection()
        End If
    End Sub

End Class
