' Shows a month calendar for picking a date for one Excel cell. On load the form reads Target's
' value into the calendar. Choosing a date hides the form, writes the date to Target as a short
' date string and clears Target, so Target must be set before the form loads.
Imports System.Globalization
Imports System.Windows.Forms
Imports Microsoft.Office.Interop

Imports Galtario.Core
Imports Galtario.Data
Imports Galtario.ExcelCore

Namespace TableViews.Forms
Public Class FormCalendar

#Region "Calendar"

    'Currently selected cell
    Public Property Target() As Excel.Range

    Public Property CellDate() As DateTime
        Get
            Return MonthCalendar1.SelectionEnd
        End Get
        Set(ByVal value As DateTime)
            ' A default DateTime has year 1, so an unset value shows today instead.
            If CInt(value.Year) <= 1 Then
                value = DateTime.Now
            End If
            ' MonthCalendar throws for dates outside its MinDate to MaxDate range, so today is
            ' used as a fallback. SetDate, as Mono's SelectionEnd does not show the date's month.
            Try
                MonthCalendar1.SetDate(value)
            Catch aoorgeEx As ArgumentOutOfRangeException
                MonthCalendar1.SelectionEnd = DateTime.Now
            End Try
        End Set
    End Property

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        LocalizationManager.Load(Me)
        ClientSize = MonthCalendar1.PreferredSize

        ' Dates are tried before numbers. A non-negative number is read as an OLE Automation date
        ' serial, so 1.5 gives noon on 31 Dec 1899. Negative or non-numeric values fall back to
        ' today.
        If Target Is Nothing OrElse Target.Value Is Nothing Then
            CellDate = DateTime.Now
        ElseIf IsDate(Target.Value) Then
            CellDate = CDate(Target.Value)
        ElseIf Not IsNumeric(Target.Value) OrElse CDbl(Target.Value) < 0 Then
            CellDate = DateTime.Now
        Else
            CellDate = DateTime.FromOADate(CDbl(Target.Value))
        End If
    End Sub

    Private Sub Form_Deactivate(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Deactivate
    End Sub

#End Region 'Calendar

#Region "Event RaishOnValueChanged"

    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = Chr(Keys.Escape) Then
            Close()
        End If

    End Sub

    Private Sub MonthCalendar1_DateSelected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar1.DateSelected
        ' Once the form is hidden, a repeated DateSelected returns here and does not write the
        ' cell again.
        If Me.Visible = False Then Exit Sub
        Me.Visible = False

        If Target IsNot Nothing Then
            ExcelFunctions.InsertCellValue(Target, e.[End].ToShortDateString())
            Target = Nothing
        End If
    End Sub

#End Region

End Class
End Namespace
