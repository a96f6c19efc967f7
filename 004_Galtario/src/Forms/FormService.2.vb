' Sizes, positions and formats Windows Forms windows around the DataGridView they host, and paints
' read-only check boxes in grid cells. SetDataGridViewAlignment inspects sample cell values to
' choose right alignment and a two-decimal format for each column. The two resize routines add the
' form's chrome around the grid to the grid's measured preferred size and then change the form
' size. Both finish with CenterIfNotVisible, and ResizeFormByDataGridView first clamps the form
' with FitToScreen. All placement is measured against the primary screen's working area.
Option Explicit On 
Option Strict On

Imports System.Windows.Forms
Imports System.Drawing

Namespace Forms
Public NotInheritable Class FormService

    Private Sub New()
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Sets the alignment of cell values in a DataGridView based on it's data type.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Shared Sub SetDataGridViewAlignment(ByVal table As DataGridView)

        Dim rowCount As Integer
        Dim datatype As String
        Dim value As Object
        Dim col As DataGridViewColumn
        Dim rc1, rc2, i As Integer
        Dim a As Integer
        Dim number As String

        If table Is Nothing Then Exit Sub
        ' Only the first three rows are sampled to find a column's value type; an empty grid gives
        ' zero and ends the routine.
        rowCount = If(table.Rows.Count > 3, 3, table.Rows.Count)
        ' Decimal places are measured over at most the first ten rows.
        rc2 = If(table.Rows.Count > 10, 10, table.Rows.Count)

        If rowCount = 0 Then Exit Sub
        For Each col In table.Columns
            If TypeOf col Is DataGridViewTextBoxColumn Then
                value = Nothing
                For rc1 = 0 To rowCount - 1
                    value = table.Rows(rc1).Cells(col.Name).Value
                    If Not value Is Nothing AndAlso Not TypeOf value Is DBNull Then Exit For
                Next
                ' A column is left untouched when its first three rows all hold Nothing or DBNull.
                If value Is Nothing OrElse TypeOf value Is DBNull Then Continue For
                datatype = value.GetType.ToString

                ' Select Case does not fall through, so the empty String, Char, DateTime and
                ' Boolean cases leave those columns with their existing alignment and format.
                Select Case datatype
                    Case "System.String"
                    Case "System.Char"
                    Case "System.DateTime"
                    Case "System.Boolean"
                    Case "System.Double"
                        col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                        a = 0
                        ' Finds the largest number of digits after the first dot in each value's
                        ' text; a dot at position 0 is not counted. For 3.5 and 12.25 the maximum
                        ' is 2, so the column gets "f2"; adding 1.125 makes it 3 and no format is
                        ' set.
                        For i = 0 To rc2 - 1
                            value = table.Rows(i).Cells(col.Name).Value
                            If Not value Is Nothing Then
                                number = value.ToString
                                If number.IndexOf("."c) > 0 Then
                                    If a < number.Length - number.IndexOf("."c) - 1 Then
                                        a = number.Length - number.IndexOf("."c) - 1
                                    End If
                                End If
                            End If
                        Next
                        If a = 2 Then
                            col.DefaultCellStyle.Format = "f2"
                        End If

                    ' Every other type, such as Integer or Decimal, is right-aligned without a
                    ' format.
                    Case Else
                        col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                End Select

            End If
        Next

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Resizes a form and DataGridView after loading a DataGridView with data.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Shared Sub ResizeFormAndDataGridViewColumns(ByVal form As Form, ByVal table As DataGridView)

        If form Is Nothing Then Exit Sub
        If table Is Nothing Then Exit Sub

        table.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells

        Dim Dw, WidthOfLargestColumn, widestColumn, c As Integer, f, i As Integer
        Dim monitor As Rectangle

        ' Dw starts as the form's width outside the grid and grows by each column's preferred
        ' width; a form 800 wide with a grid 760 wide and columns of 100, 250 and 80 gives Dw 470,
        ' with column 1 as the widest.
        Dw = form.Width - table.Width

        WidthOfLargestColumn = 0
        widestColumn = 0
        For c = 0 To table.ColumnCount - 1
            table.Columns(c).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            f = table.Columns(c).GetPreferredWidth(DataGridViewAutoSizeColumnMode.AllCells, True)
            ' Strict greater-than keeps the first of several equally wide columns as the widest.
            If f > WidthOfLargestColumn Then
                WidthOfLargestColumn = f
                widestColumn = c
            End If
            Dw += f
        Next
        monitor = Screen.PrimaryScreen.WorkingArea
        ' The new height is the form's chrome plus the grid's preferred height, capped 100 pixels
        ' below the working area height.
        Dim Dh As Integer = form.Height - table.Height + table.PreferredSize.Height
        If Dh < monitor.Height - 100 Then
            form.Height = Dh
        Else
            form.Height = monitor.Height - 100
        End If
        ' When everything fits, the widest column fills to take up any spare width.
        If Dw < monitor.Width - 100 Then
            form.Width = Dw
            table.Columns(widestColumn).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Else
            form.Width = monitor.Width - 100
            Dim isFillModeSet As Boolean = False
            ' When the width is capped, every column whose preferred width is at least 150 fills
            ' and they share the space; if none qualifies, the widest column fills alone.
            For i = 0 To table.ColumnCount - 1
                Dim j As Integer
                j = table.Columns(i).GetPreferredWidth(DataGridViewAutoSizeColumnMode.AllCells, True)
                If j >= 150 Then
                    table.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    isFillModeSet = True
                End If
            Next
            If isFillModeSet = False Then
                table.Columns(widestColumn).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            End If
        End If

        CenterIfNotVisible(form)
    End Sub

    ''' <summary>
    ''' Passing 0 disables the row limit, so the whole preferred grid height is used.
    ''' </summary>
    Public Shared Sub ResizeFormByDataGridView(ByVal form As Form, ByVal table As DataGridView)
        ResizeFormByDataGridView(form, table, 0)
    End Sub

    Public Shared Sub ResizeFormByDataGridView(ByVal form As Form, ByVal table As DataGridView, ByVal maxRows As Integer)

        If form Is Nothing Then Exit Sub
        If table Is Nothing Then Exit Sub

        ' Height starts at the grid's preferred height and width at a 5-pixel margin.
        Dim formHeight As Integer = table.PreferredSize.Height
        Dim formWidth As Integer = 5

        If maxRows > 0 AndAlso table.RowCount > maxRows Then
            ' Rows beyond maxRows are subtracted at row 0's height plus divider each; a 500-pixel
            ' preferred height, 30 rows of 22 pixels and maxRows 10 give 500 - 20 * 22 = 60. Width
            ' gets 15 more pixels only when rows are cut off.
            formHeight = formHeight - ((table.RowCount - maxRows) * (table.Rows(0).Height + table.Rows(0).DividerHeight))
            formWidth += 15
        End If

        ' The form only grows; a needed height at or below the grid's current height leaves it
        ' unchanged.
        If formHeight > table.Height Then
            form.Height += (formHeight - table.Height)
        End If

        For Each col As DataGridViewColumn In table.Columns
            If col.Visible Then
                Dim w As Integer = col.GetPreferredWidth(DataGridViewAutoSizeColumnMode.AllCells, True)
                ' Each visible column counts at least its MinimumWidth.
                If w < col.MinimumWidth Then w = col.MinimumWidth
                formWidth += w
            End If
        Next

        ' When the summed width exceeds the current grid width but is less than the grid's
        ' preferred width, the preferred width is used instead.
        If formWidth < table.PreferredSize.Width AndAlso formWidth > table.Width Then
            formWidth = table.PreferredSize.Width
        End If

        If formWidth > table.Width Then
            form.Width += formWidth - table.Width
        End If

        table.AutoResizeColumns()

        ' The screen clamp runs before centering, so centering works from the final size.
        FitToScreen(form)
        CenterIfNotVisible(form)
    End Sub

    ''' <summary>
    ''' Height is capped 100 below the working area and the form placed 50 below its top, splitting
    ''' the margin evenly; width is capped 200 below and the form placed 100 in from the left. A
    ''' dimension that already fits keeps its size and position.
    ''' </summary>
    Friend Shared Sub FitToScreen(ByVal form As Form)

        If form.Height > Screen.PrimaryScreen.WorkingArea.Height - 100 Then
            form.Height = Screen.PrimaryScreen.WorkingArea.Height - 100
            form.Top = Screen.PrimaryScreen.WorkingArea.Top + 50
        End If
        If form.Width > Screen.PrimaryScreen.WorkingArea.Width - 200 Then
            form.Width = Screen.PrimaryScreen.WorkingArea.Width - 200
            form.Left = Screen.PrimaryScreen.WorkingArea.Left + 100
        End If

    End Sub

    Friend Shared Sub CenterIfNotVisible(ByVal form As Form)

        Dim scr As Rectangle
        scr = Screen.PrimaryScreen.WorkingArea

        ' The form moves only along an axis where it overhangs the working area's bottom or right
        ' and is smaller than the area; with an area 1040 high at top 0, a form 600 high gets top
        ' (1040 - 600) \ 2 = 220.
        If form.Bottom > scr.Bottom AndAlso form.Height < scr.Height Then
            form.Top = scr.Top + (scr.Height - form.Height) \ 2
        End If
        If form.Right > scr.Right AndAlso form.Width < scr.Width Then
            form.Left = scr.Left + (scr.Width - form.Width) \ 2
        End If

    End Sub


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Paint a DataGridView CheckBox cell to display a readonly checkbox.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Shared Sub DrawReadOnlyCheckBox(ByVal e As DataGridViewCellPaintingEventArgs, ByVal renderWithVisualStyles As Boolean,
                                           ByVal checked As Boolean)

        If e Is Nothing Then Exit Sub

        ' Without visual styles nothing is drawn and Handled stays False, so the grid paints the
        ' cell normally.
        If renderWithVisualStyles Then

            e.PaintBackground(e.ClipBounds, True)

            ' The box sits 5 pixels right of and 4 below the cell's top-left corner and is drawn
            ' in a disabled state so it appears non-editable.
            Dim location As Point = New Point(e.CellBounds.X + 5, e.CellBounds.Y + 4)
            If checked Then
                CheckBoxRenderer.DrawCheckBox(e.Graphics, location, VisualStyles.CheckBoxState.CheckedDisabled)
            Else
                CheckBoxRenderer.DrawCheckBox(e.Graphics, location, VisualStyles.CheckBoxState.UncheckedDisabled)
            End If

            ' Handled stops the grid from painting its default check box over this one.
            e.Handled = True
        End If
    End Sub


End Class
End Namespace
