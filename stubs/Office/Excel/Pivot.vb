' Stands in for Excel's pivot objects (PivotCaches, PivotCache, PivotTables, PivotTable, PivotFields, PivotItems, CubeFields, PivotCell, axes and lines): the model only, no pivot calculation (Microsoft.Office.Interop.Excel).
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Excel

    Public Class PivotCaches
        Implements IEnumerable
        Private ReadOnly _wb As Workbook
        Friend Sub New(wb As Workbook)
            _wb = wb
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _wb.CacheList.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(Index As Object) As PivotCache
            Get
                Return _wb.CacheList(CInt(Index) - 1)
            End Get
        End Property
        ''' <summary>
        ''' Version is ignored in this stub, while Excel uses it to set the cache's version; Item
        ''' above has no bounds check, so an out-of-range index raises a .NET exception rather than
        ''' Excel's COM error.
        ''' </summary>
        Public Function Create(SourceType As XlPivotTableSourceType, Optional SourceData As Object = Nothing, Optional Version As Object = Nothing) As PivotCache
            Dim c As New PivotCache(_wb) With {.SourceTypeValue = SourceType, .SourceData = If(Given(SourceData), SourceData, Nothing)}
            _wb.CacheList.Add(c)
            Return c
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _wb.CacheList.GetEnumerator()
        End Function
    End Class

    Public Class PivotCache
        Friend ReadOnly Book As Workbook
        Friend SourceTypeValue As XlPivotTableSourceType
        Friend Sub New(wb As Workbook)
            Book = wb
        End Sub
        Public Property CommandText As Object
        Public Property Connection As Object
        Public Property CommandType As XlCmdType = XlCmdType.xlCmdSql
        Public Property Recordset As Object
        Public Property SourceData As Object
        Public Property MissingItemsLimit As Integer
        Public Property RefreshOnFileOpen As Boolean
        Public ReadOnly Property OLAP As Boolean
            Get
                Return CStr(If(Connection, "")).IndexOf("MSOLAP", StringComparison.OrdinalIgnoreCase) >= 0
            End Get
        End Property
        Public ReadOnly Property SourceType As XlPivotTableSourceType
            Get
                Return SourceTypeValue
            End Get
        End Property
        Public ReadOnly Property QueryType As XlQueryType
            Get
                If SourceTypeValue <> XlPivotTableSourceType.xlExternal Then Throw Fail("Unable to get the QueryType property of the PivotCache class")
                If Recordset IsNot Nothing Then Return XlQueryType.xlADORecordset
                Return If(CStr(If(Connection, "")).StartsWith("ODBC;", StringComparison.OrdinalIgnoreCase), XlQueryType.xlODBCQuery, XlQueryType.xlOLEDBQuery)
            End Get
        End Property
        Public ReadOnly Property Index As Integer
            Get
                Return Book.CacheList.IndexOf(Me) + 1
            End Get
        End Property

        ''' <summary>The source range of a worksheet-based cache (its first row holds the field names).</summary>
        Friend Function SourceRange() As Range
            If TypeOf SourceData Is Range Then Return DirectCast(SourceData, Range)
            If TypeOf SourceData Is String AndAlso TypeOf Book.ActiveSh Is Worksheet Then
                Try
                    Return RefParser.Parse(DirectCast(Book.ActiveSh, Worksheet), CStr(SourceData), True)
                Catch ex As COMException
                End Try
            End If
            Return Nothing
        End Function

        ''' <summary>The source's columns, each its field name followed by its values: those of an ADO recordset (read through its
        ''' Fields, MoveFirst, MoveNext and EOF) or of a worksheet source range.</summary>
        Friend Function SourceColumns() As List(Of List(Of String))
            Dim cols As New List(Of List(Of String))
            Dim rs = Recordset
            If rs IsNot Nothing Then
                For i = 0 To CInt(rs.Fields.Count) - 1
                    cols.Add(New List(Of String) From {CStr(rs.Fields(i).Name)})
                Next
                If rs.RecordCount > 0 Then rs.MoveFirst()
                Do Until CBool(rs.EOF)
                    For i = 0 To cols.Count - 1
                        cols(i).Add(Convert.ToString(rs.Fields(i).Value))
                    Next
                    rs.MoveNext()
                Loop
                Return cols
            End If
            Dim src = SourceRange()
            If src Is Nothing Then Return cols
            Dim a = src.Parts(0)
            For c = a.C1 To a.C2
                cols.Add(Enumerable.Range(a.R1, a.R2 - a.R1 + 1).Select(Function(r) Convert.ToString(src.Worksheet.GetValue(r, c))).ToList())
            Next
            Return cols
        End Function

        ''' <summary>External data cannot be read here (no OLE DB/ODBC) but from an ADO recordset; recordset and worksheet sources refresh their pivot tables.</summary>
        Public Sub Refresh()
            ' External sources without a recordset always throw here, unlike Excel, which connects
            ' through the OLE DB or ODBC provider and reads the data.
            If SourceTypeValue = XlPivotTableSourceType.xlExternal AndAlso Recordset Is Nothing Then Throw New COMException("The OLE DB/ODBC provider of this pivot cache is not available in this Excel host.", &H80004005)
            For Each ws In Book.SheetList.OfType(Of Worksheet)()
                For Each p In ws.Pivots
                    If p.Cache Is Me Then p.RefreshTable()
                Next
            Next
        End Sub

        ''' <summary>
        ''' ReadData and DefaultVersion are ignored in this stub.
        ''' </summary>
        Public Function CreatePivotTable(TableDestination As Object, Optional TableName As Object = Nothing, Optional ReadData As Object = Nothing, Optional DefaultVersion As Object = Nothing) As PivotTable
            Dim d As Range = If(TypeOf TableDestination Is Range, DirectCast(TableDestination, Range), DirectCast(Book.ActiveSh, Worksheet).Range(TableDestination))
            Book.PivotCounter += 1
            ' The table always covers a fixed 3-by-3 block at the destination, whereas Excel sizes
            ' the table from its fields and layout.
            Dim p As New PivotTable(d.Worksheet, Me, New Area(d.Row, d.Column, d.Row + 2, d.Column + 2)) With {.Name = If(Given(TableName) AndAlso CStr(TableName) <> "", CStr(TableName), "PivotTable" & Book.PivotCounter)}
            d.Worksheet.Pivots.Add(p)
            p.LoadFields()
            Return p
        End Function
    End Class

    Public Class PivotTables
        Implements IEnumerable
        Private ReadOnly _ws As Worksheet
        Friend Sub New(ws As Worksheet)
            _ws = ws
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _ws.Pivots.Count
            End Get
        End Property
        Public Function Item(Index As Object) As PivotTable
            If TypeOf Index Is String Then
                Dim p = _ws.Pivots.Find(Function(x) String.Equals(x.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                If p Is Nothing Then Throw Fail("Unable to get the PivotTables property of the Worksheet class")
                Return p
            End If
            Dim i = CInt(Index)
            If i < 1 OrElse i > _ws.Pivots.Count Then Throw Fail("Unable to get the PivotTables property of the Worksheet class")
            Return _ws.Pivots(i - 1)
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _ws.Pivots.ToList().GetEnumerator()
        End Function
    End Class

    Public Class PivotTable
        Friend ReadOnly Sheet As Worksheet
        Friend Cache As PivotCache
        Friend Area As Area
        Friend ReadOnly FieldList As New List(Of PivotField)
        Private _style As String = "PivotStyleLight16"

        Friend Sub New(ws As Worksheet, cache As PivotCache, a As Area)
            Sheet = ws : Me.Cache = cache : Area = a
            DataPivotField = New PivotField(Me, "Values") With {.OrientationValue = XlPivotFieldOrientation.xlColumnField}
        End Sub

        Friend Sub LoadFields()
            For Each col In Cache.SourceColumns()
                Dim n = col(0)
                Dim f = FieldList.Find(Function(x) x.SourceName = n)
                If f Is Nothing Then f = New PivotField(Me, n) : FieldList.Add(f)
                Dim seen As New HashSet(Of String)(f.ItemList.Select(Function(i) i.Name))
                ' Items no longer in the source stay (as Excel keeps them) with no records.
                f.ItemList.ForEach(Sub(i) i.Records = 0)
                For Each v In col.Skip(1)
                    If seen.Add(v) Then f.ItemList.Add(New PivotItem(f, v))
                    f.ItemList.Find(Function(i) i.Name = v).Records += 1
                Next
            Next
        End Sub

        Public Property Name As String
        Public Property ManualUpdate As Boolean
        Public Property EnableDataValueEditing As Boolean
        Public Property CacheIndex As Integer
            Get
                Return Cache.Index
            End Get
            Set(value As Integer)
                Cache = Sheet.Book.CacheList(value - 1)
            End Set
        End Property
        Public Property TableStyle2 As Object
            Get
                Return New TableStyle(_style)
            End Get
            Set(value As Object)
                _style = If(TypeOf value Is TableStyle, DirectCast(value, TableStyle).Name, CStr(value))
            End Set
        End Property
        ''' <summary>
        ''' Fixed at 1 and read-only here, while Excel lets LayoutRowDefault be set.
        ''' </summary>
        Public ReadOnly Property LayoutRowDefault As Object = 1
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
        Public ReadOnly Property DataPivotField As PivotField
        Public ReadOnly Property TableRange1 As Range
            Get
                Return New Range(Sheet, {Area})
            End Get
        End Property
        ''' <summary>
        ''' Same as TableRange1 in this stub, unlike Excel, where TableRange2 also takes in the page
        ''' fields above the table.
        ''' </summary>
        Public ReadOnly Property TableRange2 As Range
            Get
                Return TableRange1
            End Get
        End Property
        Public ReadOnly Property DataBodyRange As Range
            Get
                Return New Range(Sheet, Area.R1 + 1, Area.C1 + 1, Area.R2, Area.C2)
            End Get
        End Property
        ''' <summary>
        ''' Both axes' PivotLines stay empty in this stub, unlike Excel, which fills them with the
        ''' lines of the laid-out table.
        ''' </summary>
        Public ReadOnly Property PivotRowAxis As New PivotAxis()
        Public ReadOnly Property PivotColumnAxis As New PivotAxis()
        Public ReadOnly Property CubeFields As CubeFields
            Get
                Return New CubeFields(FieldList.Select(Function(f) f.CubeField))
            End Get
        End Property

        Public Function PivotCache() As PivotCache
            Return Cache
        End Function

        Private Function Fields(pick As Func(Of PivotField, Boolean), index As Object) As Object
            Dim c As New PivotFields(FieldList.Where(pick).OrderBy(Function(f) f.PositionValue))
            If Given(index) Then Return c.Item(index)
            Return c
        End Function

        Public Function PivotFields(Optional Index As Object = Nothing) As Object
            Return Fields(Function(f) True, Index)
        End Function
        Public Function VisibleFields(Optional Index As Object = Nothing) As Object
            Return Fields(Function(f) f.OrientationValue <> XlPivotFieldOrientation.xlHidden, Index)
        End Function
        Public Function RowFields(Optional Index As Object = Nothing) As Object
            Return Fields(Function(f) f.OrientationValue = XlPivotFieldOrientation.xlRowField, Index)
        End Function
        Public Function ColumnFields(Optional Index As Object = Nothing) As Object
            Return Fields(Function(f) f.OrientationValue = XlPivotFieldOrientation.xlColumnField, Index)
        End Function
        Public Function PageFields(Optional Index As Object = Nothing) As Object
            Return Fields(Function(f) f.OrientationValue = XlPivotFieldOrientation.xlPageField, Index)
        End Function
        Public Function DataFields(Optional Index As Object = Nothing) As Object
            Return Fields(Function(f) f.OrientationValue = XlPivotFieldOrientation.xlDataField, Index)
        End Function

        Public Function AddDataField(Field As Object, Optional Caption As Object = Nothing, Optional [Function] As Object = Nothing) As PivotField
            Dim src = DirectCast(Field, PivotField)
            Dim f As New PivotField(Me, src.SourceName) With {.OrientationValue = XlPivotFieldOrientation.xlDataField}
            ' The default caption is always "Sum of" plus the name, even when another Function is
            ' passed, unlike Excel, which names the caption after the function (for example "Count
            ' of").
            f.Caption = If(Given(Caption), CStr(Caption), "Sum of " & src.Name)
            If Given([Function]) Then f.Function = CType([Function], XlConsolidationFunction)
            FieldList.Add(f)
            Return f
        End Function

        ''' <summary>
        ''' Empty body: unlike Excel, this does not switch the table between compact, outline and
        ''' tabular layouts.
        ''' </summary>
        Public Sub RowAxisLayout(RowLayout As Integer)
        End Sub

        ''' <summary>Reloads the field items from a worksheet source (no aggregation) and raises SheetPivotTableUpdate.</summary>
        Public Function RefreshTable() As Boolean
            ' Only the items and their record counts are reloaded, while Excel also recomputes the
            ' table's values and resizes its range.
            LoadFields()
            Sheet.Application.OnSheetPivotTableUpdate(Sheet, Me)
            Return True
        End Function
    End Class

    Public Class PivotFields
        Implements IEnumerable
        Private ReadOnly _l As List(Of PivotField)
        Friend Sub New(l As IEnumerable(Of PivotField))
            _l = l.ToList()
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _l.Count
            End Get
        End Property
        Public Function Item(Index As Object) As Object
            If TypeOf Index Is String Then
                Dim f = _l.Find(Function(x) String.Equals(x.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) OrElse String.Equals(x.SourceName, CStr(Index), StringComparison.OrdinalIgnoreCase))
                If f Is Nothing Then Throw Fail("Unable to get the PivotFields property of the PivotTable class")
                Return f
            End If
            Dim i = CInt(Index)
            If i < 1 OrElse i > _l.Count Then Throw Fail("Unable to get the PivotFields property of the PivotTable class")
            Return _l(i - 1)
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _l.GetEnumerator()
        End Function
    End Class

    Public Class PivotField
        Friend ReadOnly Table As PivotTable
        Friend OrientationValue As XlPivotFieldOrientation = XlPivotFieldOrientation.xlHidden
        Friend PositionValue As Integer
        Friend ReadOnly ItemList As New List(Of PivotItem)
        Private _caption As String

        Friend Sub New(t As PivotTable, sourceName As String)
            Table = t : Me.SourceName = sourceName : _caption = sourceName
            CubeField = New CubeField(Me)
        End Sub

        Public ReadOnly Property SourceName As String
        Public ReadOnly Property CubeField As CubeField
        Public ReadOnly Property Application As Application
            Get
                Return Table.Application
            End Get
        End Property
        Public ReadOnly Property Parent As PivotTable
            Get
                Return Table
            End Get
        End Property
        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = value
            End Set
        End Property
        Public Property Name As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = value
            End Set
        End Property
        Public Property Orientation As XlPivotFieldOrientation
            Get
                Return OrientationValue
            End Get
            Set(value As XlPivotFieldOrientation)
                OrientationValue = value
                PositionValue = Table.FieldList.Where(Function(f) f.OrientationValue = value).Count()
            End Set
        End Property
        Public Property Position As Object
            Get
                Return PositionValue
            End Get
            Set(value As Object)
                PositionValue = CInt(value)
            End Set
        End Property
        Public Property Calculation As XlPivotFieldCalculation = XlPivotFieldCalculation.xlNoAdditionalCalculation
        Public Property [Function] As XlConsolidationFunction = XlConsolidationFunction.xlSum
        Public Property BaseField As Object
        Public Property BaseItem As Object
        Public Property NumberFormat As String = "General"
        Public Property EnableMultiplePageItems As Boolean
        Public Property IncludeNewItemsInFilter As Boolean
        Public Property CurrentPage As Object = "(All)"
        Public Property CurrentPageName As String = "[All]"
        Public Property VisibleItemsList As Object
        Public Property HiddenItemsList As Object
        Public ReadOnly Property IsCalculated As Boolean
        ''' <summary>
        ''' Fixed at 1024, while Excel reports the memory the field actually uses.
        ''' </summary>
        Public ReadOnly Property MemoryUsed As Integer = 1024
        Public ReadOnly Property AllItemsVisible As Boolean
            Get
                Return ItemList.All(Function(i) i.Visible)
            End Get
        End Property
        Public ReadOnly Property DataRange As Range
            Get
                ' Every field gets the whole data body here, unlike Excel, which returns the cells
                ' of that field's own items.
                Return Table.DataBodyRange
            End Get
        End Property
        Public ReadOnly Property LabelRange As Range
            Get
                ' Always the table's top-left cell, whereas Excel returns the field's own label
                ' cell.
                Return New Range(Table.Sheet, Table.Area.R1, Table.Area.C1, Table.Area.R1, Table.Area.C1)
            End Get
        End Property

        Private Function Items(pick As Func(Of PivotItem, Boolean), index As Object) As Object
            Dim c As New PivotItems(Me, ItemList.Where(pick))
            If Given(index) Then Return c.Item(index)
            Return c
        End Function
        Public Function PivotItems(Optional Index As Object = Nothing) As Object
            Return Items(Function(i) True, Index)
        End Function
        Public Function VisibleItems(Optional Index As Object = Nothing) As Object
            Return Items(Function(i) i.Visible, Index)
        End Function
        Public Function HiddenItems(Optional Index As Object = Nothing) As Object
            Return Items(Function(i) Not i.Visible, Index)
        End Function

        Public Sub ClearAllFilters()
            For Each i In ItemList
                i.Visible = True
            Next
            CurrentPage = "(All)"
        End Sub
        ''' <summary>
        ''' Empty body: unlike Excel, this leaves the field's items in their current order.
        ''' </summary>
        Public Sub AutoSort(Order As Integer, Field As String)
        End Sub
        ''' <summary>
        ''' Empty body: unlike Excel, the items are not sorted, and PivotLine and CustomSubtotal are
        ''' ignored.
        ''' </summary>
        Public Sub AutoSortEx(Order As Integer, Field As String, Optional PivotLine As Object = Nothing, Optional CustomSubtotal As Object = Nothing)
        End Sub
    End Class

    Public Class PivotItems
        Implements IEnumerable
        Private ReadOnly _l As List(Of PivotItem)
        Private ReadOnly _f As PivotField
        Friend Sub New(f As PivotField, l As IEnumerable(Of PivotItem))
            _f = f : _l = l.ToList()
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _l.Count
            End Get
        End Property
        Public ReadOnly Property Parent As PivotField
            Get
                Return _f
            End Get
        End Property
        Public Function Item(Index As Object) As Object
            If TypeOf Index Is String Then
                Dim i = _l.Find(Function(x) String.Equals(x.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                If i Is Nothing Then Throw Fail("Unable to get the PivotItems property of the PivotField class")
                Return i
            End If
            Dim n = CInt(Index)
            If n < 1 OrElse n > _l.Count Then Throw Fail("Unable to get the PivotItems property of the PivotField class")
            Return _l(n - 1)
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _l.GetEnumerator()
        End Function
    End Class

    Public Class PivotItem
        Private ReadOnly _f As PivotField
        Private _visible As Boolean = True
        Friend Sub New(f As PivotField, name As String)
            _f = f : Me.Name = name
        End Sub
        Public Property Name As String
        Public Property Value As String
            Get
                Return Name
            End Get
            Set(value As String)
                Name = value
            End Set
        End Property
        Public ReadOnly Property SourceName As Object
            Get
                Return Name
            End Get
        End Property
        Public ReadOnly Property SourceNameStandard As String
            Get
                Return Name
            End Get
        End Property
        Public ReadOnly Property Parent As PivotField
            Get
                Return _f
            End Get
        End Property
        Public ReadOnly Property IsCalculated As Boolean
        Friend Records As Integer
        ''' <summary>The source rows holding the item.</summary>
        Public ReadOnly Property RecordCount As Integer
            Get
                Return Records
            End Get
        End Property
        Public Property ShowDetail As Object = True
        ''' <summary>The last visible item of a field cannot be hidden.</summary>
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                If Not value AndAlso _visible AndAlso _f.ItemList.Where(Function(i) i._visible).Count() <= 1 Then Throw Fail("Unable to set the Visible property of the PivotItem class")
                _visible = value
            End Set
        End Property
        Public Sub Delete()
            _f.ItemList.Remove(Me)
        End Sub
    End Class

    Public Class CubeFields
        Implements IEnumerable
        Private ReadOnly _l As List(Of CubeField)
        Friend Sub New(l As IEnumerable(Of CubeField))
            _l = l.ToList()
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _l.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(Index As Object) As CubeField
            Get
                ' A name that matches no cube field gives Nothing here, unlike Excel, which raises
                ' an error; the name match is also case-sensitive.
                If TypeOf Index Is String Then Return _l.Find(Function(c) c.Name = CStr(Index))
                Return _l(CInt(Index) - 1)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _l.GetEnumerator()
        End Function
    End Class

    Public Class CubeField
        Private ReadOnly _f As PivotField
        Friend Sub New(f As PivotField)
            _f = f
        End Sub
        Public ReadOnly Property Name As String
            Get
                Return "[" & _f.SourceName & "]"
            End Get
        End Property
        Public Property Caption As String
            Get
                Return _f.Caption
            End Get
            Set(value As String)
                _f.Caption = value
            End Set
        End Property
        Public Property Orientation As XlPivotFieldOrientation
            Get
                Return _f.Orientation
            End Get
            Set(value As XlPivotFieldOrientation)
                _f.Orientation = value
            End Set
        End Property
        Public Property Position As Integer
            Get
                Return CInt(_f.Position)
            End Get
            Set(value As Integer)
                _f.Position = value
            End Set
        End Property
        Public Property EnableMultiplePageItems As Boolean
            Get
                Return _f.EnableMultiplePageItems
            End Get
            Set(value As Boolean)
                _f.EnableMultiplePageItems = value
            End Set
        End Property
        Public Property IncludeNewItemsInFilter As Boolean
            Get
                Return _f.IncludeNewItemsInFilter
            End Get
            Set(value As Boolean)
                _f.IncludeNewItemsInFilter = value
            End Set
        End Property
        Public Property CurrentPageName As String
            Get
                Return _f.CurrentPageName
            End Get
            Set(value As String)
                _f.CurrentPageName = value
            End Set
        End Property
        Public ReadOnly Property AllItemsVisible As Boolean
            Get
                Return _f.AllItemsVisible
            End Get
        End Property
        Public ReadOnly Property PivotFields As PivotFields
            Get
                Return New PivotFields({_f})
            End Get
        End Property
    End Class

    Public Class PivotCell
        Private ReadOnly _p As PivotTable
        Private ReadOnly _r As Range
        Friend Sub New(p As PivotTable, r As Range)
            _p = p : _r = New Range(r.Worksheet, r.Row, r.Column, r.Row, r.Column)
        End Sub
        Public ReadOnly Property PivotTable As PivotTable
            Get
                Return _p
            End Get
        End Property
        Public ReadOnly Property Range As Range
            Get
                Return _r
            End Get
        End Property
        ''' <summary>The last row and column of the table are grand totals, the body holds values, the rest labels.</summary>
        Public ReadOnly Property PivotCellType As XlPivotCellType
            Get
                If _r.Row = _p.Area.R2 OrElse _r.Column = _p.Area.C2 Then Return XlPivotCellType.xlPivotCellGrandTotal
                If _r.Row > _p.Area.R1 AndAlso _r.Column > _p.Area.C1 Then Return XlPivotCellType.xlPivotCellValue
                Return XlPivotCellType.xlPivotCellPivotItem
            End Get
        End Property
        Public ReadOnly Property DataField As PivotField
            Get
                Return _p.FieldList.Find(Function(f) f.OrientationValue = XlPivotFieldOrientation.xlDataField)
            End Get
        End Property
        Public ReadOnly Property PivotField As PivotField
            Get
                ' The first row field of the table is returned whatever cell this is, unlike
                ' Excel, which gives the field of the cell itself.
                Return _p.FieldList.Find(Function(f) f.OrientationValue = XlPivotFieldOrientation.xlRowField)
            End Get
        End Property
        Public ReadOnly Property PivotItem As PivotItem
            Get
                Dim f = PivotField
                ' Likewise, this is just that field's first item, not the item shown in the cell
                ' as Excel gives.
                Return If(f Is Nothing OrElse f.ItemList.Count = 0, Nothing, f.ItemList(0))
            End Get
        End Property
        ''' <summary>
        ''' Both lists always stay empty in this stub, while Excel fills them with the row and
        ''' column items of the cell.
        ''' </summary>
        Public ReadOnly Property RowItems As New PivotItemList()
        Public ReadOnly Property ColumnItems As New PivotItemList()
    End Class

    Public Class PivotItemList
        Implements IEnumerable
        Friend ReadOnly Items As New List(Of PivotItem)
        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(Index As Object) As PivotItem
            Get
                Return Items(CInt(Index) - 1)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class PivotAxis
        Public ReadOnly Property PivotLines As New PivotLines()
    End Class

    Public Class PivotLines
        Implements IEnumerable
        Friend ReadOnly Items As New List(Of PivotLine)
        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(Index As Integer) As PivotLine
            Get
                Return Items(Index - 1)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class PivotLine
        Public ReadOnly Property PivotLineCells As New PivotLineCells()
    End Class

    Public Class PivotLineCells
        Implements IEnumerable
        Friend ReadOnly Items As New List(Of PivotCell)
        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(Index As Integer) As PivotCell
            Get
                Return Items(Index - 1)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

End Namespace
