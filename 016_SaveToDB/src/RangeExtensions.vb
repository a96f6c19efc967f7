Imports Microsoft.Office.Interop

Module RangeExtensions
    <Runtime.CompilerServices.Extension()> Friend Function GetRangeValueArray(r As Excel.Range) As Object(,)
        Dim value As Object
        Try
            value = r.Value
        Catch ex As Runtime.InteropServices.COMException
            Try
                ' Value2 returns raw values, such as dates as numbers, when Value fails.
                value = r.Value2
            Catch ex2 As Runtime.InteropServices.COMException
                Dim emptyValues(1, 1) As Object
                emptyValues(1, 1) = Nothing
                Return emptyValues
            End Try
        End Try
        If value IsNot Nothing AndAlso TypeOf (value) Is Object(,) Then
            Return CType(value, Object(,))
        Else
            ' A single cell comes back as a scalar, so it is put at (1,1) to match the 1-based
            ' indexing of multi-cell results.
            Dim values(1, 1) As Object
            values(1, 1) = value
            Return values
        End If
    End Function
    <Runtime.CompilerServices.Extension()>
    Friend Function GetPivotTable(r As Excel.Range) As Excel.PivotTable
        'Return a pivot table if the range r is on the pivot table
        Dim ws As Excel.Worksheet = r.Parent 'This is where an error sometimes occurs: cast object to type 'Microsoft.Office.Interop.Excel.Worksheet' is not valid so using it as a variable instead of inline
        Dim pivotTables As Excel.PivotTables = ws.PivotTables()
        Dim xlApp As Excel.Application = Nothing
        Dim pt As Excel.PivotTable = Nothing
        For Each p As Excel.PivotTable In pivotTables
            If xlApp Is Nothing Then
                xlApp = r.Application
            End If
            Try
                ' TableRange2 includes the page fields, so those cells also count as on the pivot
                ' table.
                Dim rr As Excel.Range = p.TableRange2
                If xlApp.Intersect(r, rr) IsNot Nothing Then
                    pt = p
                    Exit For
                End If
            Catch ex As Runtime.InteropServices.COMException
            End Try
        Next
        Return pt
    End Function
End Module
