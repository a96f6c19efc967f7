Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop

''' <summary>
''' Header and query facts of an Excel table. A table loaded with row numbers has "_RowNum" as
''' its first column.
''' </summary>
Friend Module ListObjectExtensions

    <Extension()>
    Friend Function HasRowNumbers(lo As Excel.ListObject) As Boolean
        Return lo.ListColumns.Count > 0 AndAlso String.Equals(lo.ListColumns(1).Name, "_RowNum", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' The header values as a 1-based array (1, columns).
    ''' </summary>
    <Extension()>
    Friend Function HeaderArray(lo As Excel.ListObject) As Object(,)
        Return lo.HeaderRowRange.GetRangeValueArray()
    End Function

    <Extension()>
    Friend Function HeaderList(lo As Excel.ListObject) As IList(Of String)
        Dim list As New List(Of String)
        For Each column As Excel.ListColumn In lo.ListColumns
            list.Add(column.Name)
        Next
        Return list
    End Function

    <Extension()>
    Friend Function HeaderSet(lo As Excel.ListObject) As ISet(Of String)
        Return New HashSet(Of String)(lo.HeaderList(), StringComparer.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Column names to 1-based column numbers, names compared without regard to case.
    ''' </summary>
    <Extension()>
    Friend Function GetColumnNumbers(lo As Excel.ListObject) As IDictionary(Of String, Integer)
        Dim numbers As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        For Each column As Excel.ListColumn In lo.ListColumns
            numbers(column.Name) = column.Index
        Next
        Return numbers
    End Function

    ''' <summary>
    ''' Columns whose first data cell holds a formula.
    ''' </summary>
    <Extension()>
    Friend Function GetFormulaColumnSet(lo As Excel.ListObject) As ISet(Of String)
        Dim columns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If lo.DataBodyRange Is Nothing Then Return columns
        For Each column As Excel.ListColumn In lo.ListColumns
            If CBool(CType(column.DataBodyRange.Cells(1, 1), Excel.Range).HasFormula) Then columns.Add(column.Name)
        Next
        Return columns
    End Function

    <Extension()>
    Friend Function HasQueryTable(lo As Excel.ListObject) As Boolean
        Return lo.SourceType = Excel.XlListObjectSourceType.xlSrcQuery
    End Function

    ''' <summary>
    ''' True for a query table of an ODBC or OLE DB connection.
    ''' </summary>
    <Extension()>
    Friend Function HasDatabaseQueryTable(lo As Excel.ListObject) As Boolean
        If Not lo.HasQueryTable() Then Return False
        Select Case lo.QueryTable.QueryType
            Case Excel.XlQueryType.xlODBCQuery, Excel.XlQueryType.xlOLEDBQuery
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' The header row and the data rows, without the totals row.
    ''' </summary>
    Friend Function HeaderRowAndDataBodyRange(lo As Excel.ListObject) As Excel.Range
        If lo.DataBodyRange Is Nothing Then Return lo.HeaderRowRange
        Return lo.Application.Union(lo.HeaderRowRange, lo.DataBodyRange)
    End Function

End Module
