' Stands in for Excel's Workbooks, Workbook, Sheets, Worksheet, Chart, Windows, Window, Panes, Pane, Names and Name (Microsoft.Office.Interop.Excel), kept in memory.
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Excel

    Public Class Workbooks
        Implements IEnumerable
        Private ReadOnly _app As Application
        Friend ReadOnly List As New List(Of Workbook)
        Private _counter As Integer

        Friend Sub New(app As Application)
            _app = app
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return _app
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Workbook
            Get
                If TypeOf Index Is String Then
                    Dim wb = List.Find(Function(w) String.Equals(w.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If wb Is Nothing Then Throw New COMException("Subscript out of range", &H8002000B)
                    Return wb
                End If
                Dim i = CInt(Index)
                If i < 1 OrElse i > List.Count Then Throw New COMException("Subscript out of range", &H8002000B)
                Return List(i - 1)
            End Get
        End Property

        ''' <summary>A new workbook with one sheet, activated, as Excel makes it.</summary>
        Public Function Add(Optional Template As Object = Nothing) As Workbook
            _counter += 1
            Dim wb As New Workbook(_app, "Book" & _counter)
            ' A template path is refused here, whereas Excel opens the named template file as the
            ' new workbook; only the chart constant gives a chart sheet, and any other number
            ' gives one worksheet.
            If Given(Template) AndAlso TypeOf Template Is String Then Throw Fail("Excel cannot open the template '" & CStr(Template) & "' here (no file formats).")
            If Given(Template) AndAlso CInt(Template) = XlWBATemplate.xlWBATChart Then
                wb.AddSheet(New Chart(wb, "Chart1"), 0)
            Else
                wb.AddSheet(New Worksheet(wb, "Sheet1"), 0)
            End If
            List.Add(wb)
            wb.WindowList.Add(New Window(wb))
            _app.WindowList.Insert(0, wb.WindowList(0))
            Dim old = _app.ActiveWb
            If old IsNot Nothing Then _app.OnWorkbookDeactivate(old)
            _app.ActiveWb = wb
            _app.OnNewWorkbook(wb)
            _app.OnWorkbookActivate(wb)
            Return wb
        End Function

        ''' <summary>No file formats are read here: opening fails as Excel does for a file it cannot open.</summary>
        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing, Optional Format As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing, Optional IgnoreReadOnlyRecommended As Object = Nothing, Optional Origin As Object = Nothing, Optional Delimiter As Object = Nothing, Optional Editable As Object = Nothing, Optional Notify As Object = Nothing, Optional Converter As Object = Nothing, Optional AddToMru As Object = Nothing, Optional Local As Object = Nothing, Optional CorruptLoad As Object = Nothing) As Workbook
            If Not IO.File.Exists(Filename) Then Throw Fail("'" & Filename & "' could not be found.")
            Throw Fail("Excel cannot open the file '" & IO.Path.GetFileName(Filename) & "' (no file formats in this host).")
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToList().GetEnumerator()
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly _app As Application
        Private _name As String
        Private _path As String = ""
        Friend ReadOnly SheetList As New List(Of Object)
        Friend ReadOnly WindowList As New List(Of Window)
        Friend ReadOnly NameList As New List(Of Name)
        Friend ReadOnly CacheList As New List(Of PivotCache)
        Friend ActiveSh As Object
        Friend ListObjectCounter As Integer
        Friend PivotCounter As Integer

        Friend Sub New(app As Application, name As String)
            _app = app : _name = name
        End Sub

        Friend Sub AddSheet(sh As Object, index As Integer)
            SheetList.Insert(index, sh)
            If ActiveSh Is Nothing Then ActiveSh = sh
        End Sub

        Friend Function NextSheetName(prefix As String) As String
            Dim n = 1
            Do While SheetList.Any(Function(s) String.Equals(CStr(CallByName(s, "Name", CallType.Get)), prefix & n, StringComparison.OrdinalIgnoreCase))
                n += 1
            Loop
            Return prefix & n
        End Function

        Public ReadOnly Property Application As Application
            Get
                Return _app
            End Get
        End Property
        Public ReadOnly Property Parent As Object
            Get
                Return _app
            End Get
        End Property
        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property
        Public ReadOnly Property Path As String
            Get
                Return _path
            End Get
        End Property
        Public ReadOnly Property FullName As String
            Get
                Return If(_path = "", _name, IO.Path.Combine(_path, _name))
            End Get
        End Property
        Public Property Saved As Boolean = True
        Public ReadOnly Property [ReadOnly] As Boolean
        Public ReadOnly Property IsAddin As Boolean

        Public ReadOnly Property Sheets As Sheets
            Get
                Return New Sheets(Me, Function(s) True)
            End Get
        End Property
        Public ReadOnly Property Worksheets As Sheets
            Get
                Return New Sheets(Me, Function(s) TypeOf s Is Worksheet)
            End Get
        End Property
        Public ReadOnly Property Charts As Sheets
            Get
                Return New Sheets(Me, Function(s) TypeOf s Is Chart)
            End Get
        End Property
        Public ReadOnly Property Windows As Windows
            Get
                Return New Windows(_app, Function() WindowList)
            End Get
        End Property
        Public ReadOnly Property Names As Names
            Get
                Return New Names(Me, Nothing)
            End Get
        End Property
        Public ReadOnly Property ActiveSheet As Object
            Get
                Return ActiveSh
            End Get
        End Property
        Public ReadOnly Property IconSets As New IconSets()

        Public Function PivotCaches() As PivotCaches
            Return New PivotCaches(Me)
        End Function

        Public Function NewWindow() As Window
            Dim w As New Window(Me)
            ' As in Excel, the new window takes the state of the workbook's window (maximized windows stay maximized).
            If WindowList.Count > 0 Then w.SetState(WindowList(0).WindowState)
            WindowList.Add(w)
            _app.WindowList.Add(w)
            Return w
        End Function

        Public Sub Activate()
            If _app.ActiveWb Is Me Then Return
            Dim old = _app.ActiveWb
            If old IsNot Nothing Then _app.OnWorkbookDeactivate(old)
            _app.ActiveWb = Me
            If WindowList.Count > 0 Then _app.WindowList.Remove(WindowList(0)) : _app.WindowList.Insert(0, WindowList(0))
            _app.OnWorkbookActivate(Me)
        End Sub

        ''' <summary>Raises BeforeSave/AfterSave; nothing is written (no file formats here).</summary>
        Public Sub Save()
            If _app.OnWorkbookBeforeSave(Me, False) Then Return
            Saved = True
            _app.OnWorkbookAfterSave(Me, True)
        End Sub

        Public Sub SaveAs(Optional Filename As Object = Nothing, Optional FileFormat As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing, Optional ReadOnlyRecommended As Object = Nothing, Optional CreateBackup As Object = Nothing, Optional AccessMode As Object = Nothing, Optional ConflictResolution As Object = Nothing, Optional AddToMru As Object = Nothing, Optional TextCodepage As Object = Nothing, Optional TextVisualLayout As Object = Nothing, Optional Local As Object = Nothing)
            If _app.OnWorkbookBeforeSave(Me, False) Then Return
            ' Only Path, Name and the window captions change here. No file is written, and
            ' FileFormat, Password and the other arguments are ignored, whereas Excel writes the
            ' file to disk in the format asked for.
            If Given(Filename) Then
                Dim f = CStr(Filename)
                _path = If(IO.Path.GetDirectoryName(f), "")
                _name = IO.Path.GetFileName(f)
                For Each w In WindowList
                    w.Caption = Nothing
                Next
            End If
            Saved = True
            _app.OnWorkbookAfterSave(Me, True)
        End Sub

        ''' <summary>Raises BeforeClose (which may cancel), then removes the workbook and activates the next one.</summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing, Optional RouteWorkbook As Object = Nothing)
            If _app.OnWorkbookBeforeClose(Me) Then Return
            ' Filename and RouteWorkbook are ignored here. An omitted SaveChanges closes without
            ' asking, whereas Excel asks the user whether to save a workbook with unsaved changes.
            If Given(SaveChanges) AndAlso CBool(SaveChanges) Then Save()
            Dim wasActive = _app.ActiveWb Is Me
            If wasActive Then _app.OnWorkbookDeactivate(Me)
            _app.Workbooks.List.Remove(Me)
            For Each w In WindowList
                _app.WindowList.Remove(w)
            Next
            If wasActive Then
                _app.ActiveWb = Nothing
                If _app.WindowList.Count > 0 Then
                    _app.ActiveWb = _app.WindowList(0).Workbook
                    _app.OnWorkbookActivate(_app.ActiveWb)
                End If
            End If
            _app.ChangeCount += 1
        End Sub
    End Class

    Public Class Sheets
        Implements IEnumerable
        Private ReadOnly _wb As Workbook
        Private ReadOnly _filter As Func(Of Object, Boolean)

        Friend Sub New(wb As Workbook, filter As Func(Of Object, Boolean))
            _wb = wb : _filter = filter
        End Sub

        Private ReadOnly Property Items As List(Of Object)
            Get
                Return _wb.SheetList.Where(_filter).ToList()
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Return _wb.Application
            End Get
        End Property
        Public ReadOnly Property Parent As Object
            Get
                Return _wb
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                Dim l = Items
                If TypeOf Index Is String Then
                    For Each s In l
                        If String.Equals(CStr(CallByName(s, "Name", CallType.Get)), CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return s
                    Next
                    Throw New COMException("Subscript out of range", &H8002000B)
                End If
                Dim i = CInt(Index)
                If i < 1 OrElse i > l.Count Then Throw New COMException("Subscript out of range", &H8002000B)
                Return l(i - 1)
            End Get
        End Property

        ''' <summary>Adds Count worksheets (or a chart) before Before, after After, or before the active sheet; the last one becomes active.</summary>
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing, Optional Count As Object = Nothing, Optional Type As Object = Nothing) As Object
            Dim n = If(Given(Count), CInt(Count), 1)
            Dim index As Integer
            If Given(Before) Then
                index = _wb.SheetList.IndexOf(Before)
            ElseIf Given(After) Then
                index = _wb.SheetList.IndexOf(After) + 1
            Else
                index = Math.Max(0, _wb.SheetList.IndexOf(_wb.ActiveSh))
            End If
            If index < 0 Then Throw Fail()
            Dim sh As Object = Nothing
            For i = 1 To n
                If Given(Type) AndAlso CInt(Type) = XlSheetType.xlChart Then
                    sh = New Chart(_wb, _wb.NextSheetName("Chart"))
                Else
                    sh = New Worksheet(_wb, _wb.NextSheetName("Sheet"))
                End If
                _wb.SheetList.Insert(index, sh)
                index += 1
            Next
            Dim app = _wb.Application
            Dim old = _wb.ActiveSh
            If old IsNot Nothing AndAlso app.ActiveWb Is _wb Then app.OnSheetDeactivate(old)
            _wb.ActiveSh = sh
            app.OnWorkbookNewSheet(_wb, sh)
            If app.ActiveWb Is _wb Then app.OnSheetActivate(sh)
            Return sh
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Interface _Worksheet
        Sub Activate()
        Sub [Select](Optional Replace As Object = Nothing)
    End Interface

    ''' <summary>What Worksheet and Chart share as sheets of a workbook.</summary>
    Public MustInherit Class SheetBase
        Friend ReadOnly Book As Workbook
        Protected _name As String
        Protected _visible As XlSheetVisibility = XlSheetVisibility.xlSheetVisible
        Friend Deleted As Boolean

        Protected Sub New(wb As Workbook, name As String)
            Book = wb : _name = name
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return Book.Application
            End Get
        End Property
        Public ReadOnly Property Parent As Object
            Get
                Return Book
            End Get
        End Property
        Public ReadOnly Property Index As Integer
            Get
                Return Book.SheetList.IndexOf(Me) + 1
            End Get
        End Property

        ''' <summary>Names are unique in the workbook (case-insensitive), 1-31 characters, without : \ / ? * [ ].</summary>
        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                ' Unlike Excel, which rejects a sheet name that begins or ends with an apostrophe
                ' and the reserved name History, this check lets both through.
                If String.IsNullOrEmpty(value) OrElse value.Length > 31 OrElse value.IndexOfAny(":\/?*[]".ToCharArray()) >= 0 Then Throw Fail("You typed an invalid name for a sheet or chart.")
                For Each s As SheetBase In Book.SheetList
                    If s IsNot Me AndAlso String.Equals(s._name, value, StringComparison.OrdinalIgnoreCase) Then Throw Fail("That name is already taken. Try a different one.")
                Next
                _name = value
                Book.Application.ChangeCount += 1
            End Set
        End Property

        ''' <summary>The last visible sheet cannot be hidden.</summary>
        Public Property Visible As XlSheetVisibility
            Get
                Return _visible
            End Get
            Set(value As XlSheetVisibility)
                If value <> XlSheetVisibility.xlSheetVisible AndAlso _visible = XlSheetVisibility.xlSheetVisible AndAlso
                   Book.SheetList.Cast(Of SheetBase).Count(Function(s) s._visible = XlSheetVisibility.xlSheetVisible) <= 1 Then
                    Throw Fail("Unable to set the Visible property of the Worksheet class")
                End If
                _visible = value
                If value <> XlSheetVisibility.xlSheetVisible AndAlso Book.ActiveSh Is Me Then
                    Dim nxt = Book.SheetList.Cast(Of SheetBase).FirstOrDefault(Function(s) s._visible = XlSheetVisibility.xlSheetVisible)
                    If nxt IsNot Nothing Then nxt.Activate()
                End If
                Book.Application.ChangeCount += 1
            End Set
        End Property

        Public Sub Activate()
            If _visible <> XlSheetVisibility.xlSheetVisible Then Throw Fail("Activate method of Worksheet class failed")
            Dim app = Book.Application
            Book.Activate()
            If Book.ActiveSh Is Me Then Return
            Dim old = Book.ActiveSh
            If old IsNot Nothing Then app.OnSheetDeactivate(old)
            Book.ActiveSh = Me
            app.OnSheetActivate(Me)
        End Sub

        Public Sub [Select](Optional Replace As Object = Nothing)
            ' Replace is ignored, so sheets are never grouped. Excel, given Replace False, adds
            ' the sheet to the selected group instead of making it the only selected sheet.
            Activate()
        End Sub

        ''' <summary>The last visible sheet cannot be deleted; deleting the active sheet activates its neighbour.</summary>
        Public Sub Delete()
            Dim visible = Book.SheetList.Cast(Of SheetBase).Count(Function(s) s._visible = XlSheetVisibility.xlSheetVisible)
            ' Unlike Excel, which asks the user to confirm while alerts are displayed, the sheet
            ' is removed here without any prompt.
            If Book.SheetList.Count <= 1 OrElse (_visible = XlSheetVisibility.xlSheetVisible AndAlso visible <= 1) Then Throw Fail("Delete method of Worksheet class failed")
            Dim i = Book.SheetList.IndexOf(Me)
            Dim wasActive = Book.ActiveSh Is Me
            Book.SheetList.Remove(Me)
            Deleted = True
            Book.NameList.RemoveAll(Function(n) n.LocalTo Is Me)
            If wasActive Then
                Dim nxt = Book.SheetList.Cast(Of SheetBase).Skip(Math.Max(0, i - 1)).Concat(Book.SheetList.Cast(Of SheetBase)).First(Function(s) s._visible = XlSheetVisibility.xlSheetVisible)
                Book.ActiveSh = nxt
                If Book.Application.ActiveWb Is Book Then Book.Application.OnSheetActivate(nxt)
            End If
            Book.Application.ChangeCount += 1
        End Sub
    End Class

    Public Class Chart
        Inherits SheetBase
        Implements _Worksheet

        Friend Sub New(wb As Workbook, name As String)
            MyBase.New(wb, name)
        End Sub

        Public ReadOnly Property Type As Integer
            Get
                Return XlSheetType.xlChart
            End Get
        End Property

        Private Sub Activate1() Implements _Worksheet.Activate
            Activate()
        End Sub

        Private Sub Select1(Optional Replace As Object = Nothing) Implements _Worksheet.Select
            [Select](Replace)
        End Sub
    End Class

    Public Class Windows
        Implements IEnumerable
        Private ReadOnly _app As Application
        Private ReadOnly _list As Func(Of List(Of Window))

        Friend Sub New(app As Application, list As Func(Of List(Of Window)))
            _app = app : _list = list
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list().Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Window
            Get
                Dim l = _list()
                If TypeOf Index Is String Then
                    Dim w = l.Find(Function(x) String.Equals(CStr(x.Caption), CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If w Is Nothing Then Throw New COMException("Subscript out of range", &H8002000B)
                    Return w
                End If
                Dim i = CInt(Index)
                If i < 1 OrElse i > l.Count Then Throw New COMException("Subscript out of range", &H8002000B)
                Return l(i - 1)
            End Get
        End Property

        ''' <summary>Tiles the windows over the usable area.</summary>
        Public Function Arrange(Optional ArrangeStyle As XlArrangeStyle = XlArrangeStyle.xlArrangeStyleTiled, Optional ActiveWorkbook As Object = Nothing, Optional SyncHorizontal As Object = Nothing, Optional SyncVertical As Object = Nothing) As Object
            ' ArrangeStyle, ActiveWorkbook and the sync arguments are ignored. Every visible
            ' window gets an equal column of the full usable height, whereas Excel cascades,
            ' stacks or tiles by the style given.
            Dim l = _list().Where(Function(w) w.Visible).ToList()
            If l.Count = 0 Then Return True
            Dim windowWidth = _app.UsableWidth / l.Count
            For i = 0 To l.Count - 1
                l(i).WindowState = XlWindowState.xlNormal
                l(i).Left = i * windowWidth : l(i).Top = 0 : l(i).Width = windowWidth : l(i).Height = _app.UsableHeight
            Next
            Return True
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list().ToList().GetEnumerator()
        End Function
    End Class

    Public Class Window
        Friend ReadOnly Workbook As Workbook
        Private _state As XlWindowState = XlWindowState.xlMaximized
        Private _left, _top As Double
        Private _width As Double = 800, _height As Double = 500
        Private _caption As Object

        Friend Sub New(wb As Workbook)
            Workbook = wb
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return Workbook.Application
            End Get
        End Property
        Public ReadOnly Property Parent As Object
            Get
                Return Workbook
            End Get
        End Property
        Public ReadOnly Property WindowNumber As Integer
            Get
                Return Workbook.WindowList.IndexOf(Me) + 1
            End Get
        End Property
        Public ReadOnly Property Index As Integer
            Get
                Return Workbook.Application.WindowList.IndexOf(Me) + 1
            End Get
        End Property
        ''' <summary>The workbook name, with ":n" when the workbook has several windows.</summary>
        Public Property Caption As Object
            Get
                If _caption IsNot Nothing Then Return _caption
                Return Workbook.Name & If(Workbook.WindowList.Count > 1, ":" & WindowNumber, "")
            End Get
            Set(value As Object)
                _caption = value
            End Set
        End Property
        Public Property Visible As Boolean = True
        Public Property DisplayGridlines As Boolean = True
        Public Property DisplayHeadings As Boolean = True
        Public Property DisplayHorizontalScrollBar As Boolean = True
        Public Property DisplayVerticalScrollBar As Boolean = True
        Public Property DisplayWorkbookTabs As Boolean = True
        Public Property DisplayFormulas As Boolean
        Public Property FreezePanes As Boolean
        Public Property Split As Boolean
        Public Property SplitRow As Integer
        Public Property SplitColumn As Integer
        Public Property Zoom As Object = 100.0
        Public Property ScrollRow As Integer = 1
        Public Property ScrollColumn As Integer = 1
        Public Property TabRatio As Double = 0.6

        Public Property WindowState As XlWindowState
            Get
                Return _state
            End Get
            Set(value As XlWindowState)
                If value = _state Then Return
                _state = value : Resized()
            End Set
        End Property
        Public Property Left As Double
            Get
                Return _left
            End Get
            Set(value As Double)
                _left = value : Resized()
            End Set
        End Property
        Public Property Top As Double
            Get
                Return _top
            End Get
            Set(value As Double)
                _top = value : Resized()
            End Set
        End Property
        ''' <summary>A maximized or minimized window cannot be sized, as in Excel; a maximized one fills the usable area.</summary>
        Public Property Width As Double
            Get
                Return If(_state = XlWindowState.xlMaximized, Application.UsableWidth, _width)
            End Get
            Set(value As Double)
                If _state <> XlWindowState.xlNormal Then Throw Fail("Unable to set the Width property of the Window class")
                _width = value : Resized()
            End Set
        End Property
        Public Property Height As Double
            Get
                Return If(_state = XlWindowState.xlMaximized, Application.UsableHeight, _height)
            End Get
            Set(value As Double)
                If _state <> XlWindowState.xlNormal Then Throw Fail("Unable to set the Height property of the Window class")
                _height = value : Resized()
            End Set
        End Property

        Private Sub Resized()
            Workbook.Application.OnWindowResize(Me)
        End Sub

        Friend Sub SetState(state As XlWindowState)
            _state = state
        End Sub

        ''' <summary>For the host: its window got a new size.</summary>
        Friend Sub HostResize(w As Double, h As Double)
            _width = w : _height = h : Resized()
        End Sub

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return Workbook.ActiveSh
            End Get
        End Property
        Public ReadOnly Property ActiveCell As Range
            Get
                Return TryCast(Workbook.ActiveSh, Worksheet)?.ActCell
            End Get
        End Property
        Public ReadOnly Property Selection As Object
            Get
                Return TryCast(Workbook.ActiveSh, Worksheet)?.Sel
            End Get
        End Property
        Public ReadOnly Property VisibleRange As Range
            Get
                Dim ws = TryCast(Workbook.ActiveSh, Worksheet)
                If ws Is Nothing Then Return Nothing
                ' Rows are taken as 15 high and columns as 64 wide, and Zoom and the real row and
                ' column sizes are ignored; Excel's visible range follows them.
                Return New Range(ws, ScrollRow, ScrollColumn, ScrollRow + CInt(_height / 15) - 1, ScrollColumn + CInt(_width / 64) - 1)
            End Get
        End Property
        Public ReadOnly Property Panes As Panes
            Get
                Return New Panes(Me)
            End Get
        End Property

        Public Function Activate() As Object
            Dim app = Workbook.Application
            Dim old = app.ActiveWindow
            If old Is Me Then Return True
            Workbook.WindowList.Remove(Me) : Workbook.WindowList.Insert(0, Me)
            If app.ActiveWb Is Workbook Then
                If old IsNot Nothing Then app.OnWindowDeactivate(old)
                app.WindowList.Remove(Me) : app.WindowList.Insert(0, Me)
                app.OnWindowActivate(Me)
            Else
                Workbook.Activate()
            End If
            Return True
        End Function

        ''' <summary>Closing the last window of a workbook closes the workbook.</summary>
        Public Function Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing, Optional RouteWorkbook As Object = Nothing) As Boolean
            If Workbook.WindowList.Count <= 1 Then
                Workbook.Close(SaveChanges)
                Return Not Workbook.Application.Workbooks.List.Contains(Workbook)
            End If
            Workbook.WindowList.Remove(Me)
            Workbook.Application.WindowList.Remove(Me)
            Return True
        End Function

        ''' <summary>The screen pixel of a place on the sheet given, as Excel's window takes it, in the sheet's pixels: the host's sheet origin on screen plus the place.</summary>
        Public Function PointsToScreenPixelsX(Points As Integer) As Integer
            ' The Points argument is only offset here, with no zoom applied, whereas Excel scales
            ' by the window's zoom.
            Return Application.HostSheetOrigin().X + Points
        End Function

        Public Function PointsToScreenPixelsY(Points As Integer) As Integer
            Return Application.HostSheetOrigin().Y + Points
        End Function

        Public Function SmallScroll(Optional Down As Object = Nothing, Optional Up As Object = Nothing, Optional ToRight As Object = Nothing, Optional ToLeft As Object = Nothing) As Object
            ScrollRow = Math.Max(1, ScrollRow + If(Given(Down), CInt(Down), 0) - If(Given(Up), CInt(Up), 0))
            ScrollColumn = Math.Max(1, ScrollColumn + If(Given(ToRight), CInt(ToRight), 0) - If(Given(ToLeft), CInt(ToLeft), 0))
            Return True
        End Function
    End Class

    Public Class Panes
        Implements IEnumerable
        Private ReadOnly _w As Window

        Friend Sub New(w As Window)
            _w = w
        End Sub

        ''' <summary>Four panes when split or frozen in both directions, two in one, else one.</summary>
        Public ReadOnly Property Count As Integer
            Get
                If Not (_w.FreezePanes OrElse _w.Split) Then Return 1
                Return If(_w.SplitRow > 0, 2, 1) * If(_w.SplitColumn > 0, 2, 1)
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As Pane
            Get
                If Index < 1 OrElse Index > Count Then Throw New COMException("Subscript out of range", &H8002000B)
                Return New Pane(_w, Index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Enumerable.Range(1, Count).Select(Function(i) New Pane(_w, i)).GetEnumerator()
        End Function
    End Class

    Public Class Pane
        Private ReadOnly _w As Window
        Friend Sub New(w As Window, i As Integer)
            _w = w : Index = i
        End Sub
        Public ReadOnly Property Index As Integer
        ''' <summary>
        ''' These scroll positions are kept per Pane object and are never read back into the window.
        ''' A fresh Pane is made on each access, so a value set on one is lost, unlike Excel, where
        ''' a pane's scroll position persists and moves its view.
        ''' </summary>
        Public Property ScrollRow As Integer = 1
        Public Property ScrollColumn As Integer = 1
        Public ReadOnly Property VisibleRange As Range
            Get
                ' Every pane returns the whole window's range here, whereas in Excel each pane of
                ' a split or frozen window has its own visible range.
                Return _w.VisibleRange
            End Get
        End Property
        ''' <summary>A pane takes points (4/3 pixels each), unlike its window.</summary>
        Public Function PointsToScreenPixelsX(Points As Integer) As Integer
            Return _w.PointsToScreenPixelsX(CInt(Points * 96 / 72))
        End Function
        Public Function PointsToScreenPixelsY(Points As Integer) As Integer
            Return _w.PointsToScreenPixelsY(CInt(Points * 96 / 72))
        End Function
    End Class

    ''' <summary>The names of a workbook (LocalSheet Nothing) or of one sheet.</summary>
    Public Class Names
        Implements IEnumerable
        Private ReadOnly _wb As Workbook
        Private ReadOnly _sheet As Worksheet

        Friend Sub New(wb As Workbook, sheet As Worksheet)
            _wb = wb : _sheet = sheet
        End Sub

        Private ReadOnly Property Items As List(Of Name)
            Get
                Return If(_sheet Is Nothing, _wb.NameList.ToList(), _wb.NameList.Where(Function(n) n.LocalTo Is _sheet).ToList())
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Friend Function Find(text As String) As Name
            Dim l = Items
            Dim n = l.Find(Function(x) String.Equals(x.Name, text, StringComparison.OrdinalIgnoreCase))
            If n Is Nothing AndAlso _sheet IsNot Nothing Then n = l.Find(Function(x) String.Equals(x.BareName, text, StringComparison.OrdinalIgnoreCase))
            If n Is Nothing AndAlso _sheet Is Nothing Then n = l.Find(Function(x) x.LocalTo Is Nothing AndAlso String.Equals(x.BareName, text, StringComparison.OrdinalIgnoreCase))
            Return n
        End Function

        Default Public ReadOnly Property Item(Index As Object, Optional IndexLocal As Object = Nothing, Optional RefersTo As Object = Nothing) As Name
            Get
                Dim key = If(Given(Index), Index, IndexLocal)
                If TypeOf key Is String Then
                    Dim n = Find(CStr(key))
                    If n Is Nothing Then Throw Fail("Invalid name: " & CStr(key))
                    Return n
                End If
                If Given(RefersTo) Then
                    Dim n = Items.Find(Function(x) String.Equals(CStr(x.RefersTo), CStr(RefersTo), StringComparison.OrdinalIgnoreCase))
                    If n Is Nothing Then Throw Fail()
                    Return n
                End If
                Dim i = CInt(key)
                Dim l = Items
                If i < 1 OrElse i > l.Count Then Throw Fail()
                Return l(i - 1)
            End Get
        End Property

        ''' <summary>Adds or redefines a name; RefersTo is a Range or a formula ("=Sheet1!$A$1"). A name "Sheet1!X" is local to Sheet1.</summary>
        Public Function Add(Optional Name As Object = Nothing, Optional RefersTo As Object = Nothing, Optional Visible As Object = Nothing, Optional MacroType As Object = Nothing, Optional ShortcutKey As Object = Nothing, Optional Category As Object = Nothing, Optional NameLocal As Object = Nothing, Optional RefersToLocal As Object = Nothing, Optional CategoryLocal As Object = Nothing, Optional RefersToR1C1 As Object = Nothing, Optional RefersToR1C1Local As Object = Nothing) As Name
            Dim nm = CStr(If(Given(Name), Name, NameLocal))
            Dim local As Worksheet = _sheet
            Dim bang = nm.LastIndexOf("!"c)
            If bang > 0 Then
                local = TryCast(_wb.Sheets(nm.Substring(0, bang).Trim("'"c)), Worksheet)
                nm = nm.Substring(bang + 1)
            End If
            If nm = "" OrElse Char.IsDigit(nm(0)) OrElse nm.IndexOfAny(" !,;:()""'".ToCharArray()) >= 0 OrElse RefParser.IsCellRef(nm) Then Throw Fail("The name that you entered is not valid.")
            Dim ref = If(Given(RefersTo), RefersTo, If(Given(RefersToLocal), RefersToLocal, If(Given(RefersToR1C1), RefersToR1C1, RefersToR1C1Local)))
            Dim existing = _wb.NameList.Find(Function(x) x.LocalTo Is local AndAlso String.Equals(x.BareName, nm, StringComparison.OrdinalIgnoreCase))
            If existing Is Nothing Then
                existing = New Name(_wb, local, nm)
                _wb.NameList.Add(existing)
            End If
            existing.RefersTo = ref
            If Given(Visible) Then existing.Visible = CBool(Visible)
            Return existing
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class Name
        Private ReadOnly _wb As Workbook
        Friend LocalTo As Worksheet
        Friend BareName As String
        ''' <summary>A name refers to a range (kept up to date when cells shift) or to a formula text.</summary>
        Friend RefRange As Range
        Private _formula As String

        Friend Sub New(wb As Workbook, local As Worksheet, name As String)
            _wb = wb : LocalTo = local : BareName = name
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return _wb.Application
            End Get
        End Property
        Public ReadOnly Property Parent As Object
            Get
                Return If(CObj(LocalTo), _wb)
            End Get
        End Property
        Public Property Visible As Boolean = True

        Public Property Name As String
            Get
                Return If(LocalTo Is Nothing, BareName, RefParser.QuoteSheet(LocalTo.Name) & "!" & BareName)
            End Get
            Set(value As String)
                ' The new name is not checked, and any sheet part before ! is dropped, so the
                ' scope never changes. Excel rejects an invalid name here.
                Dim bang = value.LastIndexOf("!"c)
                BareName = If(bang >= 0, value.Substring(bang + 1), value)
            End Set
        End Property

        Public ReadOnly Property NameLocal As String
            Get
                Return Name
            End Get
        End Property

        Public Property RefersTo As Object
            Get
                If RefRange IsNot Nothing Then
                    If RefRange.Worksheet.Deleted Then Return "=#REF!"
                    Return "=" & RefParser.QuoteSheet(RefRange.Worksheet.Name) & "!" & RefRange.Address(True, True)
                End If
                Return _formula
            End Get
            Set(value As Object)
                RefRange = Nothing : _formula = Nothing
                If TypeOf value Is Range Then
                    RefRange = DirectCast(value, Range)
                    Return
                End If
                Dim s = CStr(value)
                If Not s.StartsWith("=") Then _formula = "=""" & s & """" : Return
                Try
                    Dim sheet = If(LocalTo, TryCast(_wb.ActiveSh, Worksheet))
                    If sheet IsNot Nothing Then RefRange = RefParser.Parse(sheet, s.Substring(1), False)
                Catch ex As COMException
                End Try
                If RefRange Is Nothing Then _formula = s
            End Set
        End Property

        Public Property RefersToLocal As Object
            Get
                Return RefersTo
            End Get
            Set(value As Object)
                RefersTo = value
            End Set
        End Property

        Public ReadOnly Property Value As String
            Get
                Return CStr(RefersTo)
            End Get
        End Property

        Public ReadOnly Property RefersToRange As Range
            Get
                If RefRange Is Nothing OrElse RefRange.Worksheet.Deleted Then Throw Fail()
                Return RefRange
            End Get
        End Property

        Public Sub Delete()
            _wb.NameList.Remove(Me)
        End Sub
    End Class

End Namespace
