' Stands in for Excel's main window: the add-in's ribbon, a grid of the active sheet (edits, selection and double-click raise Excel's events), sheet tabs and the add-in's task panes.
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools
Imports Excel = Microsoft.Office.Interop.Excel

Friend NotInheritable Class HostForm
    Inherits Form

    Private ReadOnly _app As Excel.Application
    Private ReadOnly _grid As New DataGridView()
    Private ReadOnly _content As New Panel() With {.Dock = DockStyle.Fill}
    Private ReadOnly _sheetTabs As New ToolStrip() With {.Dock = DockStyle.Bottom, .GripStyle = ToolStripGripStyle.Hidden}
    Private ReadOnly _status As New StatusStrip()
    Private ReadOnly _timer As New Timer() With {.Interval = 200}
    Private ReadOnly _panes As New List(Of CustomTaskPane)
    Private ReadOnly _floating As New Dictionary(Of CustomTaskPane, Form)
    Private _ribbon As RibbonHost
    Private _lastChange As Integer = -1
    Private _syncing As Boolean
    Private _clicking As Boolean
    Private _shownSheet As Excel.Worksheet
    Public AddIn As AddInBase

    Public Sub New(app As Excel.Application, factory As Microsoft.Office.Tools.Excel.ApplicationFactory)
        _app = app
        Text = "Excel"
        Width = 1200 : Height = 800
        _grid.Dock = DockStyle.Fill
        _grid.VirtualMode = True
        _grid.AllowUserToAddRows = False
        _grid.AllowUserToDeleteRows = False
        _grid.AllowUserToResizeRows = False
        _grid.RowHeadersWidth = 56
        _grid.SelectionMode = DataGridViewSelectionMode.CellSelect
        _grid.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
        AddHandler _grid.CellValueNeeded, AddressOf Grid_CellValueNeeded
        AddHandler _grid.CellValuePushed, AddressOf Grid_CellValuePushed
        AddHandler _grid.SelectionChanged, AddressOf Grid_SelectionChanged
        AddHandler _grid.CellDoubleClick, AddressOf Grid_CellDoubleClick
        AddHandler _grid.CellMouseClick, AddressOf Grid_CellMouseClick
        AddHandler _grid.KeyDown, AddressOf Grid_KeyDown
        ' Keys sent while the sender waits (SendKeys.SendWait: Mono's DoEvents) reach the cell's edit box without the grid's
        ' dialog-key processing: Enter there enters the edit, as a typed Enter does.
        AddHandler _grid.EditingControlShowing, Sub(s, e)
                                                    RemoveHandler e.Control.KeyPress, AddressOf EditKeyPress
                                                    AddHandler e.Control.KeyPress, AddressOf EditKeyPress
                                                End Sub
        ' A click in Mono's grid leaves the keyboard focus where it was (a tool strip, a closed menu): the grid takes it.
        AddHandler _grid.MouseDown, Sub() If Not _grid.ContainsFocus Then _grid.Focus()
        ' Excel begins no cell edit on a click; Mono's grid begins one on a click of the current cell (so also on the second
        ' click of a double-click, leaving an edit the add-in's Cancel did not ask for), before it raises CellMouseDown.
        AddHandler _grid.MouseDown, Sub() _clicking = True
        AddHandler _grid.CellMouseDown, Sub() _clicking = False
        AddHandler _grid.MouseUp, Sub() _clicking = False
        AddHandler _grid.CellBeginEdit, Sub(s, e) e.Cancel = _clicking
        ' Mono's grid raises no cell click for its headers: a right-click on a row or column header shows Excel's commands for it.
        AddHandler _grid.MouseUp, Sub(s, e)
                                      Dim hit = _grid.HitTest(e.X, e.Y)
                                      If e.Button = MouseButtons.Right AndAlso Sheet IsNot Nothing AndAlso hit.Type = DataGridViewHitTestType.RowHeader Then HeaderMenu(hit.RowIndex, -1)
                                      If e.Button = MouseButtons.Right AndAlso Sheet IsNot Nothing AndAlso hit.Type = DataGridViewHitTestType.ColumnHeader Then HeaderMenu(-1, hit.ColumnIndex)
                                  End Sub
        ' Excel disables its built-in "New" control (id 18) while a cell is being edited (Mono's grid does not pair its begin- and end-edit events).
        AddHandler Application.Idle, Sub() _app.CommandBars.FindControl(Id:=18).Enabled = Not _grid.IsCurrentCellInEditMode
        AddHandler _grid.ColumnWidthChanged, Sub(s, e) If Not _syncing Then CType(Sheet.Columns(e.Column.Index + 1), Excel.Range).ColumnWidth = e.Column.Width / 7.0 - 1
        _app.HostSheetOrigin = AddressOf SheetOrigin
        Controls.Add(_content)
        Controls.Add(_sheetTabs)
        Controls.Add(_status)
        LayoutPanes()
        AddHandler factory.TaskPaneCollectionCreated, Sub(s, e) AddHandler DirectCast(s, CustomTaskPaneCollection).PanesChanged, Sub() SyncPanes(DirectCast(s, CustomTaskPaneCollection))
        For Each c In factory.TaskPaneCollections
            AddHandler c.PanesChanged, Sub() SyncPanes(c)
        Next
        AddHandler _timer.Tick, Sub() RefreshView()
        ' As in Excel, keys go to a cell as soon as it is selected (the add-in selects one, then types into it); the grid's own
        ' selection, which it passes to Excel while it handles a click or key, stays as the grid has it.
        AddHandler _app.SheetSelectionChange, Sub() If Not _syncing Then RefreshView()
        AddHandler Application.Idle, Sub() _ribbon?.RefreshPending()
        ' Office reads the controls' states when the ribbon first shows, after the add-in's Startup.
        AddHandler Shown, Sub() _ribbon?.Invalidate()
        _timer.Start()
    End Sub

    Private ReadOnly Property Sheet As Excel.Worksheet
        Get
            Return TryCast(_app.ActiveSheet, Excel.Worksheet)
        End Get
    End Property

    Private Function CellAt(row As Integer, col As Integer) As Excel.Range
        Return DirectCast(Sheet.Cells(row + 1, col + 1), Excel.Range)
    End Function

    Public Sub LoadRibbon(rx As IRibbonExtensibility)
        If rx Is Nothing Then Return
        Dim xml As String = Nothing
        Try
            xml = rx.GetCustomUI("Microsoft.Excel.Workbook")
            _ribbon = New RibbonHost(rx, xml, Function() _app.ActiveWindow)
        Catch ex As Exception
            MessageBox.Show("The ribbon XML could not be used: " & ex.Message, "Excel host")
            Return
        End Try
        Controls.Add(_ribbon.Tabs)
        _ribbon.Tabs.BringToFront()
        _content.BringToFront()
    End Sub

    ''' <summary>Presses the given ribbon controls, then (for --list) prints the ribbon and closes.</summary>
    Public Sub RunScript(clicks As List(Of String), list As Boolean)
        For Each id In clicks
            ' The states the add-in gives after its start apply first: a control disabled when the ribbon was built takes no click.
            _ribbon?.RefreshPending()
            Dim it = _ribbon?.Find(id)
            Console.WriteLine("click " & id & If(it Is Nothing, ": not found", ""))
            it?.PerformClick()
            Application.DoEvents()
        Next
        If Not list Then Return
        _ribbon?.RefreshPending()
        RefreshView()
        If _ribbon IsNot Nothing Then Console.Write(_ribbon.Describe())
        Console.WriteLine("sheet " & CStr(If(Sheet?.Name, "")) & ", task panes " & _panes.Count)
        Close()
    End Sub

#Region "Grid"
    Private Sub Grid_CellValueNeeded(sender As Object, e As DataGridViewCellValueEventArgs)
        If Sheet Is Nothing Then Return
        Dim r = CellAt(e.RowIndex, e.ColumnIndex)
        If _grid.IsCurrentCellInEditMode AndAlso _grid.CurrentCellAddress = New Drawing.Point(e.ColumnIndex, e.RowIndex) Then
            e.Value = CStr(r.Formula)
        Else
            e.Value = CStr(r.Text)
        End If
    End Sub

    ''' <summary>An edit goes through Range.Enter (Range.Value, which raises SheetChange).</summary>
    Private Sub Grid_CellValuePushed(sender As Object, e As DataGridViewCellValueEventArgs)
        Try
            CellAt(e.RowIndex, e.ColumnIndex).Enter(If(e.Value Is Nothing, "", CStr(e.Value)))
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Excel host")
        End Try
    End Sub

    ''' <summary>The user's selection becomes Excel's Selection (raising SheetSelectionChange).</summary>
    Private Sub Grid_SelectionChanged(sender As Object, e As EventArgs)
        If _syncing OrElse Sheet Is Nothing OrElse _grid.CurrentCell Is Nothing Then Return
        Dim cells = _grid.SelectedCells.Cast(Of DataGridViewCell)().ToList()
        If cells.Count = 0 Then Return
        Dim r1 = cells.Min(Function(c) c.RowIndex), r2 = cells.Max(Function(c) c.RowIndex)
        Dim c1 = cells.Min(Function(c) c.ColumnIndex), c2 = cells.Max(Function(c) c.ColumnIndex)
        Try
            _syncing = True
            Sheet.Range(CellAt(r1, c1), CellAt(r2, c2)).Select()
            CellAt(_grid.CurrentCell.RowIndex, _grid.CurrentCell.ColumnIndex).Activate()
        Catch ex As Exception
            Console.Error.WriteLine(ex)
        Finally
            _syncing = False
        End Try
    End Sub

    Private Sub Grid_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs)
        If Sheet Is Nothing OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
        If Not _app.OnSheetBeforeDoubleClick(Sheet, CellAt(e.RowIndex, e.ColumnIndex)) Then _grid.BeginEdit(True)
    End Sub

    ''' <summary>Right-click raises SheetBeforeRightClick, then shows the buttons the add-in put on the "Cell" command bar.</summary>
    Private Sub Grid_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs)
        If e.Button <> MouseButtons.Right OrElse Sheet Is Nothing OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
        If _app.OnSheetBeforeRightClick(Sheet, DirectCast(_app.Selection, Excel.Range)) Then Return
        Dim menu As New ContextMenuStrip()
        For Each c As CommandBarControl In _app.CommandBars("Cell").Controls
            If Not c.Visible Then Continue For
            If c.BeginGroup AndAlso menu.Items.Count > 0 Then menu.Items.Add(New ToolStripSeparator())
            Dim ctl = c
            menu.Items.Add(c.Caption, Nothing, Sub() ctl.Execute()).Enabled = c.Enabled
        Next
        If menu.Items.Count > 0 Then menu.Show(_grid, _grid.PointToClient(Cursor.Position))
    End Sub

    ''' <summary>A header outside the selection is selected; rows are deleted; columns are hidden or unhidden, and the
    ''' table under a column is sorted or filtered to one of its values, through the table's Sort and AutoFilter.</summary>
    Private Sub HeaderMenu(row As Integer, col As Integer)
        Dim target = DirectCast(If(row < 0, Sheet.Columns(col + 1), Sheet.Rows(row + 1)), Excel.Range)
        Dim sel = TryCast(_app.Selection, Excel.Range)
        If sel Is Nothing OrElse _app.Intersect(sel, target) Is Nothing Then target.Select() : sel = target
        Dim menu As New ContextMenuStrip()
        Dim add = Sub(items As ToolStripItemCollection, text As String, action As Action)
                      items.Add(text, Nothing, Sub()
                                                   Try
                                                       action()
                                                   Catch ex As Exception
                                                       MessageBox.Show(ex.Message, "Excel host")
                                                   End Try
                                               End Sub)
                  End Sub
        If row >= 0 Then
            add(menu.Items, "Delete", Sub() sel.EntireRow.Delete())
        Else
            add(menu.Items, "Hide", Sub() sel.EntireColumn.Hidden = True)
            add(menu.Items, "Unhide", Sub() sel.EntireColumn.Hidden = False)
            Dim lo = Sheet.ListObjects.Cast(Of Excel.ListObject)().FirstOrDefault(Function(t) _app.Intersect(t.Range, target) IsNot Nothing)
            If lo IsNot Nothing Then
                Dim field = col + 2 - lo.Range.Column
                Dim sort = Sub(order As Excel.XlSortOrder)
                               lo.Sort.SortFields.Clear()
                               lo.Sort.SortFields.Add(lo.ListColumns(field).Range, , order)
                               lo.Sort.Apply()
                           End Sub
                add(menu.Items, "Sort Ascending", Sub() sort(Excel.XlSortOrder.xlAscending))
                add(menu.Items, "Sort Descending", Sub() sort(Excel.XlSortOrder.xlDescending))
                Dim filter As New ToolStripMenuItem("Filter")
                If lo.DataBodyRange IsNot Nothing Then
                    For Each v In lo.ListColumns(field).DataBodyRange.Cells.Cast(Of Excel.Range)().Select(Function(c) CStr(c.Text)).Distinct().OrderBy(Function(t) t)
                        add(filter.DropDownItems, If(v = "", "(Blanks)", v), Sub() lo.Range.AutoFilter(field, "=" & v))
                    Next
                End If
                add(filter.DropDownItems, "Clear Filter", Sub() lo.Range.AutoFilter(field))
                menu.Items.Add(filter)
            End If
        End If
        menu.Show(_grid, _grid.PointToClient(Cursor.Position))
    End Sub

    ''' <summary>Escape cancels a cell edit (nothing is entered).</summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        If keyData = Keys.Escape AndAlso _grid.IsCurrentCellInEditMode Then
            _grid.CancelEdit()
            _grid.InvalidateCell(_grid.CurrentCell)
            _grid.Focus()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub Grid_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Delete AndAlso Not _grid.IsCurrentCellInEditMode Then
            TryCast(_app.Selection, Excel.Range)?.ClearContents()
            e.Handled = True
        End If
        ' Ctrl+T makes a table of the selection (Excel's Insert, Table); Mono's grid has already begun an edit on the key.
        If e.KeyData = (Keys.Control Or Keys.T) Then
            _grid.CancelEdit()
            e.SuppressKeyPress = True
            Try
                Sheet.ListObjects.Add(Excel.XlListObjectSourceType.xlSrcRange, _app.Selection, , Excel.XlYesNoGuess.xlYes)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Excel host")
            End Try
        End If
    End Sub

    Private Sub EditKeyPress(sender As Object, e As KeyPressEventArgs)
        If e.KeyChar = ChrW(13) Then _grid.EndEdit()
    End Sub
#End Region

#Region "Refresh from the model"
    Private Sub RefreshView()
        If Not _app.ScreenUpdating OrElse _app.ChangeCount = _lastChange OrElse _grid.IsCurrentCellInEditMode Then Return
        _lastChange = _app.ChangeCount
        Text = If(_app.ActiveWorkbook Is Nothing, "Excel", _app.ActiveWorkbook.Name & " - Excel")
        RefreshSheetTabs()
        Dim ws = Sheet
        _syncing = True
        Try
            _grid.Visible = ws IsNot Nothing
            If ws Is Nothing Then Return
            Dim used = ws.UsedRange
            Dim rows = Math.Max(100, used.Row + used.Rows.Count + 20)
            Dim cols = Math.Max(26, used.Column + used.Columns.Count + 5)
            If ws IsNot _shownSheet OrElse _grid.ColumnCount <> cols Then
                _grid.ColumnCount = cols
            End If
            If _grid.RowCount <> rows Then _grid.RowCount = rows
            For c = 0 To cols - 1
                Dim col = _grid.Columns(c)
                col.HeaderText = CStr(CType(ws.Cells(1, c + 1), Excel.Range).Address(False, False)).TrimEnd("0123456789".ToCharArray())
                col.SortMode = DataGridViewColumnSortMode.NotSortable
                col.Width = CInt((CDbl(CType(ws.Columns(c + 1), Excel.Range).ColumnWidth) + 1) * 7)
                Dim hidden = CBool(CType(ws.Columns(c + 1), Excel.Range).Hidden)
                If col.Visible = hidden Then col.Visible = Not hidden
            Next
            For r = 0 To rows - 1
                Dim row = _grid.Rows(r)
                Dim hidden = CBool(CType(ws.Rows(r + 1), Excel.Range).Hidden)
                Try
                    If row.Visible = hidden Then row.Visible = Not hidden
                Catch ex As InvalidOperationException
                End Try
                row.HeaderCell.Value = (r + 1).ToString()
                Dim height = CInt(CDbl(CType(ws.Rows(r + 1), Excel.Range).RowHeight) * 4 / 3)
                If row.Height <> height Then row.Height = height
            Next
            Dim act = _app.ActiveCell
            If act IsNot Nothing AndAlso act.Row <= rows AndAlso act.Column <= cols Then
                Dim cell = _grid(act.Column - 1, act.Row - 1)
                If cell.Visible AndAlso _grid.CurrentCell IsNot cell Then _grid.CurrentCell = cell
            End If
            _shownSheet = ws
            _grid.Invalidate()
        Finally
            _syncing = False
        End Try
    End Sub

    ''' <summary>Where the sheet's top left corner is on screen: the first cell the grid shows less its place on the sheet
    ''' (the grid's columns and rows have the sheet's widths and heights, 4/3 pixels a point; Mono's grid scrolls by whole cells).</summary>
    Private Function SheetOrigin() As Drawing.Point
        Dim corner = _grid.GetCellDisplayRectangle(-1, -1, False)
        Dim hit = _grid.HitTest(corner.Right + 1, corner.Bottom + 1)
        If Sheet Is Nothing OrElse hit.Type <> DataGridViewHitTestType.Cell Then Return _grid.PointToScreen(New Drawing.Point(corner.Right, corner.Bottom))
        Dim first = _grid.GetCellDisplayRectangle(hit.ColumnIndex, hit.RowIndex, False)
        Dim cell = CellAt(hit.RowIndex, hit.ColumnIndex)
        Return _grid.PointToScreen(New Drawing.Point(first.X - CInt(CDbl(cell.Left) * 4 / 3), first.Y - CInt(CDbl(cell.Top) * 4 / 3)))
    End Function

    Private Sub RefreshSheetTabs()
        _sheetTabs.Items.Clear()
        Dim wb = _app.ActiveWorkbook
        Dim books As New ToolStripDropDownButton(If(wb Is Nothing, "(no workbook)", wb.Name))
        For Each w As Excel.Workbook In _app.Workbooks
            Dim target = w
            books.DropDownItems.Add(w.Name, Nothing, Sub() target.Activate())
        Next
        books.DropDownItems.Add(New ToolStripSeparator())
        books.DropDownItems.Add("New workbook", Nothing, Sub() _app.Workbooks.Add())
        If wb IsNot Nothing Then books.DropDownItems.Add("Close workbook", Nothing, Sub() wb.Close())
        _sheetTabs.Items.Add(books)
        If wb Is Nothing Then Return
        For Each sh In wb.Sheets
            Dim s = DirectCast(sh, Excel.SheetBase)
            If s.Visible <> Excel.XlSheetVisibility.xlSheetVisible Then Continue For
            Dim b As New ToolStripButton(s.Name) With {.Checked = sh Is wb.ActiveSheet}
            AddHandler b.Click, Sub() s.Activate()
            _sheetTabs.Items.Add(b)
        Next
        _sheetTabs.Items.Add("+", Nothing, Sub() wb.Sheets.Add(After:=wb.Sheets(wb.Sheets.Count)))
    End Sub
#End Region

#Region "Task panes"
    Private Sub SyncPanes(c As CustomTaskPaneCollection)
        For Each p In c
            If Not _panes.Contains(p) Then
                _panes.Add(p)
                AddHandler p.LayoutChanged, Sub() LayoutPanes()
            End If
        Next
        _panes.RemoveAll(Function(p) Not c.Contains(p) AndAlso p.Control?.IsDisposed <> False)
        LayoutPanes()
    End Sub

    ''' <summary>Docked panes sit beside the grid with a splitter; floating ones in their own tool window.</summary>
    Private Sub LayoutPanes()
        _content.SuspendLayout()
        _content.Controls.Clear()
        _content.Controls.Add(_grid)
        For Each p In _panes
            If p.Control Is Nothing OrElse p.Control.IsDisposed Then Continue For
            Dim floating = p.DockPosition = MsoCTPDockPosition.msoCTPDockPositionFloating
            Dim f As Form = Nothing
            If _floating.TryGetValue(p, f) AndAlso (Not floating OrElse Not p.Visible) Then
                _floating.Remove(p) : f.Controls.Remove(p.Control) : f.Close()
            End If
            If Not p.Visible Then Continue For
            p.Control.Dock = DockStyle.Fill
            If floating Then
                If Not _floating.ContainsKey(p) Then
                    Dim pane = p
                    f = New Form() With {.Text = p.Title, .FormBorderStyle = FormBorderStyle.SizableToolWindow, .Owner = Me, .ShowInTaskbar = False, .Width = p.Width, .Height = p.Height, .StartPosition = FormStartPosition.Manual, .Location = New Drawing.Point(Left + 100, Top + 200)}
                    f.Controls.Add(p.Control)
                    AddHandler f.FormClosing, Sub(s, e)
                                                  If e.CloseReason = CloseReason.UserClosing AndAlso _floating.ContainsKey(pane) Then e.Cancel = True : pane.Visible = False
                                              End Sub
                    AddHandler f.Resize, Sub() pane.SetSize(f.Width, f.Height)
                    _floating(p) = f
                    f.Show()
                End If
                Continue For
            End If
            Dim dock = DockStyle.Right
            Select Case p.DockPosition
                Case MsoCTPDockPosition.msoCTPDockPositionLeft : dock = DockStyle.Left
                Case MsoCTPDockPosition.msoCTPDockPositionTop : dock = DockStyle.Top
                Case MsoCTPDockPosition.msoCTPDockPositionBottom : dock = DockStyle.Bottom
            End Select
            Dim panel As New Panel() With {.Dock = dock, .Width = p.Width, .Height = p.Height}
            Dim title As New Label() With {.Text = p.Title, .Dock = DockStyle.Top, .Height = 20, .BackColor = Drawing.SystemColors.ControlDark}
            panel.Controls.Add(p.Control)
            panel.Controls.Add(title)
            Dim paneRef = p
            AddHandler panel.Resize, Sub() paneRef.SetSize(panel.Width, panel.Height)
            _content.Controls.Add(New Splitter() With {.Dock = dock})
            _content.Controls.Add(panel)
        Next
        _content.ResumeLayout()
    End Sub
#End Region

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        Dim w = _app?.ActiveWindow
        If w IsNot Nothing AndAlso WindowState <> FormWindowState.Minimized Then
            _app.UsableWidth = ClientSize.Width * 0.75 : _app.UsableHeight = _content.Height * 0.75
            w.HostResize(_grid.Width * 0.75, _grid.Height * 0.75)
        End If
    End Sub

    ''' <summary>Closing Excel closes each workbook (BeforeClose may cancel), then the add-in shuts down.</summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        For Each wb As Excel.Workbook In _app.Workbooks
            wb.Close()
        Next
        If _app.Workbooks.Count > 0 Then
            e.Cancel = True
            Return
        End If
        _timer.Stop()
        AddIn?.RunShutdown()
        MyBase.OnFormClosing(e)
    End Sub
End Class
