' Keeps, per sheet name, a record of how a workbook's Excel windows were arranged, and can restore
' that arrangement or store it in a hidden data sheet of the workbook. SaveWindows captures the
' live windows into the cache. LoadWindows brings the workbook's window count in line with the
' cached list and applies each saved entry to the window at the same position, as ordered by
' WindowNumber. Save and LoadLayout move the cache to and from the data sheet through
' WorkbookAsDB, one array per sheet key. SheetDelete and SheetRename keep cached sheet names in
' step with the workbook. Operations that close, create or reactivate windows turn off events and
' screen updating, and turn them back on in a Finally block.
Imports Xl = Microsoft.Office.Interop.Excel
Imports Galtario.ExcelCore
Imports Galtario.ExcelStorage
Namespace TableViews
''' <summary>
''' One instance holds the cache for the workbooks it is given; the dictionary is keyed by sheet
''' name only, with no workbook in the key.
''' </summary>
Friend Class DvWindowLayoutManager

    ' *********************************************************************************************
    '                                 Class DvWindowLayoutManager
    '
    ' Purpose:  Gestion des propriétés des différents fenêtres des classeurs gérés par 
    '           TableViews
    ' Version 5.6.0
    ' *********************************************************************************************

    Friend Const DataSheetName As String = "TableViews_Data"

    ' *********************************************************************************************
    '                              Gestion des propriétés des fenêtres
    ' *********************************************************************************************

    Private ReadOnly _WindowLayouts As New Dictionary(Of String, DvWindowLayout)(5)

    ''' <summary>
    ''' Exposes the live dictionary itself, so changes made by callers affect the cache directly.
    ''' </summary>
    Friend ReadOnly Property WindowLayouts As IDictionary(Of String, DvWindowLayout)
        Get
            Return _WindowLayouts
        End Get
    End Property

    ''' <summary>
    ''' Resolves the sheet object to its name and defers to the name-based indexer, which creates an
    ''' entry on a miss.
    ''' </summary>
    Default Friend ReadOnly Property WindowLayout(sh As Object) As DvWindowLayout
        Get
            Dim shName As String = ExcelFunctions.GetSheetName(sh)
            Return WindowLayout(shName)
        End Get
    End Property

    ''' <summary>
    ''' Never returns Nothing: an unknown name gets an empty DvWindowLayout that is added to the
    ''' cache. Reading this property therefore grows _WindowLayouts, which matters to the Count = 1
    ''' test in LoadWindows.
    ''' </summary>
    Default Friend ReadOnly Property WindowLayout(sheetName As String) As DvWindowLayout
        Get
            Dim dw As DvWindowLayout = Nothing
            If Not _WindowLayouts.TryGetValue(sheetName, dw) Then
                dw = New DvWindowLayout
                _WindowLayouts.Add(sheetName, dw)
            End If
            Return dw
        End Get
    End Property

    ''' <summary>
    ''' Copies the 1-based Windows collection into a list sorted by ascending WindowNumber, so index
    ''' 0 is window 1. Saved layouts are matched to windows by this order.
    ''' </summary>
    Friend Shared Function GetWorkbookWindows(wb As Xl.Workbook) As IList(Of Xl.Window)
        Dim l As New List(Of Xl.Window)
        For N As Integer = 1 To wb.Windows.Count
            l.Add(wb.Windows(N))
        Next
        l.Sort(New ExcelWindowComparer)
        Return l
    End Function

    ''' <summary>
    ''' Falls back to the application's active window when no window reports number 1.
    ''' </summary>
    Private Shared Function GetFirstWindow(wb As Xl.Workbook) As Xl.Window
        For Each wn As Xl.Window In wb.Windows
            If wn.WindowNumber = 1 Then
                Return wn
            End If
        Next
        Return wb.Application.ActiveWindow
    End Function

    ''' <summary>
    ''' Events are switched off only if they were on, and the Finally block restores only that case,
    ''' so a caller that had already disabled events keeps them disabled. Each visible sheet is
    ''' shown in the source window to read its pane state, then shown in the destination window to
    ''' write it. Afterwards the active sheet of both windows and the originally active window are
    ''' restored.
    ''' </summary>
    Friend Shared Sub CopyWorkbookWindowSettings(wb As Xl.Workbook, srcWindow As Xl.Window, dstWindow As Xl.Window)
        Dim xlApp As Xl.Application = wb.Application
        Dim acActive As Boolean = xlApp.EnableEvents
        If acActive Then xlApp.EnableEvents = False
        Try
            Dim originalWindow As Xl.Window = xlApp.ActiveWindow
            srcWindow.Activate()
            Dim srcSheet As Object = xlApp.ActiveSheet
            dstWindow.Activate()
            Dim dstSheet As Object = xlApp.ActiveSheet
            For Each sh As Object In wb.Sheets
                Dim xlSheet As Xl.Worksheet = TryCast(sh, Xl.Worksheet)
                Dim xlChart As Xl.Chart = TryCast(sh, Xl.Chart)
                ' Sheets that are neither worksheets nor charts count as hidden, so the loop skips
                ' them.
                Dim shVisible As Xl.XlSheetVisibility = If(xlSheet IsNot Nothing, xlSheet.Visible,
                    If(xlChart IsNot Nothing, xlChart.Visible, Xl.XlSheetVisibility.xlSheetHidden))
                If shVisible = Xl.XlSheetVisibility.xlSheetVisible Then
                    srcWindow.Activate()
                    ExcelFunctions.SheetActivate(sh)
                    Select Case ExcelFunctions.GetSheetType(sh)
                        Case Xl.XlSheetType.xlWorksheet
                            ' Freeze and split values are read while the source window is active
                            ' with this sheet shown, because these are per-window properties of
                            ' the displayed sheet.
                            Dim freeze As Boolean = srcWindow.FreezePanes
                            Dim split As Boolean = srcWindow.Split
                            Dim splitRow As Integer = srcWindow.SplitRow
                            Dim splitColumn As Integer = srcWindow.SplitColumn
                            dstWindow.Activate()
                            xlSheet.Activate()
                            If dstWindow.DisplayGridlines <> srcWindow.DisplayGridlines Then
                                dstWindow.DisplayGridlines = srcWindow.DisplayGridlines
                            End If
                            If dstWindow.DisplayHeadings <> srcWindow.DisplayHeadings Then
                                dstWindow.DisplayHeadings = srcWindow.DisplayHeadings
                            End If
                            If dstWindow.DisplayHorizontalScrollBar <> srcWindow.DisplayHorizontalScrollBar Then
                                dstWindow.DisplayHorizontalScrollBar = srcWindow.DisplayHorizontalScrollBar
                            End If
                            If dstWindow.DisplayVerticalScrollBar <> srcWindow.DisplayVerticalScrollBar Then
                                dstWindow.DisplayVerticalScrollBar = srcWindow.DisplayVerticalScrollBar
                            End If
                            ' Freezing happens at the active cell, so the cell just below and
                            ' right of the source split is activated first. For example, SplitRow
                            ' 2 and SplitColumn 1 activate cell (3, 2). The split counts are then
                            ' reset to 0 so FreezePanes uses that cell, and the user's selection
                            ' is put back.
                            If freeze Then
                                Dim originalSelection As Xl.Range = dstWindow.Selection
                                CType(xlSheet.Cells(splitRow + 1, splitColumn + 1), Xl.Range).Activate()
                                dstWindow.SplitColumn = 0
                                dstWindow.SplitRow = 0
                                dstWindow.FreezePanes = True
                                originalSelection.Select()
                            ElseIf split Then
                                dstWindow.FreezePanes = False
                                dstWindow.SplitColumn = splitColumn
                                dstWindow.SplitRow = splitRow
                                dstWindow.Split = True
                            End If
                        Case Xl.XlSheetType.xlChart
                            dstWindow.Activate()
                            ExcelFunctions.SheetActivate(sh)
                            If dstWindow.DisplayHorizontalScrollBar <> srcWindow.DisplayHorizontalScrollBar Then
                                dstWindow.DisplayHorizontalScrollBar = srcWindow.DisplayHorizontalScrollBar
                            End If
                            If dstWindow.DisplayVerticalScrollBar <> srcWindow.DisplayVerticalScrollBar Then
                                dstWindow.DisplayVerticalScrollBar = srcWindow.DisplayVerticalScrollBar
                            End If
                    End Select
                End If
            Next
            srcWindow.Activate()
            ExcelFunctions.SheetActivate(srcSheet)
            dstWindow.Activate()
            ExcelFunctions.SheetActivate(dstSheet)
            originalWindow.Activate()
        Finally
            If acActive Then xlApp.EnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Window 1 maximized with several windows open: every window whose caption differs from window
    ''' 1's is closed. Window 1 in normal state as the only window: the cached layout of its active
    ''' sheet is restored through LoadWindows.
    ''' </summary>
    Friend Sub ManageLayoutWindows(wb As Xl.Workbook, wn As Xl.Window)
        ' Gère le nombre de fenêtres du classeur en cas de retour à l'état non-maximisé
        If wn.WindowState = Xl.XlWindowState.xlMaximized AndAlso wn.WindowNumber = 1 AndAlso wb.Windows.Count > 1 Then
            ' Si une application passe en mode maximisé le premier en-tête de sa première fenêtre
            ' ferme les autres fenêtres
            ' Ainsi Word passage de plusieurs fenêtre en mode affichage/impression à 1 seul document
            With wb.Application
                .EnableEvents = False
                .ScreenUpdatingLogged("DvWindowLayout.LoadWindows", False)
                Try
                    ' On ne retient que la première fenêtre qui a un libellé différent 
                    ' du libellé de première fenêtre: si on passe d'un document
                    ' à un autre par le ruban le document affiché sera le document
                    ' du premier en-tête (et du premier libellé)
                    Dim wc As String = CStr(wn.Caption)
                    ' Works on a sorted snapshot list, so closing windows does not disturb the
                    ' iteration.
                    Dim wnc As IList(Of Xl.Window) = GetWorkbookWindows(wb)
                    For Each wn1 In wnc
                        If CStr(wn1.Caption) = wc Then Continue For
                        wn1.Close()
                    Next
                Finally
                    .ScreenUpdatingLogged("DvWindowLayout.LoadWindows", True)
                    .EnableEvents = True
                End Try
            End With
        ElseIf wn.WindowState = Xl.XlWindowState.xlNormal AndAlso wn.WindowNumber = 1 AndAlso
            wb.Windows.Count = 1 Then
            Me.LoadWindows(wn.ActiveSheet)
        End If
    End Sub

    ''' <summary>
    ''' Returns True when windows were closed or any saved entry changed a window, and False when
    ''' nothing applies. That includes no sheet, no active window, a maximized active window, or an
    ''' active window other than number 1.
    ''' </summary>
    Friend Function LoadWindows(sh As Object) As Boolean
        If sh Is Nothing Then Return False
        Dim xlApp As Xl.Application = ExcelFunctions.GetSheetApplication(sh)
        Dim xlWindow As Xl.Window = xlApp.ActiveWindow
        If xlWindow Is Nothing OrElse
            xlWindow.WindowState = Xl.XlWindowState.xlMaximized OrElse
            xlWindow.WindowNumber > 1 Then Return False
        Dim xlWorkbook As Xl.Workbook = ExcelFunctions.GetSheetWorkbook(sh)
        Dim wbNbWindows As Integer = xlWorkbook.Windows.Count
        Dim dw As DvWindowLayout = WindowLayout(sh)
        ' The stored layout is read from the data sheet only once per key, because LoadLayout sets
        ' IsLoaded even when nothing is found.
        If Not dw.IsLoaded Then LoadLayout(xlWorkbook, ExcelFunctions.GetSheetName(sh))
        If dw.Windows.Count = 0 Then
            If wbNbWindows = 1 Then Return False
            ' When this is the only cached key, the current windows are recorded as this sheet's
            ' layout instead of being closed.
            If _WindowLayouts.Count = 1 Then
                ' Si en cours le premier document n'a pas encore été chargé
                Dim wl As IList(Of Xl.Window) = GetWorkbookWindows(xlWorkbook)
                For Each wn As Xl.Window In wl
                    dw.Windows.Add(New DvWindowInfo(wn))
                Next
                Return False
            Else ' Suppression des autres fenêtres
                Dim firstWindowCaption As String = CStr(xlWindow.Caption)
                xlApp.EnableEvents = False
                xlApp.ScreenUpdatingLogged("DvWindowLayout.LoadWindows", False)
                Try
                    ' Closes from the highest index down to 2 so lower indices stay valid. When
                    ' the window at N shares the first window's caption, the window at N - 1 is
                    ' closed in its place.
                    For N As Integer = wbNbWindows To 2 Step -1
                        Dim xlWin As Xl.Window = xlWorkbook.Windows(N)
                        If CStr(xlWin.Caption) = firstWindowCaption Then
                            xlWorkbook.Windows(N - 1).Close()
                        Else
                            xlWin.Close()
                        End If
                    Next
                Finally
                    xlApp.ScreenUpdatingLogged("DvWindowLayout.LoadWindows", True)
                    xlApp.EnableEvents = True
                End Try
                Return True
            End If
        End If
        ' A single saved window with a single open window leaves nothing to rearrange.
        If dw.Windows.Count = 1 AndAlso wbNbWindows = 1 Then Return False
        Dim IsChanged As Boolean = False
        Dim sheet As Object = xlWindow.ActiveSheet
        Dim sheetType As Xl.XlSheetType = ExcelFunctions.GetSheetType(sheet)
        ' The selection is captured only for worksheets, so it can be reselected after other
        ' windows have been activated.
        Dim selRange As Xl.Range = If(sheetType = Xl.XlSheetType.xlWorksheet,
                                      xlWindow.Selection, Nothing)
        xlApp.EnableEvents = False
        xlApp.ScreenUpdatingLogged("DvWindowLayout.LoadWindows", False)
        Try
            Dim wn As IList(Of Xl.Window)
            ' Ajout de fenêtres si nécessaire
            If wbNbWindows > dw.Windows.Count Then
                wn = GetWorkbookWindows(xlWorkbook)
                Dim wCaption As String = CStr(xlWindow.Caption)
                ' Closes the surplus from the end of the sorted list, skipping the active window
                ' by caption. For example, with 3 windows and 2 saved entries, the loop runs once
                ' with idx 2, or idx 1 if window 2 is the active one. The closed window is also
                ' removed from the list so the next pass sees the new last item.
                For N As Integer = 1 To wbNbWindows - dw.Windows.Count
                    Dim idx As Integer = wn.Count - 1
                    If CStr(wn.Item(idx).Caption) = wCaption Then
                        idx = idx - 1
                    End If
                    wn.Item(idx).Close()
                    wn.RemoveAt(idx)
                Next
            ElseIf wbNbWindows = dw.Windows.Count Then
                wn = GetWorkbookWindows(xlWorkbook)
            Else ' Il faut créer la totalité des nouvelles fenêtres
                ' pour éviter un phénomène étrange de conservation de la taille
                ' pour toutes les fenêtres créées après la première: leur taille
                ' semble reprendre celle de la dernière fenêtre fermée !!!
                ' La 1ère fenêtre devient la fenêtre modèle des allocations à venir
                Dim firstWindow As Xl.Window = GetFirstWindow(xlWorkbook)
                ' Each new window takes its display and pane settings from window 1 before the
                ' saved geometry is applied below.
                For N As Integer = 1 To dw.Windows.Count - wbNbWindows
                    Dim xlWin As Xl.Window = xlWorkbook.NewWindow
                    CopyWorkbookWindowSettings(xlWorkbook, firstWindow, xlWin)
                Next
                wn = GetWorkbookWindows(xlWorkbook)
            End If
            Dim xlWindowNumber As Integer = xlWindow.WindowNumber
            ' Entry N is applied to the Nth window by WindowNumber order; at this point the list
            ' and the saved entries have the same count.
            For N As Integer = 0 To dw.Windows.Count - 1
                Dim dv As DvWindowInfo = dw.Windows(N)
                If dv.ApplyToWindow(wn(N)) Then
                    IsChanged = True
                End If
            Next
            If xlApp.ActiveWindow.WindowNumber <> xlWindowNumber Then
                xlWindow.Activate()
            End If
            If selRange IsNot Nothing Then
                selRange.Select()
            End If
        Finally
            ' Unlike CopyWorkbookWindowSettings, events are set back to True unconditionally here.
            xlApp.ScreenUpdatingLogged("DvWindowLayout.LoadWindows", True)
            xlApp.EnableEvents = True
        End Try
        Return IsChanged
    End Function

    ''' <summary>
    ''' Nothing is recorded while window 1 is maximized, or when the Windows collection cannot be
    ''' read.
    ''' </summary>
    Friend Sub SaveWindows(wb As Xl.Workbook)
        ' Inscrit dans le cache l'état des fenêtres
        Try
            If wb.Windows(1).WindowState = Xl.XlWindowState.xlMaximized Then Return
        Catch ex As Exception
            ' L'erreur peut se produire lorsque la WorkbookAsDB est fermée
            ' et que le classeur n'a plus de fenêtres
            Return
        End Try
        Dim windows = GetWorkbookWindows(wb)
        ' The layout is filed under the active sheet of window 1, the same key LoadWindows uses
        ' when window 1 is active. Previous entries for that key are replaced.
        Dim sheet As Object = windows(0).ActiveSheet
        Dim dw As DvWindowLayout = WindowLayout(sheet)
        dw.Windows.Clear()
        For Each wn In windows
            dw.Windows.Add(New DvWindowInfo(wn))
        Next

    End Sub

    ''' <summary>
    ''' Layouts keyed by a deleted sheet are dropped. So is any layout whose first window showed a
    ''' deleted sheet, since the first entry defines the layout.
    ''' </summary>
    Friend Sub SheetDelete(wb As Xl.Workbook, names() As String)
        Dim hs As New HashSet(Of String)
        For Each nm As String In names
            hs.Add(nm)
            _WindowLayouts.Remove(nm)
        Next
        ' Keys are copied to a list because entries are removed from the dictionary inside the
        ' loop.
        For Each rg As String In _WindowLayouts.Keys.ToList()
            Dim windows As IList(Of DvWindowInfo) = _WindowLayouts(rg).Windows
            If windows.Count > 0 AndAlso hs.Contains(windows(0).SheetName) Then
                ' La 1ère page a été supprimée; toutes les fenêtres ont été supprimées
                _WindowLayouts.Remove(rg)
            Else
                ' Walks backwards down to index 1 so removals do not shift unvisited entries.
                ' Index 0 is handled by the whole-layout removal above.
                For N As Integer = windows.Count - 1 To 1 Step -1
                    If hs.Contains(windows(N).SheetName) Then
                        windows.RemoveAt(N)
                    End If
                Next
            End If
        Next
    End Sub


    ''' <summary>
    ''' Renames the sheet inside every cached window entry, then moves the layout keyed by oldName
    ''' to newName. If newName already has a layout, that layout is kept and the old one is
    ''' discarded.
    ''' </summary>
    Friend Sub SheetRename(wb As Xl.Workbook, oldName As String, newName As String)
        ' Sauvegarde des nouveaux noms des fenêtres modifiées ?

        For Each k As String In _WindowLayouts.Keys
            For Each w As DvWindowInfo In _WindowLayouts(k).Windows
                If w.SheetName = oldName Then
                    w.SheetName = newName
                End If
            Next
        Next
        If _WindowLayouts.ContainsKey(newName) Then
            _WindowLayouts.Remove(oldName)
        ElseIf _WindowLayouts.ContainsKey(oldName) Then
            _WindowLayouts(newName) = _WindowLayouts(oldName)
            _WindowLayouts.Remove(oldName)
        End If
    End Sub

    ''' <summary>
    ''' Iterates backwards so RemoveAt does not skip the element that moves into the freed index.
    ''' </summary>
    Private Shared Sub RemoveNotExistingSheets(wb As Xl.Workbook,
                                               windows As IList(Of DvWindowInfo))
        For N As Integer = windows.Count - 1 To 0 Step -1
            If Not ExcelFunctions.SheetExists(wb, windows(N).SheetName) Then
                windows.RemoveAt(N)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes one array per cached key into the data sheet, under the key built by GetDataKey.
    ''' Layouts with fewer than two windows are not written.
    ''' </summary>
    Friend Sub Save(wb As Xl.Workbook)
        If _WindowLayouts.Count = 0 Then Exit Sub

        WorkbookAsDB.InsertSheet(wb, DataSheetName)

        For Each windowRange As String In _WindowLayouts.Keys
            Dim windows As IList(Of DvWindowInfo) = _WindowLayouts(windowRange).Windows
            If windows.Count < 2 Then Continue For
            ' VB bounds are inclusive, so this allocates Count + 1 rows and 14 columns. Columns 0
            ' to 12 are filled, and N passes the number of filled rows to SaveArray.
            Dim data(windows.Count, 13) As Object
            Dim N As Integer = 0
            For Each dw As DvWindowInfo In windows
                data(N, 0) = dw.SheetName
                data(N, 1) = dw.WindowState
                data(N, 2) = dw.Left
                data(N, 3) = dw.Top
                data(N, 4) = dw.Width
                data(N, 5) = dw.Height
                data(N, 6) = dw.UsableWidth
                data(N, 7) = dw.UsableHeight
                data(N, 8) = dw.DisplayGridlines
                data(N, 9) = dw.DisplayHeadings
                data(N, 10) = dw.DisplayHorizontalScrollBar
                data(N, 11) = dw.DisplayVerticalScrollBar
                data(N, 12) = dw.DisplayWorkbookTabs
                N += 1
            Next
            WorkbookAsDB.SaveArray(wb, DataSheetName, GetDataKey(windowRange), data, N)
        Next
    End Sub

    ''' <summary>
    ''' IsLoaded is set before any early exit, so a missing data sheet or key is not looked up again
    ''' for this sheet.
    ''' </summary>
    Friend Sub LoadLayout(wb As Xl.Workbook, sheetName As String)
        Dim dw As DvWindowLayout = WindowLayout(sheetName)
        dw.IsLoaded = True
        If Not ExcelFunctions.SheetExists(wb, DataSheetName) Then Exit Sub
        ' The result is read 1-based, rows from 1 and columns 1 to 13. Column 0 written by Save is
        ' therefore read here as column 1, and so on.
        Dim l As Object(,) = WorkbookAsDB.LoadArray(wb, DataSheetName, GetDataKey(sheetName), 13)
        If l Is Nothing Then Exit Sub
        ' Cached entries are replaced only when stored data was found.
        dw.Windows.Clear()

        For N = 1 To l.GetUpperBound(0)
            Try
                ' Rows naming a sheet that no longer exists are skipped, and a row with a value
                ' that cannot be converted or overflows is dropped silently. The loaded list can
                ' therefore be shorter than what was saved.
                If Not ExcelFunctions.SheetExists(wb, CStr(l(N, 1))) Then Continue For
                Dim dv As New DvWindowInfo
                With dv
                    .SheetName = CStr(l(N, 1))
                    .SheetType = ExcelFunctions.GetSheetType(wb.Sheets(.SheetName))
                    .WindowState = CInt(l(N, 2))
                    .Left = CDbl(l(N, 3))
                    .Top = CDbl(l(N, 4))
                    .Width = CDbl(l(N, 5))
                    .Height = CDbl(l(N, 6))
                    .UsableWidth = CDbl(l(N, 7))
                    .UsableHeight = CDbl(l(N, 8))
                    .DisplayGridlines = GetBoolean(l(N, 9), True)
                    .DisplayHeadings = GetBoolean(l(N, 10), True)
                    .DisplayHorizontalScrollBar = GetBoolean(l(N, 11), True)
                    .DisplayVerticalScrollBar = GetBoolean(l(N, 12), True)
                    .DisplayWorkbookTabs = GetBoolean(l(N, 13), True)
                End With
                dw.Windows.Add(dv)
            Catch ex As InvalidCastException
            Catch ex As OverflowException
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Only a value whose runtime type is exactly Boolean is used. Text such as "TRUE", numbers or
    ''' empty cells give defValue, which is True for every caller here.
    ''' </summary>
    Private Shared Function GetBoolean(value As Object, defValue As Boolean) As Boolean
        If value Is Nothing Then Return defValue
        If value.GetType.ToString = "System.Boolean" Then
            Return CBool(value)
        End If
        Return defValue
    End Function

    ''' <summary>
    ''' Builds the storage key with invariant formatting; for example, "Sheet1" gives "Windows of
    ''' [sheet:Sheet1]".
    ''' </summary>
    Private Shared Function GetDataKey(name As String) As String
        Return String.Format(System.Globalization.CultureInfo.InvariantCulture, "Windows of [sheet:{0}]", name)
    End Function

    ''' <summary>
    ''' Orders windows by ascending WindowNumber, which defines the position-to-window matching used
    ''' throughout the class.
    ''' </summary>
    Private Class ExcelWindowComparer
        Inherits Comparer(Of Xl.Window)

        Public Overrides Function Compare(x As Xl.Window,
                                          y As Xl.Window) As Integer
            Return x.WindowNumber.CompareTo(y.WindowNumber)
        End Function
    End Class

End Class
End Namespace
