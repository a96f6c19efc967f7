' Connects workbook, sheet and window events to the add-in's per-workbook state, to window
' arrangement and to a set of small UI actions: filtering a table from a cell above it, a
' date-picker form, inserting copies of rows, and opening links and web pages. Most handlers look
' up the DvWorkbook for an Excel workbook through DvApplication and hand work to its view store or
' its WindowLayoutManager, usually in the order change, arrange, then save the layout. Shared
' fields carry state between events: the last activated workbook name and window count, whether
' windows are already arranged, and a re-entrancy flag. The flag stops moves and resizes caused by
' arranging from starting another arrangement. Screen updating and events are switched off around
' bulk window or row operations and restored in Finally blocks.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Galtario.Core
Imports Galtario.ExcelCore
Imports TableViews.Windows
Imports Excel = Microsoft.Office.Interop.Excel

Namespace TableViews
NotInheritable Class DvApp

    ''' <summary>
    ''' Name and window count of the workbook seen at the last activation, so WindowActivate can
    ''' skip re-arranging when nothing has changed.
    ''' </summary>
    Private Shared LastWindowWorkbookName As String
    Private Shared LastWindowWorkbookWindowCount As Integer

    Private Shared IsContextMenuActive As Boolean = False
    ''' <summary>
    ''' Cell the context menu was opened for; ContextMenuButton_Click builds the DvListObject for
    ''' the chosen view from it.
    ''' </summary>
    Private Shared ContextMenuTarget As Excel.Range = Nothing
    ''' <summary>
    ''' The single date-picker form, reused while it is not disposed and released by CloseCalendar.
    ''' </summary>
    Private Shared Calendar As TableViews.Forms.FormCalendar = Nothing


    ''' <summary>
    ''' Set by WindowActivate after a successful pass and cleared by workbook open, new and
    ''' deactivate events, so the next activation arranges the windows again.
    ''' </summary>
    Private Shared WindowsArranged As Boolean = False
    ''' <summary>
    ''' Re-entrancy guard held while windows are being arranged or created; move and size handlers
    ''' and ArrangeWindows exit while it is set.
    ''' </summary>
    Private Shared IsWindowsArranging As Boolean = False

    ''' <summary>
    ''' Private constructor, so the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    Friend Shared Sub Startup(ByVal app As Excel.Application)
        ' The window manager starts before the last file is reopened, so the workbook opened here
        ' goes through the normal window handling.
        DvWindowManager.Startup(app)

        If DvOptions.AutoOpenLastFile Then
            OpenLastFile(app)
        End If
    End Sub

    ''' <summary>
    ''' Reopens the most recent file only when a workbook is active, Shift is not held, and no
    ''' workbook whose full name has a dot after its first character (such as a file with an
    ''' extension) has a visible window.
    ''' </summary>
    Friend Shared Sub OpenLastFile(ByVal app As Excel.Application)
        If app.ActiveWorkbook Is Nothing Then Exit Sub
        If app.RecentFiles.Count > 0 Then
            Try
                If My.Computer.Keyboard.ShiftKeyDown Then Exit Sub
                Dim wb As Excel.Workbook
                For Each wb In app.Workbooks
                    ' The dot test separates workbooks saved to a file from new unsaved ones, so a
                    ' fresh empty workbook does not block the reopen.
                    If wb.FullName.IndexOf(".", StringComparison.OrdinalIgnoreCase) > 0 AndAlso app.Windows(wb.Name).Visible Then
                        Exit Sub
                    End If
                Next

                ' RecentFiles is 1-based, so item 1 is the newest entry; only .xls, .xlsx and
                ' .xlsm files that still exist are opened.
                Dim fileName As String = app.RecentFiles.Item(1).Name
                If fileName.EndsWith(".xls", StringComparison.OrdinalIgnoreCase) OrElse _
                    fileName.EndsWith(".xlsx", StringComparison.OrdinalIgnoreCase) OrElse _
                    fileName.EndsWith(".xlsm", StringComparison.OrdinalIgnoreCase) Then
                    If File.Exists(fileName) Then
                        app.Workbooks.Open(fileName, UpdateLinks:=True)
                    End If
                End If
            Catch e As COMException
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Filters the table directly below the selection, using each selected cell's value as the
    ''' criteria for the table column beneath it. Runs only when the option is on, the sheet is the
    ''' active one and the selection stays within the table's right edge.
    ''' </summary>
    Friend Shared Sub AutoFilter(ByVal ws As Excel.Worksheet, ByVal target As Excel.Range)
        If Not DvOptions.AutoFilterRow Then Exit Sub
        If ws Is Nothing Then Exit Sub
        Dim app As Excel.Application = ws.Application
        ' A selection inside a table is not a criteria row, so nothing is filtered.
        If target.ListObject IsNot Nothing Then Exit Sub
        If String.Equals(ws.Name, ExcelFunctions.GetSheetName(app.ActiveSheet), StringComparison.Ordinal) = False Then Exit Sub
        ' On the last sheet row there is no row below to hold a table.
        If target.Row = ws.Rows.Count Then Exit Sub

        '   assume empty cell below selection is list header under the list
        Dim data As Excel.ListObject = CType(ws.Cells(target.Row + 1, target.Column), Excel.Range).ListObject
        If data Is Nothing Then Exit Sub
        If Not data.ShowHeaders Then Exit Sub
        Dim filtered As Excel.Range = data.Range
        ' Rejects selections that run past the table's right edge, e.g. table B:E gives 2+4=6;
        ' selection D:E gives 4+2=6 and passes, D:F gives 4+3=7 and exits.
        If target.Column + target.Columns.Count > filtered.Column + filtered.Columns.Count Then Exit Sub
        Dim dataBody As Excel.Range = data.DataBodyRange
        If dataBody Is Nothing Then Exit Sub

        ' One less than the table's first column, so cl.Column - startColumn is the 1-based filter
        ' field, e.g. table starting in column C (3) and a cell in E (5) gives field 3.
        Dim startColumn As Integer = filtered.Column - 1

        For Each cl As Excel.Range In target.Cells
            Try
                Dim cellValue As Object = cl.Value(Missing.Value)
                If (IsNothing(cellValue)) Then
                    ' An empty cell passes no criteria for its column.
                    filtered.AutoFilter(cl.Column - startColumn, Operator:=Excel.XlAutoFilterOperator.xlAnd)
                ElseIf IsDate(cellValue) Then
                    Dim cellDate As Date = CDate(cellValue)
                    ' Dates go to xlFilterValues as a Criteria2 array holding 2 and the date in
                    ' invariant month/day/year text, so the filter does not depend on the current
                    ' culture.
                    Dim criteria2() As Object = {2, cellDate.ToString("MM\/dd\/yyyy", Globalization.CultureInfo.InvariantCulture)}
                    filtered.AutoFilter(cl.Column - startColumn, Operator:=Excel.XlAutoFilterOperator.xlFilterValues, Criteria2:=criteria2)
                ElseIf InStr(CStr(cl.NumberFormat), ":") > 0 Then
                    filtered.AutoFilter(cl.Column - startColumn, cl.Text, Operator:=Excel.XlAutoFilterOperator.xlAnd)
                ElseIf cellValue.GetType().ToString() = "System.Double" Then
                    ' Numbers are turned into an "=value" criteria string shaped by the first data
                    ' cell's format in the same column, so the criteria match how the data is
                    ' shown.
                    Dim dataCellFormat As String = CStr(dataBody.Cells(1, cl.Column - startColumn).NumberFormat)
                    If dataCellFormat = "General" Then
                        ' With a General format the raw number is used, e.g. 1234.5 gives
                        ' "=1234.5" before the separator swap below.
                        cellValue = "=" & CDbl(cellValue).ToString(Globalization.CultureInfo.InvariantCulture)
                    ElseIf Math.Round(CDbl(cellValue)) = CDbl(cellValue) Then
                        ' Whole numbers get 0.000001 added before TEXT is applied, which leaves
                        ' the text unchanged for formats with fewer than six decimals.
                        cellValue = "=" & Trim(cl.Application.WorksheetFunction.Text(CDbl(cellValue) + 0.000001, dataCellFormat))
                    Else
                        cellValue = "=" & Trim(cl.Application.WorksheetFunction.Text(cellValue, dataCellFormat))
                    End If
                    ' Swaps the invariant "." for the current decimal separator and strips spaces,
                    ' e.g. "=1 234.50" becomes "=1234,50" in a comma culture.
                    cellValue = CStr(cellValue).Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator).Replace(" ", "")
                    filtered.AutoFilter(cl.Column - startColumn, cellValue, Operator:=Excel.XlAutoFilterOperator.xlAnd)
                Else
                    ' Comparison text such as ">1,5" without a wildcard is changed to the
                    ' invariant separator, giving ">1.5"; other text is passed unchanged.
                    If CStr(cellValue).IndexOf("*"c) < 0 AndAlso CStr(cellValue).IndexOfAny({"<"c, ">"c}) >= 0 Then
                        cellValue = CStr(cellValue).Replace(Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, ".")
                    End If

                    filtered.AutoFilter(cl.Column - startColumn, cellValue, Operator:=Excel.XlAutoFilterOperator.xlAnd)
                End If
            Catch ex As COMException
                ' A COM error on one cell is reported and the loop goes on with the next cell.
                MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Exclamation)
            End Try
        Next
    End Sub

    ''' <summary>Checks if link value is valid</summary>
    Friend Shared Function IsOpenable(ByVal value As String, ByVal workbookPath As String, ByRef url As String) As Boolean
        ' url starts as the input, so callers see the original text whenever the result is False
        ' or a rule accepts it unchanged.
        url = value
        If String.IsNullOrEmpty(value) Then Return False
        If value.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse _
            value.StartsWith("https://", StringComparison.OrdinalIgnoreCase) OrElse _
            value.StartsWith("mailto:", StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If
        If value.StartsWith("www.", StringComparison.OrdinalIgnoreCase) AndAlso value.IndexOf("."c, 5) > 0 Then
            url = "http://" & value
            Return True
        End If
        If value.Length < 3 Then Return False
        If value.IndexOfAny(Path.GetInvalidPathChars) >= 0 Then
            Return False
        End If
        ' UNC paths need a backslash after the server name, e.g. "\\srv\share" passes, and are
        ' accepted without checking that they exist.
        If value.StartsWith("\\", StringComparison.Ordinal) Then
            If value.Length > 3 AndAlso value.IndexOf("\"c, 2) > 0 Then
                Return True
            End If
        ElseIf value.Length > 2 AndAlso value(1) = ":"c AndAlso CStr(value(2)) = "\" Then
            If File.Exists(value) OrElse Directory.Exists(value) Then
                Return True
            End If
        End If
        If String.IsNullOrEmpty(workbookPath) Then Return False
        ' A relative path needs the workbook folder and must start with ".\" or "..\" or have a
        ' non-empty extension (the extension text sorts after ".").
        If value.StartsWith(".\", StringComparison.OrdinalIgnoreCase) OrElse _
            value.StartsWith("..\", StringComparison.OrdinalIgnoreCase) OrElse _
            Path.GetExtension(value) > "." Then
            ' A bare drive such as "C:" gets a backslash so Path.Combine builds "C:\a.txt" rather
            ' than the drive-relative "C:a.txt".
            If workbookPath.EndsWith(":", StringComparison.Ordinal) Then
                workbookPath &= "\"
            End If
            url = Path.Combine(workbookPath, value)
            If File.Exists(url) OrElse Directory.Exists(url) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>Context menu item click handler</summary>
    ''' <param name="Ctrl">clicked button</param>
    ''' <param name="CancelDefault">if <c>true</c> button handler will not be called</param>
    ''' <returns>if <c>true</c> button handler will be called</returns>
    Friend Shared Function ContextMenuButton_Click( _
      ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, _
      ByRef CancelDefault As Boolean) As Boolean
        Dim sh As Excel.Worksheet = ContextMenuTarget.Worksheet
        ' The clicked button's caption is the name of the view to load.
        Dim viewName As String = Ctrl.Caption
        Dim app As Excel.Application = sh.Application
        Try
            ' Screen updating is off while the view loads and is switched back on in Finally even
            ' if loading fails.
            app.ScreenUpdatingLogged("DvApplication.ContextMenuButton_Click", False)
            Dim lo As DvListObject = New DvListObject(ContextMenuTarget)
            LoadView(lo, viewName)
        Finally
            app.ScreenUpdatingLogged("DvApplication.ContextMenuButton_Click", True)
        End Try

        Return True
    End Function

    ''' <summary>Opens web page on url menu item click</summary>
    Friend Shared Function UrlMenuButton_Click( _
      ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, _
      ByRef CancelDefault As Boolean) As Boolean

        If Ctrl Is Nothing Then
            Return False
        End If
        ' A CancelDefault already set by an earlier handler means the click was handled, so the
        ' link is not opened twice.
        If CancelDefault Then
            Return False
        End If

        CancelDefault = True


        Dim value As String = Ctrl.Tag
        If String.IsNullOrEmpty(value) Then
            Return False
        End If

        If value.StartsWith("www.", StringComparison.OrdinalIgnoreCase) Then
            value = "http://" & value
        End If
        ' Any failure to start the link is shown as a message box and the method still returns
        ' True.
        Try
            System.Diagnostics.Process.Start(value)
        Catch w32Ex As System.ComponentModel.Win32Exception
            MsgBox(w32Ex.Message)
        Catch fileEx As FileNotFoundException
            MsgBox(fileEx.Message)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Return True
    End Function


    ''' <summary>
    ''' Closes and disposes the form and clears the field, so the next ShowCalendar creates a new
    ''' one.
    ''' </summary>
    Friend Shared Sub CloseCalendar()
        If Calendar IsNot Nothing Then
            Calendar.Close()
            Calendar.Dispose()
            Calendar = Nothing
        End If
    End Sub
    Friend Shared Sub ShowCalendar(ByVal cell As Excel.Range)
        Try
            Dim win As Excel.Window = cell.Application.ActiveWindow
            ' An existing form that has not been disposed is reused and only moved; otherwise a
            ' new form is created with manual placement.
            Dim inited As Boolean = Calendar IsNot Nothing AndAlso Not Calendar.IsDisposed
            If Not inited Then
                Calendar = New TableViews.Forms.FormCalendar
                Calendar.StartPosition = FormStartPosition.Manual
            End If

            ' Places the form 5 points right of the cell, scaled by 4/3 and zoom, e.g. Left 100,
            ' Width 50 at 100% gives (155)*4/3 = 206.67, rounded to 207. The last pane's offset
            ' from the window origin is then added for split or frozen panes.
            Calendar.Left = win.PointsToScreenPixelsX(CInt(Math.Round((CDbl(cell.Left) + CDbl(cell.Width) + 5) * 4 / 3 * CDbl(win.Zoom) / 100))) + win.Panes(win.Panes.Count).PointsToScreenPixelsX(0) - win.PointsToScreenPixelsX(0)
            ' Top uses the same scaling and then moves up 25 before conversion to screen
            ' coordinates, e.g. Top 60 at 100% gives 80 - 25 = 55.
            Calendar.Top = win.PointsToScreenPixelsY(CInt(Math.Round(CDbl(cell.Top) * 4 / 3 * CDbl(win.Zoom) / 100 - 25))) + win.Panes(win.Panes.Count).PointsToScreenPixelsY(0) - win.PointsToScreenPixelsY(0)

            Calendar.Target = cell
            If inited Then
                Calendar.Visible = True
                ' A reused form is made visible and brought to the foreground, since Show is
                ' called only for a new form.
                Galtario.WinAPI.NativeMethods.SetForegroundWindow(Calendar.Handle)
            Else
                Calendar.Show()
            End If
        Catch ex As Exception
            ' Any error while placing or showing the form disposes it rather than leaving a
            ' half-set-up form.
            CloseCalendar()
        End Try
    End Sub

    ''' <summary>Shows calendar on date cell double click. 
    '''     Sets cancel to <c>true</c> to prevent calendar from 
    '''     being handled as editing field.</summary>
    Friend Shared Sub DoubleClick(ByVal Sh As Object, _
        ByVal Target As Excel.Range, ByRef Cancel As Boolean)
        ' Works only for a single cell; multi-cell targets leave the double-click untouched.
        If Not DvOptions.ShowDoubleClickCalendar Then Exit Sub
        If Target.Rows.Count > 1 Then Exit Sub
        If Target.Columns.Count > 1 Then Exit Sub
        If Target.Cells.Count > 1 Then Exit Sub
        Dim numberFormat As String
        Dim dataCellValue As Object = Target.Value(Missing.Value)
        numberFormat = CStr(Target.NumberFormat)
        ' A number format containing both "d" and "m" is treated as a date format even when the
        ' cell is empty.
        If numberFormat.Contains("d") And _
            numberFormat.Contains("m") Then
            ShowCalendar(Target)
            Cancel = True
        ElseIf IsDate(dataCellValue) Then
            ' Otherwise the value must be a date with a year above 1, so a value in year 1 does
            ' not open the picker.
            If CDate(Target.Value(Missing.Value)).Year > 1 Then
                ShowCalendar(Target)
                Cancel = True
            End If
        End If
    End Sub

    ''' <summary>Calls Excel macro-free 'insert copy of rows' function.</summary>
    ''' <param name="r">Range to insert copy of</param>
    Friend Shared Sub CopyAndInsertRows(ByVal r As Excel.Range)
        ' Inserts copies of the selected rows directly below them by running built-in command bar
        ' controls, e.g. rows 5-7 (Row 5, Count 3) are copied into new rows 8-10.
        Dim app As Excel.Application = r.Application
        Dim sh As Excel.Worksheet = r.Worksheet
        ' Only a single contiguous area can be copied, so multi-area selections get a localized
        ' warning.
        If r.Areas.Count > 1 Then
            MsgBox(LocalizationManager.GetString("Select linked cells for operation"), MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        Dim isLo As Boolean = r.ListObject IsNot Nothing
        Dim rowsRange As Excel.Range = r.EntireRow
        Dim rowsData As Excel.Range = rowsRange
        Dim loBodyRange As Excel.Range = Nothing
        Dim pasteCount As Integer = 0
        If isLo Then
            loBodyRange = r.ListObject.DataBodyRange
            ' Inside a table only the rows that overlap its data body are copied; a selection with
            ' no overlap, such as the header row, does nothing.
            rowsData = app.Intersect(loBodyRange, rowsRange)
            If rowsData Is Nothing Then Exit Sub
        End If

        ' Counts how many tables on the sheet the selected rows cross; more than one means whole
        ' sheet rows cannot be inserted without changing the other tables.
        If sh.ListObjects.Count > 1 Then
            Dim lo As Excel.ListObject
            For Each lo In sh.ListObjects
                Dim intersected As Excel.Range = app.Intersect(rowsRange, lo.Range)
                If intersected IsNot Nothing Then
                    pasteCount += 1
                End If
            Next
        ElseIf isLo Then
            pasteCount = 1
        Else
            pasteCount = 0
        End If
        app.ScreenUpdatingLogged("DvApplication.CopyAndInsertRows", False)
        ' From here errors are ignored and execution moves on to the next statement, so a failed
        ' control does not stop the steps below and screen updating is still switched back on at
        ' the end.
        On Error Resume Next
        If pasteCount > 1 Then
            ' With several tables crossed, only cells in the current table's first column below
            ' the copied rows are selected before control 7373 runs.
            Dim col As Integer = r.ListObject.Range.Column
            sh.Range( _
                sh.Cells(rowsData.Row + rowsData.Rows.Count, col), _
                sh.Cells(rowsData.Row + rowsData.Rows.Count * 2 - 1, col) _
            ).Select()
            app.CommandBars.FindControl(Type:=Microsoft.Office.Core.MsoControlType.msoControlButton, Id:=7373, Visible:=True).Execute()
        Else
            ' Otherwise the whole sheet rows from Row+Count to Row+2*Count-1 are selected before
            ' control 295 runs, e.g. Row 5 and Count 3 give "8:10".
            sh.Rows(rowsData.Row + rowsData.Rows.Count & ":" & _
                rowsData.Row + rowsData.Rows.Count * 2 - 1).Select()
            app.CommandBars.FindControl(Type:=Microsoft.Office.Core.MsoControlType.msoControlButton, Id:=295, Visible:=True).Execute()
        End If
        If isLo Then
            ' When the copied rows end at the last data row, control 12197 is run as well.
            If rowsData.Row + rowsData.Rows.Count = _
                loBodyRange.Row + loBodyRange.Rows.Count Then
                app.CommandBars.FindControl(Type:=Microsoft.Office.Core.MsoControlType.msoControlButton, Id:=12197, Visible:=True).Execute()
            End If
        End If

        Dim filteredColumns As Excel.Range = Nothing
        Dim filtersExists As Boolean = False
        Dim af As Excel.AutoFilter = Nothing
        Dim filtered As Excel.Range = Nothing
        If isLo Then
            af = r.ListObject.AutoFilter
            filtered = loBodyRange.Columns
        ElseIf sh.AutoFilter IsNot Nothing Then
            af = sh.AutoFilter
            filtered = af.Range
        End If
        ' Looks for any active filter on the table or sheet AutoFilter; hidden columns are handled
        ' only when one is on.
        If af IsNot Nothing Then
            For Each fl As Excel.Filter In af.Filters
                If fl.On Then
                    filtersExists = True
                    Exit For
                End If
            Next
        End If

        If filtersExists Then
            ' Collects the hidden columns of the filtered range into one union so they can be
            ' selected as a block.
            For Each cl As Excel.Range In filtered.Columns
                If cl.Hidden Then
                    If filteredColumns Is Nothing Then
                        filteredColumns = cl
                    Else
                        filteredColumns = app.Union(filteredColumns, cl)
                    End If

                End If
            Next
        End If
        If filteredColumns IsNot Nothing Then
            ' Control 887 runs on the hidden columns before the paste; control 886 runs on them
            ' again after it.
            filteredColumns.Select()
            app.CommandBars.FindControl(Type:=Microsoft.Office.Core.MsoControlType.msoControlButton, _
                Id:=887, Visible:=True).Execute()
        End If
        If Not isLo Then
            rowsData.Copy()
            app.Goto(sh.Cells(rowsData.Row + rowsData.Rows.Count, 1))
        ElseIf r.ListObject.HasRowNumbers Then
            sh.Range(sh.Cells(rowsData.Row, loBodyRange.Column + 1), _
                    sh.Cells(rowsData.Row + rowsData.Rows.Count - 1, loBodyRange.Column + loBodyRange.Columns.Count - 1)).Copy()
            app.Goto(sh.Cells(rowsData.Row + rowsData.Rows.Count, loBodyRange.Column + 1))
        Else
            rowsData.Copy()
            app.Goto(sh.Cells(rowsData.Row + rowsData.Rows.Count, loBodyRange.Column))
        End If
        ' The paste control 5836 runs at the first cell of the inserted block chosen by the Goto
        ' above.
        app.CommandBars.FindControl(Type:=Microsoft.Office.Core.MsoControlType.msoControlButton, _
            Id:=5836, Visible:=True).Execute()

        ' Clears copy mode so the marquee around the copied rows goes away.
        ExcelFunctions.ApplicationCutCopyModeFalse(app)
        If filteredColumns IsNot Nothing Then
            filteredColumns.Select()
            app.CommandBars.FindControl(Type:=Microsoft.Office.Core.MsoControlType.msoControlButton, _
                Id:=886, Visible:=True).Execute()
        End If
        ' Leaves the cursor on the first inserted row, in the column of the original selection.
        app.Goto(sh.Cells(rowsData.Row + rowsData.Rows.Count, r.Column))
        app.ScreenUpdatingLogged("DvApplication.CopyAndInsertRows", True)
    End Sub

    Friend Shared Sub WorkbookOpen(ByVal wb As Excel.Workbook)
        ' Registers the workbook and clears WindowsArranged so the next activation arranges its
        ' windows again.
        DvApplication.WorkbookAdd(wb)
        WindowsArranged = False
        DvWindowManager.FixDebug()
        ' A workbook opened with several windows gets the state of window 1 applied to every
        ' window, with a minimized state changed to normal.
        If wb.Windows.Count > 1 Then
            Dim app As Excel.Application = wb.Application
            ' Events are off while windows change state, so activate and resize handlers do not
            ' run for each step.
            app.EnableEvents = False
            Try
                Dim activateTaskPane As Boolean = False
                Dim win As Excel.Window = app.ActiveWindow
                If win.WindowNumber <> 1 Then
                    For Each w1 As Excel.Window In wb.Windows
                        If w1.WindowNumber = 1 Then
                            win = w1
                            activateTaskPane = True
                            Exit For
                        End If
                    Next
                End If
                Dim newState As Excel.XlWindowState = win.WindowState
                If newState = Excel.XlWindowState.xlMinimized Then
                    newState = Excel.XlWindowState.xlNormal
                End If

                Dim beginUpdate As Boolean = True
                Try
                    For Each w1 As Excel.Window In wb.Windows
                        If w1.WindowState <> newState Then
                            ' Screen updating is switched off only when the first window actually
                            ' needs a change; Finally switches it on in either case.
                            If beginUpdate Then
                                app.ScreenUpdatingLogged("DvApplication.WorkbookOpen", False)
                                beginUpdate = False
                            End If
                            w1.WindowState = newState
                        End If
                    Next
                Finally
                    app.ScreenUpdatingLogged("DvApplication.WorkbookOpen", True)
                End Try

                ' If window 1 was not the active one, it is activated after the state change.
                If activateTaskPane Then
                    win.Activate()
                End If
            Finally
                app.EnableEvents = True
            End Try
        End If
    End Sub

    Friend Shared Sub WorkbookNew(ByVal wb As Excel.Workbook)
        DvApplication.WorkbookAdd(wb)
        WindowsArranged = False
        DvWindowManager.FixDebug()
    End Sub

    Friend Shared Sub WorkbookClose(ByVal name As String)
        DvApplication.WorkbookRemove(name)
    End Sub

    Friend Shared Sub WorkbookRename(ByVal wb As Excel.Workbook, ByVal oldName As String)
        DvApplication.WorkbookRename(wb, oldName)
    End Sub

    Friend Shared Sub WorkbookDeactivate(ByVal wb As Excel.Workbook)
        WindowsArranged = False
    End Sub

    Friend Shared Sub WorkbookActivate(ByVal wb As Excel.Workbook)
        ' Stores the name and window count for WindowActivate's unchanged-state check.
        LastWindowWorkbookName = wb.Name
        LastWindowWorkbookWindowCount = wb.Windows.Count

        Dim dwb As DvWorkbook = DvApplication.GetDvWorkbook(wb)
        If DvOptions.AutoActivateTableRelatedWindows Then
            ' With the option on, the saved window layout for the active sheet is loaded before
            ' any arranging.
            dwb.WindowLayoutManager.LoadWindows(wb.ActiveSheet)
        End If
        If Not DvOptions.AutoArrangeWindows Then Exit Sub
        ' A single window is arranged; with several windows each is brought forward by its caption
        ' instead.
        If wb.Windows.Count = 1 Then
            ArrangeWindows(wb, wb.Windows.Item(1))
        Else
            SetWorkbookWindowsToTop(wb)
        End If
    End Sub

    Private Shared Sub SetWorkbookWindowsToTop(ByVal wb As Excel.Workbook)
        Dim app As Excel.Application = wb.Application
        app.EnableEvents = False
        app.ScreenUpdatingLogged("DvApplication.WorkbookActivate", False)
        Try
            Dim win As Excel.Window = app.ActiveWindow
            Dim winNumber As Integer = win.WindowNumber
            Dim appHandle As IntPtr = CType(app.Hwnd, IntPtr)
            Dim w As Excel.Window
            For Each w In wb.Windows
                ' Other windows are repositioned first and the active window last, so the active
                ' one ends up as the last window brought forward.
                If w.WindowNumber <> winNumber Then
                    SetWindowPosTop(appHandle, CStr(w.Caption))
                End If
            Next
            SetWindowPosTop(appHandle, CStr(win.Caption))
        Finally
            app.ScreenUpdatingLogged("DvApplication.WorkbookActivate", True)
            app.EnableEvents = True
        End Try

    End Sub

    Private Shared Sub SetWindowPosTop(ByVal appHandle As IntPtr, ByVal caption As String)
        ' Looks up the workbook window by caption among Excel's child windows; zero position and
        ' size arguments with the given flags are passed to SetWindowPos, and nothing happens if
        ' no window is found.
        Dim winHandle As IntPtr = FindExcelWorkbookWindow(appHandle, caption)
        If Not winHandle.Equals(IntPtr.Zero) Then
            Galtario.WinAPI.NativeMethods.SetWindowPos(winHandle, IntPtr.Zero, 0, 0, 0, 0, &H3 Or &H4000)
        End If
    End Sub

    Friend Shared Sub WorkbookBeforeSave(ByVal wb As Excel.Workbook)
        If Not DvOptions.AutoActivateTableRelatedWindows Then Exit Sub
        Dim wlm As DvWindowLayoutManager = DvApplication.GetDvWorkbook(wb).WindowLayoutManager
        ' The window layout is saved into the workbook before it is written, only while the layout
        ' option is on.
        wlm.Save(wb)
    End Sub

    Friend Shared Sub SheetDelete(ByVal wb As Excel.Workbook, ByVal names() As String)
        Dim dwb As DvWorkbook = DvApplication.GetDvWorkbook(wb)
        ' Each deleted sheet is removed from the DvWorkbook's state before the layout manager
        ' drops its windows for those names.
        For Each nm As String In names
            dwb.SheetDelete(nm)
        Next
        Dim wlm As DvWindowLayoutManager = dwb.WindowLayoutManager
        wlm.SheetDelete(wb, names)
    End Sub

    Friend Shared Sub SheetRename(ByVal wb As Excel.Workbook, ByVal oldName As String, ByVal newName As String)
        Dim dwb As DvWorkbook = DvApplication.GetDvWorkbook(wb)
        ' The sheet name is changed in the DvWorkbook first and then in the saved window layouts,
        ' so both use the new name.
        dwb.SheetRename(oldName, newName)
        Dim wlm As DvWindowLayoutManager = dwb.WindowLayoutManager
        wlm.SheetRename(wb, oldName, newName)
    End Sub
    Friend Shared Sub SheetActivate(ByVal sh As Object)
        If Not DvOptions.AutoActivateTableRelatedWindows Then Exit Sub
        Dim app As Excel.Application = ExcelFunctions.GetSheetApplication(sh)
        ' Exits while screen updating is off, so sheet switches made during bulk operations do not
        ' load or save layouts.
        If Not app.ScreenUpdating Then Exit Sub
        Dim wb As Excel.Workbook = ExcelFunctions.GetSheetWorkbook(sh)

        Dim win As Excel.Window = app.ActiveWindow
        If win IsNot Nothing Then
            If Not win.Visible Then Exit Sub
            Dim dwb As DvWorkbook = DvApplication.GetDvWorkbook(wb)
            ' In window 1, activating a sheet loads its saved related windows, and if any were
            ' loaded they are arranged and the layout saved. In other windows only the current
            ' layout is saved.
            If win.WindowNumber = 1 Then
                If dwb.WindowLayoutManager.LoadWindows(sh) Then
                    ArrangeWindows(wb, app.ActiveWindow)
                    dwb.WindowLayoutManager.Save(wb)
                End If
            Else
                dwb.WindowLayoutManager.SaveWindows(wb)
            End If
        End If
    End Sub

    Friend Shared Function GetLastView(ByVal lo As DvListObject) As String
        Return lo.DvWorkbook.GetLastView(lo)
    End Function

    Friend Shared Sub SetLastView(ByVal lo As DvListObject, ByVal lastView As String)
        lo.DvWorkbook.SetLastView(lo, lastView)
    End Sub
    Friend Shared Function GetViews(ByVal lo As DvListObject) As IList(Of String)
        Return lo.DvWorkbook.GetViews(lo)
    End Function

    Friend Shared Sub SaveView(ByVal lo As DvListObject, ByVal name As String)
        ' SaveView sets limit when the DvWorkbook caps the number of saved views; a localized
        ' warning is then shown.
        Dim limit As Boolean = False
        lo.DvWorkbook.SaveView(lo, name, limit)
        If limit Then
            MsgBox(LocalizationManager.GetString("SaveToDB Express allows saving 10 pivot table views only.\r\n\r\nYou may replace any current view or purchase SaveToDB Personal\r\nor SaveToDB Enterprise to remove limits."), MsgBoxStyle.Exclamation)
        End If
    End Sub

    Friend Shared Sub LoadView(ByVal lo As DvListObject, ByVal name As String)
        lo.DvWorkbook.LoadView(lo, name)
    End Sub

    Friend Shared Sub ReloadWorkbook(ByVal wb As Excel.Workbook)
        Dim dwb As DvWorkbook = DvApplication.GetDvWorkbook(wb)
        dwb.Reload()
    End Sub

    Friend Shared Function GetListName(ByVal lo As DvListObject) As String
        Return DvWorkbook.GetListName(lo)
    End Function

    Friend Shared Function GetListNames(ByVal wb As Excel.Workbook) As IList(Of String)
        Dim dwb As DvWorkbook = DvApplication.GetDvWorkbook(wb)
        Return dwb.GetListNames()
    End Function

    Friend Shared Sub SetListNames(ByVal wb As Excel.Workbook, ByVal list As IList(Of String))
        Dim dwb As DvWorkbook = DvApplication.GetDvWorkbook(wb)
        dwb.SetListNames(list)
    End Sub

    Friend Shared Function GetViews(ByVal wb As Excel.Workbook, ByVal listName As String) As IList(Of String)
        Dim dwb As DvWorkbook = DvApplication.GetDvWorkbook(wb)
        Return dwb.GetViews(listName)
    End Function

    Friend Shared Sub SetViews(ByVal wb As Excel.Workbook, ByVal listName As String, ByVal list As IList(Of String))
        Dim dwb As DvWorkbook = DvApplication.GetDvWorkbook(wb)
        dwb.SetViews(listName, list)
    End Sub

    Friend Shared Sub DeleteView(ByVal wb As Excel.Workbook, ByVal listName As String, ByVal name As String)
        Dim dwb As DvWorkbook = DvApplication.GetDvWorkbook(wb)
        dwb.DeleteView(listName, name)
    End Sub

    Friend Shared Sub RenameView(ByVal wb As Excel.Workbook, ByVal listName As String, ByVal oldName As String, ByVal newName As String)
        Dim dwb As DvWorkbook = DvApplication.GetDvWorkbook(wb)
        dwb.RenameView(listName, oldName, newName)
    End Sub

    Friend Shared Sub RenameListObject(ByVal lo As Excel.ListObject, ByVal oldName As String)
        Dim wb As Excel.Workbook = CType(CType(lo.Parent, Excel.Worksheet).Parent, Excel.Workbook)
        Dim dwb As DvWorkbook = DvApplication.GetDvWorkbook(wb)
        dwb.ListObjectRename(oldName, lo.Name)
    End Sub

    Friend Shared Sub RemoveListObject(ByVal wb As Excel.Workbook, ByVal name As String)
        Dim dwb As DvWorkbook = DvApplication.GetDvWorkbook(wb)
        dwb.ListObjectRemove(name)
    End Sub


    ''' <summary>
    ''' Adds a window beside the active one for the given side, saves the layout if that option is
    ''' on, and updates child window visibility for the active window.
    ''' </summary>
    Friend Shared Function AddWindow(ByVal app As Excel.Application, ByVal side As WindowSide) As Excel.Window
        Dim wb As Excel.Workbook = app.ActiveWorkbook
        Dim win As Excel.Window = app.ActiveWindow
        Dim w As Excel.Window = AddWindow(wb, win, side)
        If DvOptions.AutoActivateTableRelatedWindows Then
            DvApplication.GetDvWorkbook(wb).WindowLayoutManager.SaveWindows(wb)
        End If
        DvWindowTaskBar.ShowHideChildWindows(wb, win)
        Return w
    End Function

    Friend Shared Sub ArrangeWindows(ByVal app As Excel.Application)
        Dim wb As Excel.Workbook = app.ActiveWorkbook
        Dim wn As Excel.Window = app.ActiveWindow
        ' A minimized window is restored first because ArrangeWindows(wb, wn) exits for any state
        ' other than normal.
        If wn.WindowState = Excel.XlWindowState.xlMinimized Then
            wn.WindowState = Excel.XlWindowState.xlNormal
        End If

        ArrangeWindows(wb, wn)
        If DvOptions.AutoActivateTableRelatedWindows Then
            DvApplication.GetDvWorkbook(wb).WindowLayoutManager.SaveWindows(wb)
        End If
    End Sub


    Friend Shared Sub WindowActivate(ByVal wb As Excel.Workbook, ByVal wn As Excel.Window)
        Dim app As Excel.Application = wb.Application
        ' Exits while screen updating is off, so activations during bulk operations are ignored.
        If Not app.ScreenUpdating Then Exit Sub
        Try
            DvWindowTaskBar.ShowHideChildWindows(wb, wn)
            Dim newName As String = wb.Name
            Dim newWindows As Integer = wb.Windows.Count
            ' The same workbook with the same window count after a completed pass needs no new
            ' arrangement.
            If newName = LastWindowWorkbookName AndAlso newWindows = LastWindowWorkbookWindowCount AndAlso WindowsArranged Then
                Exit Sub
            End If
            If DvOptions.AutoArrangeWindows Then
                ' When a workbook drops from several windows to one, e.g. 2 to 1, the window is
                ' maximized with sheet tabs shown instead of being tiled.
                If newName = LastWindowWorkbookName AndAlso newWindows = 1 AndAlso LastWindowWorkbookWindowCount > 1 Then
                    If wn.WindowState <> Excel.XlWindowState.xlMaximized Then
                        wn.WindowState = Excel.XlWindowState.xlMaximized
                    End If
                    If Not wn.DisplayWorkbookTabs Then
                        wn.DisplayWorkbookTabs = True
                    End If
                Else
                    ArrangeWindows(wb, wn)
                End If
            End If
            If DvOptions.AutoActivateTableRelatedWindows Then
                DvApplication.GetDvWorkbook(wb).WindowLayoutManager.SaveWindows(wb)
            End If
            ' The last-seen state is updated only after the arrange and save steps complete.
            WindowsArranged = True
            LastWindowWorkbookName = newName
            LastWindowWorkbookWindowCount = newWindows
        Finally
        End Try
    End Sub

    Friend Shared Function FindExcelWorkbookWindow(ByVal excelHandle As IntPtr, ByVal caption As String) As IntPtr
        ' Workbook windows are children of the "XLDESK" window inside the Excel main window and
        ' have class "EXCEL7"; IntPtr.Zero means either one was not found.
        Dim deskHandle As IntPtr = Galtario.WinAPI.NativeMethods.FindWindowEx(excelHandle, IntPtr.Zero, "XLDESK", Nothing)
        If deskHandle.Equals(IntPtr.Zero) Then
            Return IntPtr.Zero
        End If

        Return Galtario.WinAPI.NativeMethods.FindWindowEx(deskHandle, IntPtr.Zero, "EXCEL7", caption)
    End Function

    Friend Shared Sub WindowResize(ByVal wb As Excel.Workbook, ByVal wn As Excel.Window)
        ' Runs child window visibility, layout management, arranging and layout saving in that
        ' order, each step behind its own option where there is one.
        DvWindowTaskBar.ShowHideChildWindows(wb, wn)
        Dim dwb As DvWorkbook = Nothing
        If DvOptions.AutoActivateTableRelatedWindows Then
            dwb = DvApplication.GetDvWorkbook(wb)
            dwb.WindowLayoutManager.ManageLayoutWindows(wb, wn)
        End If
        If DvOptions.AutoArrangeWindows Then
            ArrangeWindows(wb, wn)
        End If
        If DvOptions.AutoActivateTableRelatedWindows Then
            dwb.WindowLayoutManager.SaveWindows(wb)
        End If
    End Sub


    Friend Shared Sub WorkbookWindowMoveSize(ByVal app As Excel.Application)
        ' Move and size events raised by an arrangement in progress are ignored to avoid
        ' recursion.
        If IsWindowsArranging Then Exit Sub
        Dim wb As Excel.Workbook = app.ActiveWorkbook

        If DvOptions.AutoArrangeWindows Then
            ArrangeWindows(wb, app.ActiveWindow)
        End If
        If DvOptions.AutoActivateTableRelatedWindows Then
            DvApplication.GetDvWorkbook(wb).WindowLayoutManager.SaveWindows(wb)
        End If

    End Sub

    Friend Shared Sub AppWindowMoveSize(ByVal app As Excel.Application)
        Dim win As Excel.Window = app.ActiveWindow

        ' Ignored during an arrangement, when there is no active window, or when windows cannot be
        ' resized.
        If IsWindowsArranging Then Exit Sub
        If win Is Nothing Then
            Exit Sub
        End If
        If Not ExcelFunctions.AreWindowsResizable(app) Then
            Exit Sub
        End If
        If DvOptions.AutoArrangeWindows Then
            ' The version text is compared as a string, e.g. "16.0" >= "15.0" arranges only the
            ' active workbook's windows.
            If app.Version >= "15.0" Then
                Dim wb As Excel.Workbook = app.ActiveWorkbook
                ArrangeWindows(wb, win)
            Else
                ' On earlier versions all application windows are resized under the guard, then
                ' the window with the active caption is found and activated.
                IsWindowsArranging = True
                Try
                    Windows.DvWindowManager.ResizeAppWindows(app)
                Finally
                    IsWindowsArranging = False
                End Try
                Dim excelHandle As IntPtr = Galtario.WinAPI.NativeMethods.FindWindowByCaption(IntPtr.Zero, CStr(app.ActiveWindow.Caption))
                If excelHandle.Equals(IntPtr.Zero) Then
                    ' The caption lookup is retried with " - Excel" appended if the bare caption
                    ' finds no window.
                    excelHandle = Galtario.WinAPI.NativeMethods.FindWindowByCaption(IntPtr.Zero, CStr(app.ActiveWindow.Caption) & " - Excel")
                End If

                If Not excelHandle.Equals(IntPtr.Zero) Then
                    Galtario.WinAPI.NativeMethods.SetActiveWindow(excelHandle)
                End If
            End If
        End If
        If DvOptions.AutoActivateTableRelatedWindows Then
            ' After an application move or size every open workbook's layout is saved, not only
            ' the active one.
            For Each wb As Excel.Workbook In app.Workbooks
                DvApplication.GetDvWorkbook(wb).WindowLayoutManager.SaveWindows(wb)
            Next
        End If
    End Sub

    Friend Shared Sub ArrangeWindows(ByVal wb As Excel.Workbook, ByVal wn As Excel.Window)
        ' Works only on a window in normal state and outside another arrangement; the flag is
        ' cleared in Finally even if arranging fails.
        If IsWindowsArranging Then Exit Sub
        If wn.WindowState <> Excel.XlWindowState.xlNormal Then Exit Sub
        IsWindowsArranging = True
        Try
            Dim app As Excel.Application = wb.Application
            If wb.Windows.Count = 1 Then
                ' A single window already at (1,1) and filling the usable height and width is left
                ' alone; otherwise it is tiled.
                If wn.Left = 1 AndAlso _
                    wn.Top = 1 AndAlso _
                    wn.Height = ApplicationExtensions.AppUsableHeight(app) AndAlso _
                    wn.Width = ApplicationExtensions.AppUsableWidth(app) Then
                    Exit Sub
                End If
                wb.Windows.Arrange(Excel.XlArrangeStyle.xlArrangeStyleTiled)
            Else
                DvWindowManager.ArrangeWindows(wb, wn)
            End If
        Finally
            IsWindowsArranging = False
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new window for the workbook next to wn on the given side and copies wn's window
    ''' settings to it, with events and screen updating off.
    ''' </summary>
    Private Shared Function AddWindow(ByVal wb As Excel.Workbook, ByVal wn As Excel.Window, ByVal side As WindowSide) As Excel.Window
        Dim w As Excel.Window = Nothing
        Dim app As Excel.Application = wb.Application
        ' Screen updating is switched back on at the end only if it was on at the start, so a
        ' caller that had it off keeps it off.
        Dim su As Boolean = app.ScreenUpdating
        If su Then
            app.ScreenUpdatingLogged("DvApplication.AddWindow", False)
        End If
        app.EnableEvents = False
        Try
            ' The source window is normalized and arranged before the guard is set, because
            ' ArrangeWindows exits while IsWindowsArranging is true.
            If wn.WindowState <> Excel.XlWindowState.xlNormal Then
                wn.WindowState = Excel.XlWindowState.xlNormal
                ArrangeWindows(wb, wn)
            End If
            ' The guard stays set while the window is created and placed, so the move and size
            ' events this raises do not re-arrange.
            IsWindowsArranging = True
            w = wb.NewWindow
            DvWindowManager.AddWindow(wb, wn, w, side)
            DvWindowLayoutManager.CopyWorkbookWindowSettings(wb, wn, w)
        Finally
            app.EnableEvents = True
            If su Then
                app.ScreenUpdatingLogged("DvApplication.AddWindow", True)
            End If
            IsWindowsArranging = False
        End Try

        ' Arranges once more after the guard is cleared, so the new window set is laid out
        ' together.
        ArrangeWindows(wb, wn)
        Return w

    End Function

    ''' <summary>
    ''' Shows the save-as dialog prefilled with the list's existing views and the proposed name;
    ''' viewName is always updated from the form, and the result is True only for OK.
    ''' </summary>
    Friend Shared Function RunSaveAsForm(ByVal lo As DvListObject, ByRef viewName As String) As Boolean
        Dim form As TableViews.Forms.FormSaveViewAs = New TableViews.Forms.FormSaveViewAs
        Try
            form.ViewNames = GetViews(lo)
            form.ViewName = viewName
            Dim result As Boolean = form.ShowDialog() = DialogResult.OK
            viewName = form.ViewName
            Return result
        Finally
            form.Dispose()
        End Try
    End Function


    Friend Shared Sub RunFormTableViews(ByVal app As Excel.Application, ByVal lo As DvListObject)
        Dim form As TableViews.Forms.FormTableViews = New TableViews.Forms.FormTableViews()
        Try
            form.Workbook = app.ActiveWorkbook
            form.ListObject = lo
            form.ShowDialog()
        Finally
            form.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Shows the dialog and always returns False.
    ''' </summary>
    Friend Shared Function RunFormRate() As Boolean
        Dim form As TableViews.Forms.FormDvRate = New TableViews.Forms.FormDvRate()
        Try
            form.ShowDialog()
        Finally
            form.Dispose()
        End Try
        Return False
    End Function

    Friend Shared Function RunFormAbout() As Boolean
        Dim form As TableViews.Forms.FormDvAbout = New TableViews.Forms.FormDvAbout()
        Try
            form.ShowDialog()
        Finally
            form.Dispose()
        End Try
        Return False
    End Function

    Friend Shared Function RunWebpage(ByVal name As String) As Boolean
        OpenWebPage(name)
        Return False
    End Function

    ''' <summary>
    ''' Picks the localized site for Russian UI culture and the default site for every other
    ''' language.
    ''' </summary>
    Friend Shared Function GetWebsiteUrl() As String
        Dim language As String = LocalizationManager.CultureInfo.TwoLetterISOLanguageName
        If language = "ru" Then
            Return "http://www.product-ru.example/"
        Else
            Return "http://www.product.example/"
        End If
    End Function

    ''' <summary>
    ''' Appends the page name to the site address and opens it; start failures from the listed
    ''' exceptions return False.
    ''' </summary>
    Friend Shared Function OpenWebPage(ByVal name As String) As Boolean
        Dim url As String = GetWebsiteUrl() & name
        Try
            Process.Start(url)
            Return True
        Catch w32ex As System.ComponentModel.Win32Exception
            Return False
        Catch ex As System.ObjectDisposedException
            Return False
        Catch ex As FileNotFoundException
            Return False
        End Try
    End Function

    Private Shared Function RecommendationFileName() As String
        ' CodeBase is a URI, so LocalPath turns it into a file path before taking its folder.
        Dim executing As Uri = New Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase)
        Dim executingPath As String = IO.Path.GetDirectoryName(executing.LocalPath)
        ' Looks for a message file for the UI language first, e.g. "tableviews-rec-de.eml", then
        ' the English file, and returns Nothing if neither exists.
        Dim fileName As String = executingPath & "\Resources\tableviews-rec-" & LocalizationManager.CultureInfo.TwoLetterISOLanguageName & ".eml"
        If IO.File.Exists(fileName) Then
            Return fileName
        End If
        fileName = executingPath & "\Resources\tableviews-rec-en.eml"
        If IO.File.Exists(fileName) Then
            Return fileName
        End If
        Return Nothing
    End Function

    Friend Shared Function RunFormRecommend() As Boolean
        Dim p As Process
        Try
            ' A started process skips the message; a null process, which shell execution can
            ' return when no new process is started, or any of the caught exceptions shows the
            ' fallback message.
            p = Process.Start(RecommendationFileName)
            If p IsNot Nothing Then
                Return False
            End If
        Catch ex As ComponentModel.Win32Exception
        Catch ex As FileNotFoundException
        Catch ex As InvalidOperationException

        End Try
        MsgBox(LocalizationManager.GetString("Thank you!\r\nUnfortunately e-mail program can't be started automatically.\r\nYou welcome to use your favouite e-mail program started manually."), MsgBoxStyle.Exclamation)
        Return False
    End Function

End Class
End Namespace
