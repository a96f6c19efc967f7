' Lets the user design the database table to publish, using a grid bound to the column info list
' of the connection's publish data, where each row pairs a source column with a database column
' name, data type and primary-key flag. Reload copies the server onto the publish data, binds the
' grid once, and refreshes the buttons and the completion state. Each time the page becomes
' visible, the per-row type lists are refilled if the server type has changed. Grid events,
' buttons and keys edit the list and then call UpdateDesignButtons and UpdateStepComplete again,
' while Confirm checks the primary keys and sets identity or row-guid flags before the wizard
' moves on.
Imports Galtario.Core
Imports Galtario.Data

Public Class PageDesign
    ''' <summary>
    ''' Returns Nothing until ConnectionData is set. UpdateStepComplete checks for that case, while
    ''' the other members here use the value directly.
    ''' </summary>
    Private ReadOnly Property PublishData() As DbPublishData
        Get
            If ConnectionData Is Nothing Then Return Nothing
            Return ConnectionData.PublishData
        End Get
    End Property
    Friend Overrides Sub AutoResize()
        'Nothing to autoresize
    End Sub
    ''' <summary>
    ''' ScriptExecuted is cleared only after the primary-key check passes; a failing check returns
    ''' False and leaves the flag as it was.
    ''' </summary>
    Friend Overrides Function Confirm() As Boolean
        'Check columns
        If Not CheckDesignPrimaryKeys() Then Return False
        ConnectionData.ScriptExecuted = False
        Return True
    End Function
    ''' <summary>
    ''' The server must be copied onto PublishData before LoadDesignTable, because loading reads
    ''' PublishData.Server for the designer types. Finally restores the cursor even if loading
    ''' throws.
    ''' </summary>
    Friend Overrides Sub Reload()
        PublishData.Server = ConnectionData.Connection.Provider.Server
        Me.Cursor = Cursors.WaitCursor
        Try
            'Load the design table
            LoadDesignTable()
            UpdateDesignButtons()
        Finally
            Me.Cursor = Cursors.Default
        End Try
        UpdateStepComplete()
    End Sub
    ''' <summary>
    ''' Runs on every show of the page; UpdateDesignTableDbTypes itself skips the work when the
    ''' server type matches the last fill.
    ''' </summary>
    Private Sub PageDesign_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then UpdateDesignTableDbTypes()
    End Sub
    ''' <summary>
    ''' The step is complete only when every row that has a field name also has a DbDataType, and at
    ''' least one such row exists; rows without a field name are ignored. Example: rows (ID, int)
    ''' and (Name, no type) give False at Name, and a list where no row has a field name ends with
    ''' CheckedColumns 0, so also False.
    ''' </summary>
    Private Sub UpdateStepComplete()
        If PublishData Is Nothing OrElse PublishData.ColumnInfoList.Count = 0 Then
            StepComplete = False
            Exit Sub
        End If
        'Check columns
        Dim CheckedColumns As Integer = 0
        For Each ColumnInfo As DbPublishColumnInfo In PublishData.ColumnInfoList
            If Not String.IsNullOrEmpty(ColumnInfo.FieldName) Then
                'Check DbDataType
                If String.IsNullOrEmpty(ColumnInfo.DbDataType) Then
                    StepComplete = False
                    Exit Sub
                Else
                    CheckedColumns += 1
                End If
            End If
        Next
        StepComplete = CheckedColumns > 0
    End Sub
    ''' <summary>
    ''' Normalizes flags before counting: IsIdentity and IsRowGuidCol are cleared on every row, and
    ''' IsPrimaryKey stays only on rows that can be keys and have a BaseDbDataType.
    ''' </summary>
    Private Function CheckDesignPrimaryKeys() As Boolean
        'Check if at least a one column is a PK and has a name specified
        Dim PKCount As Integer = 0
        Dim EmptyKeyName As Boolean = False
        With PublishData.ColumnInfoList
            For i As Integer = 0 To .Count - 1
                Dim Info As DbPublishColumnInfo = .Item(i)
                Info.IsIdentity = False
                Info.IsRowGuidCol = False
                If Info.IsPrimaryKey AndAlso Info.CanPrimaryKey AndAlso (Not String.IsNullOrEmpty(Info.BaseDbDataType)) Then
                    PKCount += 1
                    If String.IsNullOrEmpty(Info.FieldName) Then EmptyKeyName = True
                Else
                    Info.IsPrimaryKey = False
                End If
            Next
        End With
        ' A missing key and an unnamed key each show their own message and stop the confirm.
        If PKCount = 0 Then
            MsgBox(LocalizationManager.GetString("Check at least a one column as a primary key."), MsgBoxStyle.Exclamation,
                Me.ParentForm.Text)
            Return False
        Else
            If EmptyKeyName Then
                MsgBox(LocalizationManager.GetString("Specify a database column name for the primary key column."),
                    MsgBoxStyle.Exclamation, Me.ParentForm.Text)
                Return False
            Else
                'If only single PK column check if is identity col
                If PKCount = 1 Then
                    For i As Integer = 0 To PublishData.ColumnInfoList.Count - 1
                        Dim Info As DbPublishColumnInfo = PublishData.ColumnInfoList.Item(i)
                        If Info.IsPrimaryKey Then
                            If PublishData.Server.DataTypes.GetDataTypeProperties(Info.BaseDbDataType).ExcelType = DbExcelType.IntegerType Then
                                Info.IsIdentity = True
                            ElseIf PublishData.Server.DataTypes.GetDataTypeProperties(Info.BaseDbDataType).ExcelType = DbExcelType.GuidType Then
                                Info.IsRowGuidCol = True
                            End If
                        End If
                    Next
                End If
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Binding happens once, and later reloads keep the existing grid. The designer types are added
    ''' to the column's combo items before DataSource is set, so bound values can match an item.
    ''' </summary>
    Friend Sub LoadDesignTable()
        If TableDesign.DataSource IsNot Nothing Then Exit Sub
        'Set the column info types
        ColumnDesignDbDataType.Items.AddRange(PublishData.Server.GetDesignerTypes(0, 0, 0, 0, 0))
        With TableDesign
            ' Only the columns defined in the designer show the bound properties.
            .AutoGenerateColumns = False
            .DataSource = PublishData.ColumnInfoList
            'Set edit mode depending on the type (readonly PK columns)
            Dim PKColumn As DbPublishColumnInfo = Nothing
            Dim EditableColumnCount As Integer = 0
            ' Rows that cannot be keys get a read-only grey checkbox. Among the editable rows, the
            ' first one already flagged as a key is kept as PKColumn for the check below.
            For i As Integer = 0 To PublishData.ColumnInfoList.Count - 1
                Dim Info As DbPublishColumnInfo = PublishData.ColumnInfoList.Item(i)
                If Not Info.CanPrimaryKey Then
                    'Read only
                    Dim cell As DataGridViewCheckBoxCell = _
                        CType(.Rows(i).Cells(ColumnDesignIsPrimaryKey.Index), DataGridViewCheckBoxCell)
                    cell.ReadOnly = True
                    cell.Style.BackColor = SystemColors.Control
                Else
                    If PKColumn Is Nothing AndAlso Info.IsPrimaryKey Then PKColumn = Info
                    EditableColumnCount += 1
                End If
            Next
            ' With only one editable row, the whole key column becomes read-only, and CellPainting
            ' then shows it grey.
            If EditableColumnCount = 1 Then
                ColumnDesignIsPrimaryKey.ReadOnly = True
            End If
            'For PostgreSQL check if type of PK field is 'integer'
            'then set down to 'serial'
            If PublishData.Server.ServerType = DbServerType.PostgreSQL Then
                If PKColumn IsNot Nothing AndAlso _
                    PKColumn.DataType = "integer" Then
                    PKColumn.DbDataType = "serial"
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' The NotInitialized start value never equals a real server type read here, so the first call
    ''' always fills the lists.
    ''' </summary>
    Private lastDesignTableServerType As DbServerType = DbServerType.NotInitialized
    Friend Sub UpdateDesignTableDbTypes()
        'Fill back data types
        If lastDesignTableServerType = ConnectionData.Connection.Provider.Server.ServerType Then Exit Sub
        ColumnDesignDbDataType.Items.Clear()
        ColumnDesignDbDataType.Items.AddRange(PublishData.Server.GetDesignerTypes(0, 0, 0, 0, 0))
        lastDesignTableServerType = ConnectionData.Connection.Provider.Server.ServerType
        For i As Integer = 0 To PublishData.ColumnInfoList.Count - 1
            Dim Info As DbPublishColumnInfo = PublishData.ColumnInfoList.Item(i)
            Dim cell As DataGridViewComboBoxCell = _
                CType(TableDesign.Rows(i).Cells(ColumnDesignDbDataType.Index), DataGridViewComboBoxCell)
            With cell.Items
                .Clear()
                ' Row 0 gets the fixed ID column type list. Other rows get their own designer
                ' types, with the current DbDataType inserted first when it is missing, so the
                ' bound value stays a valid combo item.
                If i = 0 Then
                    .AddRange(DbPublishColumnInfo.GetIdColumnDataTypes)
                Else
                    .AddRange(Info.GetDesignerDbDataTypes)
                    If Not String.IsNullOrEmpty(Info.DbDataType) AndAlso .IndexOf(Info.DbDataType) < 0 Then .Insert(0, Info.DbDataType)
                End If
            End With
            ' A row with no type choices gets its type and name cells locked, greyed and shown
            ' without a dropdown. The else branch undoes this, because an earlier fill for another
            ' server may have locked cells that now have choices.
            If cell.Items.Count = 0 Then
                cell.ReadOnly = True
                cell.Style.BackColor = SystemColors.Control
                cell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                With TableDesign.Rows(i).Cells(ColumnDesignDbColumnName.Index)
                    .ReadOnly = True
                    .Style.BackColor = SystemColors.Control
                End With
            Else
                cell.ReadOnly = False
                cell.Style.BackColor = Color.Empty
                cell.DisplayStyle = ColumnDesignDbDataType.DisplayStyle
                With TableDesign.Rows(i).Cells(ColumnDesignDbColumnName.Index)
                    .ReadOnly = False
                    .Style.BackColor = Color.Empty
                End With
            End If
        Next
    End Sub
    ''' <summary>
    ''' Cancel is set for every data error, whatever the column.
    ''' </summary>
    Private Sub TableDesign_DataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs) Handles TableDesign.DataError
        e.Cancel = True
        If e.ColumnIndex = ColumnDesignDbDataType.Index Then
            Dim cell As DataGridViewComboBoxCell = CType(TableDesign.Rows(e.RowIndex).Cells(e.ColumnIndex), DataGridViewComboBoxCell)
            Dim itemCount As Integer = cell.Items.Count
        End If
    End Sub
    ''' <summary>
    ''' For rows that cannot be keys, only the background is painted and Handled stops the default
    ''' drawing, so no checkbox appears. When the key column is read-only, the cell is only greyed
    ''' and still drawn as usual.
    ''' </summary>
    Private Sub TableDesign_CellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs) Handles TableDesign.CellPainting
        If e.ColumnIndex = ColumnDesignIsPrimaryKey.Index AndAlso e.RowIndex >= 0 Then
            If Not PublishData.ColumnInfoList(e.RowIndex).CanPrimaryKey Then
                e.CellStyle.BackColor = SystemColors.Control
                e.PaintBackground(e.ClipBounds, True)
                e.Handled = True
            ElseIf ColumnDesignIsPrimaryKey.ReadOnly Then
                e.CellStyle.BackColor = SystemColors.Control
            End If
        End If
    End Sub
    ''' <summary>
    ''' A type change invalidates the row's key cell, so CellPainting draws it again with the row's
    ''' current CanPrimaryKey. Every value change also recomputes completion.
    ''' </summary>
    Private Sub TableDesign_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles TableDesign.CellValueChanged
        If e.ColumnIndex = ColumnDesignDbDataType.Index AndAlso e.RowIndex >= 0 Then
            With TableDesign
                .InvalidateCell(.Rows(e.RowIndex).Cells(ColumnDesignIsPrimaryKey.Index))
            End With
        End If
        UpdateStepComplete()
    End Sub
    Private Sub TableDesign_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TableDesign.SelectionChanged
        UpdateDesignButtons()
    End Sub
    Private Sub ButtonDesignAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDesignAdd.Click
        AddColumn()
    End Sub
    ''' <summary>
    ''' Removing the neighbour at index+direction and inserting it at index swaps the two rows.
    ''' Example: index 3 with direction -1 moves item 2 to position 3, and the old item 3 ends up at
    ''' 2. Callers rely on UpdateDesignButtons to keep index+direction in range.
    ''' </summary>
    Private Sub MoveDesignColumn(ByVal index As Integer, ByVal direction As Integer)
        With PublishData.ColumnInfoList
            Dim Info As DbPublishColumnInfo = .Item(index + direction)
            .RemoveAt(index + direction)
            .Insert(index, Info)
            ' Only the combo items of the row at index are rebuilt, from the row that now sits
            ' there.
            Dim cell As DataGridViewComboBoxCell = _
                CType(TableDesign.Rows(index).Cells(ColumnDesignDbDataType.Index), DataGridViewComboBoxCell)
            With cell.Items
                .Clear()
                .AddRange(PublishData.ColumnInfoList(index).GetDesignerDbDataTypes)
            End With
        End With
        UpdateDesignButtons()
    End Sub
    Private Sub ButtonDesignUp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonDesignUp.Click
        MoveDesignColumn(TableDesign.SelectedCells(0).RowIndex, -1)
    End Sub
    Private Sub ButtonDesignDown_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonDesignDown.Click
        MoveDesignColumn(TableDesign.SelectedCells(0).RowIndex, 1)
    End Sub
    ''' <summary>
    ''' AddNew appends a row to the bound list. UpdateDesignButtons then disables Add while that
    ''' last row has neither a field name nor an Excel column name.
    ''' </summary>
    Private Sub AddColumn()
        PublishData.ColumnInfoList.AddNew()
        UpdateDesignButtons()
        UpdateStepComplete()
    End Sub
    ''' <summary>
    ''' Deleting depends on the row. Row 0 stays but is cleared and loses its key flag, and
    ''' user-added rows (no Excel column name) are removed. Rows from Excel keep their place but
    ''' lose their field name; if such a row was the key, the key moves to row 0, which is named
    ''' with GetStrongName("ID", 0) when its name is empty.
    ''' </summary>
    Private Sub DeleteColumn()
        If TableDesign.SelectedCells.Count <> 1 Then Exit Sub
        With PublishData.ColumnInfoList
            Dim index As Integer = TableDesign.SelectedCells(0).RowIndex
            Dim Info As DbPublishColumnInfo = .Item(index)
            'Is ID column or was added by a user?
            If index = 0 Then
                'It's an ID column
                Info.FieldName = String.Empty
                Info.IsPrimaryKey = False
            Else
                'The column was added by a user
                If String.IsNullOrEmpty(Info.ExcelColumnName) Then
                    .RemoveAt(index)
                Else
                    Info.FieldName = String.Empty
                    'Set PK if needed
                    If Info.IsPrimaryKey Then
                        Info.IsPrimaryKey = False
                        .Item(0).IsPrimaryKey = True
                        'Auto-generate name if empty
                        If String.IsNullOrEmpty(.Item(0).FieldName) Then .Item(0).FieldName = PublishData.GetStrongName("ID", 0)
                    End If
                End If
            End If
        End With
        ' Flags were changed on list items directly, so the grid is redrawn to show them.
        TableDesign.Refresh()
        UpdateDesignButtons()
        UpdateStepComplete()
    End Sub
    Private Sub TableDesign_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TableDesign.KeyUp
        ' Keys act only when no cell is being edited, or when the key checkbox is the current
        ' cell, so Delete and Insert still work as editing keys inside text and combo editors.
        If TableDesign.IsCurrentCellInEditMode AndAlso TableDesign.CurrentCell.ColumnIndex <> ColumnDesignIsPrimaryKey.Index Then Exit Sub
        If e.KeyCode = Keys.Delete Then
            DeleteColumn()
        ElseIf e.KeyCode = Keys.Insert Then
            If ButtonDesignAdd.Enabled Then AddColumn()
        End If
    End Sub
    Private Sub ButtonDesignDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonDesignDelete.Click
        DeleteColumn()
    End Sub
    ''' <summary>
    ''' Move and Delete buttons need exactly one selected cell. Row 0 never moves, row 1 cannot move
    ''' up past it, and the last row cannot move down. Delete is refused only for Excel rows whose
    ''' name cell is empty.
    ''' </summary>
    Friend Sub UpdateDesignButtons()
        With TableDesign
            If .SelectedCells.Count = 1 Then
                ButtonDesignUp.Enabled = True
                ButtonDesignDown.Enabled = True
                If .SelectedCells(0).RowIndex = 0 Then
                    'First row
                    ButtonDesignUp.Enabled = False
                    ButtonDesignDown.Enabled = False
                ElseIf .SelectedCells(0).RowIndex = 1 Then
                    'Second row (not move id column)
                    ButtonDesignUp.Enabled = False
                End If
                If .SelectedCells(0).RowIndex = PublishData.ColumnInfoList.Count - 1 Then
                    'Last row
                    ButtonDesignDown.Enabled = False
                End If
                If String.IsNullOrEmpty(PublishData.ColumnInfoList(.SelectedCells(0).RowIndex).ExcelColumnName) Then
                    'The column was added by the user
                    ButtonDesignDelete.Enabled = True
                ElseIf String.IsNullOrEmpty(CType(.Rows(.SelectedCells(0).RowIndex).Cells(ColumnDesignDbColumnName.Index).Value, String)) Then
                    'Column has no DB name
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
        ' Add is allowed unless the last row is still blank, so at most one blank new row exists
        ' at a time.
        If PublishData.ColumnInfoList.Count = 0 Then
            ButtonDesignAdd.Enabled = True
        Else
            With PublishData.ColumnInfoList(PublishData.ColumnInfoList.Count - 1)
                If String.IsNullOrEmpty(.FieldName) And String.IsNullOrEmpty(.ExcelColumnName) Then
                    ButtonDesignAdd.Enabled = False
                Else
                    ButtonDesignAdd.Enabled = True
                End If
            End With
        End If
    End Sub
    ''' <summary>
    ''' Letters, digits, underscore and control keys pass, and other keystrokes are swallowed.
    ''' Letters take the server's name case. Example: on a server with IsColumnNameInUppercase,
    ''' typing "a" enters "A" and "-" is dropped.
    ''' </summary>
    Private Sub TableDesignCell_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Not Char.IsLetterOrDigit(e.KeyChar) And e.KeyChar <> "_" And Not Char.IsControl(e.KeyChar) Then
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
    Private Sub TableDesign_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles TableDesign.EditingControlShowing
        If TableDesign.CurrentCell.ColumnIndex = ColumnDesignDbColumnName.Index Then
            If CType(e.Control, TextBox) IsNot Nothing Then
                ' The handler is removed before it is added, so an editing TextBox the grid shows
                ' again for another cell keeps only one subscription.
                RemoveHandler e.Control.KeyPress, AddressOf TableDesignCell_KeyPress
                AddHandler e.Control.KeyPress, AddressOf TableDesignCell_KeyPress
            End If
        End If
    End Sub
    Private Sub TableDesign_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles TableDesign.CellEndEdit
        If e.ColumnIndex = ColumnDesignDbColumnName.Index Then
            With TableDesign.Rows(e.RowIndex).Cells(e.ColumnIndex)
                ' The typed name is replaced by what GetStrongName returns for that text and the
                ' row index.
                .Value = PublishData.GetStrongName(CType(.Value, String), e.RowIndex)
            End With
        End If
    End Sub
End Class
