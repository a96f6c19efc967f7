' Lets the user pick a query list for the current database connection, then one object from the
' objects loaded for that list, and set whether the add-in and the query list are enabled. The
' first Reload binds the combo box to QueryListInfoList and the grid to
' ConnectionData.ObjectInfoList. Every Reload then refills the combo box, but only if the
' connection string has changed since the last fill. Choosing a list, or refilling the combo box,
' reloads the objects and reselects the object currently held in ConnectionData.ObjectInfo.
' StepComplete is true only while exactly one grid row is selected, which Confirm relies on when
' it writes the choices back to ConnectionData.
Imports System.ComponentModel

Public Class PageObject
    Inherits PageBase

    ''' <summary>
    ''' FillQueryList clears and refills this list in place, so the combo box stays bound to the
    ''' same instance.
    ''' </summary>
    Private _QueryListInfoList As New BindingList(Of IDbQueryListInfo)
    ''' <summary>
    ''' Passed to GetQueryForObjectTranslation. FillTableObjects hides both translated columns when
    ''' this is null or empty.
    ''' </summary>
    Private TranslationObjectName As String
    Friend CreatedFromExistingObject As Boolean = False
    ''' <summary>
    ''' Lets FillQueryList skip reloading while the connection string stays the same.
    ''' </summary>
    Private LastFillQueryListConnectionString As String = String.Empty

    Friend Overrides Sub AutoResize()
        Galtario.Forms.FormService.ResizeFormByDataGridView(Me.ParentForm, TableObjects)
    End Sub


    ''' <summary>
    ''' Reads SelectedRows(0), so it needs the single selected row that StepComplete requires. The
    ''' row index matches the ObjectInfoList index because the grid is bound to that list.
    ''' QueryLocked is stored as the inverse of the query-list check box.
    ''' </summary>
    Friend Overrides Function Confirm() As Boolean
        ConnectionData.EnableAddIn = Me.CheckBoxEnableAddIn.Checked
        ConnectionData.QueryList = Me.ComboBoxQueryList.SelectedValue.ToString
        ConnectionData.QueryLocked = Not Me.CheckBoxEnableQueryList.Checked
        ConnectionData.ObjectInfo.CopyFromObjectInfo(ConnectionData.ObjectInfoList(TableObjects.SelectedRows(0).Index))
        Return True
    End Function

    ''' <summary>
    ''' The combo box has no DataSource only before the first binding, so binding and the initial
    ''' check box states happen once. Later reloads only refill.
    ''' </summary>
    Friend Overrides Sub Reload()
        If ComboBoxQueryList.DataSource Is Nothing Then
            BindControls()
            SetControls()
        End If
        FillComboBoxQueryList()
        StepComplete = (TableObjects.SelectedRows.Count = 1)
    End Sub


    Private Sub BindControls()
        ComboBoxQueryList.DisplayMember = "TranslatedName"
        ComboBoxQueryList.ValueMember = "QueryObject"
        ComboBoxQueryList.DataSource = QueryListInfoList
        ' Turning off auto-generation keeps only the columns defined on the grid, including the
        ' translated ones toggled in FillTableObjects.
        TableObjects.AutoGenerateColumns = False
        TableObjects.DataSource = ConnectionData.ObjectInfoList
    End Sub


    Private Sub SetControls()
        ' The add-in is forced on in ConnectDB mode. Once EnableAddIn is already true, the box is
        ' disabled, so it cannot be turned off.
        CheckBoxEnableAddIn.Checked = (ConnectionData.EnableAddIn OrElse ConnectionData.DialogMode = ConnectDialogMode.ConnectDB)
        CheckBoxEnableAddIn.Enabled = Not ConnectionData.EnableAddIn
        CheckBoxEnableQueryList.Enabled = ConnectionData.ObjectInfo.ObjectType.IsQueryListSupported
        ' Checked only when the object type supports query lists and the add-in box is checked.
        CheckBoxEnableQueryList.Checked = ((Not ConnectionData.QueryLocked OrElse ConnectionData.DialogMode = ConnectDialogMode.ConnectDB) AndAlso CheckBoxEnableQueryList.Enabled AndAlso CheckBoxEnableAddIn.Checked)
    End Sub


    ''' <summary>
    ''' Clearing the add-in box also clears the query-list box. Checking it also checks the
    ''' query-list box, when that box is enabled.
    ''' </summary>
    Private Sub CheckBoxEnableAddIn_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxEnableAddIn.CheckedChanged
        If Not CheckBoxEnableAddIn.Checked Then
            If CheckBoxEnableQueryList.Checked Then
                CheckBoxEnableQueryList.Checked = False
            End If
        ElseIf Not CheckBoxEnableQueryList.Checked AndAlso CheckBoxEnableQueryList.Enabled Then
            CheckBoxEnableQueryList.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Checking the query-list box forces the add-in box on. The add-in handler then changes
    ''' nothing, because the query-list box is already checked.
    ''' </summary>
    Private Sub CheckBoxEnableQueryList_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxEnableQueryList.CheckedChanged
        If CheckBoxEnableQueryList.Checked Then
            If Not CheckBoxEnableAddIn.Checked Then
                CheckBoxEnableAddIn.Checked = True
            End If
        End If
    End Sub


    Friend ReadOnly Property QueryListInfoList() As BindingList(Of IDbQueryListInfo)
        Get
            Return _QueryListInfoList
        End Get
    End Property

    Private Sub ComboBoxQueryListQuery_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles ComboBoxQueryList.SelectionChangeCommitted
        FillTableObjects()
    End Sub


    ''' <summary>
    ''' Returns False and leaves the list untouched when the connection string is unchanged. A
    ''' loading failure only shows a message and still returns True, so the caller goes on to select
    ''' an item.
    ''' </summary>
    Friend Function FillQueryList() As Boolean
        Dim cs As String = ConnectionData.Connection.DatabaseConnectionString
        If cs = LastFillQueryListConnectionString Then
            Return False
        Else
            LastFillQueryListConnectionString = cs
        End If
        QueryListInfoList.Clear()
        ' For non-OData servers, a root item for all objects takes index 0 ahead of the loaded
        ' lists.
        If Not ConnectionData.Connection.Provider.Server.IsOData Then
            ' Create an item for root object
            Dim rootItem As IDbQueryListInfo = DbLoader.Factory.CreateQueryListInfo()
            With rootItem
                .ObjectSchema = String.Empty
                .ObjectName = "(Default)"
                .TranslatedName = Globalization.LocalizationManager.GetString("All tables, views and procedures")
            End With
            QueryListInfoList.Add(rootItem)
        End If
        With ConnectionData
            If Not DbLoader.LoadQueryLists(Of IDbQueryListInfo)(.Connection, QueryListInfoList, .DataLanguage) Then
                DbLoader.ShowLastMessage(Me.ParentForm.Text)
            End If
        End With
        DbLoader.GetQueryForObjectTranslation(ConnectionData.Connection, TranslationObjectName)
        Return True
    End Function

    Private Sub FillComboBoxQueryList()
        ' The Finally restores the cursor even when Exit Sub leaves early.
        Me.Cursor = Cursors.WaitCursor
        Try
            ' Refresh QueryListInfoList when the connection string changes
            If Not FillQueryList() Then Exit Sub
        Finally
            Me.Cursor = Cursors.Default
        End Try

        Dim i As Integer
        Dim index As Integer = -1
        For i = 0 To QueryListInfoList.Count - 1
            If String.Equals(QueryListInfoList(i).QueryObject, ConnectionData.QueryList, StringComparison.Ordinal) Then
                index = i : Exit For
            End If
        Next
        ' Index 0 is the root item when present, so it is chosen only for existing objects. With two or more
        ' items and no match, the first loaded list is chosen.
        Dim hasRootItem As Boolean = Not ConnectionData.Connection.Provider.Server.IsOData
        ' Example: a non-OData connection gives a root item plus lists A and B. If
        ' ConnectionData.QueryList matches none of them, index stays -1 and the count is 3, so
        ' index 1 (list A) is chosen. If it matches the root item and the object is new, list A is
        ' chosen too.
        If index > 0 OrElse (index = 0 AndAlso Not hasRootItem) Then
            ComboBoxQueryList.SelectedIndex = index
        ElseIf index = 0 And CreatedFromExistingObject Then
            ' Select the only existing Query List when obtaining information from existing query
            ComboBoxQueryList.SelectedIndex = index
        ElseIf ComboBoxQueryList.Items.Count = 1 Then
            ComboBoxQueryList.SelectedIndex = 0
        ElseIf ComboBoxQueryList.Items.Count > 1 Then
            ComboBoxQueryList.SelectedIndex = If(hasRootItem, 1, 0)
        End If
        FillTableObjects()
    End Sub

    Private Sub TableObjects_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TableObjects.SelectionChanged
        StepComplete = (TableObjects.SelectedRows.Count = 1)
    End Sub

    Friend Sub FillObjectList(queryList As String, schema As String, name As String)
        ' The list is cleared before loading, so a failed load leaves the grid empty. The message
        ' is shown only when the load reports failure.
        ConnectionData.ObjectInfoList.Clear()
        With ConnectionData
            If String.IsNullOrEmpty(name) Then
                If DbLoader.LoadObjects(Of IDbObjectInfo)(.Connection, queryList, .ObjectInfoList, .DataLanguage) Then Exit Sub
            Else
                If DbLoader.LoadObjects(Of IDbObjectInfo)(.Connection, queryList, .ObjectInfoList, .DataLanguage, schema, name) Then Exit Sub
            End If
        End With
        DbLoader.ShowLastMessage(Me.ParentForm.Text)
    End Sub

    Private Sub FillTableObjects()
        Me.Cursor = Cursors.WaitCursor
        Try
            If ComboBoxQueryList.SelectedValue IsNot Nothing Then
                ' In ConfigureQuery mode only the currently configured object is loaded. In every
                ' other mode the list loads all of its objects.
                Select Case ConnectionData.DialogMode
                    Case ConnectDialogMode.ConfigureQuery
                        FillObjectList(ComboBoxQueryList.SelectedValue.ToString, ConnectionData.ObjectInfo.ObjectSchema, ConnectionData.ObjectInfo.ObjectName)
                    Case Else
                        FillObjectList(ComboBoxQueryList.SelectedValue.ToString, Nothing, Nothing)
                End Select
            End If
        Finally
            Me.Cursor = Cursors.Default
        End Try
        Dim i As Integer
        ' Grid rows line up with ObjectInfoList through the binding. Setting CurrentCell as well
        ' makes the matched row the active row.
        For i = 0 To ConnectionData.ObjectInfoList.Count - 1
            If DbObjectInfo.EqualsQueryObjectAndType(ConnectionData.ObjectInfo, ConnectionData.ObjectInfoList.Item(i)) Then
                TableObjects.Rows(i).Selected = True
                TableObjects.CurrentCell = TableObjects.Rows(i).Cells(0)
                Exit For
            End If
        Next
        If String.IsNullOrEmpty(TranslationObjectName) OrElse ConnectionData.DataCultureInfo Is Nothing Then
            ColumnObjectTranslatedName.Visible = False
            ColumnObjectTranslatedDescription.Visible = False
        Else
            ColumnObjectTranslatedName.Visible = True
            ColumnObjectTranslatedDescription.Visible = True
            ' The description column is capped at 260 pixels before the form is resized to fit the
            ' grid.
            If ColumnObjectTranslatedDescription.Width > 260 Then
                ColumnObjectTranslatedDescription.Width = 260
            End If
        End If
        AutoResize()
        StepComplete = (TableObjects.SelectedRows.Count = 1)
    End Sub

End Class
