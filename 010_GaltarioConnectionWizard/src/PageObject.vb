' Lets the user pick the database object a connection will use, either from a grid of objects
' loaded for the query list chosen in a combo box or from a single custom-code entry typed into an
' SQL editor. Reload binds the controls once. FillComboBoxQueryList then reloads the query lists
' only when the connection string has changed and picks one, and FillTableObjects loads
' ConnectionData.ObjectInfoList, mirrors it into ObjectDataTable and reselects the current object.
' Each grid row's id column holds that object's index in ObjectInfoList, which is how selection,
' filtering and Confirm map rows back to objects. Confirm writes the check boxes, the query list
' and the chosen object back into ConnectionData.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows.Forms
Imports Galtario.Core
Imports Galtario.Data

Public Class PageObject

    Friend Overrides Sub AutoResize()
        FormService.ResizeFormByDataGridView(ParentForm, TableObjects)
    End Sub

    ''' <summary>
    ''' The check box and query list values are written before the Try, so they are kept even when
    ''' the method returns False. Any failure inside the Try returns False, including having no
    ''' selected row, which makes SelectedRows(0) throw.
    ''' </summary>
    Friend Overrides Function Confirm() As Boolean
        Dim index As Integer

        ConnectionData.EnableAddIn = CheckBoxEnableAddIn.Checked
        ConnectionData.QueryList = ComboBoxQueryList.SelectedValue.ToString()
        ConnectionData.QueryLocked = Not CheckBoxEnableQueryList.Checked

        Try
            ' The grid may be filtered, so the row position is not the list index; the id column
            ' holds the ObjectInfoList index that UpdateDataTable or ButtonSqlClick stored.
            index = CInt(CType(TableObjects.SelectedRows(0).DataBoundItem, DataRowView).Row.Item("id"))
            Dim objectInfo As IDbObjectInfo = ConnectionData.ObjectInfoList.Item(index)
            ConnectionData.ObjectInfo.CopyFromObjectInfo(objectInfo)

            ' Custom code has no schema or name of its own, so both are taken from the first query
            ' found in the code, and only when one is found.
            If ConnectionData.ObjectInfo.ObjectType.IsDbCustomCode Then

                Dim firstQuery As String = DbSqlParser.GetQueryObjectFromCommandText(ConnectionData.ObjectInfo.ObjectCode)
                If (Not String.IsNullOrEmpty(firstQuery)) Then
                    ConnectionData.ObjectInfo.ObjectSchema = DbSqlHelper.GetObjectSchema(firstQuery)
                    ConnectionData.ObjectInfo.ObjectName = DbSqlHelper.GetObjectName(firstQuery)
                End If
            End If

            ObjectDataTable.Dispose()

        Catch ex As Exception
            Return False
        End Try


        Return True
    End Function


    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' ComboBoxQueryList.DataSource is only Nothing before the first binding, so BindControls and
    ''' SetControls run once per page instance.
    ''' </summary>
    Friend Overrides Sub Reload()
        If ComboBoxQueryList.DataSource Is Nothing Then
            BindControls()
            SetControls()
        End If
        Select Case ConnectionData.DialogMode
            Case ConnectDialogMode.ConnectDB, _
                 ConnectDialogMode.ConfigureQuery, _
                 ConnectDialogMode.ConfigureQueryList, _
                 ConnectDialogMode.ConnectPivotDB
                ' An existing custom-code object is captured once into CustomObjectInfo.
                ' FillTableObjects then appends it to every reloaded object list.
                If ConnectionData.ObjectInfo.ObjectName = CustomCodeName OrElse _
                   ConnectionData.ObjectInfo.ObjectType.IsDbCustomCode Then
                    If CustomObjectInfo Is Nothing Then
                        CustomObjectInfo = New DbObjectInfo()
                        CustomObjectInfo.CopyFromObjectInfo(ConnectionData.ObjectInfo)
                    End If
                End If
        End Select

        FillComboBoxQueryList()
        ' StepComplete is true only when exactly one grid row is selected.
        StepComplete = (TableObjects.SelectedRows.Count = 1)
    End Sub
    Private Sub BindControls()
        ComboBoxQueryList.DisplayMember = "TranslatedName"
        ComboBoxQueryList.ValueMember = "QueryObject"
        ' DisplayMember and ValueMember are set before DataSource so that the combo box binds
        ' straight to those properties.
        ComboBoxQueryList.DataSource = QueryListInfoList

        TableObjects.AutoGenerateColumns = False
        InitializeDataTable()
    End Sub
    Private Sub SetControls()
        ' The add-in box starts checked when the add-in is already enabled or the dialog is
        ' connecting. Once the add-in is enabled, the box is disabled so it cannot be switched off
        ' here.
        CheckBoxEnableAddIn.Checked = ConnectionData.EnableAddIn _
                                      OrElse ConnectionData.DialogMode = ConnectDialogMode.ConnectDB _
                                      OrElse ConnectionData.DialogMode = ConnectDialogMode.ConnectPivotDB
        CheckBoxEnableAddIn.Enabled = Not ConnectionData.EnableAddIn

        If ConnectionData.DialogMode = ConnectDialogMode.ConnectPivotDB Then
            CheckBoxEnableQueryList.Enabled = False
            CheckBoxEnableQueryList.Checked = False
        Else
            ' The query list option is offered when the object type supports it or a named list
            ' other than "(Default)" (case-insensitive) is already set. It starts checked only
            ' when unlocked, offered and the add-in is checked.
            CheckBoxEnableQueryList.Enabled = ConnectionData.ObjectInfo.ObjectType.IsQueryListSupported _
                                        OrElse Not String.Equals(ConnectionData.QueryList, "(Default)", StringComparison.OrdinalIgnoreCase)
            CheckBoxEnableQueryList.Checked = Not ConnectionData.QueryLocked _
                                        AndAlso CheckBoxEnableQueryList.Enabled _
                                        AndAlso CheckBoxEnableAddIn.Checked
        End If

        ' These values are restored by the grid selection handler after the custom-code row, which
        ' disables the box, is left.
        UserQueryListEnabledValue = CheckBoxEnableQueryList.Enabled
        UserQueryListCheckedValue = CheckBoxEnableQueryList.Checked

        Select Case ConnectionData.DialogMode
            Case ConnectDialogMode.ConfigureQuery
                ColumnObjectSchema.FilteringEnabled = False
                ColumnObjectTranslatedType.FilteringEnabled = False
                TextBoxFilterName.Visible = False
        End Select
    End Sub
    ''' <summary>
    ''' The two handlers keep the boxes consistent: unchecking the add-in unchecks the query list,
    ''' and checking either one checks the add-in. Each change raises the other handler, but its
    ''' condition is then already met, so the chain stops after one step.
    ''' </summary>
    Private Sub CheckBoxEnableAddIn_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxEnableAddIn.CheckedChanged
        If Not CheckBoxEnableAddIn.Checked Then
            If CheckBoxEnableQueryList.Checked Then CheckBoxEnableQueryList.Checked = False
        Else
            If Not CheckBoxEnableQueryList.Checked AndAlso CheckBoxEnableQueryList.Enabled Then CheckBoxEnableQueryList.Checked = True
        End If
    End Sub
    Private Sub CheckBoxEnableQueryList_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxEnableQueryList.CheckedChanged
        If CheckBoxEnableQueryList.Checked AndAlso _
           Not CheckBoxEnableAddIn.Checked Then CheckBoxEnableAddIn.Checked = True
    End Sub
    ''' <summary>
    ''' A BindingList, so the combo box sees the Clear and Add calls made by FillQueryList without
    ''' being rebound.
    ''' </summary>
    Friend ReadOnly Property QueryListInfoList() As BindingList(Of IDbQueryListInfo) = New BindingList(Of IDbQueryListInfo)()
    ''' <summary>
    ''' SelectionChangeCommitted fires only for user changes, so setting SelectedIndex in code does
    ''' not reach this handler. FillComboBoxQueryList calls FillTableObjects itself.
    ''' </summary>
    Private Sub ComboBoxQueryListQuery_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxQueryList.SelectionChangeCommitted
        FillTableObjects()
    End Sub
    ''' <summary>
    ''' Passed to the translation query lookup. While it stays empty, FillTableObjects hides the
    ''' translated name and description columns.
    ''' </summary>
    Private TranslationObjectName As String
    ''' <summary>
    ''' Lets FillComboBoxQueryList keep the "(Default)" entry selected on SQL servers.
    ''' </summary>
    Friend CreatedFromExistingObject As Boolean = False
    ''' <summary>
    ''' Cache key: query lists are reloaded only when the connection string differs from the one
    ''' last loaded.
    ''' </summary>
    Private LastFillQueryListConnectionString As String = String.Empty

    Friend Function FillQueryList() As Boolean
        Dim connectionString As String = ConnectionData.Connection.DatabaseConnectionString
        ' Returning False tells FillComboBoxQueryList to leave the current selection and grid as
        ' they are.
        If connectionString = LastFillQueryListConnectionString Then Return False
        LastFillQueryListConnectionString = connectionString

        QueryListInfoList.Clear()

        ' On SQL servers a "(Default)" entry standing for all tables, views and procedures is
        ' always placed first, ahead of the loaded lists.
        If ConnectionData.Connection.Provider.Server.IsSqlDB Then
            Dim queryListInfo As IDbQueryListInfo = DbLoader.Factory.CreateQueryListInfo()
            queryListInfo.ObjectSchema = String.Empty
            queryListInfo.ObjectName = "(Default)"
            queryListInfo.TranslatedName = LocalizationManager.GetString("All tables, views and procedures")
            QueryListInfoList.Add(queryListInfo)
        End If

        With ConnectionData
            ' Query lists are loaded only when the translation lookup succeeds. Either failure
            ' shows the loader's message, yet True is still returned so the combo box and grid are
            ' refreshed.
            If Not DbLoader.GetQueryForObjectTranslation(.Connection, TranslationObjectName) Then
                DbLoader.ShowLastMessage(ParentForm.Text)
            ElseIf Not DbLoader.LoadQueryLists(.Connection, QueryListInfoList, .DataLanguage) Then
                DbLoader.ShowLastMessage(ParentForm.Text)
            End If

        End With

        Return True
    End Function
    Private Sub FillComboBoxQueryList()

        ' The Finally restores the cursor even on the early return.
        Cursor = Cursors.WaitCursor
        Try
            If Not FillQueryList() Then
                Return
            End If
        Finally
            Cursor = Cursors.Default
        End Try


        Dim selectedIndex As Integer = -1

        For i As Integer = 0 To QueryListInfoList.Count - 1
            ' The saved list is matched by exact, case-sensitive comparison with each entry's
            ' QueryObject, the combo box's value member.
            If (String.Equals(QueryListInfoList.Item(i).QueryObject, ConnectionData.QueryList, StringComparison.Ordinal)) Then
                selectedIndex = i
                Exit For
            End If
        Next

        ' On SQL servers, index 0 is the "(Default)" entry. It is kept only when
        ' CreatedFromExistingObject is set. Otherwise the first real list is preferred: index 1
        ' there, index 0 on other servers.
        Dim hasRootItem As Boolean = ConnectionData.Connection.Provider.Server.IsSqlDB
        If selectedIndex > 0 OrElse (selectedIndex = 0 AndAlso Not hasRootItem) Then
            ComboBoxQueryList.SelectedIndex = selectedIndex
        ElseIf selectedIndex = 0 And CreatedFromExistingObject Then
            ComboBoxQueryList.SelectedIndex = selectedIndex
        ElseIf ComboBoxQueryList.Items.Count = 1 Then
            ComboBoxQueryList.SelectedIndex = 0
        ElseIf ComboBoxQueryList.Items.Count > 1 Then
            ComboBoxQueryList.SelectedIndex = If(hasRootItem, 1, 0)
        End If

        ' Called explicitly because setting SelectedIndex in code does not raise
        ' SelectionChangeCommitted.
        FillTableObjects()

    End Sub
    Private Sub TableObjects_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TableObjects.SelectionChanged
        StepComplete = (TableObjects.SelectedRows.Count = 1)
        ' The custom-code entry is always the last grid row, because FillTableObjects and
        ' ButtonSqlClick append it last. On that row the query-list state is saved and the box is
        ' disabled and cleared. On any other row the saved state is put back.
        If Object.ReferenceEquals(CustomObjectInfo, Nothing) OrElse _
           TableObjects.SelectedRows.Count <= 0 OrElse _
           TableObjects.SelectedRows(0).Index <> TableObjects.Rows.Count - 1 Then
            CheckBoxEnableQueryList.Enabled = UserQueryListEnabledValue
            CheckBoxEnableQueryList.Checked = UserQueryListCheckedValue
        Else
            UserQueryListEnabledValue = CheckBoxEnableQueryList.Enabled
            UserQueryListCheckedValue = CheckBoxEnableQueryList.Checked
            CheckBoxEnableQueryList.Enabled = False
            CheckBoxEnableQueryList.Checked = False
        End If
    End Sub
    Friend Sub FillObjectList(ByVal queryList As String, ByVal schema As String, ByVal name As String)
        ConnectionData.ObjectInfoList.Clear()

        With ConnectionData
            ' With no name, every object of the query list is loaded. Otherwise the load is
            ' narrowed to the given schema and name.
            If String.IsNullOrEmpty(name) Then
                If Not DbLoader.LoadObjects(.Connection, queryList, .ObjectInfoList, .DataLanguage) Then
                    DbLoader.ShowLastMessage(ParentForm.Text)
                End If
            ElseIf Not DbLoader.LoadObjects(.Connection, queryList, .ObjectInfoList, .DataLanguage, schema, name) Then
                DbLoader.ShowLastMessage(ParentForm.Text)
            End If
        End With

    End Sub
    Private Sub FillTableObjects()
        Cursor = Cursors.WaitCursor
        Try
            If ComboBoxQueryList.SelectedValue IsNot Nothing Then
                Select Case ConnectionData.DialogMode
                    ' When configuring an existing query, only the current object is loaded. If a
                    ' custom object exists, the list is not reloaded; the custom object is removed
                    ' here and re-added below, so it ends up last and appears once.
                    Case ConnectDialogMode.ConfigureQuery
                        If Object.ReferenceEquals(CustomObjectInfo, Nothing) Then
                            FillObjectList(ComboBoxQueryList.SelectedValue.ToString(), ConnectionData.ObjectInfo.ObjectSchema, ConnectionData.ObjectInfo.ObjectName)
                        Else
                            ConnectionData.ObjectInfoList.Remove(CustomObjectInfo)
                        End If
                    Case Else
                        FillObjectList(ComboBoxQueryList.SelectedValue.ToString(), Nothing, Nothing)
                End Select
            End If
        Finally
            Cursor = Cursors.Default
        End Try
        ' Runs even when no query list is selected, so the custom entry still reaches the grid.
        If CustomObjectInfo IsNot Nothing Then
            ConnectionData.ObjectInfoList.Add(CustomObjectInfo)
        End If

        UpdateDataTable()

        Dim selectedIndex As Integer = -1

        ' An OData entity set saved without a schema is matched by name alone, case-insensitively.
        ' The full list entry is then copied into ObjectInfo, which fills in its schema and type.
        If (ConnectionData.ObjectInfo.ObjectType.IsODataEntitySet AndAlso _
            String.IsNullOrEmpty(ConnectionData.ObjectInfo.ObjectSchema)) Then

            For i As Integer = 0 To ConnectionData.ObjectInfoList.Count - 1
                If (String.Equals(ConnectionData.ObjectInfo.ObjectName, ConnectionData.ObjectInfoList.Item(i).ObjectName, StringComparison.OrdinalIgnoreCase)) Then
                    ConnectionData.ObjectInfo.CopyFromObjectInfo(ConnectionData.ObjectInfoList.Item(i))
                    ' The match is found by list index, but selection needs the grid row, so the
                    ' id is mapped through GridRowIndexOfId.
                    selectedIndex = GridRowIndexOfId(i)
                    Exit For
                End If
            Next
        End If
        ' The general pass scans grid rows, so the found index is already a row index. It compares
        ' schema, name, type and code.
        If selectedIndex < 0 Then
            For i As Integer = 0 To TableObjects.Rows.Count - 1
                If (DbObjectInfo.EqualSchemaNameTypeCode(ConnectionData.ObjectInfo, ConnectionData.ObjectInfoList.Item(CInt(CType(TableObjects.Rows(i).DataBoundItem, DataRowView).Row.Item("id"))))) Then
                    selectedIndex = i
                    Exit For
                End If
            Next
        End If
        ' As a last resort, an OData entity set with a schema is matched on schema and name, and
        ' the list entry's type name is adopted.
        If (ConnectionData.ObjectInfo.ObjectType.IsODataEntitySet AndAlso _
            selectedIndex < 0 AndAlso _
            Not String.IsNullOrEmpty(ConnectionData.ObjectInfo.ObjectSchema)) Then
            For i As Integer = 0 To ConnectionData.ObjectInfoList.Count - 1
                If DbObjectInfo.EqualSchemaName(ConnectionData.ObjectInfo, ConnectionData.ObjectInfoList.Item(i)) Then
                    ConnectionData.ObjectInfo.ObjectType.TypeName = ConnectionData.ObjectInfoList.Item(i).ObjectType.TypeName
                    selectedIndex = GridRowIndexOfId(i)
                    Exit For
                End If
            Next
        End If
        If (selectedIndex >= 0) Then
            TableObjects.Rows(selectedIndex).Selected = True
            ' Setting CurrentCell as well moves the grid's focus and scroll position to the
            ' selected row.
            TableObjects.CurrentCell = TableObjects.Rows(selectedIndex).Cells(0)
        End If

        If String.IsNullOrEmpty(TranslationObjectName) OrElse ConnectionData.DataCultureInfo Is Nothing Then
            ColumnObjectTranslatedName.Visible = False
            ColumnObjectTranslatedDescription.Visible = False
        Else
            ColumnObjectTranslatedName.Visible = True
            ColumnObjectTranslatedDescription.Visible = True
            ' The translated description column is capped at 260 pixels wide.
            If ColumnObjectTranslatedDescription.Width > 260 Then ColumnObjectTranslatedDescription.Width = 260
        End If

        AutoResize()

        StepComplete = (TableObjects.SelectedRows.Count = 1)
    End Sub
    ''' <summary>
    ''' Linear scan returning the grid row whose id equals the list index, or -1 when that row is
    ''' filtered out or missing.
    ''' </summary>
    Private Function GridRowIndexOfId(ByVal id As Integer) As Integer
        For r As Integer = 0 To TableObjects.Rows.Count - 1
            If CInt(CType(TableObjects.Rows(r).DataBoundItem, DataRowView).Row.Item("id")) = id Then Return r
        Next
        Return -1
    End Function
    ''' <summary>
    ''' The single custom-code object. While it exists it is kept as the last entry of
    ''' ObjectInfoList and the grid.
    ''' </summary>
    Private Property CustomObjectInfo As IDbObjectInfo

    ''' <summary>
    ''' Also kept in the name filter, so the custom-code row stays visible while filtering.
    ''' </summary>
    Private Const CustomCodeName As String = "Custom Code"
    ''' <summary>
    ''' Requires a selected grid row. The editor is seeded with the selected object's SQL: stored
    ''' code for code, HTTP and text types, an execute command for routines, Nothing when there is
    ''' no canonical name, and otherwise a SELECT of the object.
    ''' </summary>
    Friend Sub ButtonSqlClick()
        Using sqlForm As New FormSqlEditor()

            Dim index As Integer = CInt(CType(TableObjects.SelectedRows(0).DataBoundItem, DataRowView).Row.Item("id"))
            Dim objectInfo As IDbObjectInfo = ConnectionData.ObjectInfoList.Item(index)

            Dim objName As String = ConnectionData.Connection.Provider.Server.GetCanonicObject(objectInfo.ObjectSchema, objectInfo.ObjectName)
            Dim values As New Dictionary(Of String, Object)
            Dim sql As String
            If objectInfo.ObjectType.IsDbComplexSelect Then
                sql = objectInfo.ObjectCode
            ElseIf objectInfo.ObjectType.IsDbCode OrElse objectInfo.ObjectType.IsDbCustomCode Then
                sql = objectInfo.ObjectCode
            ElseIf objectInfo.ObjectType.IsHttp Then
                sql = objectInfo.ObjectCode
            ElseIf objectInfo.ObjectType.IsText Then
                sql = objectInfo.ObjectCode
            ElseIf objectInfo.ObjectType.IsDbRoutine Then
                sql = DbSqlHelper.FormatExcelSqlCommandEnd( _
                    New DbQueryBuilderProcedure( _
                    ConnectionData.Connection.Provider.Server, _
                    ConnectionData.Connection.Provider.ExecuteFormat(objectInfo.ObjectType.TypeName), _
                    objName, _
                    objectInfo.ObjectType.TypeName, _
                    New List(Of IDbQueryBuilderField) _
                        ).Query(values) _
                                                              )
            ElseIf String.IsNullOrEmpty(objName) Then
                sql = Nothing
            Else
                sql = Data.DbQueryBuilderSelect.SelectQuery(ConnectionData.Connection.Provider.Server, objName, New List(Of IDbQueryBuilderField), values)
            End If

            sqlForm.SQL = sql

            ' Nothing changes unless the dialog returns OK with text that is non-empty and differs
            ' from the seed, ignoring case.
            If sqlForm.ShowDialog() <> DialogResult.OK OrElse _
               String.IsNullOrEmpty(sqlForm.SQL) OrElse _
               String.Equals(sqlForm.SQL, sql, StringComparison.OrdinalIgnoreCase) Then Return

            ' The custom object is created only once. Its grid row is added directly with id set
            ' to its new list index, without rebuilding the table.
            If CustomObjectInfo Is Nothing Then
                CustomObjectInfo = New DbObjectInfo()
                CustomObjectInfo.ObjectName = CustomCodeName
                CustomObjectInfo.TranslatedName = LocalizationManager.GetString(CustomCodeName)
                ConnectionData.ObjectInfoList.Add(CustomObjectInfo)

                With CustomObjectInfo
                    ObjectDataTable.Rows.Add(ConnectionData.ObjectInfoList.Count() - 1, _
                                            .ObjectSchema, _
                                            .ObjectName, _
                                            .TranslatedType, _
                                            .TranslatedName, _
                                            .TranslatedDescription)
                End With
            End If
            CustomObjectInfo.ObjectCode = sqlForm.SQL

            ' The type is recomputed on every edit, so changing code between a URL and SQL
            ' switches it between HTTP and custom code.
            CustomObjectInfo.ObjectType.TypeName = DetectObjectType(CustomObjectInfo.ObjectCode)

            ' Mono keeps the old row selected too, though MultiSelect is off.
            TableObjects.ClearSelection()
            TableObjects.Rows(TableObjects.Rows.Count() - 1).Selected = True
            MakeSelectedRowVisible()
        End Using
    End Sub

    Private Shared Function DetectObjectType(code As String) As String
        If String.IsNullOrEmpty(code) Then
            Return "CUSTOMCODE"
        ElseIf code.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse code.StartsWith("https://", StringComparison.OrdinalIgnoreCase) Then
            Return "HTTP"
        Else
            Return "CUSTOMCODE"
        End If
    End Function

    Friend Sub MakeSelectedRowVisible()
        If TableObjects.SelectedRows.Count = 0 Then Return

        Dim selected As Integer = TableObjects.SelectedRows(0).Index
        Dim firstDisplayed As Integer = TableObjects.FirstDisplayedScrollingRowIndex
        ' DisplayedRowCount(True) counts a partly shown last row as well.
        Dim visibleCount As Integer = TableObjects.DisplayedRowCount(True)
        If (selected < firstDisplayed) Then
            TableObjects.FirstDisplayedScrollingRowIndex = selected
        ElseIf (selected >= firstDisplayed + visibleCount) Then
            ' Example: first displayed row 10, visible count 5 and selected row 20: 20 is at least
            ' 15, so the first displayed row becomes 20 - 5 + 2 = 17.
            TableObjects.FirstDisplayedScrollingRowIndex = selected - visibleCount + 2
        End If
    End Sub

    ''' <summary>
    ''' Query-list check box state saved by SetControls and the grid selection handler, restored
    ''' when leaving the custom-code row.
    ''' </summary>
    Dim UserQueryListEnabledValue As Boolean
    Dim UserQueryListCheckedValue As Boolean

    Private ObjectDataTable As DataTable
    Private currentColumnFilter As String = String.Empty

    Private Sub InitializeDataTable()
        ' Built and bound only once. Later calls keep the existing table and binding.
        If ObjectDataTable Is Nothing Then
            ObjectDataTable = New DataTable()
            ObjectDataTable.Locale = CultureInfo.InvariantCulture
            ObjectDataTable.Columns.AddRange(New DataColumn() _
                            {New DataColumn("id", GetType(Integer)),
                             New DataColumn("ObjectSchema", GetType(String)),
                             New DataColumn("ObjectName", GetType(String)),
                             New DataColumn("TranslatedType", GetType(String)),
                             New DataColumn("TranslatedName", GetType(String)),
                             New DataColumn("TranslatedDescription", GetType(String))
                             })

            ' The primary key makes ids unique, so adding a row whose id is already present
            ' throws.
            ObjectDataTable.PrimaryKey = New DataColumn() {ObjectDataTable.Columns(0)}

            Dim binding As BindingSource = Nothing
            Try
                binding = New BindingSource()
                binding.DataSource = ObjectDataTable
                TableObjects.DataSource = binding
                ' Clearing the local variable after the grid takes the BindingSource means the
                ' Finally disposes it only if binding failed first.
                binding = Nothing
            Finally
                If binding IsNot Nothing Then
                    binding.Dispose()
                End If
            End Try
        End If
    End Sub
    Private Sub UpdateDataTable()
        ' BeginLoadData suspends notifications and constraint checks during the bulk reload. Row i
        ' receives id i, matching its position in ObjectInfoList.
        ObjectDataTable.BeginLoadData()
        ObjectDataTable.Rows.Clear()
        For i As Integer = 0 To ConnectionData.ObjectInfoList.Count() - 1
            With ConnectionData.ObjectInfoList.Item(i)
                ObjectDataTable.Rows.Add(i, .ObjectSchema, .ObjectName, .TranslatedType, .TranslatedName, .TranslatedDescription)
            End With
        Next
        ObjectDataTable.AcceptChanges()
        ObjectDataTable.EndLoadData()
    End Sub

    Private Sub TextBoxFilterName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxFilterName.TextChanged
        ' Rows are kept when the name contains the typed text, when the row is the custom-code
        ' entry, or when it is the current object. AND binds tighter than OR, so the last two
        ' tests form one condition. Empty text removes the filter.
        Dim newColumnFilter As String = If(String.IsNullOrEmpty(TextBoxFilterName.Text), _
            "", _
            String.Format(CultureInfo.InvariantCulture, _
                          "(ObjectName LIKE '%{0}%' OR ObjectName = '{1}' OR ObjectSchema = '{2}' AND ObjectName = '{3}')", _
                          EscapeLikeValue(TextBoxFilterName.Text), _
                          CustomCodeName, _
                          EscapeFilterValue(ConnectionData.ObjectInfo.ObjectSchema), _
                          EscapeFilterValue(ConnectionData.ObjectInfo.ObjectName)))
        FilterTable(TableObjects, "id", currentColumnFilter, newColumnFilter)

        ' The previous filter text is remembered so FilterTable can strip it from the binding's
        ' filter next time.
        currentColumnFilter = newColumnFilter
    End Sub
    Private Shared Function EscapeFilterValue(ByVal value As String) As String
        If value Is Nothing Then Return String.Empty
        ' Doubles single quotes for use inside a quoted filter literal. Nothing becomes an empty
        ' string.
        Return value.Replace("'", "''")
    End Function
    ''' <summary>
    ''' Wraps wildcard characters and brackets in brackets so LIKE treats them literally, and
    ''' doubles quotes. Example: "a%b" becomes "a[%]b".
    ''' </summary>
    Private Shared Function EscapeLikeValue(ByVal value As String) As String
        Dim builder As New System.Text.StringBuilder(value.Length)
        For Each c As Char In value
            Select Case c
                Case "["c, "]"c, "*"c, "%"c
                    builder.Append("[").Append(c).Append("]")
                Case "'"c
                    builder.Append("''")
                Case Else
                    builder.Append(c)
            End Select
        Next
        Return builder.ToString()
    End Function
    ''' <summary>
    ''' Expects the grid's DataSource to be the BindingSource set by InitializeDataTable. The
    ''' selected row's key is noted before filtering so the same record can be reselected
    ''' afterwards.
    ''' </summary>
    Private Shared Sub FilterTable(ByVal table As DataGridView, _
                         ByVal keyColumnName As String,
                         ByVal currentColumnFilter As String, _
                         ByVal newColumnFilter As String)

        Dim rowCount As Integer = table.RowCount()
        Dim selectedIndex As Integer = 0
        Dim keyValue As Object = Nothing
        If table.SelectedRows.Count > 0 Then
            With table.SelectedRows(0)
                selectedIndex = .Index
                keyValue = CType(.DataBoundItem, DataRowView).Row.Item(keyColumnName)
            End With
        End If

        Dim binding As BindingSource = TryCast(table.DataSource, BindingSource)
        Dim existingFilter As String = FilterWithoutCurrentColumn(binding.Filter, currentColumnFilter)
        binding.Filter = existingFilter & If(String.IsNullOrEmpty(existingFilter) OrElse String.IsNullOrEmpty(newColumnFilter), "", " AND ") & newColumnFilter
        If keyValue Is Nothing Then Return
        ' When rows were removed, the record can only have moved up, so the search runs backwards
        ' from the old index, clamped to the new last row. An empty result gives -1 and the loop
        ' does not run. Otherwise the record can only have moved down, so the search runs forward.
        If table.RowCount < rowCount Then
            If selectedIndex > table.RowCount - 1 Then selectedIndex = table.RowCount - 1
            For i As Integer = selectedIndex To 0 Step -1
                If (keyValue.Equals(CType(table.Rows(i).DataBoundItem, DataRowView).Row.Item(keyColumnName))) Then
                    table.Rows(i).Selected = True
                    table.CurrentCell = table.Rows(i).Cells(0)
                    Exit For
                End If
            Next
        Else
            For i As Integer = selectedIndex To table.RowCount - 1
                If (keyValue.Equals(CType(table.Rows(i).DataBoundItem, DataRowView).Row.Item(keyColumnName))) Then
                    table.Rows(i).Selected = True
                    table.CurrentCell = table.Rows(i).Cells(0)
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Removes the previous name filter from a combined filter. Example: "X AND F" with F gives "X"
    ''' because F is found after position 0; "F AND X" gives "X"; "F" alone gives an empty string.
    ''' </summary>
    Private Shared Function FilterWithoutCurrentColumn(ByVal filter As String, ByRef currentColumnFilter As String) As String
        If String.IsNullOrEmpty(filter) Then
            Return String.Empty
        ElseIf String.IsNullOrEmpty(currentColumnFilter) Then
            Return filter
        ElseIf filter.IndexOf(currentColumnFilter, StringComparison.Ordinal) > 0 Then
            Return filter.Replace(" AND " & currentColumnFilter, String.Empty)
        ElseIf filter.Length > currentColumnFilter.Length Then
            Return filter.Replace(currentColumnFilter & " AND ", String.Empty)
        Else
            Return String.Empty
        End If
    End Function
End Class
