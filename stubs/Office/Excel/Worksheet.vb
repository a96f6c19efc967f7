' Stands in for Excel's Worksheet (Microsoft.Office.Interop.Excel): the cell store, row/column settings and what lives on a sheet.
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Excel

    Friend Structure Area
        Friend R1, C1, R2, C2 As Integer
        Friend Sub New(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            Me.R1 = Math.Min(r1, r2) : Me.R2 = Math.Max(r1, r2) : Me.C1 = Math.Min(c1, c2) : Me.C2 = Math.Max(c1, c2)
        End Sub
        Friend ReadOnly Property Rows As Integer
            Get
                Return R2 - R1 + 1
            End Get
        End Property
        Friend ReadOnly Property Cols As Integer
            Get
                Return C2 - C1 + 1
            End Get
        End Property
        Friend Function Contains(r As Integer, c As Integer) As Boolean
            Return r >= R1 AndAlso r <= R2 AndAlso c >= C1 AndAlso c <= C2
        End Function
        Friend Function Contains(b As Area) As Boolean
            Return b.R1 >= R1 AndAlso b.R2 <= R2 AndAlso b.C1 >= C1 AndAlso b.C2 <= C2
        End Function
        Friend Function Overlaps(b As Area) As Boolean
            Return b.R1 <= R2 AndAlso b.R2 >= R1 AndAlso b.C1 <= C2 AndAlso b.C2 >= C1
        End Function
        Friend Function IntersectWith(b As Area) As Area
            Return New Area(Math.Max(R1, b.R1), Math.Max(C1, b.C1), Math.Min(R2, b.R2), Math.Min(C2, b.C2))
        End Function
        Friend ReadOnly Property IsEntireRows As Boolean
            Get
                Return C1 = 1 AndAlso C2 = Worksheet.MaxCol
            End Get
        End Property
        Friend ReadOnly Property IsEntireColumns As Boolean
            Get
                Return R1 = 1 AndAlso R2 = Worksheet.MaxRow
            End Get
        End Property
    End Structure

    Friend Class CellData
        Friend Value As Object
        Friend Formula As String
        Friend Fmt As Dictionary(Of String, Object)
        Friend Comment As Comment
        Friend Function Clone() As CellData
            Dim c = DirectCast(MemberwiseClone(), CellData)
            If Fmt IsNot Nothing Then c.Fmt = New Dictionary(Of String, Object)(Fmt)
            Return c
        End Function
    End Class

    Friend Class LineInfo
        Friend Hidden As Boolean
        Friend Size As Double = -1
        Friend Fmt As New Dictionary(Of String, Object)
    End Class

    ''' <summary>A formatting object (Font, Interior, Validation ...) kept for one area of a sheet.</summary>
    Friend Class BagEntry
        Friend Kind As String
        Friend Area As Area
        Friend Bag As Object
    End Class

    Public Class Worksheet
        Inherits SheetBase
        Implements _Worksheet

        Friend Const MaxRow As Integer = 1048576
        Friend Const MaxCol As Integer = 16384
        ''' <summary>
        ''' Fixed defaults in this stub. In Excel, the standard column width and row height follow
        ''' the font of the workbook's Normal style, so other fonts give other values.
        ''' </summary>
        Friend Const DefaultWidth As Double = 8.43
        Friend Const DefaultHeight As Double = 15

        Friend ReadOnly Store As New Dictionary(Of Long, CellData)
        Friend ReadOnly RowInfo As New Dictionary(Of Integer, LineInfo)
        Friend ReadOnly ColInfo As New Dictionary(Of Integer, LineInfo)
        Friend ReadOnly Bags As New List(Of BagEntry)
        Friend ReadOnly Conditions As New List(Of FormatConditionBase)
        Friend ReadOnly Tables As New List(Of ListObject)
        Friend ReadOnly Pivots As New List(Of PivotTable)
        Friend SheetFilter As AutoFilter
        Friend Sel As Range
        Friend ActCell As Range
        Private _sort As Sort
        Private ReadOnly _pageSetup As New PageSetup()

        Friend Sub New(wb As Workbook, name As String)
            MyBase.New(wb, name)
            Sel = New Range(Me, 1, 1, 1, 1)
            ActCell = Sel
        End Sub

        Friend Shared Function Key(r As Integer, c As Integer) As Long
            Return CLng(r) * (MaxCol + 1) + c
        End Function

        Friend Shared Sub RC(k As Long, ByRef r As Integer, ByRef c As Integer)
            r = CInt(k \ (MaxCol + 1)) : c = CInt(k Mod (MaxCol + 1))
        End Sub

#Region "Cell store"
        Friend Function GetCell(r As Integer, c As Integer) As CellData
            Dim d As CellData = Nothing
            Store.TryGetValue(Key(r, c), d)
            Return d
        End Function

        Friend Function CellFor(r As Integer, c As Integer) As CellData
            Dim k = Key(r, c)
            Dim d As CellData = Nothing
            If Not Store.TryGetValue(k, d) Then d = New CellData() : Store(k) = d
            Return d
        End Function

        Friend Function HasContent(r As Integer, c As Integer) As Boolean
            Dim d = GetCell(r, c)
            Return d IsNot Nothing AndAlso (d.Value IsNot Nothing OrElse d.Formula IsNot Nothing)
        End Function

        Friend Function GetValue(r As Integer, c As Integer) As Object
            Return GetCell(r, c)?.Value
        End Function

        ''' <summary>Stores a value as Excel does: numbers become Double, "" and Nothing empty the cell, "=..." is a formula, "'..." is text, numeric text becomes a number unless the cell is formatted as text.</summary>
        Friend Sub SetCellValue(r As Integer, c As Integer, v As Object)
            If TypeOf v Is ErrorWrapper Then v = DirectCast(v, ErrorWrapper).ErrorCode
            If TypeOf v Is DBNull Then v = Nothing
            Dim d As CellData = GetCell(r, c)
            If v Is Nothing OrElse (TypeOf v Is String AndAlso CStr(v) = "") Then
                If d IsNot Nothing Then
                    d.Value = Nothing : d.Formula = Nothing
                    If d.Fmt Is Nothing AndAlso d.Comment Is Nothing Then Store.Remove(Key(r, c))
                End If
                Return
            End If
            d = CellFor(r, c)
            d.Formula = Nothing
            If TypeOf v Is String Then
                Dim s = CStr(v)
                If s.Length > 1 AndAlso s(0) = "="c Then
                    d.Formula = s : d.Value = CellFormat.ConstantOf(s) : Return
                End If
                ' A leading apostrophe is Excel's text prefix: the rest is kept as text.
                If s(0) = "'"c Then d.Value = s.Substring(1) : Return
                Dim n As Double
                If CStr(GetFmt(r, c, "NumberFormat")) <> "@" AndAlso s.Trim() = s AndAlso s.Length < 20 AndAlso
                   Double.TryParse(s, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, n) Then
                    d.Value = n : Return
                End If
                d.Value = s : Return
            End If
            Select Case System.Type.GetTypeCode(v.GetType())
                Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32,
                     TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double
                    d.Value = CDbl(v)
                Case TypeCode.Decimal, TypeCode.Boolean, TypeCode.DateTime
                    d.Value = v
                Case TypeCode.Char
                    d.Value = CStr(v)
                Case Else
                    If TypeOf v Is TimeSpan Then
                        d.Value = DirectCast(v, TimeSpan).TotalDays
                    ElseIf TypeOf v Is DateTimeOffset Then
                        d.Value = DirectCast(v, DateTimeOffset).DateTime
                    Else
                        d.Value = v.ToString()
                    End If
            End Select
        End Sub

        Friend Function GetFmt(r As Integer, c As Integer, name As String) As Object
            Dim d = GetCell(r, c)
            Dim v As Object = Nothing
            If d IsNot Nothing AndAlso d.Fmt IsNot Nothing AndAlso d.Fmt.TryGetValue(name, v) Then Return v
            Dim li As LineInfo = Nothing
            If RowInfo.TryGetValue(r, li) AndAlso li.Fmt.TryGetValue(name, v) Then Return v
            If ColInfo.TryGetValue(c, li) AndAlso li.Fmt.TryGetValue(name, v) Then Return v
            Return Nothing
        End Function

        ''' <summary>Whole rows or columns keep the setting on the row/column; other areas on each cell.</summary>
        Friend Sub SetFmt(a As Area, name As String, value As Object)
            If a.IsEntireColumns Then
                For c = a.C1 To a.C2
                    Line(ColInfo, c).Fmt(name) = value
                Next
                For Each d In Store
                    Dim r, c As Integer
                    RC(d.Key, r, c)
                    If c >= a.C1 AndAlso c <= a.C2 Then d.Value.Fmt?.Remove(name)
                Next
            ElseIf a.IsEntireRows Then
                For r = a.R1 To a.R2
                    Line(RowInfo, r).Fmt(name) = value
                Next
                For Each d In Store
                    Dim r, c As Integer
                    RC(d.Key, r, c)
                    If r >= a.R1 AndAlso r <= a.R2 Then d.Value.Fmt?.Remove(name)
                Next
            Else
                For r = a.R1 To a.R2
                    For c = a.C1 To a.C2
                        Dim d = CellFor(r, c)
                        If d.Fmt Is Nothing Then d.Fmt = New Dictionary(Of String, Object)
                        d.Fmt(name) = value
                    Next
                Next
            End If
        End Sub

        Friend Shared Function Line(d As Dictionary(Of Integer, LineInfo), i As Integer) As LineInfo
            Dim li As LineInfo = Nothing
            If Not d.TryGetValue(i, li) Then li = New LineInfo() : d(i) = li
            Return li
        End Function

        Friend Function RowHidden(r As Integer) As Boolean
            Dim li As LineInfo = Nothing
            Return RowInfo.TryGetValue(r, li) AndAlso li.Hidden
        End Function

        Friend Function ColHidden(c As Integer) As Boolean
            Dim li As LineInfo = Nothing
            Return ColInfo.TryGetValue(c, li) AndAlso li.Hidden
        End Function

        Friend Function ColWidth(c As Integer) As Double
            Dim li As LineInfo = Nothing
            If ColInfo.TryGetValue(c, li) AndAlso li.Size >= 0 Then Return li.Size
            Return DefaultWidth
        End Function

        Friend Function RowHeightOf(r As Integer) As Double
            Dim li As LineInfo = Nothing
            If RowInfo.TryGetValue(r, li) AndAlso li.Size >= 0 Then Return li.Size
            Return DefaultHeight
        End Function

        ''' <summary>Cells in an area, in row order, that hold something.</summary>
        Friend Function UsedKeys(a As Area) As List(Of Long)
            Dim l As New List(Of Long)
            If CLng(a.Rows) * a.Cols <= Store.Count * 4L Then
                For r = a.R1 To a.R2
                    For c = a.C1 To a.C2
                        If Store.ContainsKey(Key(r, c)) Then l.Add(Key(r, c))
                    Next
                Next
            Else
                For Each k In Store.Keys
                    Dim r, c As Integer
                    RC(k, r, c)
                    If a.Contains(r, c) Then l.Add(k)
                Next
                l.Sort()
            End If
            Return l
        End Function

        ''' <summary>Shifts cells (and tables, names, selections, settings) when rows/columns are inserted (n &gt; 0) or deleted (n &lt; 0) at index 'at' inside the band lo..hi of the other direction.</summary>
        Friend Sub Shift(byRows As Boolean, at As Integer, n As Integer, lo As Integer, hi As Integer)
            Dim moved As New Dictionary(Of Long, CellData)
            For Each kv In Store
                Dim r, c As Integer
                RC(kv.Key, r, c)
                Dim pos = If(byRows, r, c), band = If(byRows, c, r)
                If band < lo OrElse band > hi OrElse pos < at Then moved(kv.Key) = kv.Value : Continue For
                If n < 0 AndAlso pos < at - n Then Continue For
                pos += n
                If pos > If(byRows, MaxRow, MaxCol) Then Continue For
                moved(If(byRows, Key(pos, c), Key(r, pos))) = kv.Value
            Next
            Store.Clear()
            For Each kv In moved
                Store(kv.Key) = kv.Value
            Next
            Dim whole = lo = 1 AndAlso hi = If(byRows, MaxCol, MaxRow)
            If whole Then
                Dim info = If(byRows, RowInfo, ColInfo)
                Dim copy = info.ToList()
                info.Clear()
                For Each kv In copy
                    If kv.Key < at Then
                        info(kv.Key) = kv.Value
                    ElseIf n > 0 OrElse kv.Key >= at - n Then
                        info(kv.Key + n) = kv.Value
                    End If
                Next
            End If
            Dim adjust = Function(a As Area, ByRef gone As Boolean) As Area
                             gone = False
                             Dim p1 = If(byRows, a.R1, a.C1), p2 = If(byRows, a.R2, a.C2)
                             Dim b1 = If(byRows, a.C1, a.R1), b2 = If(byRows, a.C2, a.R2)
                             If b2 < lo OrElse b1 > hi Then Return a
                             If n > 0 Then
                                 If p1 >= at Then p1 += n
                                 If p2 >= at Then p2 += n
                             Else
                                 Dim delFirst = at, delLast = at - n - 1
                                 If p1 >= delFirst AndAlso p2 <= delLast Then gone = True : Return a
                                 Dim cut = Function(p As Integer) If(p > delLast, p + n, If(p >= delFirst, delFirst, p))
                                 Dim newP2 = If(p2 > delLast, p2 + n, If(p2 >= delFirst, delFirst - 1, p2))
                                 p1 = cut(p1) : p2 = newP2
                             End If
                             Dim lim = If(byRows, MaxRow, MaxCol)
                             p1 = Math.Min(p1, lim) : p2 = Math.Min(p2, lim)
                             Return If(byRows, New Area(p1, a.C1, p2, a.C2), New Area(a.R1, p1, a.R2, p2))
                         End Function
            Dim removed As Boolean
            For Each t In Tables.ToList()
                Dim newArea = adjust(t.Area, removed)
                If removed Then Tables.Remove(t) Else t.Area = newArea
            Next
            For Each nm In Book.NameList.ToList()
                If nm.RefRange IsNot Nothing AndAlso nm.RefRange.Worksheet Is Me Then
                    Dim parts As New List(Of Area)
                    For Each a In nm.RefRange.Parts
                        Dim newArea = adjust(a, removed)
                        If Not removed Then parts.Add(newArea)
                    Next
                    nm.RefRange = If(parts.Count = 0, Nothing, New Range(Me, parts))
                End If
            Next
            For Each b In Bags.ToList()
                Dim newArea = adjust(b.Area, removed)
                If removed Then Bags.Remove(b) Else b.Area = newArea
            Next
            Dim s = adjust(Sel.Parts(0), removed)
            Sel = If(removed, New Range(Me, 1, 1, 1, 1), New Range(Me, {s}))
            ActCell = Sel.Cell(Sel.Parts(0).R1, Sel.Parts(0).C1)
            If SheetFilter IsNot Nothing Then
                Dim newArea = adjust(SheetFilter.Area, removed)
                If removed Then SheetFilter = Nothing Else SheetFilter.Area = newArea
            End If
        End Sub

        Friend Sub Changed(target As Range)
            Application.OnSheetChange(Me, target)
        End Sub
#End Region

        Public ReadOnly Property Type As XlSheetType
            Get
                Return XlSheetType.xlWorksheet
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, MaxRow, MaxCol)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Me, {New Area(1, 1, MaxRow, MaxCol)}, 1)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Me, {New Area(1, 1, MaxRow, MaxCol)}, 2)
            End Get
        End Property

        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                Dim a As Range = If(TypeOf Cell1 Is Range, DirectCast(Cell1, Range), RefParser.Parse(Me, CStr(Cell1), True))
                If Not Given(Cell2) Then Return a
                Dim b As Range = If(TypeOf Cell2 Is Range, DirectCast(Cell2, Range), RefParser.Parse(Me, CStr(Cell2), True))
                If a.Worksheet IsNot b.Worksheet Then Throw Fail()
                Dim x = a.Parts(0), y = b.Parts(0)
                Return New Range(a.Worksheet, Math.Min(x.R1, y.R1), Math.Min(x.C1, y.C1), Math.Max(x.R2, y.R2), Math.Max(x.C2, y.C2))
            End Get
        End Property

        ''' <summary>ws("C2") as a shortcut of ws.Range("C2").</summary>
        Default Public ReadOnly Property Item(Cell1 As Object) As Range
            Get
                Return Range(Cell1)
            End Get
        End Property

        ''' <summary>From A1 (or the first used cell) to the last cell that holds a value or format.</summary>
        Public ReadOnly Property UsedRange As Range
            Get
                If Store.Count = 0 Then Return New Range(Me, 1, 1, 1, 1)
                Dim r1 = MaxRow, c1 = MaxCol, r2 = 1, c2 = 1
                For Each k In Store.Keys
                    Dim r, c As Integer
                    RC(k, r, c)
                    r1 = Math.Min(r1, r) : c1 = Math.Min(c1, c) : r2 = Math.Max(r2, r) : c2 = Math.Max(c2, c)
                Next
                For Each t In Tables
                    r1 = Math.Min(r1, t.Area.R1) : c1 = Math.Min(c1, t.Area.C1) : r2 = Math.Max(r2, t.Area.R2) : c2 = Math.Max(c2, t.Area.C2)
                Next
                Return New Range(Me, r1, c1, r2, c2)
            End Get
        End Property

        Public ReadOnly Property ListObjects As ListObjects
            Get
                Return New ListObjects(Me)
            End Get
        End Property

        Public Function PivotTables(Optional Index As Object = Nothing) As Object
            Dim c As New PivotTables(Me)
            If Given(Index) Then Return c.Item(Index)
            Return c
        End Function

        Public ReadOnly Property Names As Names
            Get
                Return New Names(Book, Me)
            End Get
        End Property

        Public ReadOnly Property PageSetup As PageSetup
            Get
                Return _pageSetup
            End Get
        End Property

        Public ReadOnly Property Sort As Sort
            Get
                If _sort Is Nothing Then _sort = New Sort(Me, Nothing)
                Return _sort
            End Get
        End Property

        Public ReadOnly Property AutoFilter As AutoFilter
            Get
                Return SheetFilter
            End Get
        End Property

        Public Property AutoFilterMode As Boolean
            Get
                Return SheetFilter IsNot Nothing
            End Get
            Set(value As Boolean)
                ' Setting True does nothing here and never creates a filter; only False, with a
                ' filter present, clears it after showing all rows.
                If Not value AndAlso SheetFilter IsNot Nothing Then SheetFilter.ShowAllData() : SheetFilter = Nothing
            End Set
        End Property

        Public ReadOnly Property FilterMode As Boolean
            Get
                Return SheetFilter IsNot Nothing AndAlso SheetFilter.FilterMode
            End Get
        End Property

        ''' <summary>Fails, as Excel does, when the sheet has no filtered rows.</summary>
        Public Sub ShowAllData()
            If SheetFilter Is Nothing OrElse Not SheetFilter.FilterMode Then Throw Fail("ShowAllData method of Worksheet class failed")
            SheetFilter.ShowAllData()
        End Sub

        ''' <summary>
        ''' Plain stored flag with no effect here; in Excel, setting it to False stops the sheet
        ''' from recalculating.
        ''' </summary>
        Public Property EnableCalculation As Boolean = True
        ''' <summary>
        ''' Stored only: ColWidth keeps returning DefaultWidth for columns without their own size.
        ''' In Excel, setting StandardWidth changes the width of every column that has no custom
        ''' width.
        ''' </summary>
        Public Property StandardWidth As Double = DefaultWidth

        ''' <summary>
        ''' Empty body in this stub, so formulas are never recalculated and cached values stay as
        ''' stored; in Excel, Worksheet.Calculate recalculates the sheet's formulas.
        ''' </summary>
        Public Sub Calculate()
        End Sub

        Public Sub Protect(Optional Password As Object = Nothing, Optional DrawingObjects As Object = Nothing, Optional Contents As Object = Nothing, Optional Scenarios As Object = Nothing, Optional UserInterfaceOnly As Object = Nothing)
            ' Password, DrawingObjects, Scenarios and UserInterfaceOnly are ignored, and contents
            ' are protected even when Contents is passed as False. In Excel, Contents:=False
            ' leaves cells unprotected, and the password is kept for Unprotect.
            ProtectContents = True
        End Sub

        Public Sub Unprotect(Optional Password As Object = Nothing)
            ' Any password, or none, unprotects here; in Excel, Unprotect raises an error when the
            ' sheet was protected with a password and the given one does not match.
            ProtectContents = False
        End Sub

        ''' <summary>
        ''' Only a flag in this stub. SetCellValue and SetFmt never check it, so writes still
        ''' succeed. In Excel, changing a locked cell on a protected sheet raises an error.
        ''' </summary>
        Public Property ProtectContents As Boolean

        Private Sub Activate1() Implements _Worksheet.Activate
            Activate()
        End Sub

        Private Sub Select1(Optional Replace As Object = Nothing) Implements _Worksheet.Select
            [Select](Replace)
        End Sub
    End Class

End Namespace
