' Extension helpers that inspect an Excel pivot table through COM interop: a diagnostic label,
' checks on whether its pivot cache pulls external or ODBC/OLE DB data, and a lookup of the
' worksheet table a pivot is built on. Each decision comes from the pivot cache's SourceType.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop

Friend Module PivotTableExtensions

  Friend Function DebugName(pt As Excel.PivotTable) As String
    ' The label follows the Parent chain, so the pivot's parent must be a worksheet or the cast
    ' throws.
    Dim ws As Excel.Worksheet = DirectCast(pt.Parent, Excel.Worksheet)
    Return String.Format(CultureInfo.InvariantCulture, "ListObject({0}, {1}, {2})",
                    DirectCast(ws.Parent, Excel.Workbook).Name, ws.Name, pt.Name)
  End Function

  <Runtime.CompilerServices.Extension()>
  Friend Function HasQueryTable(pt As Excel.PivotTable) As Boolean
    Return pt.PivotCache().SourceType = Excel.XlPivotTableSourceType.xlExternal
  End Function

  <Runtime.CompilerServices.Extension()>
  Friend Function HasDatabaseQueryTable(pt As Excel.PivotTable) As Boolean
    Dim pc = pt.PivotCache()
    ' Only external caches carry a query type, so other sources return False first.
    If pc.SourceType <> Excel.XlPivotTableSourceType.xlExternal Then
      Return False
    End If

    Select Case pc.QueryType
      Case Excel.XlQueryType.xlODBCQuery, Excel.XlQueryType.xlOLEDBQuery
        Return True
      Case Else
        Return False
    End Select
  End Function

  <Runtime.CompilerServices.Extension()>
  Friend Function BaseListObject(pt As Excel.PivotTable) As Excel.ListObject
    If pt Is Nothing Then
      Return Nothing
    End If
    Dim pc As Excel.PivotCache
    Try
      pc = pt.PivotCache()
    Catch ex As COMException
      Return Nothing
    End Try
    ' Only worksheet-range sources can map to a ListObject.
    Select Case pc.SourceType
      Case Excel.XlPivotTableSourceType.xlDatabase
        Dim sourceData = CStr(pc.SourceData)
        ' A source containing "!" or ":" past its first character, such as "Sheet1!A1:C9", is
        ' treated as an address rather than a table name.
        If sourceData.IndexOfAny({"!"c, ":"c}) > 0 Then
          'actually refers to a cell inside the range. Can't deal with that.
          Return Nothing
        End If
        Dim app = pt.Application
        Dim rg As Excel.Range = Nothing
        Try
          ' A name Excel cannot resolve throws COMException, which becomes Nothing.
          rg = app.Range(sourceData)
        Catch ex As COMException
          Return Nothing
        End Try
        Return rg.ListObject

      Case Else
        Return Nothing
    End Select
  End Function

End Module
