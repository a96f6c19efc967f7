' Shows a DataTable in the grid `Table`, either as it is or transposed into field/value rows, and
' keeps each column's width, format and alignment in `Info.Columns`. The Data setter picks the
' layout and binds the grid. SaveColumns records styles into Info after each change made through
' the right-click menu and when the handle is destroyed. RestoreColumns and
' RestoreTransposedColumns apply those styles back. IgnoreColumnWidthChanged stays True while code
' resizes columns, so only user resizing sets Info.HasChanges; the menu is translated on the first
' right-click over a cell.
Imports Galtario.Core.LocalizationManager
Imports Galtario.Core

Namespace SaveToDB
''' <summary>
''' A task pane part that shows data in a table.
''' </summary>
Public Class TaskPartTable
    Inherits TaskPartBase

    ''' <summary>
    ''' Header names for the two columns of the transposed table; they are filled once from
    ''' localized strings on the first transposition and reused after that.
    ''' </summary>
    Private FieldColumnName As String
    Private ValueColumnName As String

#Region "Properties"

    ''' <summary>
    ''' Chooses the layout: AsIs never transposes, Transpose always does, and TransposeAuto decides
    ''' in the Data setter from the row count.
    ''' </summary>
    Public Property TransposeMode As Galtario.Core.FormGrid.ShowDataMode = Galtario.Core.FormGrid.ShowDataMode.AsIs
    Private IsTransposed As Boolean = False 'false if table is not transposed, even in TransposeMode=Auto.

    ''' <summary>
    ''' Set by TranslateMenu, so the menu texts are looked up only on the first right-click.
    ''' </summary>
    Private IsMenuTranslated As Boolean

#End Region

    ''' <summary>
    ''' Gets or sets the contents of the table. Visible columns are updated. It's the controlling object to store columns widths and alignment.
    ''' </summary>
    Friend Property Data As DataTable
        Get
            ' When transposed, this returns the generated field/value table, not the table that
            ' was assigned.
            Return Table.DataSource
        End Get
        Set(value As DataTable)

            ' A null value only unbinds the grid; IsTransposed and the column styles keep their
            ' previous state.
            If value Is Nothing Then
                Table.DataSource = Nothing
                Return
            End If

            ' TransposeAuto transposes exactly one row and keeps the previous state for zero rows.
            ' So with 1 row the result is True, with 3 rows False, and with 0 rows after a one-row
            ' table it stays True, keeping the field/value layout for an emptied record.
            IsTransposed = (TransposeMode = FormGrid.ShowDataMode.Transpose OrElse (TransposeMode = FormGrid.ShowDataMode.TransposeAuto AndAlso (value.Rows.Count = 1 OrElse (value.Rows.Count = 0 AndAlso IsTransposed))))

            ' Binding generates and resizes columns; suppressing width tracking keeps these
            ' changes from marking Info as changed.
            IgnoreColumnWidthChanged = True

            If IsTransposed Then
                Table.DataSource = TransposeDataTable(value)
            Else
                ' Read before rebinding so the default numeric alignment is applied only on the
                ' first binding.
                Dim hasData As Boolean = Table.DataSource IsNot Nothing
                Table.DataSource = value

                ' Numeric columns are right-aligned only when nothing was bound before and no
                ' saved column info exists, so a saved layout is not overwritten.
                If Not hasData AndAlso Info.Columns.Count = 0 Then
                    For Each col As DataColumn In value.Columns
                        Select Case col.DataType.ToString()
                            Case "System.Decimal", "System.Double", "System.Int16", "System.Int32", "System.Int64", "System.Byte"
                                Me.Table.Columns(col.ColumnName).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                        End Select
                    Next
                End If
            End If

            IgnoreColumnWidthChanged = False

            ' Rebinding would otherwise leave a selected, highlighted cell.
            Me.Table.ClearSelection()
            Me.Table.CurrentCell = Nothing

        End Set
    End Property

    ''' <summary>
    ''' Builds a two-column table with one row per source column, holding its name and the first
    ''' row's value. Rows after the first are ignored.
    ''' </summary>
    Private Function TransposeDataTable(ByVal dt As DataTable) As DataTable
        If String.IsNullOrEmpty(FieldColumnName) Then
            ' The "ColumnName_" prefix is stripped, so if GetString returns the key itself, the
            ' headers become "Field" and "Value".
            FieldColumnName = GetString("ColumnName_Field").Replace("ColumnName_", "")
            ValueColumnName = GetString("ColumnName_Value").Replace("ColumnName_", "")
        End If

        Dim res As DataTable = Nothing

        Try
            res = New DataTable
            res.Locale = dt.Locale

            res.BeginLoadData()

            If res.Columns.Count = 0 Then
                res.Columns.Add(New DataColumn(FieldColumnName, GetType(Object)))
                res.Columns.Add(New DataColumn(ValueColumnName, GetType(Object)))
            Else
                res.Rows.Clear()
            End If

            ' With no source rows, every field name is still listed with an empty value, so the
            ' layout stays visible.
            If dt.Rows.Count = 0 Then
                For Each col As DataColumn In dt.Columns
                    res.Rows.Add(col.ColumnName, Nothing)
                Next
            Else
                Dim dr = dt.Rows(0)
                For Each col As DataColumn In dt.Columns
                    Dim value = dr(col.Ordinal)

                    ' A date with a midnight time is shown as its short date, a time on the
                    ' minimum date is shown as its short time, and any other date is kept as a
                    ' Date value.
                    If TypeOf value Is Date Then
                        Dim dtValue As Date = value
                        If dtValue = dtValue.Date Then
                            value = dtValue.ToShortDateString()
                        ElseIf dtValue.Date = Nothing Then
                            value = dtValue.ToShortTimeString()
                        Else
                            'do nothing 
                        End If
                    Else
                    End If

                    ' Both columns are typed Object because each row holds a value from a
                    ' different source column.
                    res.Rows.Add(col.ColumnName, value)
                Next
            End If

            res.EndLoadData()

            ' The result moves to ret and res is cleared, so the Finally block disposes the table
            ' only when an exception happened before this point.
            Dim ret = res
            res = Nothing

            Return ret
        Finally
            If res IsNot Nothing Then
                res.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Clears the contents of the table.
    ''' </summary>
    Public Overrides Sub Clear()
        ' Clears the rows of whatever is bound; in transposed mode that is the generated
        ' field/value table, not the caller's table.
        Dim dt = Data
        If dt Is Nothing Then
            Return
        Else
            dt.Rows.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Gets the size that is large enough to display entire table but no larger than 10 rows.
    ''' </summary>
    Public Overrides Function GetPreferredSize(ByVal proposedSize As System.Drawing.Size) As System.Drawing.Size
        ' The table is sized to show at most 10 rows, then the result is raised to at least 200
        ' pixels in each dimension.
        Dim res As Size = GetPreferredTableSize(Table, 10)

        If res.Width < 200 Then
            res.Width = 200
        End If
        If res.Height < 200 Then
            res.Height = 200
        End If
        Return res
    End Function

    ''' <summary>
    ''' Gets the size that is large enough to display entire table but no larger than given number of rows.
    ''' </summary>
    Friend Shared Function GetPreferredTableSize(table As DataGridView, maxRows As Integer) As Size
        ' Height starts from the grid's preferred height, which counts all rows. With 25 rows,
        ' maxRows 10 and a first row 22 high with no divider, 15 × 22 = 330 is subtracted and 15
        ' is added to the width for the vertical scroll bar. The first row's height is used for
        ' every row.
        Dim width As Integer
        Dim height As Integer = table.PreferredSize.Height

        width = 5 'otherwise the horizontal scroll bar sometimes appears

        'determine whether vertical scroll bar will be visible
        If maxRows > 0 AndAlso table.RowCount > maxRows Then
            height -= (table.RowCount - maxRows) * (table.Rows(0).Height + table.Rows(0).DividerHeight)
            width += 15
        End If

        For Each col As DataGridViewColumn In table.Columns
            If col.Visible Then
                Dim w = col.GetPreferredWidth(DataGridViewAutoSizeColumnMode.AllCells, True)
                If w < col.MinimumWidth Then
                    w = col.MinimumWidth
                End If
                width += w
            End If
        Next
        ' A summed width below the grid's preferred width but wider than its current width is
        ' replaced by the preferred width.
        If width < table.PreferredSize.Width AndAlso width > table.Width Then
            width = table.PreferredSize.Width
        End If

        Return New Size(width, height)
    End Function

    Private Sub TaskPaneTable_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Initialize DataGridView properties.
        Dim dgvType As Type = GetType(DataGridView)

        'this way all tables will be double buffered
        Dim dgvPropertyInfo As System.Reflection.PropertyInfo
        ' DoubleBuffered is a protected member, so reflection sets it on this grid instance to
        ' reduce flicker while redrawing.
        dgvPropertyInfo = dgvType.GetProperty("DoubleBuffered", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)
        dgvPropertyInfo.SetValue(Table, True, Nothing)

        Table.ClearSelection()
        Table.CurrentCell = Nothing
    End Sub

    ''' <summary>
    ''' Every DataError is cancelled, whatever its cause.
    ''' </summary>
    Private Sub Table_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles Table.DataError
        'just ignore any type casting error
        e.Cancel = True
    End Sub

    ''' <summary>
    ''' The column layout is stored into Info before the handle goes away, so it can be restored
    ''' later.
    ''' </summary>
    Protected Overrides Sub OnHandleDestroyed(ByVal e As System.EventArgs)
        SaveColumns()
        MyBase.OnHandleDestroyed(e)
    End Sub

    ''' <summary>
    ''' Starts True so width changes before the first Data assignment are not counted as user edits.
    ''' </summary>
    Friend Property IgnoreColumnWidthChanged As Boolean = True

    Private Sub Table_VisibleChanged(sender As Object, e As EventArgs) Handles Table.VisibleChanged
        ' Tracking stays off after any visibility change until the next Data assignment or
        ' RestoreColumns turns it back on.
        IgnoreColumnWidthChanged = True
    End Sub

    Private Sub Table_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles Table.ColumnWidthChanged
        ' Only width changes made while tracking is on mark Info as changed.
        If IgnoreColumnWidthChanged Then Return
        Info.HasChanges = True
    End Sub

    Private Sub Table_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles Table.CellFormatting
        ' Only the currency format and the two-decimal format from the number menu are colored:
        ' negative values red, all others black. A value that CDbl cannot convert raises
        ' InvalidCastException, which is logged, and the color is left unchanged.
        Select Case e.CellStyle.Format
            Case "c", "#,##0.00"
                Try
                    If e.Value IsNot Nothing AndAlso CDbl(e.Value) < 0 Then
                        e.CellStyle.ForeColor = Color.Red
                    Else
                        e.CellStyle.ForeColor = Color.Black
                    End If
                Catch ex As InvalidCastException
                    Trace.WriteLine("CellFormatting: " & ex.Message)
                End Try
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds Info.Columns from scratch with one entry per grid column. In transposed mode it
    ''' also adds an entry for each row whose value cell has its own format or alignment;
    ''' RestoreTransposedColumns matches these entries through the field name in the row's first
    ''' cell.
    ''' </summary>
    Friend Sub SaveColumns()
        Info.Columns.Clear()
        For Each col As DataGridViewColumn In Table.Columns
            Dim colInfo As New DataGridViewColumnInfo(col)
            Info.Columns.Add(colInfo)
        Next
        If IsTransposed Then
            For Each row As DataGridViewRow In Table.Rows
                With row.Cells(1).Style
                    If Not String.IsNullOrEmpty(.Format) OrElse .Alignment <> DataGridViewContentAlignment.NotSet Then
                        Dim colInfo As New DataGridViewColumnInfo(row)
                        Info.Columns.Add(colInfo)
                    End If
                End With
            Next
        End If
    End Sub

    Friend Sub RestoreColumns()
        ' With nothing saved, the grid keeps its generated layout.
        If Info.Columns.Count = 0 Then Return

        Dim cols As New Dictionary(Of String, DataGridViewColumnInfo)
        For Each colInfo As DataGridViewColumnInfo In Info.Columns
            ' If two entries share a name, the later one wins.
            cols(colInfo.ColumnName) = colInfo
        Next

        IgnoreColumnWidthChanged = True

        Dim savedSizeMode As DataGridViewAutoSizeColumnsMode = Table.AutoSizeColumnsMode
        ' Automatic sizing is turned off while the saved weights are applied and is restored
        ' afterwards.
        Table.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None

        For Each col As DataGridViewColumn In Table.Columns
            Dim colInfo As DataGridViewColumnInfo = Nothing
            If cols.TryGetValue(col.Name, colInfo) Then
                Try
                    ' The saved width is applied as a relative FillWeight, not as a pixel width.
                    col.FillWeight = colInfo.ColumnWidth
                    If Not String.IsNullOrEmpty(colInfo.Format) Then
                        col.DefaultCellStyle.Format = colInfo.Format
                    End If
                    If colInfo.Alignment <> DataGridViewContentAlignment.NotSet Then
                        col.DefaultCellStyle.Alignment = colInfo.Alignment
                    End If
                Catch ex As NullReferenceException
                    Trace.WriteLine("RestoreColumns: " & ex.Message)
                End Try
            End If
        Next

        ' In transposed mode, the styles of the individual value cells are also applied.
        RestoreTransposedColumns()

        Table.AutoSizeColumnsMode = savedSizeMode

        IgnoreColumnWidthChanged = False
    End Sub

    Friend Sub RestoreTransposedColumns()
        If IsTransposed Then 'transposed
            If Info.Columns.Count = 0 Then Return

            Dim cols As New Dictionary(Of String, DataGridViewColumnInfo)
            For Each colInfo As DataGridViewColumnInfo In Info.Columns
                cols(colInfo.ColumnName) = colInfo
            Next

            For Each row As DataGridViewRow In Table.Rows
                Dim colInfo As DataGridViewColumnInfo = Nothing
                ' Each row is matched by the field name shown in its first cell.
                If cols.TryGetValue(row.Cells(0).Value, colInfo) Then
                    Try
                        If Not String.IsNullOrEmpty(colInfo.Format) Then
                            row.Cells(1).Style.Format = colInfo.Format
                        End If
                        If colInfo.Alignment <> DataGridViewContentAlignment.NotSet Then
                            row.Cells(1).Style.Alignment = colInfo.Alignment
                        End If
                    Catch ex As NullReferenceException
                        Trace.WriteLine("RestoreColumns: " & ex.Message)
                    End Try
                End If
            Next
        End If

    End Sub

    Private Sub MenuItemFormatGeneral_Click(sender As Object, e As EventArgs) Handles MenuItemFormatGeneral.Click
        ' In transposed mode each row is a different field, so the style goes on the clicked cell;
        ' otherwise it goes on the whole column's default style. SaveColumns then stores the
        ' change.
        If IsTransposed Then
            Table.CurrentCell.Style.Format = String.Empty
        Else
            With Table.Columns(Table.CurrentCell.ColumnIndex).DefaultCellStyle
                .Format = String.Empty
                .Alignment = DataGridViewContentAlignment.NotSet
            End With
        End If
        SaveColumns()
    End Sub

    Private Sub MenuItemFormatNumber_Click(sender As Object, e As EventArgs) Handles MenuItemFormatNumber.Click
        Dim datatype As String
        ' The type is the column's DataType in plain mode and the cell value's runtime type when
        ' transposed. Decimal and Double get two decimals and every other type gets "#,##0", so a
        ' Double 1234.5 shows as 1,234.50.
        If Not IsTransposed Then
            datatype = Me.Data.Columns(Table.CurrentCell.ColumnIndex).DataType.ToString()
        ElseIf Table.CurrentCell.Value Is Nothing Then
            datatype = Nothing 'we should have not been here then
        Else
            datatype = Table.CurrentCell.Value.GetType().ToString()
        End If

        Dim format As String

        Select Case datatype
            Case "System.Decimal", "System.Double"
                format = "#,##0.00"
            Case "System.Int16", "System.Int32", "System.Int64", "System.Byte"
                format = "#,##0"
            Case Else
                format = "#,##0"
        End Select

        If IsTransposed Then
            Table.CurrentCell.Style.Format = format
        Else
            With Table.Columns(Table.CurrentCell.ColumnIndex).DefaultCellStyle
                .Format = format
                .Alignment = DataGridViewContentAlignment.MiddleRight
            End With
        End If
        SaveColumns()
    End Sub

    ''' <summary>
    ''' Left is stored as NotSet, meaning the grid's default alignment.
    ''' </summary>
    Private Sub MenuItemAlignmentLeft_Click(sender As Object, e As EventArgs) Handles MenuItemAlignmentLeft.Click
        If IsTransposed Then
            Table.CurrentCell.Style.Alignment = DataGridViewContentAlignment.NotSet
        Else
            Table.Columns(Table.CurrentCell.ColumnIndex).DefaultCellStyle.Alignment = DataGridViewContentAlignment.NotSet
        End If
        SaveColumns()
    End Sub

    Private Sub MenuItemAlignmentCenter_Click(sender As Object, e As EventArgs) Handles MenuItemAlignmentCenter.Click
        If IsTransposed Then
            Table.CurrentCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        Else
            Table.Columns(Table.CurrentCell.ColumnIndex).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End If

        SaveColumns()
    End Sub

    Private Sub MenuItemAlignmentRight_Click(sender As Object, e As EventArgs) Handles MenuItemAlignmentRight.Click
        If IsTransposed Then
            Table.CurrentCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        Else
            Table.Columns(Table.CurrentCell.ColumnIndex).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        End If

        SaveColumns()
    End Sub

    Private Sub AutoSizeColumnsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AutoSizeColumnsToolStripMenuItem.Click
        ' A one-time resize that leaves AutoSizeColumnsMode unchanged; the resulting width changes
        ' mark Info as changed unless tracking is off.
        Table.AutoResizeColumns()
    End Sub

    ''' <summary>
    ''' Each item's text is looked up under its name plus ".Text". It is replaced only when the
    ''' result is not empty and differs from the key, so a missing translation keeps the designer
    ''' text.
    ''' </summary>
    Private Sub TranslateMenu()
        IsMenuTranslated = True
        For Each mnu As ToolStripMenuItem In {MenuItemFormat, MenuItemFormatGeneral, MenuItemFormatNumber, MenuItemAlignment, MenuItemAlignmentLeft, MenuItemAlignmentCenter, MenuItemAlignmentRight}
            Dim key = mnu.Name & ".Text"
            Dim s = GetString(key)
            If Not String.Equals(key, s, StringComparison.Ordinal) AndAlso Not String.IsNullOrEmpty(s) Then
                mnu.Text = s
            End If
        Next
    End Sub

    Private Sub Table_MouseDown(sender As Object, e As MouseEventArgs) Handles Table.MouseDown
        ' Only a right-click on a cell acts: it makes that cell current, sets the menu checks from
        ' its effective style and shows the menu at the click point.
        If e.Button = MouseButtons.Right Then
            Dim hitInfo As DataGridView.HitTestInfo = Table.HitTest(e.X, e.Y)
            If hitInfo.Type = DataGridViewHitTestType.Cell Then
                If Not IsMenuTranslated Then
                    TranslateMenu()
                End If
                Table.CurrentCell = Table(hitInfo.ColumnIndex, hitInfo.RowIndex)

                Dim style As DataGridViewCellStyle = Table.CurrentCell.Style
                Dim datatype As String

                ' Plain mode reads the column's default style, because the menu handlers write
                ' there; transposed mode reads the cell's own style.
                If Not IsTransposed Then
                    datatype = Data.Columns(hitInfo.ColumnIndex).DataType.ToString()
                    style = Table.Columns(Table.CurrentCell.ColumnIndex).DefaultCellStyle
                ElseIf Table.CurrentCell.Value Is Nothing Then
                    datatype = Nothing 'we should have not been here then
                Else
                    datatype = Table.CurrentCell.Value.GetType().ToString()
                End If

                Dim isNumber As Boolean
                Select Case datatype
                    Case "System.Decimal", "System.Double", "System.Int16", "System.Int32", "System.Int64", "System.Byte"
                        isNumber = True
                    Case Else
                        isNumber = False
                End Select

                If isNumber Then
                    MenuItemFormatNumber.Visible = True
                    ' Number is checked when any format is set, otherwise General is checked.
                    MenuItemFormatNumber.Checked = Not String.IsNullOrEmpty(style.Format)
                    MenuItemFormatGeneral.Checked = Not MenuItemFormatNumber.Checked
                Else
                    MenuItemFormatNumber.Visible = False
                    MenuItemFormatGeneral.Checked = True
                End If

                ' NotSet counts as left alignment, matching what the Left handler writes.
                MenuItemAlignmentLeft.Checked = (style.Alignment = DataGridViewContentAlignment.MiddleLeft OrElse style.Alignment = DataGridViewContentAlignment.NotSet)
                MenuItemAlignmentCenter.Checked = (style.Alignment = DataGridViewContentAlignment.MiddleCenter)
                MenuItemAlignmentRight.Checked = (style.Alignment = DataGridViewContentAlignment.MiddleRight)

                ContextMenuStrip1.Show(Table, e.X, e.Y)
            End If
        End If
    End Sub

End Class
End Namespace
