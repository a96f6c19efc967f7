' A user control that edits the active Excel cell's text in a multi-line box and writes it back
' with Save. Text is converted on the way in (line feeds become CRLF, runs of TabSize spaces
' become tabs) and reversed on the way out. After each toolbar action, text change, key release or
' mouse release, CheckButtons recomputes which buttons are enabled. SetText loads a value and
' resets the edit flag, and Application must be set before Save is clicked.
Imports Galtario.ExcelCore

Namespace SaveToDB
Public Class TaskPaneCellEditor
    Inherits System.Windows.Forms.UserControl

    Friend Property Application As Microsoft.Office.Interop.Excel.Application

    ''' <summary>
    ''' Shared by all instances and used by both conversions and the tab stops, so changing it
    ''' affects every editor.
    ''' </summary>
    Private Shared _TabSize As Integer = 4

    Friend Shared Property TabSize As Integer
        Get
            Return _TabSize
        End Get
        Set(ByVal value As Integer)
            _TabSize = value
        End Set
    End Property

    Private Sub TaskPaneCellEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ToolStrip1.Renderer = New TaskPaneToolStripRenderer()
        ToolStrip1.ClickThrough = True

        ' Tab stops use the same TabSize that the conversions use to swap spaces for tabs.
        Galtario.WinAPI.NativeMethods.SetTabStops(EditBox.Handle, TabSize)
        EditBox.Invalidate()
        EditBox.Refresh()

    End Sub

    ''' <summary>
    ''' Stays False after SetText and becomes True once undo is available, then stays True until the
    ''' next SetText, so Save remains enabled even after everything is undone.
    ''' </summary>
    Private InitialValueChanged As Boolean


    Public Sub SetText(ByVal text As String)
        ' The box is emptied and its undo state cleared before the new text is assigned.
        EditBox.Text = Nothing
        EditBox.ClearUndo2()
        EditBox.Text = CellTextToEditBox(text)
        ' Reset after the assignment, because setting Text raises TextChanged, whose CheckButtons
        ' call could already have set the flag.
        InitialValueChanged = False

    End Sub

    Friend Shared Function CellTextToEditBox(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then Return text
        ' CRLF is first folded to LF so existing pairs do not become CR CRLF. With TabSize 4, "a"
        ' LF "b" plus four spaces plus "c" becomes "a" CRLF "b" tab "c", five spaces become a tab
        ' plus one space, and eight spaces become two tabs.
        Return text.Replace(ControlChars.CrLf, vbLf).Replace(vbLf, ControlChars.CrLf).Replace(New String(" "c, TabSize), ControlChars.Tab)

    End Function

    Friend Shared Function EditBoxToCellText(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then Return text
        ' This reverses the loading conversion, but tabs already in the cell come back as spaces.
        Return text.Replace(ControlChars.CrLf, vbLf).Replace(ControlChars.Tab, New String(" "c, TabSize))

    End Function

    Private Sub CheckButtons()
        Try
            ' Reading the clipboard can throw, and a failure is treated as nothing to paste.
            PasteToolStripButton.Enabled = My.Computer.Clipboard.ContainsText()
        Catch ex As Exception
            PasteToolStripButton.Enabled = False
        End Try

        ' Cut and copy are available only when text is selected.
        CutToolStripButton.Enabled = EditBox.SelectionLength > 0
        CopyToolStripButton.Enabled = CutToolStripButton.Enabled

        UndoToolStripButton.Enabled = EditBox.CanUndo2
        ' Once the flag is True, this keeps it True.
        InitialValueChanged = If(InitialValueChanged OrElse UndoToolStripButton.Enabled, True, False)
        SaveToolStripButton.Enabled = InitialValueChanged
    End Sub

    Private Sub SaveToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripButton.Click
        ' The edit box text is converted back to cell form and written to whichever cell is active
        ' now, which may differ from the cell that was loaded.
        ExcelFunctions.InsertCellValue(Application.ActiveCell, EditBoxToCellText(EditBox.Text))
        CheckButtons()

    End Sub

    Private Sub CutToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CutToolStripButton.Click
        EditBox.Cut()
        CheckButtons()
    End Sub

    Private Sub CopyToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToolStripButton.Click
        EditBox.Copy()
        CheckButtons()
    End Sub

    Private Sub PasteToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasteToolStripButton.Click
        EditBox.Paste()
        CheckButtons()
    End Sub

    Private Sub UndoToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UndoToolStripButton.Click
        EditBox.Undo2()
        CheckButtons()
    End Sub

    Private Sub EditBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditBox.TextChanged
        CheckButtons()
    End Sub

    ''' <summary>
    ''' Selection changes do not raise TextChanged, so key and mouse releases also recheck cut and
    ''' copy.
    ''' </summary>
    Private Sub EditBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles EditBox.KeyUp
        CheckButtons()
    End Sub

    Private Sub EditBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles EditBox.MouseUp
        CheckButtons()
    End Sub

End Class

End Namespace
