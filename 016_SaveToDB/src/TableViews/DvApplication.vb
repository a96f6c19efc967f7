' Keeps one DvWorkbook per open Excel workbook, keyed by workbook name without regard to case.
' GetDvWorkbook returns the cached entry. On a miss, it first drops entries whose names match no
' open workbook, then adds and returns a new one. WorkbookRename moves an existing entry from the
' old name to the new one.
Imports Microsoft.Office.Interop

Namespace TableViews
Friend NotInheritable Class DvApplication

#Region "Worksheets"
    Private Sub New()

    End Sub
    Private Shared DvWorkbooks As New Dictionary(Of String, DvWorkbook)(System.StringComparer.CurrentCultureIgnoreCase)
    ''' <summary>
    ''' Stale entries are pruned only on a miss. An entry for a closed workbook therefore stays
    ''' until a lookup misses or WorkbookRemove is called for its name.
    ''' </summary>
    Friend Shared Function GetDvWorkbook(ByVal wb As Excel.Workbook) As DvWorkbook
        Dim v As DvWorkbook = Nothing
        If DvWorkbooks.TryGetValue(wb.Name, v) Then Return v

        Dim xlApp As Excel.Application = wb.Application
        Dim Names As New System.Collections.Generic.HashSet(Of String)(System.StringComparer.OrdinalIgnoreCase)
        For Each w As Excel.Workbook In xlApp.Workbooks
            Names.Add(w.Name)
        Next
        For Each z As String In DvWorkbooks.Keys.ToArray
            If Not Names.Contains(z) Then
                WorkbookRemove(z)
            End If
        Next

        WorkbookAdd(wb)
        Return DvWorkbooks(wb.Name)
    End Function
    Friend Shared Sub WorkbookAdd(ByVal wb As Excel.Workbook)
        Dim v As DvWorkbook = Nothing
        If Not DvWorkbooks.TryGetValue(wb.Name, v) Then
            DvWorkbooks.Add(wb.Name, New DvWorkbook(wb))
        End If
    End Sub
    Friend Shared Sub WorkbookRemove(ByVal name As String)
        DvWorkbooks.Remove(name)
    End Sub
    Friend Shared Sub WorkbookRename(ByVal wb As Excel.Workbook, ByVal oldName As String)
        Dim v = DvWorkbooks(oldName)
        DvWorkbooks.Add(wb.Name, v)
        DvWorkbooks.Remove(oldName)
    End Sub

#End Region

End Class

End Namespace
