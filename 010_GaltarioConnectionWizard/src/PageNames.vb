' Lets the user pick the schema and table that the data will be published to, and warns when an
' existing table will be dropped or a new schema created. Reload binds both combo boxes to
' ConnectionData.ObjectInfo once, reads the model values into them, and refills the schema and
' object lists from the database only when the connection string changed or a script was executed.
' Every edit in either combo box recomputes IsNewSchema and IsNewTable and the step's completion
' state. Confirm reads those flags when it generates the SQL, after the user has accepted any drop
' or republish question.
Imports System.ComponentModel
Imports Galtario.Core
Imports Galtario.Data

Public Class PageNames
    Inherits PageBase

    Public Sub New()
        MyBase.New()

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Overrides the base hook with no action, so resizing leaves the controls where the designer
    ''' placed them.
    ''' </summary>
    Friend Overrides Sub AutoResize()
        ' Do nothing.
    End Sub

    ''' <summary>
    ''' The SQL is generated only after the drop or republish check passes, so a refused question
    ''' leaves ConnectionData.SQL unchanged.
    ''' </summary>
    Friend Overrides Function Confirm() As Boolean
        If Not ConfirmDropOrRepublishTable() Then
            Return False
        Else
            ' IsNewSchema and IsNewTable are as current as the last CheckPublishTableName call,
            ' which every combo box edit and every Reload makes.
            ConnectionData.SQL = ConnectionData.PublishData.GenerateSQL(ConnectionData.ObjectInfo.ObjectSchema, ConnectionData.ObjectInfo.ObjectName, IsNewSchema, IsNewTable)
            Return True
        End If
    End Function

    Friend Overrides Sub Reload()
        ' Servers without schema support get a cleared schema before the binding reads it, so no
        ' schema from an earlier connection is shown.
        If Not ConnectionData.Connection.Provider.Server.IsSchemaSupported Then
            ConnectionData.ObjectInfo.ObjectSchema = Nothing
        End If
        ' Bindings are added only on the first Reload, because adding a second "Text" binding to
        ' the same control throws ArgumentException.
        If ComboBoxTableSchema.DataBindings.Count = 0 Then
            ' Bind the controls.
            ComboBoxTableSchema.DataBindings.Add("Text", ConnectionData.ObjectInfo, "ObjectSchema")
            ComboBoxTableName.DataBindings.Add("Text", ConnectionData.ObjectInfo, "ObjectName")
            ConnectionData.ObjectInfo.ObjectType.TypeName = "TABLE"
        End If
        ' ReadValue refreshes the combo text from ObjectInfo on every Reload, not only when the
        ' binding is created.
        ComboBoxTableSchema.DataBindings.Item("Text").ReadValue()
        ComboBoxTableName.DataBindings.Item("Text").ReadValue()

        ' The Finally block restores the cursor even when FillSchemasAndNames throws, for example
        ' UnsupportedDbFeaturesException.
        Cursor = Cursors.WaitCursor
        Try
            FillSchemasAndNames()
        Finally
            Cursor = Cursors.Default
        End Try

        ' This also runs when FillSchemasAndNames returned early from its cache, so the flags
        ' match the text just read.
        CheckPublishTableName()

        UpdateStepComplete()
    End Sub

    Private Sub UpdateStepComplete()
        ' A table name is always required, but a schema is required only when the server demands
        ' one. For example, an empty schema with table "Orders" completes the step on a server
        ' where IsSchemaRequired is False.
        StepComplete = ((Not String.IsNullOrEmpty(ComboBoxTableSchema.Text) OrElse Not ConnectionData.Connection.Provider.Server.IsSchemaRequired) AndAlso _
            Not String.IsNullOrEmpty(ComboBoxTableName.Text))
    End Sub

    ''' <summary>
    ''' Check and confirm the drop or republish of the existing table in the database.
    ''' </summary>
    ''' <returns>True if OK otherwise false.</returns>
    Private Function ConfirmDropOrRepublishTable() As Boolean
        ' Confirm the drop of an existing table or the republish of the same table.
        Dim msg As String = Nothing

        ' The qualified object name is compared with the last published one and shown in the
        ' questions.
        Dim newPublish = ConnectionData.Connection.Provider.Server.GetQueryObject(ConnectionData.ObjectInfo.ObjectSchema, ConnectionData.ObjectInfo.ObjectName)

        ' If a script already ran against this same object, no question is asked. If it ran and
        ' the target is now a new table, the user confirms the switch. If it ran and the target is
        ' another existing table, the switch and drop questions are joined. If nothing ran yet and
        ' the table exists, only the drop is confirmed. A new, unpublished table leaves msg empty,
        ' so no question is asked.
        If ConnectionData.ScriptExecuted AndAlso PublishedObject = newPublish Then
            ' The table was already published with success.
            Return True
        ElseIf ConnectionData.ScriptExecuted AndAlso IsNewTable Then
            ' The table was already published with success but a new table/schema..
            msg = LocalizationManager.GetString("You have already successfully publish the data to the {0} table.\r\nAre you sure you want to publish the data to a new table?", PublishedObject)
        ElseIf ConnectionData.ScriptExecuted Then
            ' The table was already published with success.
            msg = LocalizationManager.GetString("You have already successfully publish the data to the {0} table.\r\nAre you sure you want to publish the data to a new table?", PublishedObject) & vbCrLf & vbCrLf & LocalizationManager.GetString("Are you sure you want to drop the {0} table before the export?", newPublish)
        ElseIf Not IsNewTable Then
            ' A drop of an existent published table not yet published with success but the table exists.
            msg = LocalizationManager.GetString("Are you sure you want to drop the {0} table before the export?", newPublish)
        End If
        ' Any answer other than Yes, including Cancel, vetoes the step.
        If Not String.IsNullOrEmpty(msg) AndAlso MsgBox(msg, MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, ParentForm.Text) <> MsgBoxResult.Yes Then
            Return False
        Else
            ' Save the published table.
            PublishedObject = newPublish
            ' Clearing the flag makes the next Confirm treat the accepted object as not yet
            ' published.
            ConnectionData.ScriptExecuted = False
        End If
        Return True
    End Function

    ''' <summary>
    ''' This is the qualified object name accepted by the last successful Confirm.
    ''' </summary>
    Private PublishedObject As String

    Friend ReadOnly Property ObjectInfoList() As BindingList(Of IDbObjectInfo)
        Get
            Return _ObjectInfoList
        End Get
    End Property

    Private _ObjectInfoList As New BindingList(Of IDbObjectInfo)()

    Friend ReadOnly Property SchemaList() As IList(Of String)
        Get
            Return _SchemaList
        End Get
    End Property

    Private _SchemaList As New List(Of String)()

    ''' <summary>
    ''' The last connection string loaded.
    ''' </summary>
    ''' <remarks>This is used to read the list of objects (and the tables).</remarks>
    Private LastFillConnectionString As String
    ''' <summary>
    ''' The last schema loaded.
    ''' </summary>
    ''' <remarks>This is used to read the list of objects (and the tables).</remarks>
    Private LastSchema As String = String.Empty
    ''' <summary>
    ''' Together with LastSchema, this lets UpdateTableNames skip rebuilding the name list while the
    ''' schema is unchanged.
    ''' </summary>
    Private TableNamesLoaded As Boolean = False
    ''' <summary>
    ''' This flag and IsNewTable are written only by CheckPublishTableName and read by Confirm and
    ''' GenerateSQL.
    ''' </summary>
    Private IsNewSchema As Boolean = False
    Private IsNewTable As Boolean = False

    ''' <summary>
    ''' The list is cleared first and then loaded with the "(Default)" filter. On a load failure the
    ''' loader's message is shown and the page goes on with whatever was loaded.
    ''' </summary>
    Friend Sub FillObjectList()
        ObjectInfoList.Clear()
        With ConnectionData
            If Not DbLoader.LoadObjects(Of IDbObjectInfo)(.Connection, "(Default)", ObjectInfoList, .DataLanguage) Then
                DbLoader.ShowLastMessage(ParentForm.Text)
            End If
        End With
    End Sub

    Friend Sub FillSchemaList()
        If Not DbLoader.LoadSchemas(ConnectionData.Connection, SchemaList) Then
            DbLoader.ShowLastMessage(ParentForm.Text)
        End If

        ' Remove the (good) read-only schemas like Internal
        Dim readOnlySchemas = ConnectionData.Connection.Provider.Server.ReadOnlySchemas
        ' The loop runs backwards so that RemoveAt does not shift entries that have not been
        ' visited yet.
        For i = SchemaList.Count - 1 To 0 Step -1
            If readOnlySchemas.Contains(SchemaList(i)) Then
                SchemaList.RemoveAt(i)
            End If
        Next
    End Sub

    Private Sub FillSchemasAndNames()
        ' The lists are reloaded when the connection string changes, or when ScriptExecuted is
        ' set, since the published table may now exist.
        If LastFillConnectionString = ConnectionData.Connection.DatabaseConnectionString AndAlso Not ConnectionData.ScriptExecuted Then
            Return
        Else
            LastFillConnectionString = ConnectionData.Connection.DatabaseConnectionString
        End If
        ' Resetting these forces UpdateTableNames to rebuild the names from the freshly loaded
        ' objects.
        LastSchema = String.Empty
        TableNamesLoaded = False
        FillObjectList()

        FillSchemaList()

        ' In this case all the object info are filled.
        ComboBoxTableSchema.Items.Clear()
        ComboBoxTableSchema.Enabled = True
        ' The list is locked to existing schemas unless the loader returned a "(New)" entry. That
        ' entry is never shown; it only switches the box to editable so a new schema can be typed.
        ComboBoxTableSchema.DropDownStyle = ComboBoxStyle.DropDownList
        For i = 0 To SchemaList.Count - 1
            If SchemaList(i) = "(New)" Then
                ComboBoxTableSchema.DropDownStyle = ComboBoxStyle.DropDown
            Else
                ComboBoxTableSchema.Items.Add(SchemaList(i))
            End If
        Next
        ' With no usable schemas, the box is disabled and given one default entry chosen by server
        ' type. Unknown server types throw.
        If ComboBoxTableSchema.Items.Count = 0 Then
            ComboBoxTableSchema.Enabled = False
            Select Case ConnectionData.Connection.Provider.Server.ServerType
                Case DbServerType.SqlServerCE
                    ComboBoxTableSchema.Items.Add("dbo")
                Case DbServerType.SQLServer
                    ComboBoxTableSchema.Items.Add("")
                Case DbServerType.Oracle
                    ComboBoxTableSchema.Items.Add(ConnectionData.Connection.UserName)
                Case DbServerType.DB2
                    ComboBoxTableSchema.Items.Add(ConnectionData.Connection.UserName)
                Case DbServerType.MySQL
                    ComboBoxTableSchema.Items.Add(ConnectionData.Connection.Database)
                Case DbServerType.SQLite
                    ComboBoxTableSchema.Items.Add(ConnectionData.Connection.Database)
                Case Else
                    Throw New UnsupportedDbFeaturesException(ConnectionData.Connection.Provider.Server.ServerType)
            End Select
        End If
        ' The selection prefers the saved schema, then the database name, then the user name, then
        ' the first entry. For example, an empty saved schema with Database "sales" listed selects
        ' "sales". Index 0 always exists here, because an empty list either received a default
        ' entry or threw.
        If Not String.IsNullOrEmpty(ConnectionData.ObjectInfo.ObjectSchema) AndAlso ComboBoxTableSchema.Items.IndexOf(ConnectionData.ObjectInfo.ObjectSchema) > -1 Then
            ComboBoxTableSchema.SelectedIndex = ComboBoxTableSchema.Items.IndexOf(ConnectionData.ObjectInfo.ObjectSchema)
        ElseIf Not String.IsNullOrEmpty(ConnectionData.Connection.Database) AndAlso ComboBoxTableSchema.Items.IndexOf(ConnectionData.Connection.Database) > -1 Then
            ComboBoxTableSchema.SelectedIndex = ComboBoxTableSchema.Items.IndexOf(ConnectionData.Connection.Database)
        ElseIf Not String.IsNullOrEmpty(ConnectionData.Connection.UserName) AndAlso ComboBoxTableSchema.Items.IndexOf(ConnectionData.Connection.UserName) > -1 Then
            ComboBoxTableSchema.SelectedIndex = ComboBoxTableSchema.Items.IndexOf(ConnectionData.Connection.UserName)
        Else
            ComboBoxTableSchema.SelectedIndex = 0
        End If
        ' The model takes the selected entry, so the binding and the selection agree on it.
        ConnectionData.ObjectInfo.ObjectSchema = CStr(ComboBoxTableSchema.SelectedItem)

        UpdateTableNames()
    End Sub

    Private Sub UpdateTableNames()
        ' The schema is lowercased so that matching object schemas ignores case.
        Dim newSchema = LCase(ComboBoxTableSchema.Text)
        ' If the list was already built for this schema, only the flags are refreshed.
        If TableNamesLoaded AndAlso newSchema = LastSchema Then
            ' No need to update the combo table names.
            ' Just check the table name state.
            CheckPublishTableName()
            Return
        End If
        LastSchema = newSchema
        TableNamesLoaded = True
        ' In this case all the object info are filled.
        Dim tableName = ConnectionData.ObjectInfo.ObjectName
        ComboBoxTableName.Items.Clear()
        For i = 0 To ObjectInfoList.Count - 1
            With ObjectInfoList(i)
                ' Only tables are listed, and only those of the chosen schema, compared in lower
                ' case.
                If .ObjectType.IsDbTable And LCase(.ObjectSchema) = newSchema Then
                    ComboBoxTableName.Items.Add(.ObjectName)
                End If
            End With
        Next
        If Not String.IsNullOrEmpty(tableName) Then
            If ComboBoxTableName.Items.IndexOf(tableName) > -1 Then
                ComboBoxTableName.SelectedIndex = ComboBoxTableName.Items.IndexOf(tableName)
            Else
                ComboBoxTableName.Text = tableName
            End If
        End If
        CheckPublishTableName()
    End Sub

    Private Sub CheckPublishTableName()
        ' FindStringExact ignores case, so with "Orders" listed, typing "orders" counts as the
        ' existing table and shows the drop warning. Typing "Orders2" makes IsNewTable True and
        ' clears the message. A new schema always implies a new table.
        IsNewSchema = Not String.IsNullOrEmpty(ComboBoxTableSchema.Text) AndAlso ComboBoxTableSchema.FindStringExact(ComboBoxTableSchema.Text) = -1
        IsNewTable = IsNewSchema OrElse (Not String.IsNullOrEmpty(ComboBoxTableName.Text) AndAlso ComboBoxTableName.FindStringExact(ComboBoxTableName.Text) = -1)

        If IsNewSchema Then
            LabelTableNameMessage.Text = vbCrLf & LocalizationManager.GetString("New schema {0} will be created.", ComboBoxTableSchema.Text) & vbCrLf
        ElseIf Not String.IsNullOrEmpty(ComboBoxTableName.Text) And Not IsNewTable Then
            LabelTableNameMessage.Text = vbCrLf & LocalizationManager.GetString("Table {0}.{1} exists in the database and will be dropped before the export!", ComboBoxTableSchema.Text, ComboBoxTableName.Text) & vbCrLf
        Else
            LabelTableNameMessage.Text = String.Empty
        End If
    End Sub

    Private Sub ComboBoxTableSchema_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxTableSchema.SelectionChangeCommitted
        ' At SelectionChangeCommitted time, Text can still hold the previous value, so the
        ' committed item is copied into it before the names are updated.
        ComboBoxTableSchema.Text = CStr(ComboBoxTableSchema.SelectedItem)
        UpdateTableNames()
        UpdateStepComplete()
    End Sub

    Private Sub ComboBoxTableSchema_TextUpdate(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxTableSchema.TextUpdate
        UpdateTableNames()
        UpdateStepComplete()
    End Sub

    Private Sub ComboBoxTableName_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxTableName.SelectionChangeCommitted
        ComboBoxTableName.Text = CStr(ComboBoxTableName.SelectedItem)
        CheckPublishTableName()
        UpdateStepComplete()
    End Sub

    Private Sub ComboBoxTableName_TextUpdate(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxTableName.TextUpdate
        CheckPublishTableName()
        UpdateStepComplete()
    End Sub

    ''' <summary>
    ''' Only letters, digits, underscore and control keys such as Backspace are accepted. Letters
    ''' are converted to the server's object-name case, so typed names match the listed ones.
    ''' </summary>
    Private Sub ComboBoxTableName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ComboBoxTableName.KeyPress
        ' Check if it is not a control and it is not a letter, digit, or underscore.
        If Not (Char.IsLetterOrDigit(e.KeyChar) OrElse e.KeyChar = "_" OrElse Char.IsControl(e.KeyChar)) Then
            ' Prevents characters from being entered if they aren't in the range.
            e.Handled = True
        ElseIf Char.IsLetterOrDigit(e.KeyChar) Then
            ' Transform the value to use it in the comparaison.
            If ConnectionData.PublishData.Server.IsDatabaseObjectInUppercase Then
                e.KeyChar = Char.ToUpperInvariant(e.KeyChar)
            ElseIf ConnectionData.PublishData.Server.IsDatabaseObjectInLowercase Then
                e.KeyChar = Char.ToLowerInvariant(e.KeyChar)
            End If
        End If
    End Sub

End Class
