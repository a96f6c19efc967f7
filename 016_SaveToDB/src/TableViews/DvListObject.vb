' Wraps either an Excel table or a pivot table on a worksheet, remembering its sheet, and exposes
' name, range, sheet and workbook the same way for both kinds. The range constructor prefers the
' cell's own table and only then scans the sheet's pivot tables, so at most one of the two is set.
' The workbook is resolved from the sheet on first use and cached, and DvWorkbook looks it up
' through DvApplication.
Imports Microsoft.Office.Interop.Excel
Imports Excel = Microsoft.Office.Interop.Excel

Namespace TableViews
Friend Class DvListObject
    Private _ListObject As ListObject
    Private _PivotTable As PivotTable
    Private _Worksheet As Worksheet
    Private _Workbook As Workbook



#Region "New"
    ''' <summary>
    ''' True when neither a table nor a pivot table was found, e.g. a cell outside both passed to
    ''' the range constructor.
    ''' </summary>
    Public ReadOnly Property IsNothing As Boolean
        Get
            If _ListObject IsNot Nothing OrElse _PivotTable IsNot Nothing Then Return False
            Return True
        End Get
    End Property

    Public Sub New(ByVal r As Excel.Range)
        _Worksheet = CType(r.Parent, Worksheet)
        _ListObject = r.ListObject
        If _ListObject Is Nothing Then
            ' Worksheet reads _Worksheet, so it must be assigned above before this call.
            Dim pts As PivotTables = CType(Worksheet.PivotTables(), Excel.PivotTables)
            Dim tempApp As Excel.Application = Nothing
            Dim pt As PivotTable
            For Each pt In pts
                ' Application is fetched once, on the first pivot table, and never when the sheet
                ' has none.
                If tempApp Is Nothing Then tempApp = r.Application
                ' TableRange2 includes page fields, so a cell in the filter area also matches; the
                ' first pivot table hit wins.
                If tempApp.Intersect(r, pt.TableRange2) IsNot Nothing Then
                    _PivotTable = pt
                    Exit Sub
                End If
            Next
        End If
    End Sub

    Public Sub New(ByVal lo As ListObject)
        _ListObject = lo
        _Worksheet = CType(lo.Parent, Worksheet)
    End Sub

    Public Sub New(ByVal pt As PivotTable)
        _PivotTable = pt
        _Worksheet = CType(pt.Parent, Worksheet)
    End Sub
#End Region

#Region "Props"
    Friend ReadOnly Property ListObject() As ListObject
        Get
            Return _ListObject
        End Get
    End Property
    Friend ReadOnly Property PivotTable() As PivotTable
        Get
            Return _PivotTable
        End Get
    End Property
    Friend ReadOnly Property Name() As String
        Get
            ' Errors while reading the name are suppressed instead of raised.
            On Error Resume Next
            If _ListObject IsNot Nothing Then
                Return _ListObject.Name
            ElseIf _PivotTable IsNot Nothing Then
                Return _PivotTable.Name
            Else
                Return Nothing
            End If
        End Get
    End Property
    Friend ReadOnly Property Range() As Excel.Range
        Get
            If _ListObject IsNot Nothing Then
                Return _ListObject.Range
            ElseIf _PivotTable IsNot Nothing Then
                ' TableRange1 leaves out page fields, unlike the TableRange2 used for matching.
                Return _PivotTable.TableRange1
            Else
                Return Nothing
            End If
        End Get
    End Property
    Friend ReadOnly Property Worksheet() As Worksheet
        Get
            Return _Worksheet
        End Get
    End Property
    Friend ReadOnly Property WorksheetName() As String
        Get
            Return _Worksheet.Name
        End Get
    End Property
    Friend ReadOnly Property Workbook As Workbook
        Get
            If _Workbook Is Nothing Then
                ' A sheet's Parent is its workbook.
                _Workbook = CType(_Worksheet.Parent, Workbook)
            End If
            Return _Workbook
        End Get
    End Property
    Friend ReadOnly Property DvWorkbook As DvWorkbook
        Get
            Return DvApplication.GetDvWorkbook(Workbook)
        End Get
    End Property
#End Region


End Class

End Namespace
