' Formats a worksheet as "Worksheet(workbook, sheet)" for diagnostic text, using invariant culture
' and returning "Nothing" for a null sheet.
Imports System.Globalization
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Galtario.API

Friend Module WorksheetExtensions
    Public Function DebugName(ByVal ws As Excel.Worksheet) As String
        If ws Is Nothing Then
            Return "Nothing"
        Else
            Return String.Format(CultureInfo.InvariantCulture, "Worksheet({0}, {1})", CType(ws.Parent, Excel.Workbook).Name, ws.Name)
        End If
    End Function
End Module
