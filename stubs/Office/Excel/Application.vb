' Stands in for Excel's Application, Workbooks, Workbook, Sheets, Worksheet, Chart, Windows, Window, Panes, Names and their events (Microsoft.Office.Interop.Excel), kept in memory.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Excel

    Public Delegate Sub AppEvents_NewWorkbookEventHandler(Wb As Workbook)
    Public Delegate Sub AppEvents_WorkbookOpenEventHandler(Wb As Workbook)
    Public Delegate Sub AppEvents_WorkbookActivateEventHandler(Wb As Workbook)
    Public Delegate Sub AppEvents_WorkbookDeactivateEventHandler(Wb As Workbook)
    Public Delegate Sub AppEvents_WorkbookBeforeSaveEventHandler(Wb As Workbook, SaveAsUI As Boolean, ByRef Cancel As Boolean)
    Public Delegate Sub AppEvents_WorkbookAfterSaveEventHandler(Wb As Workbook, Success As Boolean)
    Public Delegate Sub AppEvents_WorkbookBeforeCloseEventHandler(Wb As Workbook, ByRef Cancel As Boolean)
    Public Delegate Sub AppEvents_WorkbookNewSheetEventHandler(Wb As Workbook, Sh As Object)
    Public Delegate Sub AppEvents_WindowActivateEventHandler(Wb As Workbook, Wn As Window)
    Public Delegate Sub AppEvents_WindowDeactivateEventHandler(Wb As Workbook, Wn As Window)
    Public Delegate Sub AppEvents_WindowResizeEventHandler(Wb As Workbook, Wn As Window)
    Public Delegate Sub AppEvents_SheetActivateEventHandler(Sh As Object)
    Public Delegate Sub AppEvents_SheetDeactivateEventHandler(Sh As Object)
    Public Delegate Sub AppEvents_SheetChangeEventHandler(Sh As Object, Target As Range)
    Public Delegate Sub AppEvents_SheetSelectionChangeEventHandler(Sh As Object, Target As Range)
    Public Delegate Sub AppEvents_SheetBeforeDoubleClickEventHandler(Sh As Object, Target As Range, ByRef Cancel As Boolean)
    Public Delegate Sub AppEvents_SheetBeforeRightClickEventHandler(Sh As Object, Target As Range, ByRef Cancel As Boolean)
    Public Delegate Sub AppEvents_SheetPivotTableUpdateEventHandler(Sh As Object, Target As PivotTable)

    Friend Module Xl
        Friend Function Fail(Optional message As String = "Exception from HRESULT: 0x800A03EC") As COMException
            Return New COMException(message, &H800A03EC)
        End Function

        Friend Function Given(o As Object) As Boolean
            Return o IsNot Nothing AndAlso Not TypeOf o Is Global.System.Reflection.Missing
        End Function
    End Module

    Public Class Application
        Private _workbooks As Workbooks
        Private _commandBars As CommandBars
        Friend ReadOnly WindowList As New List(Of Window)
        Friend ActiveWb As Workbook
        Friend CutCopyRange As Range
        Friend ReadOnly AddIns As New COMAddIns()
        Friend ReadOnly RecentList As New RecentFiles()
        ''' <summary>For the host: the handle of its window, where the sheet's top left corner is on screen (as its grid shows the sheet) and a counter of changes to repaint after.</summary>
        Friend HostHwnd As Integer
        Friend HostSheetOrigin As Func(Of System.Drawing.Point) = Function() System.Drawing.Point.Empty
        Friend ChangeCount As Integer
        Friend Event HostInputNeeded As EventHandler

        Public Event NewWorkbook As AppEvents_NewWorkbookEventHandler
        Public Event WorkbookOpen As AppEvents_WorkbookOpenEventHandler
        Public Event WorkbookActivate As AppEvents_WorkbookActivateEventHandler
        Public Event WorkbookDeactivate As AppEvents_WorkbookDeactivateEventHandler
        Public Event WorkbookBeforeSave As AppEvents_WorkbookBeforeSaveEventHandler
        Public Event WorkbookAfterSave As AppEvents_WorkbookAfterSaveEventHandler
        Public Event WorkbookBeforeClose As AppEvents_WorkbookBeforeCloseEventHandler
        Public Event WorkbookNewSheet As AppEvents_WorkbookNewSheetEventHandler
        Public Event WindowActivate As AppEvents_WindowActivateEventHandler
        Public Event WindowDeactivate As AppEvents_WindowDeactivateEventHandler
        Public Event WindowResize As AppEvents_WindowResizeEventHandler
        Public Event SheetActivate As AppEvents_SheetActivateEventHandler
        Public Event SheetDeactivate As AppEvents_SheetDeactivateEventHandler
        Public Event SheetChange As AppEvents_SheetChangeEventHandler
        Public Event SheetSelectionChange As AppEvents_SheetSelectionChangeEventHandler
        Public Event SheetBeforeDoubleClick As AppEvents_SheetBeforeDoubleClickEventHandler
        Public Event SheetBeforeRightClick As AppEvents_SheetBeforeRightClickEventHandler
        Public Event SheetPivotTableUpdate As AppEvents_SheetPivotTableUpdateEventHandler

        Public Sub New()
            _workbooks = New Workbooks(Me)
            _commandBars = New CommandBars(BuiltInCommands())
        End Sub

#Region "Event raising (only while EnableEvents is True)"
        Friend Sub OnNewWorkbook(wb As Workbook)
            If EnableEvents Then RaiseEvent NewWorkbook(wb)
        End Sub
        Friend Sub OnWorkbookOpen(wb As Workbook)
            If EnableEvents Then RaiseEvent WorkbookOpen(wb)
        End Sub
        Friend Sub OnWorkbookActivate(wb As Workbook)
            ChangeCount += 1
            If EnableEvents Then RaiseEvent WorkbookActivate(wb)
            If EnableEvents AndAlso wb.Windows.Count > 0 Then RaiseEvent WindowActivate(wb, wb.Windows(1))
        End Sub
        Friend Sub OnWorkbookDeactivate(wb As Workbook)
            If EnableEvents AndAlso wb.Windows.Count > 0 Then RaiseEvent WindowDeactivate(wb, wb.Windows(1))
            If EnableEvents Then RaiseEvent WorkbookDeactivate(wb)
        End Sub
        Friend Function OnWorkbookBeforeSave(wb As Workbook, saveAsUI As Boolean) As Boolean
            Dim cancel As Boolean = False
            If EnableEvents Then RaiseEvent WorkbookBeforeSave(wb, saveAsUI, cancel)
            Return cancel
        End Function
        Friend Sub OnWorkbookAfterSave(wb As Workbook, success As Boolean)
            If EnableEvents Then RaiseEvent WorkbookAfterSave(wb, success)
        End Sub
        Friend Function OnWorkbookBeforeClose(wb As Workbook) As Boolean
            Dim cancel As Boolean = False
            If EnableEvents Then RaiseEvent WorkbookBeforeClose(wb, cancel)
            Return cancel
        End Function
        Friend Sub OnWorkbookNewSheet(wb As Workbook, sh As Object)
            If EnableEvents Then RaiseEvent WorkbookNewSheet(wb, sh)
        End Sub
        Friend Sub OnWindowResize(wn As Window)
            If EnableEvents Then RaiseEvent WindowResize(wn.Workbook, wn)
        End Sub
        Friend Sub OnWindowActivate(wn As Window)
            If EnableEvents Then RaiseEvent WindowActivate(wn.Workbook, wn)
        End Sub
        Friend Sub OnWindowDeactivate(wn As Window)
            If EnableEvents Then RaiseEvent WindowDeactivate(wn.Workbook, wn)
        End Sub
        Friend Sub OnSheetActivate(sh As Object)
            ChangeCount += 1
            If EnableEvents Then RaiseEvent SheetActivate(sh)
        End Sub
        Friend Sub OnSheetDeactivate(sh As Object)
            If EnableEvents Then RaiseEvent SheetDeactivate(sh)
        End Sub
        Friend Sub OnSheetChange(sh As Worksheet, target As Range)
            ChangeCount += 1
            If EnableEvents Then RaiseEvent SheetChange(sh, target)
        End Sub
        Friend Sub OnSheetSelectionChange(sh As Worksheet, target As Range)
            ChangeCount += 1
            If EnableEvents Then RaiseEvent SheetSelectionChange(sh, target)
        End Sub
        Friend Function OnSheetBeforeDoubleClick(sh As Worksheet, target As Range) As Boolean
            Dim cancel As Boolean = False
            If EnableEvents Then RaiseEvent SheetBeforeDoubleClick(sh, target, cancel)
            Return cancel
        End Function
        Friend Function OnSheetBeforeRightClick(sh As Worksheet, target As Range) As Boolean
            Dim cancel As Boolean = False
            If EnableEvents Then RaiseEvent SheetBeforeRightClick(sh, target, cancel)
            Return cancel
        End Function
        Friend Sub OnSheetPivotTableUpdate(sh As Worksheet, target As PivotTable)
            ChangeCount += 1
            If EnableEvents Then RaiseEvent SheetPivotTableUpdate(sh, target)
        End Sub
#End Region

#Region "Built-in commands run through CommandBars.FindControl(Id).Execute()"
        Private Function BuiltInCommands() As IDictionary(Of Integer, Action)
            Dim sel = Function() TryCast(Selection, Range)
            Dim d As New Dictionary(Of Integer, Action)
            ' Executing this control does nothing here, unlike Excel, where Execute carries out
            ' the built-in command.
            d(18) = Sub()
                    End Sub                                                      ' New (enabled: not in cell edit mode)
            d(873) = Sub() sel()?.ClearContents()                               ' Clear Contents
            d(3125) = Sub() sel()?.ClearContents()                              ' Clear Contents (cell menu)
            d(372) = Sub() sel()?.FillDown()                                    ' Fill Down
            d(867) = Sub() sel()?.FillUp()                                      ' Fill Up
            d(295) = Sub() sel()?.Insert(XlInsertShiftDirection.xlShiftDown)    ' Insert Cells/Rows
            d(7373) = Sub() sel()?.Insert(XlInsertShiftDirection.xlShiftDown)   ' Insert Copied Cells (shift down)
            d(12197) = Sub() sel()?.ExtendListObjectAbove()                     ' Resize the table above over the selection
            d(886) = Sub()
                         Dim r = sel() : If r IsNot Nothing Then r.EntireColumn.Hidden = True       ' Hide Columns
                     End Sub
            d(887) = Sub()
                         Dim r = sel() : If r IsNot Nothing Then r.EntireColumn.Hidden = False      ' Unhide Columns
                     End Sub
            d(5836) = Sub()                                                     ' Paste
                          Dim r = sel()
                          If r IsNot Nothing AndAlso CutCopyRange IsNot Nothing Then CutCopyRange.Copy(r)
                      End Sub
            For id = 16734 To 16748                                             ' PivotTable "Show Values As" buttons
                ' Each of these buttons does nothing when executed, unlike Excel.
                d(id) = Sub()
                        End Sub
            Next
            Return d
        End Function
#End Region

        Public Property EnableEvents As Boolean = True
        Public Property ScreenUpdating As Boolean = True
        Public Property DisplayAlerts As Boolean = True
        Public Property PrintCommunication As Boolean = True
        Public Property ShowWindowsInTaskbar As Boolean = True
        Public Property MoveAfterReturn As Boolean = True
        Public Property Cursor As XlMousePointer = XlMousePointer.xlDefault
        Public Property Interactive As Boolean = True
        Public Property Visible As Boolean = True
        Public Property Caption As String = "Excel"
        Public Property StatusBar As Object = False
        Public Property UsableHeight As Double = 600
        Public Property UsableWidth As Double = 1000

        Private _cutCopyMode As XlCutCopyMode
        Public Property CutCopyMode As XlCutCopyMode
            Get
                Return If(CutCopyRange Is Nothing, CType(0, XlCutCopyMode), _cutCopyMode)
            End Get
            Set(value As XlCutCopyMode)
                _cutCopyMode = value
                If value = 0 Then CutCopyRange = Nothing
            End Set
        End Property

        Public ReadOnly Property Name As String = "Microsoft Excel"
        Public ReadOnly Property Version As String = "16.0"
        ''' <summary>
        ''' This gives the folder the running program was loaded from, without its trailing
        ''' separator, not Excel's install folder.
        ''' </summary>
        Public ReadOnly Property Path As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(IO.Path.DirectorySeparatorChar)
        Public ReadOnly Property Application As Application
            Get
                Return Me
            End Get
        End Property
        Public ReadOnly Property Workbooks As Workbooks
            Get
                Return _workbooks
            End Get
        End Property
        Public ReadOnly Property CommandBars As CommandBars
            Get
                Return _commandBars
            End Get
        End Property
        Public ReadOnly Property COMAddIns As COMAddIns
            Get
                Return AddIns
            End Get
        End Property
        Public ReadOnly Property LanguageSettings As New LanguageSettings()
        Public ReadOnly Property WorksheetFunction As New WorksheetFunction()
        Public ReadOnly Property RecentFiles As RecentFiles
            Get
                Return RecentList
            End Get
        End Property
        Public ReadOnly Property Hwnd As Integer
            Get
                Return HostHwnd
            End Get
        End Property

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return ActiveWb
            End Get
        End Property
        Public ReadOnly Property ActiveSheet As Object
            Get
                Return ActiveWb?.ActiveSheet
            End Get
        End Property
        Public ReadOnly Property ActiveWindow As Window
            Get
                If ActiveWb Is Nothing OrElse ActiveWb.WindowList.Count = 0 Then Return Nothing
                Return ActiveWb.WindowList(0)
            End Get
        End Property
        Public ReadOnly Property ActiveCell As Range
            Get
                Dim ws = TryCast(ActiveSheet, Worksheet)
                Return ws?.ActCell
            End Get
        End Property
        Public ReadOnly Property Selection As Object
            Get
                Dim ws = TryCast(ActiveSheet, Worksheet)
                Return ws?.Sel
            End Get
        End Property
        Public ReadOnly Property Sheets As Sheets
            Get
                Return ActiveWb?.Sheets
            End Get
        End Property
        Public ReadOnly Property Worksheets As Sheets
            Get
                Return ActiveWb?.Worksheets
            End Get
        End Property
        Public ReadOnly Property Windows As Windows
            Get
                Return New Windows(Me, Function() WindowList)
            End Get
        End Property

        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                Dim ws = TryCast(ActiveSheet, Worksheet)
                If ws Is Nothing Then
                    If TypeOf Cell1 Is Range Then ws = DirectCast(Cell1, Range).Worksheet Else Throw Fail()
                End If
                Return ws.Range(Cell1, Cell2)
            End Get
        End Property

        Public Function Intersect(Arg1 As Range, Arg2 As Range, ParamArray Args() As Object) As Range
            Dim r = XlIntersect(Arg1, Arg2)
            For Each a In Args
                If r Is Nothing Then Exit For
                If Given(a) Then r = XlIntersect(r, DirectCast(a, Range))
            Next
            Return r
        End Function

        Public Function Union(Arg1 As Range, Arg2 As Range, ParamArray Args() As Object) As Range
            Dim r = XlUnion(Arg1, Arg2)
            For Each a In Args
                If Given(a) Then r = XlUnion(r, DirectCast(a, Range))
            Next
            Return r
        End Function

        Public Sub [Goto](Optional Reference As Object = Nothing, Optional Scroll As Object = Nothing)
            ' Scroll is ignored, unlike Excel, where True scrolls the window so the range sits at
            ' its top left.
            Dim r As Range = If(TypeOf Reference Is String, Range(Reference), TryCast(Reference, Range))
            If r Is Nothing Then Throw Fail()
            r.Worksheet.Activate()
            r.Select()
        End Sub

        ''' <summary>There is no VBA here: running a macro fails as Excel does for a macro it cannot find.</summary>
        Public Function Run(Macro As Object, ParamArray Args() As Object) As Object
            Throw Fail("Cannot run the macro '" & CStr(Macro) & "'. The macro may not be available in this workbook or all macros may be disabled.")
        End Function

        ''' <summary>
        ''' This does nothing here, unlike Excel, which reverses the user's last action.
        ''' </summary>
        Public Sub Undo()
        End Sub

        ''' <summary>
        ''' This does nothing here, unlike Excel, which recalculates the formulas of the open
        ''' workbooks.
        ''' </summary>
        Public Sub Calculate()
        End Sub

        ''' <summary>Asks the user; Type 8 gives a Range from the typed address; Cancel gives False, as Excel does.</summary>
        Public Function InputBox(Prompt As String, Optional Title As Object = Nothing, Optional [Default] As Object = Nothing, Optional Left As Object = Nothing, Optional Top As Object = Nothing, Optional HelpFile As Object = Nothing, Optional HelpContextID As Object = Nothing, Optional Type As Object = Nothing) As Object
            Dim s = Microsoft.VisualBasic.Interaction.InputBox(Prompt, If(Given(Title), CStr(Title), "Input"), If(Given([Default]), CStr([Default]), ""))
            ' Interaction.InputBox returns an empty string both for Cancel and for OK on an empty
            ' box, so both give False here, while Excel returns False only on Cancel.
            If s = "" Then Return False
            If Given(Type) AndAlso (CInt(Type) And 8) <> 0 Then Return Range(s.TrimStart("="c))
            ' Text that is not a number makes CDbl throw here, unlike Excel, which reports the
            ' invalid number and asks again.
            If Given(Type) AndAlso (CInt(Type) And 1) <> 0 Then Return CDbl(s)
            Return s
        End Function

        Public ReadOnly Property International(Optional Index As Object = Nothing) As Object
            Get
                Dim c = Globalization.CultureInfo.CurrentCulture
                Select Case CInt(Index)
                    Case XlApplicationInternational.xlDecimalSeparator : Return c.NumberFormat.NumberDecimalSeparator
                    Case XlApplicationInternational.xlThousandsSeparator : Return c.NumberFormat.NumberGroupSeparator
                    Case XlApplicationInternational.xlListSeparator : Return c.TextInfo.ListSeparator
                    Case XlApplicationInternational.xlColumnSeparator : Return If(c.NumberFormat.NumberDecimalSeparator = ",", "\", ",")
                    Case XlApplicationInternational.xlRowSeparator : Return ";"
                End Select
                ' Only the five indexes above are answered. Any other index gives Nothing, and so
                ' does an omitted one, since CInt(Nothing) is 0. Excel answers each
                ' XlApplicationInternational index.
                Return Nothing
            End Get
        End Property

        ''' <summary>Application.Match: as WorksheetFunction.Match, but where nothing matches it returns the #N/A error value (as an Int32, the way COM hands it to .NET) instead of failing.</summary>
        Public Function Match(Arg1 As Object, Arg2 As Object, Optional Arg3 As Object = Nothing) As Object
            Try
                Return WorksheetFunction.Match(Arg1, Arg2, Arg3)
            Catch ex As COMException
                Return -2146826246 ' CVErr(xlErrNA)
            End Try
        End Function

        Public Sub Quit()
            For Each wb In Workbooks.List.ToList()
                ' Each workbook is closed with SaveChanges False, so unsaved changes are dropped
                ' without the save prompt that Excel shows on Quit.
                wb.Close(False)
            Next
        End Sub
    End Class

    Public Class WorksheetFunction
        Private Shared Iterator Function Values(arg As Object) As IEnumerable(Of Object)
            If TypeOf arg Is Range Then
                For Each c As Range In DirectCast(arg, Range).CellList()
                    Yield c.CellValue()
                Next
            ElseIf TypeOf arg Is Array Then
                For Each v In DirectCast(arg, Array)
                    Yield v
                Next
            Else
                Yield arg
            End If
        End Function

        Private Shared Function Matches(v As Object, criteria As Object) As Boolean
            Dim s As String = If(criteria Is Nothing, "", CStr(criteria))
            Dim op As String = "="
            For Each o In {"<>", ">=", "<=", "=", ">", "<"}
                If s.StartsWith(o) AndAlso TypeOf criteria Is String Then op = o : s = s.Substring(o.Length) : Exit For
            Next
            Dim valueNumber, criterionNumber As Double
            Dim cmp As Integer
            If Double.TryParse(CStr(If(v, "")), valueNumber) AndAlso Double.TryParse(s, criterionNumber) Then
                cmp = valueNumber.CompareTo(criterionNumber)
            ElseIf op = "=" AndAlso (s.Contains("*") OrElse s.Contains("?")) Then
                ' VB's Like also treats # as any digit and [...] as a character list, and has no ~
                ' escape, so such criteria match otherwise than in Excel's COUNTIF and MATCH.
                Return CStr(If(v, "")) Like s
            Else
                cmp = String.Compare(CStr(If(v, "")), s, StringComparison.OrdinalIgnoreCase)
            End If
            Select Case op
                Case "<>" : Return cmp <> 0
                Case ">=" : Return cmp >= 0
                Case "<=" : Return cmp <= 0
                Case ">" : Return cmp > 0
                Case "<" : Return cmp < 0
            End Select
            Return cmp = 0
        End Function

        Public Function CountIf(Arg1 As Range, Arg2 As Object) As Double
            Return Values(Arg1).Count(Function(v) Matches(v, Arg2))
        End Function

        Public Function CountA(Arg1 As Object, ParamArray Args() As Object) As Double
            Dim n As Double = Values(Arg1).Count(Function(v) v IsNot Nothing AndAlso Not (TypeOf v Is String AndAlso CStr(v) = ""))
            For Each a In Args
                If Given(a) Then n += CountA(a)
            Next
            Return n
        End Function

        ''' <summary>A 1-based column array of a 1-D array (or the transposed 2-D array).</summary>
        Public Function Transpose(Arg1 As Object) As Object
            If TypeOf Arg1 Is Range Then Arg1 = DirectCast(Arg1, Range).Value
            Dim a = TryCast(Arg1, Array)
            If a Is Nothing Then Return Arg1
            If a.Rank = 1 Then
                Dim r = Array.CreateInstance(GetType(Object), {a.Length, 1}, {1, 1})
                Dim i = 1
                For Each v In a
                    r.SetValue(v, i, 1) : i += 1
                Next
                Return r
            End If
            Dim t = Array.CreateInstance(GetType(Object), {a.GetLength(1), a.GetLength(0)}, {1, 1})
            For i = 0 To a.GetLength(0) - 1
                For j = 0 To a.GetLength(1) - 1
                    t.SetValue(a.GetValue(i + a.GetLowerBound(0), j + a.GetLowerBound(1)), j + 1, i + 1)
                Next
            Next
            Return t
        End Function

        Public Function Text(Arg1 As Object, Arg2 As String) As String
            Return CellFormat.Format(If(TypeOf Arg1 Is Range, DirectCast(Arg1, Range).CellValue(), Arg1), Arg2)
        End Function

        Public Function Match(Arg1 As Object, Arg2 As Object, Optional Arg3 As Object = Nothing) As Double
            ' Arg3 is ignored, so matching is always exact, with * and ? wildcards for text.
            ' Excel's default match type 1 instead finds the largest value not above the lookup
            ' value in sorted data.
            Dim target = If(TypeOf Arg1 Is String, "=" & CStr(Arg1), Arg1)
            ' In a range only the cells that hold something can match, the first in row order: a whole column is not
            ' walked cell by cell.
            Dim r = TryCast(Arg2, Range)
            If r IsNot Nothing AndAlso r.Parts.Length = 1 Then
                Dim a = r.Parts(0)
                Dim keys = r.Sheet.UsedKeys(a)
                keys.Sort()
                For Each k In keys
                    Dim row, col As Integer
                    Worksheet.RC(k, row, col)
                    Dim v = r.Sheet.GetValue(row, col)
                    If v IsNot Nothing AndAlso Matches(v, target) Then Return (row - a.R1) * a.Cols + col - a.C1 + 1
                Next
            Else
                Dim i As Integer = 0
                For Each v In Values(Arg2)
                    i += 1
                    If v IsNot Nothing AndAlso Matches(v, target) Then Return i
                Next
            End If
            Throw New COMException("Unable to get the Match property of the WorksheetFunction class", &H800A03EC)
        End Function
    End Class

    Public Class RecentFiles
        Implements IEnumerable
        Friend ReadOnly Items As New List(Of RecentFile)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As RecentFile
            Get
                Return Items(Index - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class RecentFile
        Public Property Name As String
        Public ReadOnly Property Path As String
            Get
                Return Name
            End Get
        End Property
    End Class

End Namespace
