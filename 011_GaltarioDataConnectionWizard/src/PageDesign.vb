' Lets the user design the database table to be published, using a grid bound to
' PublishData.ColumnInfoList in which each row pairs a source column with a database column name,
' data type and primary-key flag. Reload binds the grid once. Showing the page rebuilds the
' per-row type lists whenever the server type has changed. Adding, deleting, moving and editing
' rows change the list in place, then recompute StepComplete and the button states. Confirm checks
' the primary keys and sets the identity and row-guid flags before the wizard moves on, and row 0
' is handled as the Id column throughout.
Imports Galtario.Globalization

Public Class PageDesign
    ''' <summary>
    ''' Gives Nothing when ConnectionData is unset, which UpdateStepComplete checks; every other
    ''' member dereferences it directly and needs a connection to exist.
    ''' </summary>
    Private ReadOnly Property PublishData As DbPublishData
        Get
            If (ConnectionData Is Nothing) Then
                Return Nothing
            End If
            Return ConnectionData.PublishData
        End Get
    End Property

    Friend Overrides Sub AutoResize()

    End Sub

    ''' <summary>
    ''' On failure a message has already been shown and ScriptExecuted is left as it was; on success
    ''' ScriptExecuted is set to False after the key flags have been worked out again.
    ''' </summary>
    Friend Overrides Function Confirm() As Boolean
        If Not CheckDesignPrimaryKeys() Then
            Return False
        End If
        ConnectionData.ScriptExecuted = False
        Return True
    End Function

    ''' <summary>
    ''' The server is copied into PublishData first, because LoadDesignTable and the type lists read
    ''' PublishData.Server. The Finally block puts the cursor back even if loading throws.
    ''' </summary>
    Friend Overrides Sub Reload()
        PublishData.Server = ConnectionData.Connection.Provider.Server
        Cursor = Cursors.WaitCursor
        Try
            LoadDesignTable()
            UpdateDesignButtons()
        Finally
            Cursor = Cursors.Default
        End Try
        UpdateStepComplete()
    End Sub

    ''' <summary>
    ''' Runs on every show. UpdateDesignTableDbTypes does nothing when the server type matches the
    ''' last one it built for, so a repeated show is cheap.
    ''' </summary>
    Private Sub PageDesign_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Visible Then
            Return
        End If

        UpdateDesignTableDbTypes()
    End Sub

    ''' <summary>
    ''' The step is complete when at least one row has a FieldName and every named row also has a
    ''' DbDataType; rows without a name are ignored. Example: (ID,"int"),("","") gives True with a
    ''' count of 1, while (ID,"int"),(Name,"") gives False because Name has no type.
    ''' </summary>
    Private Sub UpdateStepComplete()
        If PublishData Is Nothing OrElse PublishData.ColumnInfoList.Count = 0 Then
            StepComplete = False
            Return
        End If

        Dim haveAtLeastOneField As Integer = 0
        For Each ci As DbPublishColumnInfo In PublishData.ColumnInfoList
            If String.IsNullOrEmpty(ci.FieldName) Then
                Continue For
            End If

            If String.IsNullOrEmpty(ci.DbDataType) Then
                StepComplete = False
                Return
            End If

            haveAtLeastOneField += 1
        Next

        StepComplete = (haveAtLeastOneField > 0)
    End Sub

    ''' <summary>
    ''' Runs two passes. The first clears IsIdentity and IsRowGuidCol on every row and keeps
    ''' IsPrimaryKey only on rows that CanPrimaryKey and have a BaseDbDataType, unchecking the rest.
    ''' It fails, with a message, if no key is left or if a kept key has no FieldName. The second
    ''' pass sets auto flags only for a single-column key.
    ''' </summary>
    Private Function CheckDesignPrimaryKeys() As Boolean
        Dim primaryKeys As Integer = 0
        Dim hasEmptyDbColumnName As Boolean = False
        With PublishData.ColumnInfoList
            Dim i As Integer
            For i = 0 To .Count - 1
                Dim ci As DbPublishColumnInfo = .Item(i)
                ' Flags are cleared on every Confirm so that values from an earlier key choice
                ' cannot carry over.
                ci.IsIdentity = False
                ci.IsRowGuidCol = False
                If ci.IsPrimaryKey AndAlso
                    ci.CanPrimaryKey AndAlso
                    Not String.IsNullOrEmpty(ci.BaseDbDataType) Then
                    primaryKeys += 1
                    If String.IsNullOrEmpty(ci.FieldName) Then
                        hasEmptyDbColumnName = True
                    End If
                Else
                    ci.IsPrimaryKey = False
                End If
            Next
        End With
        If primaryKeys = 0 Then
            MsgBox(LocalizationManager.GetString("Check at least a one column as a primary key."), MsgBoxStyle.Exclamation, ParentForm.Text)
            Return False
        End If
        If hasEmptyDbColumnName Then
            MsgBox(LocalizationManager.GetString("Specify a database column name for the primary key column."), MsgBoxStyle.Exclamation, ParentForm.Text)
            Return False
        End If

        With PublishData.ColumnInfoList
            Dim i As Integer
            For i = 0 To .Count - 1
                Dim ci As DbPublishColumnInfo = .Item(i)
                If Not ci.IsPrimaryKey Then Continue For
                ' A composite key (two or more keys) leaves every flag False. For a single key,
                ' the base type's ExcelType is checked before the column's own ExcelDataType, and
                ' Auto or Guid from either source decides the flag. Example: one key whose base
                ' type reports Guid gets IsRowGuidCol True.
                If primaryKeys = 1 Then
                    ' Set as IDENTITY (auto-number) for identity columns
                    If PublishData.Server.DataTypes.GetDataTypeProperties(ci.BaseDbDataType).ExcelType = DbExcelType.Auto Then
                        ci.IsIdentity = True
                    ElseIf PublishData.Server.DataTypes.GetDataTypeProperties(ci.BaseDbDataType).ExcelType = DbExcelType.Guid Then
                        ci.IsRowGuidCol = True
                    ElseIf ci.ExcelDataType = DbExcelType.Guid Then
                        ci.IsRowGuidCol = True
                    ElseIf ci.ExcelDataType = DbExcelType.Auto Then
                        ci.IsIdentity = True
                    End If
                End If
            Next
        End With

        Return True
    End Function

#Region "Design Table"

    ''' <summary>
    ''' Returns at once when a DataSource is already set, so a repeated Reload neither rebinds nor
    ''' adds the designer types to the column's Items a second time. Rows that cannot be keys get a
    ''' read-only grey checkbox. When exactly one row can be a key, the whole checkbox column
    ''' becomes read-only.
    ''' </summary>
    Friend Sub LoadDesignTable()
        If Me.TableDesign.DataSource IsNot Nothing Then
            Return
        End If

        ' Fills the column-level item list; the per-cell lists are filled later by
        ' UpdateDesignTableDbTypes.
        Me.ColumnDesignDbDataType.Items.AddRange(PublishData.Server.GetDesignerTypes(DbExcelType.None, 0, 0, 0, 0))

        With Me.TableDesign
            Dim primaryKeyCanChange As Integer = 0
            .AutoGenerateColumns = False
            .DataSource = PublishData.ColumnInfoList
            Dim i As Integer
            For i = 0 To PublishData.ColumnInfoList.Count - 1
                Dim ci As DbPublishColumnInfo = PublishData.ColumnInfoList(i)
                If Not ci.CanPrimaryKey Then
                    Dim c As DataGridViewCheckBoxCell = .Rows(i).Cells(Me.ColumnDesignIsPrimaryKey.Index)
                    c.ReadOnly = True
                    c.Style.BackColor = SystemColors.Control
                Else
                    primaryKeyCanChange += 1
                End If
            Next

            If primaryKeyCanChange = 1 Then
                ' Disable primary key checkbox 
                Me.ColumnDesignIsPrimaryKey.ReadOnly = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' Starts at the enum's zero value, so the first call rebuilds unless the current server type
    ''' also equals zero.
    ''' </summary>
    Private lastDesignTableServerType As DbServerType = CType(0, DbServerType)
    ''' <summary>
    ''' Row 0 gets the Id column types and the other rows get their own designer types. A cell whose
    ''' list ends up empty is shown grey, read-only and without a drop-down, and its column-name
    ''' cell is locked as well. Cells with choices are reset to editable with default colours.
    ''' </summary>
    Friend Sub UpdateDesignTableDbTypes()
        If lastDesignTableServerType = ConnectionData.Connection.Provider.Server.ServerType Then
            Return
        End If

        Me.ColumnDesignDbDataType.Items.Clear()
        Me.ColumnDesignDbDataType.Items.AddRange(PublishData.Server.GetDesignerTypes(DbExcelType.None, 0, 0, 0, 0))

        ' This is recorded before the row loop, so if the loop throws, the next call sees a
        ' matching type and skips the rebuild.
        lastDesignTableServerType = ConnectionData.Connection.Provider.Server.ServerType

        Dim i As Integer
        For i = 0 To PublishData.ColumnInfoList.Count - 1
            Dim ci As DbPublishColumnInfo = PublishData.ColumnInfoList(i)
            With CType(TableDesign.Rows(i).Cells(Me.ColumnDesignDbDataType.Index), DataGridViewComboBoxCell)
                With .Items
                    .Clear()
                    If i = 0 Then
                        ' Id column
                        Dim types As Object() = DbPublishColumnInfo.GetIdColumnDataTypes()
                        .AddRange(types)
                    Else
                        Dim types As Object() = ci.GetDesignerDbDataTypes()
                        .AddRange(types)
                        ' The current bound value is kept selectable by putting it at the top when
                        ' it is not in the list. Example: "nvarchar(100)" missing from the choices
                        ' is inserted at index 0.
                        If Not String.IsNullOrEmpty(ci.DbDataType) AndAlso Not (.IndexOf(ci.DbDataType) >= 0) Then
                            .Insert(0, ci.DbDataType)
                        End If
                    End If
                End With
                If .Items.Count = 0 Then
                    .ReadOnly = True
                    .Style.BackColor = SystemColors.Control
                    .DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                    With Me.TableDesign.Rows(i).Cells(Me.ColumnDesignDbColumnName.Index)
                        .ReadOnly = True
                        .Style.BackColor = SystemColors.Control
                    End With
                Else
                    .ReadOnly = False
                    .Style.BackColor = Color.Empty
                    .DisplayStyle = Me.ColumnDesignDbDataType.DisplayStyle
                    With Me.TableDesign.Rows(i).Cells(Me.ColumnDesignDbColumnName.Index)
                        .ReadOnly = False
                        .Style.BackColor = Color.Empty
                    End With
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Every grid data error is cancelled, which suppresses the grid's default error dialog, for
    ''' example when a bound DbDataType is not among a cell's items.
    ''' </summary>
    Private Sub TableDesign_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles TableDesign.DataError
        e.Cancel = True
        If e.ColumnIndex = Me.ColumnDesignDbDataType.Index Then
            Dim c As DataGridViewComboBoxCell = TableDesign.Rows(e.RowIndex).Cells(e.ColumnIndex)
            If c.Items.Count = 0 Then
                Return
            End If
        End If
    End Sub

    ''' <summary>
    ''' For rows that cannot be keys, only the background is painted and Handled is set, so no
    ''' checkbox is drawn. When the whole column is read-only, the background is greyed but the grid
    ''' still draws the checkbox.
    ''' </summary>
    Private Sub TableDesign_CellPainting(sender As Object, e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles TableDesign.CellPainting
        If e.ColumnIndex = Me.ColumnDesignIsPrimaryKey.Index AndAlso e.RowIndex >= 0 Then
            If Not PublishData.ColumnInfoList(e.RowIndex).CanPrimaryKey Then
                e.CellStyle.BackColor = SystemColors.Control
                e.PaintBackground(e.ClipBounds, True)
                e.Handled = True
            ElseIf Me.ColumnDesignIsPrimaryKey.ReadOnly Then
                e.CellStyle.BackColor = SystemColors.Control
            End If
        End If
    End Sub

    ''' <summary>
    ''' A type change invalidates that row's key checkbox so that CellPainting runs again and reads
    ''' CanPrimaryKey afresh. Any value change recomputes StepComplete.
    ''' </summary>
    Private Sub TableDesign_CellValueChanged(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles TableDesign.CellValueChanged
        If e.ColumnIndex = Me.ColumnDesignDbDataType.Index AndAlso
            e.RowIndex >= 0 Then
            With TableDesign
                .InvalidateCell(.Rows(e.RowIndex).Cells(Me.ColumnDesignIsPrimaryKey.Index))
            End With
        End If

        UpdateStepComplete()

    End Sub

    Private Sub TableDesign_SelectionChanged(sender As Object, e As System.EventArgs) Handles TableDesign.SelectionChanged
        UpdateDesignButtons()
    End Sub

    Private Sub ButtonDesignAdd_Click(sender As Object, e As System.EventArgs) Handles ButtonDesignAdd.Click
        AddColumn()
    End Sub

    ''' <summary>
    ''' The neighbour at index+direction is removed and put back at index, so the two rows swap.
    ''' Example: index 3 with direction -1 moves item 2 to position 3 and the old row 3 to position
    ''' 2. Only the cell at index has its type list rebuilt. UpdateDesignButtons keeps
    ''' index+direction between 1 and Count-1.
    ''' </summary>
    Private Sub MoveDesignColumn(index As Integer, direction As Integer)
        Dim columnsView = PublishData.ColumnInfoList
        Dim columnInfo As DbPublishColumnInfo = columnsView.Item(index + direction)
        columnsView.RemoveAt(index + direction)
        columnsView.Insert(index, columnInfo)
        With CType(TableDesign.Rows(index).Cells(Me.ColumnDesignDbDataType.Index), DataGridViewComboBoxCell)
            With .Items
                .Clear()
                Dim types As Object() = PublishData.ColumnInfoList(index).GetDesignerDbDataTypes()
                .AddRange(types)
            End With
        End With
        UpdateDesignButtons()
    End Sub

    Private Sub ButtonDesignUp_Click(sender As Object, e As EventArgs) Handles ButtonDesignUp.Click
        MoveDesignColumn(TableDesign.SelectedCells(0).RowIndex, -1)
    End Sub

    Private Sub ButtonDesignDown_Click(sender As Object, e As EventArgs) Handles ButtonDesignDown.Click
        MoveDesignColumn(TableDesign.SelectedCells(0).RowIndex, +1)
    End Sub

    ''' <summary>
    ''' AddNew appends a blank item to the bound list. Refreshing the buttons then disables Add
    ''' while that last row stays blank.
    ''' </summary>
    Private Sub AddColumn()
        PublishData.ColumnInfoList.AddNew()
        UpdateDesignButtons()
        UpdateStepComplete()
    End Sub

    ''' <summary>
    ''' Works only with exactly one selected cell. The Id row is never removed; its name and key
    ''' flag are cleared. A row with no ExcelColumnName is removed. A mapped row keeps its place but
    ''' loses its FieldName, and a key on it moves to row 0, which is named through
    ''' GetStrongName("ID", 0) if it has no name. Refresh redraws the grid because the items'
    ''' properties were set directly.
    ''' </summary>
    Private Sub DeleteColumn()
        If TableDesign.SelectedCells.Count <> 1 Then
            Return
        End If

        Dim rowIndex As Integer = TableDesign.SelectedCells(0).RowIndex
        Dim columnInfo As DbPublishColumnInfo = PublishData.ColumnInfoList.Item(rowIndex)
        If rowIndex = 0 Then
            ' Id column info
            columnInfo.FieldName = String.Empty
            columnInfo.IsPrimaryKey = False
        ElseIf String.IsNullOrEmpty(columnInfo.ExcelColumnName) Then
            ' Empty row
            PublishData.ColumnInfoList.RemoveAt(rowIndex)
        Else
            columnInfo.FieldName = String.Empty
            If columnInfo.IsPrimaryKey Then
                ' Move primary key to the first column.
                columnInfo.IsPrimaryKey = False
                PublishData.ColumnInfoList.Item(0).IsPrimaryKey = True
                If String.IsNullOrEmpty(PublishData.ColumnInfoList.Item(0).FieldName) Then
                    PublishData.ColumnInfoList.Item(0).FieldName = PublishData.GetStrongName("ID", 0)
                End If
            End If
        End If

        TableDesign.Refresh()
        UpdateDesignButtons()
        UpdateStepComplete()
    End Sub

    ''' <summary>
    ''' Keys are ignored while any cell other than a key checkbox is being edited, so Delete or
    ''' Insert typed into an editor does not remove or add rows. Insert follows the Add button's
    ''' state.
    ''' </summary>
    Private Sub TableDesign_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TableDesign.KeyUp
        ' Delete pressed?
        If TableDesign.IsCurrentCellInEditMode AndAlso
            TableDesign.CurrentCell.ColumnIndex <> ColumnDesignIsPrimaryKey.Index Then Return

        If e.KeyCode = Keys.Delete Then
            DeleteColumn()
        ElseIf e.KeyCode = Keys.Insert Then
            If Not ButtonDesignAdd.Enabled Then
                Return
            End If
            AddColumn()
        End If
    End Sub

    Private Sub ButtonDesignDelete_Click(sender As Object, e As System.EventArgs) Handles ButtonDesignDelete.Click
        DeleteColumn()
    End Sub

    ''' <summary>
    ''' Up, Down and Delete need exactly one selected cell. Row 0 cannot move, row 1 cannot move up
    ''' past the Id row, and the last row cannot move down. Delete is allowed for rows without an
    ''' ExcelColumnName and for mapped rows that still have a column name in the grid. Add is
    ''' blocked while the last row has neither FieldName nor ExcelColumnName, so at most one blank
    ''' row is pending.
    ''' </summary>
    Friend Sub UpdateDesignButtons()
        With TableDesign
            If .SelectedCells.Count = 1 Then
                ButtonDesignUp.Enabled = True
                ButtonDesignDown.Enabled = True

                If .SelectedCells(0).RowIndex = 0 Then
                    ButtonDesignUp.Enabled = False
                    ButtonDesignDown.Enabled = False
                ElseIf .SelectedCells(0).RowIndex = 1 Then
                    ButtonDesignUp.Enabled = False
                End If

                If .SelectedCells(0).RowIndex = PublishData.ColumnInfoList.Count - 1 Then
                    ButtonDesignDown.Enabled = False
                End If

                If String.IsNullOrEmpty(PublishData.ColumnInfoList(.SelectedCells(0).RowIndex).ExcelColumnName) Then
                    ButtonDesignDelete.Enabled = True
                ElseIf String.IsNullOrEmpty(.Rows.Item(.SelectedCells(0).RowIndex).Cells(Me.ColumnDesignDbColumnName.Index).Value) Then
                    ButtonDesignDelete.Enabled = False
                Else
                    ButtonDesignDelete.Enabled = True
                End If
            Else
                ButtonDesignUp.Enabled = False
                ButtonDesignDown.Enabled = False
                ButtonDesignDelete.Enabled = False
            End If
        End With

        If PublishData.ColumnInfoList.Count = 0 Then
            ButtonDesignAdd.Enabled = True
        Else
            With PublishData.ColumnInfoList.Item(PublishData.ColumnInfoList.Count - 1)
                If String.IsNullOrEmpty(.FieldName) And
                    String.IsNullOrEmpty(.ExcelColumnName) Then
                    ButtonDesignAdd.Enabled = False
                Else
                    ButtonDesignAdd.Enabled = True
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Only letters, digits, underscore and control keys such as Backspace get through; any other
    ''' key is swallowed. Letters are forced to the case the server requires, with uppercase checked
    ''' first. The step check here reads the committed FieldName values, so it does not yet see the
    ''' text being typed.
    ''' </summary>
    Private Sub TableDesignCell_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs)
        If Not Char.IsLetterOrDigit(e.KeyChar) And
            e.KeyChar <> "_" And
            Not Char.IsControl(e.KeyChar) Then
            e.Handled = True
        ElseIf Char.IsLetter(e.KeyChar) Then
            If PublishData.Server.IsColumnNameInUppercase Then
                e.KeyChar = Char.ToUpperInvariant(e.KeyChar)
            ElseIf PublishData.Server.IsColumnNameInLowercase Then
                e.KeyChar = Char.ToLowerInvariant(e.KeyChar)
            End If
        End If
        UpdateStepComplete()

    End Sub

    ''' <summary>
    ''' Removing the handler before adding it keeps a reused editing TextBox from getting the same
    ''' KeyPress handler twice. Only the column-name editor is hooked.
    ''' </summary>
    Private Sub TableDesign_EditingControlShowing(sender As Object, e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles TableDesign.EditingControlShowing
        If TableDesign.CurrentCell.ColumnIndex = ColumnDesignDbColumnName.Index Then
            Dim tb As TextBox = CType(e.Control, TextBox)
            If tb IsNot Nothing Then
                RemoveHandler e.Control.KeyPress, AddressOf TableDesignCell_KeyPress
                AddHandler e.Control.KeyPress, AddressOf TableDesignCell_KeyPress
            End If
        End If

    End Sub

    ''' <summary>
    ''' When a name edit ends, the typed value and the row index are passed to
    ''' PublishData.GetStrongName, and its result is written back to the cell; DeleteColumn uses the
    ''' same helper with row 0 to name the Id column.
    ''' </summary>
    Private Sub TableDesign_CellEndEdit(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles TableDesign.CellEndEdit
        If e.ColumnIndex = Me.ColumnDesignDbColumnName.Index Then
            With TableDesign.Rows(e.RowIndex).Cells(e.ColumnIndex)
                .Value = PublishData.GetStrongName(.Value, e.RowIndex)
            End With
        End If
    End Sub

#End Region

End Class
