' Runs a dialog that edits the command parameters of a connected object or, for a database table
' or view, picks which columns are selected and which go on the Ribbon as filters. On load it
' copies BaseConnectionInfo into a private working copy with auto-save off, loads missing value
' lists and adds one grid row per input field, so Fields(n) always matches grid row n. The
' painting, click, editor and combo-box handlers all rely on that match. Value edits go straight
' into the working copy and reload the lists of dependent rows. OK writes the grid back into
' BaseConnectionInfo, while Cancel only clears the values of table fields that are not on the
' Ribbon.
Imports System.Windows.Forms.VisualStyles
Imports Galtario.Core
Imports Galtario.Data

Namespace SaveToDB.Forms
Public Class FormParameters

    ''' <summary>
    ''' Working copy of BaseConnectionInfo made in Form_Load; combo-box edits change only this copy
    ''' until OK saves it.
    ''' </summary>
    Private ConnectionInfo As DbConnectedObjectInfo
    ''' <summary>
    ''' Input fields in grid row order: row n shows Fields(n), so handlers find a row's field by
    ''' indexing this list with the row index.
    ''' </summary>
    Private Fields As New List(Of DbFieldBaseInfo)
    ''' <summary>
    ''' Names of parameters, not table fields, that have a value query; their lists load on the
    ''' first drop-down and the name is then removed.
    ''' </summary>
    Private ValuesToLoad As New HashSet(Of String)
    ''' <summary>
    ''' Read once in Form_Load and passed to every read-only check box drawing in CellPainting.
    ''' </summary>
    Private RenderWithVisualStyles As Boolean
    Private LastMessage As String

    ''' <summary>
    ''' Help topic shown by the three help handlers at the end of the form.
    ''' </summary>
    Private Const TopicId As String = "1033"

    ''' <summary>
    ''' Runs on OK: saves the working copy, then rebuilds the base object's command from the grid
    ''' cells, taking row n from Fields(n).
    ''' </summary>
    Private Sub UpdateCommandParameters()
        ConnectionInfo.SaveValues()
        ConnectionInfo.AutoSaveValues = True

        With BaseConnectionInfo
            .ResetCommandText()

            ' Parameterised objects only copy each row's value; tables and views also take the
            ' Select and Where check boxes.
            If .ObjectType.IsParametersSupported Then
                For n = 0 To Fields.Count - 1
                    Dim field = Fields(n)
                    If field.IsInputParameter Then
                        .CommandRibbonValue(field.Name) = CStr(TableParameters.Rows(n).Cells(ColumnValue.Index).Value)
                    End If
                Next
            Else
                ' Names are matched without regard to case, so a base field named "ID" matches a
                ' grid field named "id".
                Dim whereNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                Dim selectedNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

                For n = 0 To Fields.Count - 1
                    Dim field = Fields(n)
                    ' Check box cells hold Boolean values; an unchecked Select means the column is
                    ' skipped.
                    field.SkipSelect = Not CBool(TableParameters.Rows(n).Cells(ColumnSelect.Index).Value)
                    field.IsOnRibbon = CBool(TableParameters.Rows(n).Cells(ColumnWhere.Index).Value)

                    If Not field.SkipSelect Then
                        selectedNames.Add(field.Name)
                    End If

                    If field.IsOnRibbon Then
                        whereNames.Add(field.Name)

                        ' A single value with an empty key is the placeholder for a list not yet
                        ' loaded, so it is loaded before the filter is committed.
                        If field.Values.Count = 1 Then
                            Dim keyValuePair = field.Values(0)
                            If keyValuePair.Key = String.Empty Then
                                If Not DbLoader.LoadFieldValues(ConnectionInfo, field, False) Then
                                    DbLoader.ShowLastMessage()
                                End If
                            End If
                        End If

                        ' Even when loading fails, the cell value is still written as the ribbon
                        ' value.
                        .CommandRibbonValue(field.Name) = CStr(TableParameters.Rows(n).Cells(ColumnValue.Index).Value)
                    Else
                        ' remove not loaded values on this step
                        .CommandValues.Remove(field.Name)
                        field.ClearValues()
                    End If
                Next

                ' set not suitable for the Ribbon fields to off
                For Each field In .Fields
                    ' Goes over every base field, including any not shown in the grid: a Ribbon
                    ' field left out of whereNames is turned off, and a field absent from
                    ' selectedNames is skipped, so the grid rows "ID" (Select) and "Name" (Select)
                    ' leave a third field "Extra" skipped.
                    If Not whereNames.Contains(field.Name) AndAlso field.IsOnRibbon Then
                        .CommandValues.Remove(field.Name)
                        field.IsOnRibbon = False
                        field.ClearValues()
                    End If

                    ' update SkipSelect property
                    field.SkipSelect = Not selectedNames.Contains(field.Name)
                Next
            End If
        End With
    End Sub

    ''' <summary>
    ''' Runs on Cancel; nothing is written back, only value lists of base table fields that are not
    ''' on the Ribbon are cleared.
    ''' </summary>
    Private Sub CancelLoadedValues()
        If BaseConnectionInfo.ObjectType.IsParametersSupported Then Return

        ' remove not loaded values on this step
        For Each field In BaseConnectionInfo.Fields
            If Not field.IsOnRibbon Then
                field.ClearValues()
            End If
        Next
    End Sub

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Must be set before the form loads, because the cancel button is dropped only here.
        If DisableEsc Then
            Me.CancelButton = Nothing
        End If

        ' The copy is built from BaseConnectionInfo, so that property must be set before Load.
        ConnectionInfo = New DbConnectedObjectInfo(BaseConnectionInfo.DbWorkbook)
        ConnectionInfo.CopyFromConnectedObject(BaseConnectionInfo, False)
        ' With auto-save off, changes made while the dialog is open stay in the copy until
        ' UpdateCommandParameters calls SaveValues.
        ConnectionInfo.AutoSaveValues = False

        Dim hasNoQuery As Boolean = False
        Dim hasQuery As Boolean = False

        Dim reloadValues As Boolean = False

        ' identify parameter specifications
        For Each field In ConnectionInfo.CommandFields
            ' hasQuery and hasNoQuery record whether any field has, or lacks, a value query; both
            ' can be true at once.
            If field.HasValueQuery Then
                hasQuery = True
                If Not field.IsField Then
                    ValuesToLoad.Add(field.Name)
                End If

                ' Any query field with an empty list sets the flag, and all values are then loaded
                ' in one LoadValues call.
                If field.Values.Count = 0 Then reloadValues = True
            Else
                hasNoQuery = True
            End If
        Next

        ' load values that are missing
        If reloadValues Then
            DbLoader.LoadValues(ConnectionInfo, False)
            reloadValues = False
        End If

        ' place fields to array
        For Each field In ConnectionInfo.CommandFields
            ' Context parameters that are not table fields get no row.
            If Not field.IsField AndAlso field.IsContextParameter Then Continue For

            If field.IsInputParameter Then
                Fields.Add(field)
            End If
        Next

        ' make some columns hidden for not DB Table object
        ColumnSelect.Visible = ConnectionInfo.ObjectType.IsDbTableOrView
        ColumnWhere.Visible = ConnectionInfo.ObjectType.IsDbTableOrView
        ' The edit button column appears only for parameterised objects with at least one field
        ' that has no value query.
        ColumnEdit.Visible = ConnectionInfo.ObjectType.IsParametersSupported AndAlso hasNoQuery

        ' The binding context is made before any edit: Mono makes it at the first edit of a combo cell and binds the
        ' grid again, which ends that edit at once and puts the still empty box into the cell.
        Me.BindingContext = New BindingContext()

        ' A combo column shows only values found in its Items, so the empty entry and each row's
        ' current value are added before the cells get them.
        ColumnValue.Items.Add(String.Empty)

        ' create grid rows
        For n = 0 To Fields.Count - 1
            Dim field = Fields(n)

            Dim value = ConnectionInfo.CommandRibbonValue(field.Name)
            If Not ColumnValue.Items.Contains(value) Then ColumnValue.Items.Add(value)

            ' Table fields start from their Ribbon flag; other parameters are ticked for rows 0
            ' through 5 only.
            Dim where As Boolean = If(field.IsField, field.IsOnRibbon, n < 6)
            Dim rowIndex As Integer = TableParameters.Rows.Add()
            Dim row = TableParameters.Rows(rowIndex)

            ' A field that cannot go on the Ribbon gets read-only Where and Value cells; if it
            ' also cannot be selected it is forced out of the selection.
            If Not field.CanOnRibbon Then
                ' the field cannot be placed on the Ribbon
                row.Cells(ColumnWhere.Index).ReadOnly = True
                row.Cells(ColumnValue.Index).ReadOnly = True

                If Not field.CanSelect Then
                    field.SkipSelect = True
                    row.Cells(ColumnSelect.Index).ReadOnly = True
                End If
            ElseIf field.IsField Then
                ' Once any field has a value query, the Where box of table fields is fixed, and
                ' table fields without a query also lose their value and filter.
                If hasQuery Then
                    row.Cells(ColumnWhere.Index).ReadOnly = True
                    If Not field.HasValueQuery Then
                        ' if this is a text value
                        where = False
                        value = Nothing
                        row.Cells(ColumnValue.Index).ReadOnly = True
                    End If
                End If
            End If

            row.Cells(ColumnSelect.Index).Value = Not field.SkipSelect
            row.Cells(ColumnParameter.Index).Value = field.TranslatedName
            row.Cells(ColumnDatatype.Index).Value = field.DisplayDataType
            row.Cells(ColumnValue.Index).Value = value
            row.Cells(ColumnWhere.Index).Value = where
        Next

        Try
            ' If building this font throws ArgumentException, the edit column keeps its default
            ' font.
            ColumnEdit.DefaultCellStyle.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, _
              System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Catch ex As ArgumentException
        End Try

        Galtario.Core.LocalizationManager.Load(Me)
        ' The title is localised first and the object name appended afterwards, so the suffix is
        ' not passed through localisation.
        Me.Text = Me.Text & " - " & ConnectionInfo.TranslatedName

        ' Widens the form by the value column's shortfall: a 150-pixel column makes the form 50
        ' pixels wider before the grid-based resize.
        If ColumnValue.Width < 200 Then
            Me.Width += 200 - ColumnValue.Width
        End If
        Galtario.Core.FormService.ResizeFormByDataGridView(Me, TableParameters, 20)

        RenderWithVisualStyles = VisualStyleInformation.IsEnabledByUser

        ' Set after the resize, so the edit button column stays narrow whatever width the resize
        ' gave it.
        ColumnEdit.Width = 25

        ' Tables and views without parameter support get a selection and filter hint; other
        ' objects keep the localised designer title.
        If ConnectionInfo.ObjectType.IsHttp Then
            ' change dialog title
            LabelTitle.Text = Galtario.Core.LocalizationManager.GetString("Edit http-query parameters")
        ElseIf ConnectionInfo.ObjectType.IsText Then
            LabelTitle.Text = Galtario.Core.LocalizationManager.GetString("Edit text-query parameters")
        ElseIf Not ConnectionInfo.ObjectType.IsParametersSupported Then
            LabelTitle.Text = Galtario.Core.LocalizationManager.GetString("Select columns to place them to the Ribbon and to filter the data")
        End If
    End Sub

    Private Sub FormParameters_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' The Where column is hidden only for objects that are not tables or views, so there the
        ' first value cell becomes current.
        If TableParameters.Rows.Count > 0 AndAlso Not ColumnWhere.Visible Then
            TableParameters.CurrentCell = TableParameters.Rows(0).Cells(ColumnValue.Index)
        End If
    End Sub

    Private Sub TableParameters_CellPainting(sender As Object, e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles TableParameters.CellPainting
        ' Header cells have a negative row index and no field.
        If e.RowIndex < 0 Then Return

        Dim field = Fields(e.RowIndex)

        Select Case e.ColumnIndex
            Case ColumnSelect.Index
                ' Non-selectable fields are drawn through FormService with False as the last
                ' argument.
                If Not field.CanSelect Then
                    FormService.DrawReadOnlyCheckBox(e, RenderWithVisualStyles, False)
                End If

            Case ColumnWhere.Index
                If Not field.CanOnRibbon Then
                    FormService.DrawReadOnlyCheckBox(e, RenderWithVisualStyles, False)
                Else
                    ' Table fields with a value query have their read-only Where box drawn with
                    ' True; other read-only boxes are drawn with False.
                    If field.IsField AndAlso field.HasValueQuery Then
                        FormService.DrawReadOnlyCheckBox(e, RenderWithVisualStyles, True)
                    ElseIf TableParameters.Rows(e.RowIndex).Cells(e.ColumnIndex).ReadOnly Then
                        FormService.DrawReadOnlyCheckBox(e, RenderWithVisualStyles, False)
                    End If
                End If

            Case ColumnValue.Index
                ' Setting Handled after painting only the background hides the value and combo
                ' arrow of read-only cells.
                If Not field.CanOnRibbon OrElse (e.State And DataGridViewElementStates.ReadOnly) = DataGridViewElementStates.ReadOnly Then
                    e.PaintBackground(e.ClipBounds, True)
                    e.Handled = True
                End If

            Case ColumnEdit.Index
                ' Uses the same test as the click handler and RunEditForm, so a blank button never
                ' opens the editor.
                If field.IsFixedValues OrElse Not field.DataTypeProperties.IsWhereSuitable Then
                    e.PaintBackground(e.ClipBounds, True)
                    e.Handled = True
                End If

        End Select
    End Sub

    Private Sub TableParameters_CellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles TableParameters.CellClick
        If e.RowIndex < 0 Then Return

        Dim grid = DirectCast(sender, DataGridView)

        Select Case e.ColumnIndex
            Case ColumnEdit.Index
                If Not grid.IsCurrentCellInEditMode Then
                    ' The field is taken from the current cell's row, which is the row the click
                    ' is for.
                    Dim field = Fields(grid.CurrentCell.RowIndex)

                    If Not field.IsFixedValues AndAlso field.DataTypeProperties.IsWhereSuitable Then
                        RunEditForm()
                    End If
                End If

            Case ColumnValue.Index
                If Not grid.IsCurrentCellInEditMode Then
                    Dim field = Fields(grid.CurrentCell.RowIndex)

                    If Not field.CanOnRibbon Then Return

                    ' BeginEdit(True) opens the combo box with its text selected, so the editing
                    ' control exists before the code below uses it.
                    grid.BeginEdit(True)

                    If grid.EditingControl IsNot Nothing Then
                        Dim cmb = DirectCast(grid.EditingControl, ComboBox)

                        ' Query fields, table fields and texts shorter than 50 characters drop
                        ' their list at once; a free text parameter of 255 characters does not.
                        If field.HasValueQuery OrElse field.IsField OrElse field.CharacterMaxLength < 50 Then
                            cmb.DroppedDown = True
                        Else
                            ' For longer texts the selection start is moved to the length of the
                            ' selected text instead of opening the list.
                            cmb.SelectionStart = cmb.SelectedText.Length
                        End If
                    End If
                End If
        End Select
    End Sub

    Private Sub TableParameters_EditingControlShowing(sender As Object, e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles TableParameters.EditingControlShowing
        Dim grid = DirectCast(sender, DataGridView)

        Select Case grid.CurrentCell.ColumnIndex
            Case ColumnValue.Index
                ' The value column is a combo column, so its editing control is a ComboBox.
                Dim cmb = DirectCast(e.Control, ComboBox)
                If cmb Is Nothing Then Return

                Dim field = Fields(TableParameters.CurrentCell.RowIndex)

                ' Fields without fixed values get an editable box that accepts typed text;
                ' fixed-value fields keep the column's style.
                If Not field.IsFixedValues Then
                    cmb.DropDownStyle = ComboBoxStyle.DropDown
                End If

                ' The grid hands the same box to each row, so its list is replaced with the
                ' current field's value names.
                cmb.Items.Clear()
                cmb.Items.AddRange(field.ValueNames.ToArray)

                Dim value As Object = ConnectionInfo.CommandRibbonValue(field.Name)
                If value IsNot Nothing Then
                    ' Keeps a leading empty entry first: with items "", "A", "B" and current value
                    ' "C", "C" is inserted at 1 and selected, giving "", "C", "A", "B".
                    Dim n = cmb.Items.IndexOf(value)
                    If n >= 0 Then
                        cmb.SelectedIndex = n
                    ElseIf cmb.Items.Count = 0 Then
                        cmb.Items.Add(value)
                        cmb.SelectedIndex = 0
                    ElseIf Not String.IsNullOrEmpty(cmb.Items(0).ToString) Then
                        cmb.Items.Insert(0, value)
                        cmb.SelectedIndex = 0
                    ElseIf cmb.Items.Count = 1 Then
                        cmb.Items.Add(value)
                        cmb.SelectedIndex = 1
                    Else
                        cmb.Items.Insert(1, value)
                        cmb.SelectedIndex = 1
                    End If
                Else
                    cmb.SelectedIndex = 0
                End If

                cmb.AutoCompleteSource = AutoCompleteSource.ListItems

                ' Handlers are removed before being added so a reused box does not get them twice.
                RemoveHandler cmb.SelectedIndexChanged, AddressOf ValueComboBox_SelectedIndexChanged
                RemoveHandler cmb.Validating, AddressOf ValueComboBox_Validating
                RemoveHandler cmb.DropDown, AddressOf ValueComboBox_DropDown

                AddHandler cmb.SelectedIndexChanged, AddressOf ValueComboBox_SelectedIndexChanged
                AddHandler cmb.Validating, AddressOf ValueComboBox_Validating
                AddHandler cmb.DropDown, AddressOf ValueComboBox_DropDown

                ' The box takes the focus, so that it validates when it is left: Mono's grid keeps the focus, hands the
                ' keys on to the box and shows the box only after this event.
                cmb.Visible = True
                cmb.Focus()
        End Select

    End Sub

    ''' <summary>
    ''' Records the context of the error and sets ThrowException to False, so a grid data error
    ''' raises no exception.
    ''' </summary>
    Private Sub TableParameters_DataError(sender As Object, e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles TableParameters.DataError
        If LastMessage <> e.Context.ToString() Then
            LastMessage = e.Context.ToString()
        End If

        e.ThrowException = False

    End Sub

    Private Sub ValueComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim cmb = DirectCast(sender, ComboBox)
        If cmb Is Nothing Then Return
        ' skip representation changes when the combo field is dropped down
        If cmb.DroppedDown Then Return

        ' Changes through this handler apply to the row of the current cell.
        Dim field = Fields(TableParameters.CurrentCell.RowIndex)

        ' Only a changed value is written, and a non-empty one also ticks the row's Where box
        ' before dependent lists are reloaded.
        Dim value = cmb.SelectedItem.ToString

        ' use SelectedIndexChanged for comboboxes, when only lists are supported
        If ConnectionInfo.CommandRibbonValue(field.Name) <> value Then
            ConnectionInfo.CommandRibbonValue(field.Name) = value
            If Not String.IsNullOrEmpty(value) Then
                TableParameters.Rows(TableParameters.CurrentCell.RowIndex).Cells(ColumnWhere.Index).Value = True
            End If
            UpdateContextValues(field)
        End If
    End Sub

    ''' <summary>
    ''' Accepts typed text found in the list or accepted by CheckCommandRibbonValue; anything else
    ''' is refused and focus stays in the box.
    ''' </summary>
    Private Sub ValueComboBox_Validating(ByVal sender As Object, e As System.ComponentModel.CancelEventArgs)
        Dim cmb = DirectCast(sender, ComboBox)
        If cmb Is Nothing Then Return

        Dim field = Fields(TableParameters.CurrentCell.RowIndex)

        ' Mono validates the box after the grid has ended the edit, put the value into the cell and cleared the box
        ' (Enter, OK), but on a click on another cell before, with the edit still open.
        Dim value = If(TableParameters.IsCurrentCellInEditMode, cmb.Text, CStr(TableParameters.CurrentCell.Value))

        ' use Validating event for comboboxes, when the list of values is suggested
        If Not cmb.Items.Contains(value) AndAlso Not ConnectionInfo.CheckCommandRibbonValue(field.Name, value) Then
            ' The message names the field's data type in the localised text.
            MsgBox(LocalizationManager.GetString("Enter a valid {0} value", field.DataType), MsgBoxStyle.Exclamation)

            ' An ended edit leaves no text to select: the cell gets back the value it had.
            If TableParameters.IsCurrentCellInEditMode Then cmb.Select(0, cmb.Text.Length) Else TableParameters.CurrentCell.Value = ConnectionInfo.CommandRibbonValue(field.Name)
            ' Cancelling keeps the focus on the box until a valid value is entered.
            e.Cancel = True

            Exit Sub
        End If

        ' The edit is ended first: Mono gives new column items to the box the grid holds, which then fails (no item
        ' selected) or takes back its selected item. On Enter the box validates while the grid lets it go, with the value
        ' already in the cell: the column items stay as they are then.
        TableParameters.EndEdit()
        ' A value the column does not list yet is added to its items, since a combo cell cannot
        ' show a value outside them.
        If TableParameters.EditingControl Is Nothing AndAlso Not ColumnValue.Items.Contains(value) Then
            ColumnValue.Items.Add(value)
        End If
        ' The cell, the working copy and the Where box are updated only after validation passes.
        TableParameters.CurrentCell.Value = value

        ' use Validating event for comboboxes, when the list of values is suggested
        If ConnectionInfo.CommandRibbonValue(field.Name) <> value Then

            ConnectionInfo.CommandRibbonValue(field.Name) = value

            If Not String.IsNullOrEmpty(value) Then
                TableParameters.Rows(TableParameters.CurrentCell.RowIndex).Cells(ColumnWhere.Index).Value = True
            End If

            UpdateContextValues(field)
        End If

    End Sub

    ''' <summary>
    ''' Loads a field's list only on its first drop-down, then refills the open box and keeps the
    ''' previous choice where the new list holds it.
    ''' </summary>
    Private Sub ValueComboBox_DropDown(ByVal sender As Object, ByVal e As System.EventArgs)
        ' get field index of this dropdown
        Dim field = Fields(TableParameters.CurrentCell.RowIndex)

        ' the field has the only empty value - its values are not loaded yet
        If field.IsField AndAlso field.Values.Count = 1 AndAlso field.Values(0).Key = String.Empty Then
            ' The wait cursor is restored in Finally even when loading throws.
            Me.Cursor = Cursors.WaitCursor
            Try
                If Not DbLoader.LoadFieldValues(ConnectionInfo, field, False) Then
                    DbLoader.ShowLastMessage()
                End If
            Finally
                Me.Cursor = Cursors.Default
            End Try
        ElseIf ValuesToLoad.Contains(field.Name) Then
            Me.Cursor = Cursors.WaitCursor
            Try
                If Not DbLoader.LoadFieldValues(ConnectionInfo, field, False) Then
                    DbLoader.ShowLastMessage()
                End If
            Finally
                Me.Cursor = Cursors.Default
            End Try
            ' The name is removed even when loading failed, so a later drop-down does not try
            ' again.
            ValuesToLoad.Remove(field.Name)
        Else
            Return
        End If

        Dim cmb = DirectCast(sender, ComboBox)

        ' Typed text is used when no item is selected; if it is not in the new list, the first
        ' item is selected.
        Dim value = cmb.SelectedItem
        If value Is Nothing Then value = cmb.Text

        cmb.Items.Clear()
        cmb.Items.AddRange(field.ValueNames.ToArray)

        If value IsNot Nothing Then
            Dim n = cmb.Items.IndexOf(value)
            If n >= 0 Then
                cmb.SelectedIndex = n
            Else
                cmb.SelectedIndex = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs after a value change; every other row is checked against the reloaded lists, while the
    ''' changed row keeps its value.
    ''' </summary>
    Private Sub UpdateContextValues(ByVal field As DbFieldBaseInfo)
        ' reload values of the other fields that depend on the changed value
        If ConnectionInfo.HasContextValueQueries Then
            Me.Cursor = Cursors.WaitCursor
            Try
                ' The True argument to LoadValues is passed only on this context reload; Form_Load
                ' passes False.
                DbLoader.LoadValues(ConnectionInfo, True)

                For n = 0 To Fields.Count - 1
                    If Fields(n) IsNot field Then
                        UpdateFieldValues(Fields(n), n)
                    End If
                Next
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Keeps a row's value when the reloaded list still holds it, otherwise replaces it and writes
    ''' the new value to the cell and the working copy.
    ''' </summary>
    Private Sub UpdateFieldValues(ByVal field As DbFieldBaseInfo, ByVal rowIndex As Integer)
        Dim value As String = Nothing

        If Not field.HasValueQuery Then Return

        value = CStr(TableParameters.Rows(rowIndex).Cells(ColumnValue.Index).Value)
        If value Is Nothing Then value = String.Empty

        With field.Values

            ' Keys are compared without regard to case, so "abc" keeps a list entry "ABC".
            For n = 0 To .Count - 1
                If String.Equals(.Item(n).Key, value, StringComparison.OrdinalIgnoreCase) Then
                    Exit Sub
                End If
            Next

            ' With two entries the non-empty one wins: "", "X" gives "X", while "X", "Y" gives
            ' "X"; any other count takes the first key.
            If .Count = 2 Then
                If String.IsNullOrEmpty(.Item(0).Key) Then
                    value = .Item(1).Key
                Else
                    value = .Item(0).Key
                End If
            Else
                value = .Item(0).Key
            End If
        End With

        ' The column must list the new value before the cell can take it.
        If Not ColumnValue.Items.Contains(value) Then
            ColumnValue.Items.Add(value)
        End If

        TableParameters.Rows(rowIndex).Cells(ColumnValue.Index).Value = value

        ConnectionInfo.CommandRibbonValue(field.Name) = value

    End Sub

    ''' <summary>
    ''' Opens the list editor for the current row and replaces the field's values with the edited
    ''' list.
    ''' </summary>
    Private Sub RunEditForm()
        Dim field = Fields(TableParameters.CurrentCell.RowIndex)
        If field.IsFixedValues Then Exit Sub
        Dim incorrectValues As Integer = 0

        Using form As New FormParameterEditor
            form.ParameterName = field.TranslatedName
            form.ExcelDataType = field.ExcelDataType

            ' Blank names, including the empty placeholder, are kept out of the editor.
            form.Items = (From it In field.ValueNames.OfType(Of String)() Where Trim(it).Length > 0).ToList

            ' add current value
            Dim currentValue = CStr(TableParameters.CurrentRow.Cells(ColumnValue.Index).Value)
            If Not String.IsNullOrEmpty(currentValue) AndAlso Not form.Items.Contains(currentValue) Then
                form.Items.Add(currentValue)
            End If

            If form.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim values As New List(Of KeyValuePair(Of String, Object))
                ' The new list always starts with an empty key, matching the empty first entry the
                ' combo boxes keep.
                values.Add(New KeyValuePair(Of String, Object)(String.Empty, Nothing))

                Dim valueSet As New HashSet(Of String)
                valueSet.Add(String.Empty)

                For Each value In form.Items
                    value = value.Trim
                    ' Entries are trimmed and then compared by case, so " 10 " and "10" give one
                    ' entry, while "a" and "A" stay two.
                    If Not valueSet.Contains(value) Then
                        valueSet.Add(value)
                        Try
                            ' An entry whose conversion to the field's Excel type throws
                            ' InvalidCastException is left out and counted.
                            Dim excelValue = DbSqlHelper.RibbonValueToExcelValue(value, field.ExcelDataType)
                            values.Add(New KeyValuePair(Of String, Object)(value, excelValue))
                        Catch ex As InvalidCastException
                            incorrectValues += 1
                        End Try
                    End If
                Next

                field.SetValues(values)

                ' clear the current value if the list does not contain it
                If Not valueSet.Contains(currentValue) Then
                    ' The current value is cleared when the edited list has no entry equal to it,
                    ' and dependent rows are reloaded.
                    TableParameters.CurrentRow.Cells(ColumnValue.Index).Value = String.Empty
                    ConnectionInfo.CommandRibbonValue(field.Name) = String.Empty
                    UpdateContextValues(field)
                End If
            End If
        End Using

        ' The count is reported after the editor is closed and disposed.
        If incorrectValues > 0 Then
            MsgBox(LocalizationManager.GetString("{0} non-{1} values have been removed from the list.", incorrectValues, field.DataType), MsgBoxStyle.Information)
        End If
    End Sub

    ''' <summary>
    ''' Closing without UpdateCommandParameters leaves the base object's command and ribbon values
    ''' unchanged.
    ''' </summary>
    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        CancelLoadedValues()
        Close()
    End Sub

    ''' <summary>
    ''' The base object is updated before the form closes.
    ''' </summary>
    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        UpdateCommandParameters()
        Close()
    End Sub

    ''' <summary>
    ''' Shows help when the caption Help button is clicked; setting Cancel stops the default
    ''' handling of that button.
    ''' </summary>
    Private Sub Form_HelpButtonClicked(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.HelpButtonClicked
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, TopicId)
        e.Cancel = True
    End Sub
    Private Sub Form_HelpRequested(sender As Object, hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, TopicId)
        ' Marking the event handled keeps it from being passed on to parent controls.
        hlpevent.Handled = True
    End Sub

    Private Sub ButtonHelp_Click(sender As System.Object, e As System.EventArgs) Handles ButtonHelp.Click
        AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, TopicId)
    End Sub

    ''' <summary>
    ''' Read in Form_Load; when True, Esc does not close the dialog.
    ''' </summary>
    Friend Property DisableEsc As Boolean
    ''' <summary>
    ''' Object being edited; must be set before the form loads, and is changed only by OK and
    ''' Cancel.
    ''' </summary>
    Friend Property BaseConnectionInfo As DbConnectedObjectInfo
End Class
End Namespace
