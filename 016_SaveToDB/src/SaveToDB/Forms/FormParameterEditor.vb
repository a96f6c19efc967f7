Imports System.Windows.Forms
Imports Galtario.Core
Imports Galtario.Data

Namespace SaveToDB.Forms
    ''' <summary>
    ''' Edits the value list of a parameter, one value a line.
    ''' </summary>
    Friend Class FormParameterEditor
        Inherits Form

        Friend Property ParameterName As String
        Friend Property ExcelDataType As DbExcelType
        ''' <summary>
        ''' Input and result of the dialog. OnLoad shows these lines, and OnFormClosing replaces the
        ''' list with the text box's lines only when the dialog ends with OK.
        ''' </summary>
        Friend Property Items As List(Of String) = New List(Of String)

        ''' <summary>
        ''' AcceptsReturn lets Enter start a new line, so each value can go on its own line.
        ''' </summary>
        Private ReadOnly TextBoxValues As New TextBox() With {.Multiline = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill, .AcceptsReturn = True}
        Private ReadOnly ButtonOK As New Button() With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
        Private ReadOnly ButtonCancel As New Button() With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}

        Friend Sub New()
            Dim panel As New Panel() With {.Dock = DockStyle.Bottom, .Height = 30}
            panel.Controls.AddRange(New Control() {ButtonOK, ButtonCancel})
            Controls.AddRange(New Control() {TextBoxValues, panel})
            ' With no accept button, Enter does not close the form. Escape still cancels through
            ' CancelButton.
            AcceptButton = Nothing
            CancelButton = ButtonCancel
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Drawing.Size(320, 360)
            MinimizeBox = False
            MaximizeBox = False
            ShowInTaskbar = False
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            ' Captions are localized on load rather than in the constructor, with the parameter
            ' name filled into the title.
            Text = LocalizationManager.GetString("Values of {0}", ParameterName)
            ButtonOK.Text = LocalizationManager.GetString("OK")
            ButtonCancel.Text = LocalizationManager.GetString("Cancel")
            TextBoxValues.Lines = Items.ToArray()
            MyBase.OnLoad(e)
        End Sub

        Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
            ' A new list is assigned rather than the old one being changed, so callers must read
            ' Items again after the dialog. Any other dialog result keeps the original list.
            If DialogResult = DialogResult.OK Then Items = TextBoxValues.Lines.ToList()
            MyBase.OnFormClosing(e)
        End Sub
    End Class
End Namespace
