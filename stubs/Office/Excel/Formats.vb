' Stands in for Excel's formatting objects (Font, Interior, Borders, Validation, Comment, FormatConditions and their kinds, icon sets, PageSetup), kept as plain values (Microsoft.Office.Interop.Excel).
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>A formatting object whose properties are plain values; a copy is handed to a smaller area inside a formatted one.</summary>
    Public MustInherit Class PropertyBag
        Friend Shared Function CloneOf(o As Object) As Object
            Return DirectCast(o, PropertyBag).MemberwiseClone()
        End Function
    End Class

    Public Class Font
        Inherits PropertyBag
        Public Property Bold As Object = False
        Public Property Italic As Object = False
        Public Property Size As Object = 11.0
        Public Property Name As Object = "Calibri"
        Public Property Color As Object = 0.0
        Public Property ColorIndex As Object = XlColorIndex.xlColorIndexAutomatic
        Public Property ThemeColor As Object = 2
        Public Property TintAndShade As Object = 0.0
        Public Property Strikethrough As Object = False
        Public Property Underline As Object = -4142
    End Class

    Public Class Interior
        Inherits PropertyBag
        Public Property Color As Object = 16777215.0
        Public Property ColorIndex As Object = XlColorIndex.xlColorIndexNone
        Public Property Pattern As Object = -4142
        Public Property PatternColor As Object = 0.0
        Public Property PatternColorIndex As Object = XlColorIndex.xlColorIndexAutomatic
        Public Property PatternThemeColor As Object = Nothing
        Public Property PatternTintAndShade As Object = 0.0
        Public Property ThemeColor As Object = Nothing
        Public Property TintAndShade As Object = 0.0
        Public Property Gradient As Object = Nothing
        Public Property InvertIfNegative As Object = False
    End Class

    Public Class Border
        Inherits PropertyBag
        Public Property LineStyle As Object = -4142
        Public Property ColorIndex As Object = XlColorIndex.xlColorIndexAutomatic
        Public Property Weight As Object = 2
        Public Property Color As Object = 0.0
        Public Property ThemeColor As Object = Nothing
        Public Property TintAndShade As Object = 0.0
    End Class

    Public Class Borders
        Inherits PropertyBag
        Implements IEnumerable
        Private _items As New Dictionary(Of Integer, Border)
        Default Public ReadOnly Property Item(Index As XlBordersIndex) As Border
            Get
                Dim b As Border = Nothing
                If Not _items.TryGetValue(Index, b) Then b = New Border() : _items(Index) = b
                Return b
            End Get
        End Property
        Public ReadOnly Property Count As Integer = 6
        Public Property LineStyle As Object
            Get
                Return Item(XlBordersIndex.xlEdgeLeft).LineStyle
            End Get
            Set(value As Object)
                For Each i In {7, 8, 9, 10, 11, 12}
                    Item(CType(i, XlBordersIndex)).LineStyle = value
                Next
            End Set
        End Property
        Public Property Weight As Object
            Get
                Return Item(XlBordersIndex.xlEdgeLeft).Weight
            End Get
            Set(value As Object)
                For Each i In {7, 8, 9, 10, 11, 12}
                    Item(CType(i, XlBordersIndex)).Weight = value
                Next
            End Set
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return {7, 8, 9, 10}.Select(Function(i) Item(CType(i, XlBordersIndex))).GetEnumerator()
        End Function
        Friend Function CopyBorders() As Borders
            Dim b = DirectCast(MemberwiseClone(), Borders)
            b._items = _items.ToDictionary(Function(kv) kv.Key, Function(kv) DirectCast(CloneOf(kv.Value), Border))
            Return b
        End Function
    End Class

    ''' <summary>Data validation of a cell area; reading its settings fails while none is added, as in Excel.</summary>
    Public Class Validation
        Inherits PropertyBag
        Private _added As Boolean
        Private _type, _alert, _op As Integer
        Private _f1, _f2 As String

        Public Sub Add(Type As XlDVType, Optional AlertStyle As Object = Nothing, Optional [Operator] As Object = Nothing, Optional Formula1 As Object = Nothing, Optional Formula2 As Object = Nothing)
            If _added Then Throw Fail("Add method of Validation class failed")
            _added = True
            Modify(Type, AlertStyle, [Operator], Formula1, Formula2)
        End Sub

        Public Sub Modify(Optional Type As Object = Nothing, Optional AlertStyle As Object = Nothing, Optional [Operator] As Object = Nothing, Optional Formula1 As Object = Nothing, Optional Formula2 As Object = Nothing)
            If Given(Type) Then _type = CInt(Type)
            _alert = If(Given(AlertStyle), CInt(AlertStyle), XlDVAlertStyle.xlValidAlertStop)
            _op = If(Given([Operator]), CInt([Operator]), XlFormatConditionOperator.xlBetween)
            _f1 = If(Given(Formula1), CStr(Formula1), "")
            _f2 = If(Given(Formula2), CStr(Formula2), "")
        End Sub

        Public Sub Delete()
            _added = False : _type = 0 : _f1 = "" : _f2 = ""
        End Sub

        Private Function Need(Of T)(v As T) As T
            If Not _added Then Throw Fail("Application-defined or object-defined error")
            Return v
        End Function

        Public ReadOnly Property Type As Integer
            Get
                Return Need(_type)
            End Get
        End Property
        Public ReadOnly Property AlertStyle As Integer
            Get
                Return Need(_alert)
            End Get
        End Property
        Public ReadOnly Property [Operator] As Integer
            Get
                Return Need(_op)
            End Get
        End Property
        Public ReadOnly Property Formula1 As String
            Get
                Return Need(_f1)
            End Get
        End Property
        Public ReadOnly Property Formula2 As String
            Get
                Return Need(_f2)
            End Get
        End Property
        Public Property IgnoreBlank As Boolean = True
        Public Property InCellDropdown As Boolean = True
        Public Property ShowInput As Boolean = True
        Public Property ShowError As Boolean = True
        Public Property InputTitle As String = ""
        Public Property InputMessage As String = ""
        Public Property ErrorTitle As String = ""
        Public Property ErrorMessage As String = ""
    End Class

    Public Class Comment
        Private ReadOnly _cell As Range
        Private _text As String
        Friend Sub New(cell As Range, text As String)
            _cell = cell : _text = text : Shape = New Shape(Me)
        End Sub
        Public ReadOnly Property Shape As Shape
        Public ReadOnly Property Parent As Object
            Get
                Return _cell
            End Get
        End Property
        Public Property Visible As Boolean
        Public Property Author As String = Environment.UserName
        Public Function Text(Optional TextValue As Object = Nothing, Optional Start As Object = Nothing, Optional Overwrite As Object = Nothing) As String
            ' Start is ignored in this stub, so text with Overwrite False is always appended at
            ' the end; Excel places the new text at position Start.
            If Given(TextValue) Then _text = If(Given(Overwrite) AndAlso Not CBool(Overwrite), _text & CStr(TextValue), CStr(TextValue))
            Return _text
        End Function
        Public Sub Delete()
            Dim d = _cell.Worksheet.GetCell(_cell.Row, _cell.Column)
            If d IsNot Nothing Then d.Comment = Nothing
        End Sub
    End Class

    Public Class Shape
        Friend Sub New(c As Comment)
            TextFrame = New TextFrame(c)
        End Sub
        Public ReadOnly Property TextFrame As TextFrame
        Public Property Width As Single = 96
        Public Property Height As Single = 55
        Public Property Visible As Integer = -1
    End Class

    Public Class TextFrame
        Private ReadOnly _c As Comment
        Private ReadOnly _fonts As New Dictionary(Of String, Characters)
        Friend Sub New(c As Comment)
            _c = c
        End Sub
        Public Property AutoSize As Boolean
        Public Function Characters(Optional Start As Object = Nothing, Optional Length As Object = Nothing) As Characters
            Dim key = CStr(If(Given(Start), Start, 1)) & ":" & CStr(If(Given(Length), Length, -1))
            Dim ch As Characters = Nothing
            If Not _fonts.TryGetValue(key, ch) Then ch = New Characters(_c, If(Given(Start), CInt(Start), 1), If(Given(Length), CInt(Length), -1)) : _fonts(key) = ch
            Return ch
        End Function
    End Class

    Public Class Characters
        Private ReadOnly _c As Comment
        Private ReadOnly _start, _length As Integer
        Friend Sub New(c As Comment, start As Integer, length As Integer)
            _c = c : _start = start : _length = length
        End Sub
        ''' <summary>
        ''' Each Start and Length pair keeps its own Font, which is never applied to the comment
        ''' text; Characters(1, 5) and Characters(1, 3) format independently, while Excel formats
        ''' the characters themselves, so overlapping spans share formatting.
        ''' </summary>
        Public ReadOnly Property Font As New Font()
        Public Property Text As String
            Get
                Dim t = _c.Text()
                If _start > t.Length Then Return ""
                Return If(_length < 0, t.Substring(_start - 1), t.Substring(_start - 1, Math.Min(_length, t.Length - _start + 1)))
            End Get
            Set(value As String)
                ' The setter replaces the whole comment text whatever Start and Length are; in
                ' Excel only the characters in that span are replaced.
                _c.Text(value)
            End Set
        End Property
    End Class

#Region "Conditional formats"
    ''' <summary>The format conditions of a sheet that apply to cells of the range.</summary>
    Public Class FormatConditions
        Implements IEnumerable
        Private ReadOnly _r As Range

        Friend Sub New(r As Range)
            _r = r
        End Sub

        Private ReadOnly Property Items As List(Of FormatConditionBase)
            Get
                Return _r.Worksheet.Conditions.Where(Function(f) f.AppliesToRange.Parts.Any(Function(a) _r.Parts.Any(Function(b) a.Overlaps(b)))).OrderBy(Function(f) f.Priority).ToList()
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
                Dim i = CInt(Index)
                If i < 1 OrElse i > l.Count Then Throw New COMException("Subscript out of range", &H8002000B)
                Return l(i - 1)
            End Get
        End Property

        Private Function Put(Of T As FormatConditionBase)(f As T) As T
            f.Init(_r)
            Return f
        End Function

        Public Function Add(Type As XlFormatConditionType, Optional [Operator] As Object = Nothing, Optional Formula1 As Object = Nothing, Optional Formula2 As Object = Nothing, Optional [String] As Object = Nothing, Optional TextOperator As Object = Nothing, Optional DateOperator As Object = Nothing, Optional ScopeType As Object = Nothing) As Object
            Dim f = Put(New FormatCondition() With {.TypeValue = Type})
            If Given([Operator]) Then f.Operator = CInt([Operator])
            If Given(Formula1) Then f.Formula1 = CStr(Formula1)
            If Given(Formula2) Then f.Formula2 = CStr(Formula2)
            If Given([String]) Then f.Text = CStr([String])
            If Given(TextOperator) Then f.TextOperator = CInt(TextOperator)
            If Given(DateOperator) Then f.DateOperator = CInt(DateOperator)
            Return f
        End Function

        Public Function AddAboveAverage() As Object
            Return Put(New AboveAverage() With {.TypeValue = XlFormatConditionType.xlAboveAverageCondition})
        End Function
        Public Function AddColorScale(ColorScaleType As Integer) As Object
            Return Put(New ColorScale(ColorScaleType) With {.TypeValue = XlFormatConditionType.xlColorScale})
        End Function
        Public Function AddDatabar() As Object
            Return Put(New Databar() With {.TypeValue = XlFormatConditionType.xlDatabar})
        End Function
        Public Function AddIconSetCondition() As Object
            Return Put(New IconSetCondition() With {.TypeValue = XlFormatConditionType.xlIconSets})
        End Function
        Public Function AddTop10() As Object
            Return Put(New Top10() With {.TypeValue = XlFormatConditionType.xlTop10})
        End Function
        Public Function AddUniqueValues() As Object
            Return Put(New UniqueValues() With {.TypeValue = XlFormatConditionType.xlUniqueValues})
        End Function

        Public Sub Delete()
            For Each f In Items
                f.Delete()
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public MustInherit Class FormatConditionBase
        Friend Sheet As Worksheet
        Friend AppliesToRange As Range
        Friend TypeValue As Integer

        Friend Sub Init(r As Range)
            Sheet = r.Worksheet : AppliesToRange = New Range(r.Worksheet, r.Parts)
            Sheet.Conditions.Add(Me)
            Priority = Sheet.Conditions.Count
        End Sub

        Public ReadOnly Property Type As Integer
            Get
                Return TypeValue
            End Get
        End Property
        Public Property Priority As Integer
        Public Property StopIfTrue As Boolean
        Public Property NumberFormat As Object
        Public ReadOnly Property Font As New Font()
        Public ReadOnly Property Interior As New Interior()
        Public ReadOnly Property Borders As New Borders()
        Public ReadOnly Property AppliesTo As Range
            Get
                Return AppliesToRange
            End Get
        End Property
        Public ReadOnly Property Application As Application
            Get
                Return Sheet.Application
            End Get
        End Property
        Public Sub ModifyAppliesToRange(Range As Range)
            AppliesToRange = Range
        End Sub
        Public Sub SetFirstPriority()
            For Each f In Sheet.Conditions
                If f.Priority < Priority Then f.Priority += 1
            Next
            Priority = 1
        End Sub
        Public Sub SetLastPriority()
            Priority = Sheet.Conditions.Count + 1
            Renumber()
        End Sub
        Private Sub Renumber()
            Dim i = 1
            For Each f In Sheet.Conditions.OrderBy(Function(x) x.Priority).ToList()
                f.Priority = i : i += 1
            Next
        End Sub
        Public Sub Delete()
            Sheet.Conditions.Remove(Me)
            Renumber()
        End Sub
    End Class

    Public Class FormatCondition
        Inherits FormatConditionBase
        Public Property [Operator] As Integer
        Public Property Formula1 As String = ""
        Public Property Formula2 As String = ""
        Public Property Text As String = ""
        Public Property TextOperator As Integer
        Public Property DateOperator As Integer
    End Class

    Public Class AboveAverage
        Inherits FormatConditionBase
        Public Property AboveBelow As Integer
        Public Property NumStdDev As Integer
    End Class

    Public Class Top10
        Inherits FormatConditionBase
        Public Property Percent As Boolean
        Public Property Rank As Integer = 10
        Public Property TopBottom As Integer = 1
    End Class

    Public Class UniqueValues
        Inherits FormatConditionBase
        Public Property DupeUnique As Integer
    End Class

    Public Class ColorScale
        Inherits FormatConditionBase
        Friend Sub New(n As Integer)
            ColorScaleCriteria = New ColorScaleCriteria(Math.Max(2, Math.Min(3, n)))
        End Sub
        Public ReadOnly Property ColorScaleCriteria As ColorScaleCriteria
    End Class

    Public Class Databar
        Inherits FormatConditionBase
        Public Property AxisPosition As Integer
        Public Property BarFillType As Integer = 1
        Public Property Direction As Integer = -5000
        Public Property Formula As String = ""
        Public Property PercentMax As Integer = 100
        Public Property PercentMin As Integer
        Public Property ShowValue As Boolean = True
        Public ReadOnly Property MinPoint As New ConditionValue() With {.TypeValue = XlConditionValueTypes.xlConditionValueAutomaticMin}
        Public ReadOnly Property MaxPoint As New ConditionValue() With {.TypeValue = XlConditionValueTypes.xlConditionValueAutomaticMax}
        Public ReadOnly Property AxisColor As New FormatColor()
        Public ReadOnly Property BarColor As New FormatColor()
        Public ReadOnly Property BarBorder As New DataBarBorder()
        Public ReadOnly Property NegativeBarFormat As New NegativeBarFormat()
    End Class

    Public Class IconSetCondition
        Inherits FormatConditionBase
        Public Property IconSet As Object
        Public Property PercentileValues As Boolean = True
        Public Property ReverseOrder As Boolean
        Public Property ShowIconOnly As Boolean
        Public Property Formula As String = ""
        Public ReadOnly Property IconCriteria As New IconCriteria()
    End Class

    Public Class ConditionValue
        Friend TypeValue As Integer
        Private _value As Object
        Public ReadOnly Property Type As Integer
            Get
                Return TypeValue
            End Get
        End Property
        Public ReadOnly Property Value As Object
            Get
                Return _value
            End Get
        End Property
        Public Sub Modify(newtype As XlConditionValueTypes, Optional newvalue As Object = Nothing)
            TypeValue = newtype : _value = If(Given(newvalue), newvalue, Nothing)
        End Sub
    End Class

    Public Class FormatColor
        Public Property Color As Object = 0.0
        Public Property ColorIndex As Object = XlColorIndex.xlColorIndexAutomatic
        Public Property ThemeColor As Object
        Public Property TintAndShade As Object = 0.0
    End Class

    Public Class DataBarBorder
        Public Property Type As Object = XlDataBarBorderType.xlDataBarBorderNone
        Public ReadOnly Property Color As New FormatColor()
    End Class

    Public Class NegativeBarFormat
        Public Property BorderColorType As Integer
        Public Property ColorType As Integer
        Public ReadOnly Property Color As New FormatColor()
        Public ReadOnly Property BorderColor As New FormatColor()
    End Class

    Public Class ColorScaleCriteria
        Implements IEnumerable
        Private ReadOnly _items As List(Of ColorScaleCriterion)
        Friend Sub New(n As Integer)
            _items = Enumerable.Range(1, n).Select(Function(i) New ColorScaleCriterion() With {.Index = i}).ToList()
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(Index As Object) As ColorScaleCriterion
            Get
                Return _items(CInt(Index) - 1)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    Public Class ColorScaleCriterion
        Public Property Index As Integer
        Public Property Type As Integer
        Public Property Value As Object
        Public ReadOnly Property FormatColor As New FormatColor()
    End Class

    Public Class IconCriteria
        Implements IEnumerable
        Private ReadOnly _items As List(Of IconCriterion) = Enumerable.Range(1, 5).Select(Function(i) New IconCriterion() With {.Index = i}).ToList()
        ''' <summary>
        ''' Count stays 3 whatever IconSet the condition is given, so enumeration yields only the
        ''' first three criteria; in Excel the count follows the chosen icon set, which may have
        ''' four or five icons.
        ''' </summary>
        Public ReadOnly Property Count As Integer = 3
        Default Public ReadOnly Property Item(Index As Object) As IconCriterion
            Get
                Return _items(CInt(Index) - 1)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.Take(Count).GetEnumerator()
        End Function
    End Class

    Public Class IconCriterion
        Public Property Index As Integer
        Public Property Type As Object = XlConditionValueTypes.xlConditionValuePercent
        Public Property Value As Object
        Public Property [Operator] As Integer = 7
        Public Property Icon As XlIcon
    End Class

    Public Class IconSets
        Default Public ReadOnly Property Item(Index As Object) As IconSet
            Get
                Return New IconSet(CInt(Index))
            End Get
        End Property
        Public ReadOnly Property Count As Integer = 20
    End Class

    Public Class IconSet
        Friend Sub New(id As Integer)
            Me.ID = id
        End Sub
        Public ReadOnly Property ID As Integer
        ''' <summary>
        ''' Every icon set reports three icons here, whatever its ID; in Excel sets with four or
        ''' five icons report those counts.
        ''' </summary>
        Public ReadOnly Property Count As Integer = 3
        Default Public ReadOnly Property Item(Index As Object) As Icon
            Get
                Return New Icon(Me, CInt(Index))
            End Get
        End Property
    End Class

    Public Class Icon
        Friend Sub New(parent As IconSet, index As Integer)
            Me.Parent = parent : Me.Index = index
        End Sub
        Public ReadOnly Property Parent As IconSet
        Public ReadOnly Property Index As Integer
    End Class
#End Region

    Public Class PageSetup
        Public Property PrintArea As String = ""
        Public Property PrintTitleRows As String = ""
        Public Property PrintTitleColumns As String = ""
        Public Property Orientation As XlPageOrientation = XlPageOrientation.xlPortrait
        Public Property PaperSize As Integer = 9
        Public Property Zoom As Object = 100
        Public Property FitToPagesWide As Object = 1
        Public Property FitToPagesTall As Object = 1
        Public Property LeftHeader As String = ""
        Public Property CenterHeader As String = ""
        Public Property RightHeader As String = ""
        Public Property LeftFooter As String = ""
        Public Property CenterFooter As String = ""
        Public Property RightFooter As String = ""
        Public Property LeftMargin As Double = 50.4
        Public Property RightMargin As Double = 50.4
        Public Property TopMargin As Double = 54
        Public Property BottomMargin As Double = 54
        Public Property HeaderMargin As Double = 21.6
        Public Property FooterMargin As Double = 21.6
        Public Property PrintHeadings As Boolean
        Public Property PrintGridlines As Boolean
        Public Property PrintComments As Integer = -4142
        Public Property CenterHorizontally As Boolean
        Public Property CenterVertically As Boolean
        Public Property Draft As Boolean
        Public Property FirstPageNumber As Integer = -4105
        Public Property Order As Integer = 1
        Public Property BlackAndWhite As Boolean
        Public Property PrintErrors As Integer
        Public Property OddAndEvenPagesHeaderFooter As Boolean
        Public Property DifferentFirstPageHeaderFooter As Boolean
        Public Property ScaleWithDocHeaderFooter As Boolean = True
        Public Property AlignMarginsHeaderFooter As Boolean = True
        Public ReadOnly Property EvenPage As New Page()
        Public ReadOnly Property FirstPage As New Page()
    End Class

    Public Class Page
        Public ReadOnly Property LeftHeader As New HeaderFooter()
        Public ReadOnly Property CenterHeader As New HeaderFooter()
        Public ReadOnly Property RightHeader As New HeaderFooter()
        Public ReadOnly Property LeftFooter As New HeaderFooter()
        Public ReadOnly Property CenterFooter As New HeaderFooter()
        Public ReadOnly Property RightFooter As New HeaderFooter()
    End Class

    Public Class HeaderFooter
        Public Property Text As String = ""
    End Class

    Public Class TableStyle
        Friend Sub New(name As String)
            Me.Name = name
        End Sub
        Public ReadOnly Property Name As String
        ''' <summary>
        ''' NameLocal simply repeats Name, whereas Excel returns the name in the user interface
        ''' language.
        ''' </summary>
        Public ReadOnly Property NameLocal As String
            Get
                Return Name
            End Get
        End Property
    End Class

End Namespace
