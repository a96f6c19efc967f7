' Shared add-in state and helpers. These are the sheet names that mark and store add-in data in a
' workbook, the Excel culture, and a DataComplete flag kept in WebAuthSecurity. There are also
' lookups of a table's save key through DbListObjects. A workbook counts as add-in enabled when
' its data sheet exists.
Imports Galtario.ExcelEvents
Imports Microsoft.Office.Interop

Namespace SaveToDB
    Friend NotInheritable Class AddInGlobal

        Private Shared _ExcelCultureInfo As System.Globalization.CultureInfo

        ''' <summary>
        ''' Sheets are looked up by these exact names, and the presence of DataSheetName is what
        ''' AddInEnabled tests.
        ''' </summary>
        Friend Const TableViewsSheetName As String = "TableViews_Data"
        Friend Const DataSheetName As String = "SaveToDB_Data"
        Friend Const LoadedSheetName As String = "SaveToDB_LoadedID"
        Friend Const UpdatedSheetName As String = "SaveToDB_UpdatedID"
        Friend Const DebugSheetName As String = "SaveToDB_SQLDebug"

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Current excel culture.
        ''' </summary>
        Friend Shared Property ExcelCultureInfo() As System.Globalization.CultureInfo
            Get
                Return _ExcelCultureInfo
            End Get
            Set(value As System.Globalization.CultureInfo)
                ' The first assignment, made while no culture is stored, also appends one
                ' character each to WebAuthSecurity Salt, IV and Password. Later assignments only
                ' replace the culture, unless it was reset to Nothing first.
                If _ExcelCultureInfo Is Nothing Then
                    Galtario.WebAuth.WebAuthSecurity.Salt.AppendChar("n"c)
                    Galtario.WebAuth.WebAuthSecurity.IV.AppendChar("B"c)
                    Galtario.WebAuth.WebAuthSecurity.Password.AppendChar("h"c)
                End If
                _ExcelCultureInfo = value
            End Set
        End Property

        ''' <summary>
        ''' Passes straight through to WebAuthSecurity.DataComplete, so no state is kept in this
        ''' class.
        ''' </summary>
        Friend Shared Property DataComplete() As Boolean
            Get
                Return Galtario.WebAuth.WebAuthSecurity.DataComplete
            End Get
            Set(value As Boolean)
                Galtario.WebAuth.WebAuthSecurity.DataComplete = value
            End Set
        End Property

        Friend Shared Function GetTableViewSaveKey(lo As Excel.ListObject) As String
            Dim value = DbListObjects.GetDbListObject(lo)
            Return If(value.IsSaveToDbTable, value.ObjectSaveKey, Nothing)
        End Function
        ''' <summary>
        ''' Returns Nothing for tables that are not SaveToDB tables. For a pivot table the key comes
        ''' from its connected object, not from the pivot itself.
        ''' </summary>
        Friend Shared Function GetTableViewSaveKey(pt As Excel.PivotTable) As String
            Dim value = DbListObjects.GetDbListObject(pt)
            Return If(value.IsSaveToDbTable, value.ConnectedObject.ObjectSaveKey, Nothing)
        End Function

        Friend Shared Function AddInEnabled(wb As Excel.Workbook) As Boolean
            Return WorksheetExists(wb, DataSheetName)
        End Function

        Friend Shared Function WorksheetExists(wb As Excel.Workbook, sheetName As String) As Boolean
            Return ExcelEvents.SheetExists(wb, sheetName)
        End Function

        ''' <summary>
        ''' Takes in the sheet list of the sheet's workbook at once, so a sheet just added and
        ''' renamed is known under its new name.
        ''' </summary>
        Friend Shared Sub CheckSheet(ws As Excel.Worksheet)
            ExcelEvents.CheckSheets(CType(ws.Parent, Excel.Workbook))
        End Sub

    End Class
End Namespace
