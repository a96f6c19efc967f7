' Shared helpers that prepare a DataGridView for read-only display. SetDataGridView applies the
' selection colours and centres the first column. It then picks one of two sizing paths according
' to GetFillColumnMode. The fill path stretches every column to share the grid width. The other
' path sizes columns to their displayed content, locks those widths as minimums, and gives
' leftover space to the first column.
Imports System.Windows.Forms


Namespace Forms
Partial Public Module FormService


#Region "DataGridView"

    Private Sub SetDataGridViewFillColumnMode(ByVal DataGridView As DataGridView)

        For Each Column As DataGridViewColumn In DataGridView.Columns
            Column.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Column.ReadOnly = True
        Next

    End Sub

    Private Sub SetDataGridViewNonFillColumnMode(ByVal DataGridView As DataGridView)

        ' Sizing to the displayed cells first makes the widths read below reflect the visible
        ' content.
        DataGridView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells

        Dim TotalWidth As Integer

        For Each Column As DataGridViewColumn In DataGridView.Columns
            Column.ReadOnly = True

            ' Freezing the current width as the minimum stops later resizing from shrinking a
            ' column below its content.
            Column.MinimumWidth = Column.Width
            TotalWidth = (TotalWidth + Column.Width)
        Next

        ' This hands the spare width to the first column but leaves 5 pixels free. For example,
        ' with a grid width of 500 and column widths totalling 400, the first column's minimum
        ' grows by 500 - 405 = 95. A gap of 5 or less changes nothing.
        If ((DataGridView.Width - TotalWidth) > 5) Then
            DataGridView.Columns(0).MinimumWidth = (DataGridView.Columns(0).MinimumWidth + (DataGridView.Width - _
            (TotalWidth + 5)))
        End If

    End Sub

    Private Sub SetDataGridViewStyle(ByVal DataGridView As DataGridView)

        ' The same colours go on both styles, because RowsDefaultCellStyle overrides
        ' DefaultCellStyle for rows.
        DataGridView.RowsDefaultCellStyle.SelectionForeColor = System.Drawing.Color.FromArgb(CType((CType(191, Byte)), Integer), CType((CType(219, Byte)), Integer), CType((CType(255, Byte)), Integer))
        DataGridView.RowsDefaultCellStyle.SelectionBackColor = System.Drawing.Color.FromArgb(CType((CType(204, Byte)), Integer), CType((CType(232, Byte)), Integer), CType((CType(255, Byte)), Integer))
        DataGridView.DefaultCellStyle.SelectionForeColor = System.Drawing.Color.FromArgb(CType((CType(191, Byte)), Integer), CType((CType(219, Byte)), Integer), CType((CType(255, Byte)), Integer))
        DataGridView.DefaultCellStyle.SelectionBackColor = System.Drawing.Color.FromArgb(CType((CType(204, Byte)), Integer), CType((CType(232, Byte)), Integer), CType((CType(255, Byte)), Integer))

    End Sub

    Public Sub SetDataGridViewAlignment(ByVal DataGridView As DataGridView)

        ' This indexes column 0, so the grid must already have at least one column.
        DataGridView.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        DataGridView.Columns(0).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

    End Sub

    Private Sub SetDataGridView(ByVal DataGridView As DataGridView)

        SetDataGridViewStyle(DataGridView)
        SetDataGridViewAlignment(DataGridView)

        If (GetFillColumnMode(DataGridView) = True) Then
            SetDataGridViewFillColumnMode(DataGridView)
        Else
            SetDataGridViewNonFillColumnMode(DataGridView)
        End If

    End Sub

#End Region

End Module
End Namespace
