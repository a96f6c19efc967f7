' Stands in for Excel's ListObjects, ListObject, ListColumns/ListColumn, ListRows/ListRow, QueryTable, AutoFilter/Filters/Filter and Sort/SortFields (Microsoft.Office.Interop.Excel).
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Stands in for Excel's table model on one worksheet. ListObjects.Add turns a range, or a
    ''' destination cell with a QueryTable, into a ListObject. It fixes unique header names, numbers
    ''' the table from the workbook's ListObjectCounter and stores it in the sheet's Tables list.
    ''' ListColumns, ListRows, ListColumn and ListRow are rebuilt on each access and work out their
    ''' cells from the table's current Area, so they follow later resizes. AutoFilter hides rows
    ''' that fail its Filter objects, and Sort writes the rows of the table body back in SortFields
    ''' order. Most changes bump Application.ChangeCount.
    ''' </summary>
    Public Class ListObjects
        Implements IEnumerable
        Private ReadOnly _ws As Worksheet

        Friend Sub New(ws As Worksheet)
            _ws = ws
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _ws.Tables.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As ListObject
            Get
                If TypeOf Index Is String Then
                    Dim t = _ws.Tables.Find(Function(x) String.Equals(x.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If t Is Nothing Then Throw New COMException("Subscript out of range", &H8002000B)
                    Return t
                End If
                Dim i = CInt(Index)
                If i < 1 OrElse i > _ws.Tables.Count Then Throw New COMException("Subscript out of range", &H8002000B)
                Return _ws.Tables(i - 1)
            End Get
        End Property

        ''' <summary>A table over a range (first row the header, or a header row inserted for xlNo), or an external/query table at Destination with a QueryTable.</summary>
        Public Function Add(Optional SourceType As XlListObjectSourceType = XlListObjectSourceType.xlSrcRange, Optional Source As Object = Nothing, Optional LinkSource As Object = Nothing, Optional XlListObjectHasHeaders As XlYesNoGuess = XlYesNoGuess.xlGuess, Optional Destination As Object = Nothing, Optional TableStyleName As Object = Nothing) As ListObject
            Dim area As Area
            Dim qt As QueryTable = Nothing
            If SourceType = XlListObjectSourceType.xlSrcRange Then
                Dim r = If(Given(Source), DirectCast(Source, Range), TryCast(_ws.Application.Selection, Range))
                If r Is Nothing OrElse r.Worksheet IsNot _ws Then Throw Fail("A table cannot be made here.")
                If r.Count = 1 Then r = r.CurrentRegion
                area = r.Parts(0)
                If XlListObjectHasHeaders = XlYesNoGuess.xlNo Then
                    r.Rows(1).Insert(XlInsertShiftDirection.xlShiftDown)
                    area = New Area(area.R1, area.C1, area.R2 + 1, area.C2)
                End If
            Else
                Dim d = DirectCast(Destination, Range)
                area = New Area(d.Row, d.Column, d.Row + 1, d.Column)
                qt = New QueryTable(_ws) With {.Connection = Source}
            End If
            If _ws.Tables.Any(Function(t) t.Area.Overlaps(area)) Then Throw Fail("A table cannot overlap another table.")
            _ws.Book.ListObjectCounter += 1
            Dim lo As New ListObject(_ws, area, "Table" & _ws.Book.ListObjectCounter) With {.QueryTableObj = qt, .SourceTypeValue = SourceType}
            If qt IsNot Nothing Then qt.Owner = lo
            If Given(TableStyleName) Then lo.TableStyle = TableStyleName
            Dim used As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For c = area.C1 To area.C2
                Dim h = Convert.ToString(_ws.GetValue(area.R1, c))
                If h = "" Then h = "Column" & (c - area.C1 + 1)
                Dim n = h, k = 2
                Do While used.Contains(n)
                    n = h & k : k += 1
                Loop
                used.Add(n)
                _ws.SetCellValue(area.R1, c, n)
                Dim cd = _ws.CellFor(area.R1, c)
                If TypeOf cd.Value Is Double Then cd.Value = n
            Next
            If area.Rows = 1 Then lo.Area = New Area(area.R1, area.C1, area.R1 + 1, area.C2) : lo.EmptyBody = True
            _ws.Tables.Add(lo)
            _ws.Application.ChangeCount += 1
            Return lo
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _ws.Tables.ToList().GetEnumerator()
        End Function
    End Class

    Public Class ListObject
        Friend ReadOnly Sheet As Worksheet
        Friend Area As Area
        Friend EmptyBody As Boolean
        Friend QueryTableObj As QueryTable
        Friend SourceTypeValue As XlListObjectSourceType
        Friend Filter As AutoFilter
        Private _name As String
        Private _sort As Sort
        Private _showHeaders As Boolean = True
        Private _showTotals As Boolean
        Private _style As String = "TableStyleMedium2"

        Friend Sub New(ws As Worksheet, a As Area, name As String)
            Sheet = ws : Area = a : _name = name
            Filter = New AutoFilter(ws, Me)
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return Sheet.Application
            End Get
        End Property
        Public ReadOnly Property Parent As Object
            Get
                Return Sheet
            End Get
        End Property

        ''' <summary>Table names are unique in the workbook and cannot look like a cell reference.</summary>
        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                If String.IsNullOrEmpty(value) OrElse value.Contains(" ") OrElse Char.IsDigit(value(0)) OrElse RefParser.IsCellRef(value) Then Throw Fail("The name that you entered is not valid.")
                For Each ws In Sheet.Book.SheetList.OfType(Of Worksheet)()
                    For Each t In ws.Tables
                        If t IsNot Me AndAlso String.Equals(t._name, value, StringComparison.OrdinalIgnoreCase) Then Throw Fail("A table with this name already exists.")
                    Next
                Next
                If Sheet.Book.NameList.Any(Function(n) String.Equals(n.BareName, value, StringComparison.OrdinalIgnoreCase)) Then Throw Fail("A name with this text already exists.")
                _name = value
            End Set
        End Property
        Public Property DisplayName As String
            Get
                Return Name
            End Get
            Set(value As String)
                Name = value
            End Set
        End Property
        Public Property Comment As String = ""
        ''' <summary>Gives a TableStyle; takes a style's name or a TableStyle, as Excel does.</summary>
        Public Property TableStyle As Object
            Get
                Return New TableStyle(_style)
            End Get
            Set(value As Object)
                _style = If(TypeOf value Is TableStyle, DirectCast(value, TableStyle).Name, CStr(value))
            End Set
        End Property
        Public Property ShowTableStyleColumnStripes As Boolean
        Public Property ShowTableStyleFirstColumn As Boolean
        Public Property ShowTableStyleLastColumn As Boolean
        Public Property ShowTableStyleRowStripes As Boolean = True
        Public Property ShowAutoFilter As Boolean = True

        Public Property ShowHeaders As Boolean
            Get
                Return _showHeaders
            End Get
            Set(value As Boolean)
                _showHeaders = value
            End Set
        End Property

        ''' <summary>Showing totals adds a row under the body.</summary>
        Public Property ShowTotals As Boolean
            Get
                Return _showTotals
            End Get
            Set(value As Boolean)
                If value = _showTotals Then Return
                _showTotals = value
                Area = New Area(Area.R1, Area.C1, Area.R2 + If(value, 1, -1), Area.C2)
                If Not value Then Sheet.Range(Sheet.Cells(Area.R2 + 1, Area.C1), Sheet.Cells(Area.R2 + 1, Area.C2)).ClearContents()
            End Set
        End Property

        Public ReadOnly Property SourceType As XlListObjectSourceType
            Get
                Return SourceTypeValue
            End Get
        End Property

        ''' <summary>Fails, as in Excel, for a table that is not linked to a query.</summary>
        Public ReadOnly Property QueryTable As QueryTable
            Get
                If QueryTableObj Is Nothing Then Throw Fail("Unable to get the QueryTable property of the ListObject class")
                Return QueryTableObj
            End Get
        End Property

        Private ReadOnly Property BodyR1 As Integer
            Get
                Return Area.R1 + If(_showHeaders, 1, 0)
            End Get
        End Property
        Private ReadOnly Property BodyR2 As Integer
            Get
                Return Area.R2 - If(_showTotals, 1, 0)
            End Get
        End Property

        Public ReadOnly Property Range As Range
            Get
                Return New Range(Sheet, {Area})
            End Get
        End Property
        Public ReadOnly Property HeaderRowRange As Range
            Get
                Return If(_showHeaders, New Range(Sheet, Area.R1, Area.C1, Area.R1, Area.C2), Nothing)
            End Get
        End Property
        ''' <summary>Nothing while the table has no rows (only its insert row).</summary>
        Public ReadOnly Property DataBodyRange As Range
            Get
                Return If(EmptyBody, Nothing, New Range(Sheet, BodyR1, Area.C1, BodyR2, Area.C2))
            End Get
        End Property
        Public ReadOnly Property InsertRowRange As Range
            Get
                Return If(EmptyBody, New Range(Sheet, BodyR1, Area.C1, BodyR1, Area.C2), Nothing)
            End Get
        End Property
        Public ReadOnly Property TotalsRowRange As Range
            Get
                Return If(_showTotals, New Range(Sheet, Area.R2, Area.C1, Area.R2, Area.C2), Nothing)
            End Get
        End Property

        Public ReadOnly Property ListColumns As ListColumns
            Get
                Return New ListColumns(Me)
            End Get
        End Property
        Public ReadOnly Property ListRows As ListRows
            Get
                Return New ListRows(Me)
            End Get
        End Property
        Public ReadOnly Property AutoFilter As AutoFilter
            Get
                Return If(ShowAutoFilter, Filter, Nothing)
            End Get
        End Property
        Public ReadOnly Property Sort As Sort
            Get
                If _sort Is Nothing Then _sort = New Sort(Sheet, Me)
                Return _sort
            End Get
        End Property

        Friend ReadOnly Property BodyRows As Integer
            Get
                Return If(EmptyBody, 0, BodyR2 - BodyR1 + 1)
            End Get
        End Property

        ''' <summary>The header must stay on its row; cells left outside keep their values.</summary>
        Public Sub Resize(Range As Range)
            Dim a = Range.Parts(0)
            If a.R1 <> Area.R1 OrElse Sheet.Tables.Any(Function(t) t IsNot Me AndAlso t.Area.Overlaps(a)) Then Throw Fail("Resize method of ListObject class failed")
            Dim minRows = If(_showHeaders, 1, 0) + If(_showTotals, 1, 0)
            If a.Rows <= minRows Then
                a = New Area(a.R1, a.C1, a.R1 + minRows, a.C2) : EmptyBody = True
            Else
                EmptyBody = False
            End If
            Area = a
            For c = a.C1 To a.C2
                If _showHeaders AndAlso Sheet.GetValue(a.R1, c) Is Nothing Then Sheet.SetCellValue(a.R1, c, "Column" & (c - a.C1 + 1))
            Next
            Sheet.Application.ChangeCount += 1
        End Sub

        ''' <summary>Removes the table and clears its cells.</summary>
        Public Sub Delete()
            Dim r = Range
            Sheet.Tables.Remove(Me)
            r.Clear()
        End Sub

        ''' <summary>Breaks the link to the query: the table becomes a plain range table.</summary>
        Public Sub Unlink()
            QueryTableObj = Nothing
            SourceTypeValue = XlListObjectSourceType.xlSrcRange
        End Sub

        Public Sub Unlist()
            Sheet.Tables.Remove(Me)
        End Sub

        Public Sub Refresh()
            If QueryTableObj IsNot Nothing Then QueryTableObj.Refresh(False)
        End Sub
    End Class

    Public Class ListColumns
        Implements IEnumerable
        Private ReadOnly _lo As ListObject

        Friend Sub New(lo As ListObject)
            _lo = lo
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _lo.Area.Cols
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As ListColumn
            Get
                If TypeOf Index Is String Then
                    For i = 1 To Count
                        If String.Equals(New ListColumn(_lo, i).Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return New ListColumn(_lo, i)
                    Next
                    Throw New COMException("Subscript out of range", &H8002000B)
                End If
                Dim n = CInt(Index)
                If n < 1 OrElse n > Count Then Throw New COMException("Subscript out of range", &H8002000B)
                Return New ListColumn(_lo, n)
            End Get
        End Property

        ''' <summary>Inserts a column at Position (or at the end), shifting the table's cells right.</summary>
        Public Function Add(Optional Position As Object = Nothing) As ListColumn
            Dim a = _lo.Area
            Dim pos = If(Given(Position), CInt(Position), a.Cols + 1)
            If pos < 1 OrElse pos > a.Cols + 1 Then Throw Fail()
            Dim col = a.C1 + pos - 1
            _lo.Sheet.Shift(False, col, 1, a.R1, a.R2)
            _lo.Area = New Area(a.R1, a.C1, a.R2, a.C2 + 1)
            Dim names As New HashSet(Of String)(Enumerable.Range(1, Count).Where(Function(i) i <> pos).Select(Function(i) New ListColumn(_lo, i).Name), StringComparer.OrdinalIgnoreCase)
            Dim k = Count, nm = "Column" & k
            Do While names.Contains(nm)
                k += 1 : nm = "Column" & k
            Loop
            If _lo.ShowHeaders Then _lo.Sheet.SetCellValue(a.R1, col, nm)
            _lo.Sheet.Changed(New Range(_lo.Sheet, a.R1, col, a.R2, col))
            Return New ListColumn(_lo, pos)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Enumerable.Range(1, Count).Select(Function(i) New ListColumn(_lo, i)).ToList().GetEnumerator()
        End Function
    End Class

    Public Class ListColumn
        Private ReadOnly _lo As ListObject
        Friend Sub New(lo As ListObject, index As Integer)
            _lo = lo : Me.Index = index
        End Sub
        Public ReadOnly Property Index As Integer
        Public ReadOnly Property Parent As Object
            Get
                Return _lo
            End Get
        End Property
        Private ReadOnly Property Col As Integer
            Get
                Return _lo.Area.C1 + Index - 1
            End Get
        End Property
        Public Property Name As String
            Get
                If Not _lo.ShowHeaders Then Return "Column" & Index
                Return Convert.ToString(_lo.Sheet.GetValue(_lo.Area.R1, Col))
            End Get
            Set(value As String)
                _lo.Sheet.SetCellValue(_lo.Area.R1, Col, value)
                Dim d = _lo.Sheet.CellFor(_lo.Area.R1, Col)
                d.Value = value
            End Set
        End Property
        Public ReadOnly Property Range As Range
            Get
                Return New Range(_lo.Sheet, _lo.Area.R1, Col, _lo.Area.R2, Col)
            End Get
        End Property
        Public ReadOnly Property DataBodyRange As Range
            Get
                Dim b = _lo.DataBodyRange
                If b Is Nothing Then Return Nothing
                Return New Range(_lo.Sheet, b.Row, Col, b.Row + b.Rows.Count - 1, Col)
            End Get
        End Property
        Public ReadOnly Property Total As Range
            Get
                Return If(_lo.ShowTotals, New Range(_lo.Sheet, _lo.Area.R2, Col, _lo.Area.R2, Col), Nothing)
            End Get
        End Property
        ''' <summary>
        ''' Setting TotalsCalculation only stores the value in this stub. Excel also writes the
        ''' matching formula into the column's totals cell.
        ''' </summary>
        Public Property TotalsCalculation As XlTotalsCalculation
        Public Sub Delete()
            Dim a = _lo.Area
            If a.Cols = 1 Then Throw Fail("Delete method of ListColumn class failed")
            _lo.Sheet.Shift(False, Col, -1, a.R1, a.R2)
            _lo.Area = New Area(a.R1, a.C1, a.R2, a.C2 - 1)
        End Sub
    End Class

    Public Class ListRows
        Implements IEnumerable
        Private ReadOnly _lo As ListObject
        Friend Sub New(lo As ListObject)
            _lo = lo
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _lo.BodyRows
            End Get
        End Property
        Default Public ReadOnly Property Item(Index As Object) As ListRow
            Get
                Dim i = CInt(Index)
                If i < 1 OrElse i > Count Then Throw New COMException("Subscript out of range", &H8002000B)
                Return New ListRow(_lo, i)
            End Get
        End Property
        ''' <summary>Inserts a row at Position (or after the last row), shifting the table's cells down.</summary>
        Public Function Add(Optional Position As Object = Nothing, Optional AlwaysInsert As Object = Nothing) As ListRow
            Dim a = _lo.Area
            Dim first = a.R1 + If(_lo.ShowHeaders, 1, 0)
            If _lo.EmptyBody Then _lo.EmptyBody = False : Return New ListRow(_lo, 1)
            ' AlwaysInsert is ignored, so the sheet's cells below are always shifted down. Excel
            ' shifts them only when AlwaysInsert is True or the row below the table is not empty.
            Dim pos = If(Given(Position), CInt(Position), Count + 1)
            _lo.Sheet.Shift(True, first + pos - 1, 1, a.C1, a.C2)
            _lo.Area = New Area(a.R1, a.C1, a.R2 + 1, a.C2)
            Return New ListRow(_lo, pos)
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Enumerable.Range(1, Count).Select(Function(i) New ListRow(_lo, i)).ToList().GetEnumerator()
        End Function
    End Class

    Public Class ListRow
        Private ReadOnly _lo As ListObject
        Friend Sub New(lo As ListObject, index As Integer)
            _lo = lo : Me.Index = index
        End Sub
        Public ReadOnly Property Index As Integer
        Public ReadOnly Property Range As Range
            Get
                Dim r = _lo.Area.R1 + If(_lo.ShowHeaders, 1, 0) + Index - 1
                Return New Range(_lo.Sheet, r, _lo.Area.C1, r, _lo.Area.C2)
            End Get
        End Property
        Public Sub Delete()
            Range.Delete(XlDeleteShiftDirection.xlShiftUp)
        End Sub
    End Class

    Public Delegate Sub RefreshEvents_BeforeRefreshEventHandler(ByRef Cancel As Boolean)
    Public Delegate Sub RefreshEvents_AfterRefreshEventHandler(Success As Boolean)

    Public Class QueryTable
        Friend ReadOnly Sheet As Worksheet
        Public Event BeforeRefresh As RefreshEvents_BeforeRefreshEventHandler
        Public Event AfterRefresh As RefreshEvents_AfterRefreshEventHandler
        Friend Owner As ListObject
        Friend Sub New(ws As Worksheet)
            Sheet = ws
        End Sub
        Public Property Connection As Object
        Public Property CommandText As Object
        Public Property CommandType As XlCmdType = XlCmdType.xlCmdSql
        Public Property RowNumbers As Boolean
        Public Property AdjustColumnWidth As Boolean = True
        Public Property PreserveColumnInfo As Boolean = True
        Public Property PreserveFormatting As Boolean = True
        Public Property SavePassword As Boolean
        Public Property BackgroundQuery As Boolean
        Public Property RefreshStyle As Integer
        Public Property Name As String = "ExternalData_1"
        Public ReadOnly Property ListObject As ListObject
            Get
                Return Owner
            End Get
        End Property
        Public ReadOnly Property QueryType As XlQueryType
            Get
                Dim c = If(TypeOf Connection Is Array, String.Join("", DirectCast(Connection, Array).Cast(Of Object)), CStr(If(Connection, "")))
                If c.StartsWith("ODBC;", StringComparison.OrdinalIgnoreCase) Then Return XlQueryType.xlODBCQuery
                If c.StartsWith("URL;", StringComparison.OrdinalIgnoreCase) Then Return XlQueryType.xlWebQuery
                If c.StartsWith("TEXT;", StringComparison.OrdinalIgnoreCase) Then Return XlQueryType.xlTextImport
                Return XlQueryType.xlOLEDBQuery
            End Get
        End Property
        ''' <summary>No OLE DB or ODBC provider is reachable from this host: the refresh fails as Excel's does when the provider is missing.</summary>
        Public Function Refresh(Optional BackgroundQuery As Object = Nothing) As Boolean
            ' Refresh never runs a query in this stub. Unless BeforeRefresh cancels, it raises
            ' AfterRefresh with False and throws, whereas Excel fetches the data and can succeed.
            ' The BackgroundQuery argument is ignored.
            Dim cancel As Boolean = False
            RaiseEvent BeforeRefresh(cancel)
            If cancel Then Return False
            RaiseEvent AfterRefresh(False)
            Throw New COMException("The OLE DB/ODBC provider of this query table is not available in this Excel host.", &H80004005)
        End Function
    End Class

    Public Class AutoFilter
        Friend ReadOnly Sheet As Worksheet
        Friend ReadOnly Owner As ListObject
        Private _area As Area
        Friend ReadOnly FilterList As New Dictionary(Of Integer, Filter)

        Friend Sub New(ws As Worksheet, lo As ListObject)
            Sheet = ws : Owner = lo
        End Sub

        Friend Property Area As Area
            Get
                Return If(Owner IsNot Nothing, Owner.Area, _area)
            End Get
            Set(value As Area)
                _area = value
            End Set
        End Property

        Public ReadOnly Property Range As Range
            Get
                Return New Range(Sheet, {Area})
            End Get
        End Property
        Public ReadOnly Property Filters As Filters
            Get
                Return New Filters(Me)
            End Get
        End Property
        Public ReadOnly Property FilterMode As Boolean
            Get
                Return FilterList.Values.Any(Function(f) f.On)
            End Get
        End Property
        Public ReadOnly Property Sort As Sort
            Get
                Return If(Owner IsNot Nothing, Owner.Sort, Sheet.Sort)
            End Get
        End Property

        Friend Sub SetFilter(field As Integer, criteria1 As Object, op As XlAutoFilterOperator, criteria2 As Object)
            If field < 1 OrElse field > Area.Cols Then Throw Fail("AutoFilter method of Range class failed")
            If Not Given(criteria1) Then FilterList.Remove(field) Else FilterList(field) = New Filter() With {.[On] = True, .Criteria1 = criteria1, .[Operator] = op, .Criteria2 = If(Given(criteria2), criteria2, Nothing)}
            ApplyFilter()
        End Sub

        Public Sub ShowAllData()
            FilterList.Clear()
            ApplyFilter()
        End Sub

        ''' <summary>Hides the data rows that fail any filter: values, "=x", "&lt;&gt;x", "&gt;n", "&lt;n" and blanks; other operators keep rows.</summary>
        Public Sub ApplyFilter()
            Dim a = Area
            For r = a.R1 + 1 To a.R2
                Dim show = True
                For Each kv In FilterList
                    If Not kv.Value.Matches(Sheet.GetValue(r, a.C1 + kv.Key - 1)) Then show = False : Exit For
                Next
                Worksheet.Line(Sheet.RowInfo, r).Hidden = Not show
            Next
            Sheet.Application.ChangeCount += 1
        End Sub
    End Class

    Public Class Filters
        Implements IEnumerable
        Private ReadOnly _af As AutoFilter
        Friend Sub New(af As AutoFilter)
            _af = af
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _af.Area.Cols
            End Get
        End Property
        Default Public ReadOnly Property Item(Index As Integer) As Filter
            Get
                Dim f As Filter = Nothing
                If _af.FilterList.TryGetValue(Index, f) Then Return f
                Return New Filter()
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Enumerable.Range(1, Count).Select(Function(i) Item(i)).GetEnumerator()
        End Function
    End Class

    Public Class Filter
        Public Property [On] As Boolean
        Public Property Criteria1 As Object
        Public Property Criteria2 As Object
        Public Property [Operator] As XlAutoFilterOperator
        Public ReadOnly Property Count As Integer
            Get
                Return If(TypeOf Criteria1 Is Array, DirectCast(Criteria1, Array).Length, If(Criteria2 Is Nothing, 1, 2))
            End Get
        End Property

        Private Shared Function One(v As Object, crit As Object) As Boolean
            Dim s = Convert.ToString(crit)
            Dim text = CellFormat.Format(v, Nothing)
            Dim op = "="
            For Each o In {"<>", ">=", "<=", "=", ">", "<"}
                If s.StartsWith(o) Then op = o : s = s.Substring(o.Length) : Exit For
            Next
            If s = "" Then Return If(op = "<>", v IsNot Nothing, v Is Nothing)
            Dim a, b As Double
            Dim cmp = If(Double.TryParse(text, a) AndAlso Double.TryParse(s, b), a.CompareTo(b), If(text Like s.Replace("~*", "[*]"), 0, String.Compare(text, s, StringComparison.OrdinalIgnoreCase)))
            Select Case op
                Case "<>" : Return cmp <> 0
                Case ">=" : Return cmp >= 0
                Case "<=" : Return cmp <= 0
                Case ">" : Return cmp > 0
                Case "<" : Return cmp < 0
            End Select
            Return cmp = 0
        End Function

        Friend Function Matches(v As Object) As Boolean
            If Not [On] Then Return True
            Select Case [Operator]
                Case XlAutoFilterOperator.xlFilterValues
                    Dim text = CellFormat.Format(v, Nothing)
                    Dim arr = TryCast(Criteria1, Array)
                    If arr Is Nothing Then Return One(v, Criteria1)
                    For Each x In arr
                        If String.Equals(Convert.ToString(x).TrimStart("="c), text, StringComparison.OrdinalIgnoreCase) Then Return True
                    Next
                    Return False
                Case XlAutoFilterOperator.xlAnd
                    Return One(v, Criteria1) AndAlso (Criteria2 Is Nothing OrElse One(v, Criteria2))
                Case XlAutoFilterOperator.xlOr
                    Return One(v, Criteria1) OrElse (Criteria2 IsNot Nothing AndAlso One(v, Criteria2))
            End Select
            ' Operators other than xlFilterValues, xlAnd and xlOr keep every row in this stub,
            ' while Excel applies them. This covers top-ten, average, colour and dynamic filters.
            Return True
        End Function
    End Class

    Public Class Sort
        Private ReadOnly _ws As Worksheet
        Private ReadOnly _lo As ListObject
        Private _range As Range
        Friend Sub New(ws As Worksheet, lo As ListObject)
            _ws = ws : _lo = lo
        End Sub
        Public ReadOnly Property SortFields As New SortFields()
        Public Property Header As XlYesNoGuess = XlYesNoGuess.xlNo
        Public Property MatchCase As Boolean
        Public Property Orientation As XlSortOrientation = XlSortOrientation.xlSortColumns
        Public Property SortMethod As XlSortMethod = XlSortMethod.xlPinYin
        Public ReadOnly Property Rng As Range
            Get
                Return _range
            End Get
        End Property
        Public Sub SetRange(Rng As Range)
            _range = Rng
        End Sub
        ''' <summary>Sorts the rows of the range (the table body for a table) by the sort fields.</summary>
        Public Sub Apply()
            ' Orientation is never read, so rows are always reordered top to bottom. Excel
            ' reorders columns instead when Orientation is xlSortRows.
            Dim r = If(_lo IsNot Nothing, _lo.DataBodyRange, _range)
            If r Is Nothing Then Return
            Dim a = r.Parts(0)
            Dim first = a.R1 + If(_lo Is Nothing AndAlso Header = XlYesNoGuess.xlYes, 1, 0)
            Dim rows = Enumerable.Range(first, a.R2 - first + 1).Select(Function(i) Enumerable.Range(a.C1, a.Cols).Select(Function(c) _ws.GetCell(i, c)?.Clone()).ToArray()).ToList()
            Dim keyed As IOrderedEnumerable(Of CellData()) = Nothing
            For Each f In SortFields.Items
                Dim idx = f.Key.Column - a.C1
                Dim desc = Given(f.Order) AndAlso CInt(f.Order) = XlSortOrder.xlDescending
                Dim sel As Func(Of CellData(), Object) = Function(x) x(idx)?.Value
                Dim cmp = Comparer(Of Object).Create(Function(p, q)
                                                         If p Is Nothing OrElse q Is Nothing Then Return If(p Is Nothing, If(q Is Nothing, 0, 1), -1)
                                                         If TypeOf p Is String OrElse TypeOf q Is String Then Return String.Compare(CStr(p), CStr(q), If(MatchCase, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase))
                                                         Return Comparer.Default.Compare(p, q)
                                                     End Function)
                keyed = If(keyed Is Nothing, If(desc, rows.OrderByDescending(sel, cmp), rows.OrderBy(sel, cmp)), If(desc, keyed.ThenByDescending(sel, cmp), keyed.ThenBy(sel, cmp)))
            Next
            If keyed Is Nothing Then Return
            Dim sorted = keyed.ToList()
            For i = 0 To sorted.Count - 1
                For j = 0 To a.Cols - 1
                    Dim k = Worksheet.Key(first + i, a.C1 + j)
                    If sorted(i)(j) Is Nothing Then _ws.Store.Remove(k) Else _ws.Store(k) = sorted(i)(j)
                Next
            Next
            _ws.Changed(r)
        End Sub
    End Class

    Public Class SortFields
        Implements IEnumerable
        Friend ReadOnly Items As New List(Of SortField)
        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property
        Public Function Add(Key As Range, Optional SortOn As Object = Nothing, Optional Order As Object = Nothing, Optional CustomOrder As Object = Nothing, Optional DataOption As Object = Nothing) As SortField
            ' CustomOrder is accepted but not stored, and SortOn and DataOption are stored but
            ' never read by Sort.Apply, so sorting is by plain cell value only. Excel honours all
            ' three.
            Dim f As New SortField() With {.Key = Key, .SortOn = SortOn, .Order = Order, .DataOption = DataOption}
            Items.Add(f)
            Return f
        End Function
        Public Sub Clear()
            Items.Clear()
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class SortField
        Public Property Key As Range
        Public Property SortOn As Object
        Public Property Order As Object
        Public Property DataOption As Object
    End Class

End Namespace
