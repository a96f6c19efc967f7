' Reacts to edits that touch the first column of a table with row numbers: when a value there now
' appears more than once in that column, it selects the touched cells and runs a built-in command
' bar control on them. Events and screen updating are paused around the command. The cleared
' address is kept in shared state so the next call for exactly that range is skipped once.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel

Namespace SaveToDB
Friend NotInheritable Class DbClearRowNumber

    Private Shared LastClearRowNumberRangeAddress As String = Nothing

    Private Sub New()
        ' no public constructor
    End Sub


    Friend Shared Sub ClearRowNumber(ByVal lo As ListObject, ByVal target As Range)
        Dim app As Application = lo.Application
        ' Nothing is done while a cut is pending.
        Select Case app.CutCopyMode
            Case XlCutCopyMode.xlCut
                Exit Sub
        End Select

        ' From here on, any COM error is ignored and execution continues with the next statement.
        On Error Resume Next

        If Not lo.HasRowNumbers Then Return

        Dim RowNumberRng As Range = lo.ListColumns(1).DataBodyRange

        Dim r As Range = app.Intersect(target, RowNumberRng)

        If r Is Nothing Then Exit Sub

        ' A repeat call for the last cleared range is skipped and resets the marker, so only one
        ' repeat is ignored.
        If r.Address = LastClearRowNumberRangeAddress Then
            LastClearRowNumberRangeAddress = Nothing
            Exit Sub
        End If

        Dim IsUpdate As Boolean = False
        For Each Cell As Range In r.Cells
            If Not Cell.Value Is Nothing Then
                If Not IsUpdate Then
                    ' Only the first non-empty cell is counted: e.g. column values 1, 2, 2 with
                    ' the edited cell holding 2 give a count of 2, so the command runs.
                    Dim y As Integer = app.WorksheetFunction.CountIf(RowNumberRng, Cell.Value)
                    'If CountIf is 1, this means that the value in the first column is unique.
                    '(or that there are now rows) There is no need to update the row numbers.
                    If y = 1 Then
                        Exit Sub
                    End If
                End If
                IsUpdate = True
            End If
        Next

        If Not IsUpdate Then Exit Sub

        Dim activeRange As Range = app.ActiveCell
        r.Select()
        Dim IsEnableEvents As Boolean = app.EnableEvents
        Dim IsScreenUpdating As Boolean = app.ScreenUpdating
        ' Screen updating and events are switched off only if they were on, and restored below
        ' under the same conditions.
        If IsScreenUpdating Then
            app.ScreenUpdatingLogged("ClearRowNumber", False)
        End If
        If IsEnableEvents Then
            app.EnableEvents = False
        End If

        app.CommandBars.FindControl(Id:=873).Execute()

        ' Returns to the cell that was active before the touched range was selected.
        app.Goto(activeRange)

        If IsEnableEvents Then app.EnableEvents = IsEnableEvents
        If IsScreenUpdating Then app.ScreenUpdatingLogged("ClearRowNumber", IsScreenUpdating)

        LastClearRowNumberRangeAddress = r.Address

    End Sub

End Class
End Namespace
