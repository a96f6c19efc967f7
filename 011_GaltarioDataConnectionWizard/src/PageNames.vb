' Runs a wizard page where the user picks or types the target schema and table for publishing
' data, and then builds the publishing SQL for that target. Reload binds both combo boxes to
' ConnectionData.ObjectInfo. FillSchemasAndNames then loads objects and schemas, but only when the
' connection changed or a script has run, and UpdateTableNames lists the tables of the chosen
' schema. CheckPublishTableName sets IsNewSchema and IsNewTable from the combo texts, and the
' event handlers rerun it on every edit. Confirm relies on those flags, first to decide the drop
' or republish prompt and then to pass them to GenerateSQL.
Imports System.ComponentModel
Imports System.Windows
Imports Galtario.Data.Globalization
Imports Galtario.Globalization

Public Class PageNames
    Inherits PageBase

    ''' <summary>
    ''' QueryObject of the last target the user confirmed. ConfirmDropOrRepublishTable compares it
    ''' with the current target to decide whether to prompt again after a script has run.
    ''' </summary>
    Private PublishedObject As String
    Private ReadOnly _ObjectInfoList As New BindingList(Of IDbObjectInfo)
    Private ReadOnly _SchemaList As New List(Of String)
    ''' <summary>
    ''' Cache key for FillSchemasAndNames. The lists are reloaded only when this differs from the
    ''' current connection string or ScriptExecuted is set.
    ''' </summary>
    Private LastFillConnectionString As String
    ''' <summary>
    ''' Holds the lowercased schema text whose tables are currently listed.
    ''' </summary>
    Private LastSchema As String = String.Empty
    Private TableNamesLoaded As Boolean = False
    ''' <summary>
    ''' Set by CheckPublishTableName and passed to GenerateSQL together with IsNewTable.
    ''' </summary>
    Private IsNewSchema As Boolean = False
    Private IsNewTable As Boolean = False

    Friend Overrides Sub AutoResize()
    End Sub

    ''' <summary>
    ''' Returns False, leaving the SQL untouched, when the user declines the prompt.
    ''' </summary>
    Friend Overrides Function Confirm() As Boolean
        If Not ConfirmDropOrRepublishTable() Then
            Return false
        End If

        ' The flags are current here because CheckPublishTableName runs on every Reload and every
        ' combo change.
        ConnectionData.SQL = ConnectionData.PublishData.GenerateSQL(ConnectionData.ObjectInfo.ObjectSchema, ConnectionData.ObjectInfo.ObjectName, IsNewSchema, IsNewTable)

        Return True
    End Function

    Friend Overrides Sub Reload()
        With ConnectionData
            ' Bindings are added only on the first Reload, so revisiting the page does not add a
            ' second "Text" binding. The object type is set to TABLE at the same time.
            If ComboBoxTableSchema.DataBindings.Count = 0 Then
                ComboBoxTableSchema.DataBindings.Add("Text", .ObjectInfo, "ObjectSchema")
                ComboBoxTableName.DataBindings.Add("Text", .ObjectInfo, "ObjectName")
                .ObjectInfo.ObjectType.TypeName = "TABLE"
            End If

            ' Pushes the current ObjectInfo values into the combos, because ObjectInfo may have
            ' changed while the page was away.
            ComboBoxTableSchema.DataBindings("Text").ReadValue()
            ComboBoxTableName.DataBindings("Text").ReadValue()
        End With

        Me.Cursor = Cursors.WaitCursor
        ' Finally restores the cursor even when loading throws, for example
        ' UnsupportedDbFeaturesException.
        Try
            FillSchemasAndNames()
        Finally
            Me.Cursor = Cursors.Default
        End Try

        CheckPublishTableName()
        UpdateStepComplete()
    End Sub

    Private Sub UpdateStepComplete()
        ' AndAlso binds tighter than OrElse, so an empty schema blocks the step only if the server
        ' requires one. With schema "", no schema required and name "T", the step is complete.
        StepComplete = Not (String.IsNullOrEmpty(ComboBoxTableSchema.Text) AndAlso ConnectionData.Connection.Provider.Server.IsSchemaRequired _
                            OrElse string.IsNullOrEmpty(ComboBoxTableName.Text))
    End Sub

    ''' <summary>
    ''' Cases in order: script run and target unchanged gives True with no prompt. Script run and
    ''' new table asks about publishing again. Script run and an existing table also warns about the
    ''' drop. No script and an existing table gives only the drop warning. No script and a new table
    ''' gives no prompt.
    ''' </summary>
    Private Function ConfirmDropOrRepublishTable() As Boolean
        Dim Message As String = Nothing

        If ConnectionData.ScriptExecuted AndAlso PublishedObject = ConnectionData.ObjectInfo.QueryObject Then
            Return True
        ElseIf ConnectionData.ScriptExecuted AndAlso IsNewTable Then
            Message = LocalizationManager.GetString("You have already successfully publish the data to the {0} table.\r\nAre you sure you want to publish the data to a new table?", PublishedObject)
        ElseIf ConnectionData.ScriptExecuted Then
            Message = LocalizationManager.GetString("You have already successfully publish the data to the {0} table.\r\nAre you sure you want to publish the data to a new table?", PublishedObject) & _
                vbNewLine & vbNewLine & LocalizationManager.GetString("Are you sure you want to drop the {0} table before the export?", ConnectionData.ObjectInfo.QueryObject)
        ElseIf Not IsNewTable Then
            Message = LocalizationManager.GetString("Are you sure you want to drop the {0} table before the export?", ConnectionData.ObjectInfo.QueryObject)
        End If

        If Not string.IsNullOrEmpty(Message) Then
            ' No and Cancel are both treated as a refusal.
            If MsgBox(Message, CType(MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, MsgBoxStyle), ParentForm.Text) <> MsgBoxResult.Yes Then
                Return False
            End If
        End If

        ' Records the accepted target and clears ScriptExecuted, so the next Confirm for the same
        ' unchanged choice falls through the cases without asking.
        PublishedObject = ConnectionData.ObjectInfo.QueryObject
        ConnectionData.ScriptExecuted = False
        Return true
    End Function

    Friend ReadOnly Property ObjectInfoList As BindingList(Of IDbObjectInfo)
        Get
            Return _ObjectInfoList
        End Get
    End Property

    Friend ReadOnly Property SchemaList As IList(Of String)
        Get
            Return _SchemaList
        End Get
    End Property

    Friend Sub FillObjectList()
        ' On a load failure the loader's message is shown and the list stays in whatever state the
        ' loader left it.
        ObjectInfoList.Clear()
        With ConnectionData
            If Not DbLoader.LoadObjects(.Connection, "(Default)", ObjectInfoList, .DataLanguage) Then
                DbLoader.ShowLastMessage(ParentForm.Text)
            End If
        End With
    End Sub

    Friend Sub FillSchemaList()
        If Not DbLoader.LoadSchemas(ConnectionData.Connection, SchemaList) Then
            DbLoader.ShowLastMessage(ParentForm.Text)
        End If

        Dim l As ISet(Of String) = ConnectionData.Connection.Provider.Server.ReadOnlySchemas
        ' Iterates backwards so RemoveAt does not shift entries not yet checked.
        For i As Integer = SchemaList.Count - 1 To 0 Step -1
            If l.Contains(SchemaList(i)) Then
                SchemaList.RemoveAt(i)
            End If
        Next

    End Sub

    Private Sub FillSchemasAndNames()
        ' Skipping the reload keeps the user's current combo contents. After a script has run the
        ' lists are refreshed so a newly created table or schema appears.
        If LastFillConnectionString = ConnectionData.Connection.DatabaseConnectionString AndAlso Not ConnectionData.ScriptExecuted Then
            Return
        End If

        LastFillConnectionString = ConnectionData.Connection.DatabaseConnectionString
        ' Clearing LastSchema and TableNamesLoaded forces UpdateTableNames to rebuild the name list
        ' for the new object list.
        LastSchema = String.Empty
        TableNamesLoaded = False

        'Update the object and schema lists
        FillObjectList()
        FillSchemaList()

        'Set the schema available
        ComboBoxTableSchema.Items.Clear()
        ComboBoxTableSchema.Enabled = True
        ComboBoxTableSchema.DropDownStyle = ComboBoxStyle.DropDownList
        For index As Integer = 0 To SchemaList.Count - 1
            'If (New) schema is allowed, allow the user to enter a new schema name
            If SchemaList(index) = "(New)" Then
                ComboBoxTableSchema.DropDownStyle = ComboBoxStyle.DropDown
            Else
                ComboBoxTableSchema.Items.Add(SchemaList(index))
            End If
        Next

        'If no other schema is available, add the default schema of the server type.
        If ComboBoxTableSchema.Items.Count = 0 Then
            ComboBoxTableSchema.Enabled = False
            Select Case ConnectionData.Connection.Provider.Server.ServerType
                Case DbServerType.Access
                    ComboBoxTableSchema.Items.Add("dbo")
                Case DbServerType.CompactEdition
                    ComboBoxTableSchema.Items.Add(String.Empty)
                Case DbServerType.PostgreSQL
                    ComboBoxTableSchema.Items.Add(ConnectionData.Connection.UserName)
                Case DbServerType.Oracle
                    ComboBoxTableSchema.Items.Add(ConnectionData.Connection.UserName)
                Case DbServerType.MySQL
                    ComboBoxTableSchema.Items.Add(ConnectionData.Connection.Database)
                Case Else
                    Throw New UnsupportedDbFeaturesException(ConnectionData.Connection.Provider.Server.ServerType)
            End Select
        End If

        'If the default schema available, select it.
        If Not string.IsNullOrEmpty(ConnectionData.ObjectInfo.ObjectSchema) AndAlso ComboBoxTableSchema.Items.IndexOf(ConnectionData.ObjectInfo.ObjectSchema) > -1 Then
            ComboBoxTableSchema.SelectedIndex = ComboBoxTableSchema.Items.IndexOf(ConnectionData.ObjectInfo.ObjectSchema)
        ElseIf Not string.IsNullOrEmpty(ConnectionData.Connection.Database) AndAlso ComboBoxTableSchema.Items.IndexOf(ConnectionData.Connection.Database) > -1 Then
            ComboBoxTableSchema.SelectedIndex = ComboBoxTableSchema.Items.IndexOf(ConnectionData.Connection.Database)
        ElseIf Not string.IsNullOrEmpty(ConnectionData.Connection.UserName) AndAlso ComboBoxTableSchema.Items.IndexOf(ConnectionData.Connection.UserName) > -1 Then
            ComboBoxTableSchema.SelectedIndex = ComboBoxTableSchema.Items.IndexOf(ConnectionData.Connection.UserName)
        Else
            ComboBoxTableSchema.SelectedIndex = 0
        End If

        UpdateTableNames()
    End Sub

    Private Sub UpdateTableNames()
        Dim SchemaName As String = LCase(ComboBoxTableSchema.Text)

        ' Even when the same schema's tables are already listed, the flags are recomputed because
        ' the table text may have changed.
        If TableNamesLoaded AndAlso SchemaName = LastSchema Then
            CheckPublishTableName()
            Return
        End If

        LastSchema = SchemaName
        TableNamesLoaded = True

        ' The bound name is read before the list is rebuilt so it can be reselected or restored as
        ' typed text afterwards.
        Dim DefaultName As String = ConnectionData.ObjectInfo.ObjectName
        ComboBoxTableName.Items.Clear()

        For index As Integer = 0 To ObjectInfoList.Count - 1
            With ObjectInfoList(index)
                ' Only table objects are listed, and schemas are matched case-insensitively
                ' through LCase.
                If .ObjectType.IsDbTable And LCase(.ObjectSchema) = SchemaName Then
                    ComboBoxTableName.Items.Add(.ObjectName)
                End If
            End With
        Next


        If Not string.IsNullOrEmpty(DefaultName) Then

            If ComboBoxTableName.Items.IndexOf(DefaultName) > -1 Then
                ComboBoxTableName.SelectedIndex = ComboBoxTableName.Items.IndexOf(DefaultName)
            Else
                ' A name absent from the list stays as free text, and CheckPublishTableName then
                ' treats it as a new table.
                ComboBoxTableName.Text = DefaultName
            End If
        End If

        CheckPublishTableName()
    End Sub

    Private Sub CheckPublishTableName()
        ' A schema counts as new when its text is non-empty and matches no item. FindStringExact
        ' ignores case, so "DBO" matches "dbo".
        IsNewSchema = Not (String.IsNullOrEmpty(ComboBoxTableSchema.Text) OrElse ComboBoxTableSchema.FindStringExact(ComboBoxTableSchema.Text) <> -1)
        ' A table counts as new under a new schema, or when its name is non-empty and not listed.
        ' With schema "sales" listed and name "Orders2" not listed, IsNewSchema is False and
        ' IsNewTable is True. An empty name gives False.
        IsNewTable = Not (Not IsNewSchema AndAlso (String.IsNullOrEmpty(ComboBoxTableName.Text) OrElse ComboBoxTableName.FindStringExact(ComboBoxTableName.Text) <> -1))

        If IsNewSchema Then
            LabelTableNameMessage.Text = vbNewLine & LocalizationManager.GetString("New schema {0} will be created.", ComboBoxTableSchema.Text) & vbNewLine
        ElseIf Not String.IsNullOrEmpty(ComboBoxTableName.Text) And Not IsNewTable Then
            LabelTableNameMessage.Text = vbNewLine & LocalizationManager.GetString("Table {0}.{1} exists in the database and will be dropped before the export!", ComboBoxTableSchema.Text, ComboBoxTableName.Text) & vbNewLine
        Else
            LabelTableNameMessage.Text = String.Empty
        End If
    End Sub

    Private Sub ComboBoxTableSchema_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxTableSchema.SelectionChangeCommitted
        ' Copies the committed item into Text first, because Text may not yet hold the new
        ' selection while this event runs.
        ComboBoxTableSchema.Text = CType(ComboBoxTableSchema.SelectedItem, String)
        UpdateTableNames()
        UpdateStepComplete()
    End Sub

    Private Sub ComboBoxTableSchema_TextUpdate(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxTableSchema.TextUpdate
        UpdateTableNames()
        UpdateStepComplete()
    End Sub

    Private Sub ComboBoxTableName_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxTableName.SelectionChangeCommitted
        ComboBoxTableName.Text = CType(ComboBoxTableName.SelectedItem, String)
        CheckPublishTableName()
        UpdateStepComplete()
    End Sub

    Private Sub ComboBoxTableName_TextUpdate(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxTableName.TextUpdate
        CheckPublishTableName()
        UpdateStepComplete()
    End Sub

    Private Sub ComboBoxTableName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ComboBoxTableName.KeyPress
        ' Keeps only letters, digits, underscore and control keys such as Backspace. Letters are
        ' then cased to the server's identifier convention, and digits are unaffected by the
        ' conversion.
        If Not Char.IsLetterOrDigit(e.KeyChar) AndAlso e.KeyChar <> "_"c AndAlso Not Char.IsControl(e.KeyChar) Then
            e.Handled = True
        ElseIf Char.IsLetterOrDigit(e.KeyChar) Then
            If ConnectionData.PublishData.Server.IsDatabaseObjectInUppercase Then
                e.KeyChar = Char.ToUpperInvariant(e.KeyChar)
            ElseIf ConnectionData.PublishData.Server.IsDatabaseObjectInLowercase Then
                e.KeyChar = Char.ToLowerInvariant(e.KeyChar)
            End If
        End If
    End Sub
End Class
