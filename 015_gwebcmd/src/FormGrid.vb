' Shows a DataTable in a grid window that can swap rows for columns, turning the first row into
' field and value pairs when transposition is forced or when the automatic mode sees a single row.
' Setting Data picks the layout, builds a transposed copy if needed, and resizes only while the
' form is visible, so Form_Load does the first full resize. A multiline status string is replaced
' in the footer by a prompt and opens in an HTML window on click, while a single-line one shows in
' a message box. Escape closes the form.
Namespace Global.Galtario.Core
Public Class FormGrid

    ''' <summary>
    ''' AsIs never transposes, Transpose always does, and TransposeAuto decides for each table
    ''' assigned to Data.
    ''' </summary>
    Public Enum ShowDataMode
        AsIs
        Transpose
        TransposeAuto
        ' The add-in's names of the same modes.
        Normal = AsIs
        Transposed = Transpose
        Auto = TransposeAuto
        TransposedAutomatic = TransposeAuto
    End Enum
    Private FieldColumnName As String
    Private ValueColumnName As String
    Public Property TransposeMode As ShowDataMode = ShowDataMode.AsIs
    Private IsTransposed As Boolean = False

    Sub New()
        InitializeComponent()
        ' Replace removes the key prefix from the returned text, so if the key itself comes back
        ' the header reads Field or Value.
        FieldColumnName = LocalizationManager.GetString("ColumnName_Field").Replace("ColumnName_", "")
        ValueColumnName = LocalizationManager.GetString("ColumnName_Value").Replace("ColumnName_", "")
    End Sub

    Property Data() As DataTable
        Get
            Return CType(Table.DataSource, DataTable)
        End Get
        Set(ByVal value As DataTable)
            If value Is Nothing Then
                Table.DataSource = Nothing
            Else
                Dim OldIsTransposed As Boolean = IsTransposed
                ' Under TransposeAuto, one row transposes and three rows do not, while zero rows
                ' keep the previous layout because IsTransposed still holds its old value here.
                IsTransposed = TransposeMode = ShowDataMode.Transpose Or (TransposeMode = ShowDataMode.TransposeAuto AndAlso _
                    (value.Rows.Count = 1 Or (value.Rows.Count = 0 AndAlso IsTransposed)))
                If IsTransposed Then
                    Table.DataSource = TransposeDataTable(value)
                Else
                    Table.DataSource = value
                End If
                ' The whole window is resized only when the layout flipped; otherwise only the
                ' columns are adjusted.
                If Me.Visible Then ResizeForm(OldIsTransposed <> IsTransposed)
            End If
        End Set
    End Property

    Private Function TransposeDataTable(ByVal dt As DataTable) As DataTable
        Dim result As DataTable = Nothing
        Try
            result = New DataTable
            result.Locale = dt.Locale
            result.BeginLoadData()
            If result.Columns.Count = 0 Then
                result.Columns.Add(New DataColumn(FieldColumnName, GetType(Object)))
                result.Columns.Add(New DataColumn(ValueColumnName, GetType(Object)))
            Else
                result.Rows.Clear()
            End If
            ' With no rows, each source column still gets a line, with an empty value.
            If dt.Rows.Count = 0 Then
                For Each column As DataColumn In dt.Columns
                    result.Rows.Add(column.ColumnName, Nothing)
                Next
            Else
                For Each column As DataColumn In dt.Columns
                    Dim value As Object = dt.Rows(0)(column.Ordinal)
                    ' A DateTime at midnight shows as a short date, one whose date part is
                    ' DateTime.MinValue shows as a short time, and any other keeps its full value.
                    If TypeOf value Is DateTime Then
                        Dim vdt As DateTime = CDate(value)
                        If vdt = vdt.Date Then
                            value = vdt.ToShortDateString
                        ElseIf vdt.Date = DateTime.MinValue Then
                            value = vdt.ToShortTimeString
                        End If
                    End If
                    result.Rows.Add(column.ColumnName, value)
                Next
            End If
            result.EndLoadData()
            ' Clearing result before returning means the Finally block disposes the table only
            ' when an exception interrupted the build.
            Dim r As DataTable = result
            result = Nothing
            Return r
        Finally
            If result IsNot Nothing Then result.Dispose()
        End Try
    End Function

    Private _StatusString As String
    Public Property StatusString() As String
        Get
            Return _StatusString
        End Get
        Set(ByVal value As String)
            _StatusString = value
            ' Multiline text would not fit the label, so a prompt stands in; StatusStrip_Click
            ' tests the same condition to decide between the HTML window and a message box.
            If Not String.IsNullOrEmpty(value) AndAlso value.IndexOfAny(New Char() {ControlChars.Lf, ControlChars.Cr}) >= 0 Then
                LabelCommandText.Text = LocalizationManager.GetString("Click to view the query command")
            Else
                LabelCommandText.Text = value
            End If
        End Set
    End Property

    Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ResizeForm(True)
    End Sub

    Private Sub ResizeForm(ByVal resizeWindow As Boolean)
        If resizeWindow Then
            FormService.ResizeFormAndDataGridViewColumns(Me, Table)
        Else
            ' A transposed grid fills its width with both columns, so sizing columns to content is
            ' skipped for it.
            If Not IsTransposed Then
                FormService.ResizeDataGridViewColumns(Me, Table)
            End If
        End If
        If IsTransposed Then
            Table.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            Table.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Table.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Else
            FormService.SetDataGridViewAlignment(Table)
        End If
        ' Clears the selection the grid gives its first cell on binding.
        If Table.CurrentCell IsNot Nothing Then Table.CurrentCell.Selected = False
    End Sub

    ''' <summary>
    ''' The form appears without taking focus from the window that opened it.
    ''' </summary>
    Protected Overrides ReadOnly Property ShowWithoutActivation() As Boolean
        Get
            Return True
        End Get
    End Property

    Private Sub Form_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub Table_DataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs) Handles Table.DataError
        ' Handling this event keeps the grid's default error dialog from appearing for values it
        ' cannot display.
        e.Cancel = True
    End Sub

    Private Sub StatusStrip_Click(ByVal sender As Object, ByVal e As EventArgs) Handles StatusStrip.Click
        If Not String.IsNullOrEmpty(_StatusString) Then
            If _StatusString.IndexOfAny(New Char() {ControlChars.Lf, ControlChars.Cr}) >= 0 Then
                Dim formCommand As FormHtml = New FormHtml()
                Try
                    formCommand.Text = LocalizationManager.GetString("Query Command of {0}", Me.Text)
                    formCommand.HtmlText = _StatusString
                    formCommand.ShowDialog()
                Finally
                    formCommand.Dispose()
                End Try
                ' After the command has been viewed once, the footer prompt changes wording.
                LabelCommandText.Text = LocalizationManager.GetString("Click to view the multiline code")
            Else
                MsgBox(_StatusString, MsgBoxStyle.OkOnly, LocalizationManager.GetString("Query Command of {0}", Me.Text))
            End If
        End If
    End Sub
End Class
End Namespace
