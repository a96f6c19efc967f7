' Hosts a multiline editor for a worksheet cell's text and writes the edited text back to the
' active cell. SetText loads a value after converting line breaks and space runs, and the Save
' button reverses that conversion before calling InsertCellValue. Every edit, key, mouse and
' toolbar action ends in CheckButtons, which keeps the toolbar in step with the clipboard,
' selection and undo state. The shared TabSize drives both text conversions and the tab stops, and
' the font size is kept in AppReg.DbRegistry between sessions.
Imports My
Imports System.Runtime.InteropServices.Marshal
Imports Galtario.ExcelCore.ExcelFunctions
Imports Galtario.WinAPI.NativeMethods
Imports System.Globalization

Namespace SaveToDB
Public Class TaskPartCellEditor
    Inherits TaskPartBase

    Friend Property Application As Microsoft.Office.Interop.Excel.Application

    Friend Shared Property TabSize As Integer = 4
    ''' <summary>
    ''' Stays True once an undo has been possible, so Save stays enabled even after undoing back to
    ''' the loaded text; only SetText resets it.
    ''' </summary>
    Private InitialValueChanged As Boolean

    Public Overrides Sub Clear()
    End Sub

    Private Sub TaskPaneCellEditor_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ToolStrip1.Renderer = New TaskPaneToolStripRenderer

        ToolStrip1.ClickThrough = True
        'Buttons click through - style - to use render on not focused window
        'Windows style - to use render on not focused window

        Dim FontSize = AppReg.DbRegistry.CellEditorFontSize

        ' Zero or less means no stored size, so the designer font is kept.
        If FontSize > 0 Then
            Try
                EditBox.Font = New Font(EditBox.Font.FontFamily, FontSize)
            Catch ex As Exception
            End Try

            ' Setting the item fires the size handler, which exits at once because the parsed
            ' value equals the stored size.
            ToolStripComboBoxFontSize.SelectedItem = FontSize.ToString("G", CultureInfo.InvariantCulture)
        End If

        'tabs in the text box
        SetTabStops(EditBox.Handle, TabSize)
        ' Forces a redraw so the new tab stops apply to text already shown.
        EditBox.Invalidate()
        EditBox.Refresh()
    End Sub

    Public Sub SetText(text As String)
        ' Clearing the text and the undo buffer first keeps Undo from bringing back the previous
        ' cell's text.
        EditBox.Text = Nothing
        EditBox.ClearUndo2()

        EditBox.Text = CellTextToEditBox(text)
        ' Reset after the assignment, because the assignment's TextChanged runs CheckButtons and
        ' could set the flag.
        InitialValueChanged = False
    End Sub

    '''<summary>Replaces line break characters with line break characters of Windows edit boxes (Environment.NewLine)
    '''and groups of spaces with tabulation characters</summary>
    '''<remarks>Linebreak characters: http://www.fileformat.info/info/unicode/block/general_punctuation/list.htm
    '''<para>Sep 21, 2013</para></remarks>
    Friend Shared Function CellTextToEditBox(text As String) As String
        ' Null or empty input is returned as is.
        If String.IsNullOrEmpty(text) Then Return text

        'First replace all existing through 0x0a, then replace 0x0a with 0x0d0a = Environment.NewLine, then tabs
        Return text.Replace(vbCrLf, vbLf).Replace(vbLf, Environment.NewLine).Replace(New String(" "c, TabSize), vbTab)
    End Function


    '''<summary>Replaces line break characters with vbLf and tabulation characters with spaces</summary>
    '''<remarks>Linebreak characters: http://www.fileformat.info/info/unicode/block/general_punctuation/list.htm
    '''<para>Sep 21, 2013</para></remarks>
    Friend Shared Function EditBoxToCellText(text As String) As String
        ' Example with TabSize 4: "a" & vbTab & "b" & vbCrLf & "c" becomes "a    b" & vbLf & "c".
        If String.IsNullOrEmpty(text) Then Return text

        'First replace 0x0d0a with 0x0a, then tabs
        Return text.Replace(vbCrLf, vbLf).Replace(vbTab, New String(" "c, TabSize))
    End Function

    Private Sub CheckButtons()
        Try
            ' Reading the clipboard can throw, for example while another process holds it open, so
            ' the button is disabled on failure.
            PasteToolStripButton.Enabled = My.Computer.Clipboard.ContainsText()
        Catch ex As Exception
            PasteToolStripButton.Enabled = False
        End Try

        CutToolStripButton.Enabled = EditBox.SelectionLength > 0
        CopyToolStripButton.Enabled = CutToolStripButton.Enabled

        UndoToolStripButton.Enabled = EditBox.CanUndo2

        ' The Or makes the flag sticky: once the undo buffer is used, it stays True.
        InitialValueChanged = InitialValueChanged Or UndoToolStripButton.Enabled
        SaveToolStripButton.Enabled = InitialValueChanged
    End Sub

    Private Sub SaveToolStripButton_Click(sender As Object, e As EventArgs) Handles SaveToolStripButton.Click
        ' The edit box's CRLF breaks and tabs are converted back to LF and spaces before the value
        ' reaches the active cell.
        InsertCellValue(Application.ActiveCell, EditBoxToCellText(EditBox.Text))
        CheckButtons()
    End Sub

    Private Sub CutToolStripButton_Click(sender As Object, e As EventArgs) Handles CutToolStripButton.Click
        EditBox.Cut()
        CheckButtons()
    End Sub

    Private Sub CopyToolStripButton_Click(sender As Object, e As EventArgs) Handles CopyToolStripButton.Click
        EditBox.Copy()
        CheckButtons()
    End Sub

    Private Sub PasteToolStripButton_Click(sender As Object, e As EventArgs) Handles PasteToolStripButton.Click
        EditBox.Paste()
        CheckButtons()
    End Sub

    Private Sub UndoToolStripButton_Click(sender As Object, e As EventArgs) Handles UndoToolStripButton.Click
        EditBox.Undo2()
        CheckButtons()
    End Sub

    Private Sub EditBox_TextChanged(sender As Object, e As EventArgs) Handles EditBox.TextChanged
        CheckButtons()
    End Sub

    Private Sub EditBox_KeyUp(sender As Object, e As KeyEventArgs) Handles EditBox.KeyUp
        CheckButtons()
    End Sub

    Private Sub EditBox_MouseUp(sender As Object, e As MouseEventArgs) Handles EditBox.MouseUp
        CheckButtons()
    End Sub

    Private Sub ToolStripButtonSelectAll_Click(sender As Object, e As EventArgs) Handles ToolStripButtonSelectAll.Click
        EditBox.Focus()
        EditBox.SelectAll()
    End Sub

    Private Sub ToolStripComboBoxFontSize_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ToolStripComboBoxFontSize.SelectedIndexChanged
        ' The list items are parsed with the invariant culture, matching how Load formats the
        ' stored size.
        Dim FontSize = Int32.Parse(CStr(ToolStripComboBoxFontSize.SelectedItem), NumberStyles.Integer, CultureInfo.InvariantCulture)
        ' Skips rewriting the registry and rebuilding the font when the size is unchanged.
        If AppReg.DbRegistry.CellEditorFontSize = FontSize Then Exit Sub

        AppReg.DbRegistry.CellEditorFontSize = FontSize
        EditBox.Font = New Font(EditBox.Font.FontFamily, FontSize)
    End Sub

End Class
End Namespace
