Imports System.Reflection
Imports System.Windows.Forms
Imports ConnectionManager

''' <summary>
''' The main window shown as the program shows it, with a timer that answers what opens modally: message boxes
''' are recorded and answered (Yes to Yes/No, YesNoCancelAnswer to Yes/No/Cancel, else OK), a file dialog gets the path queued
''' in FilePaths and its Open/Save button, any other dialog (the wizard, About) runs the next action of Dialogs.
''' </summary>
Friend NotInheritable Class Ui
    Implements IDisposable
    Friend ReadOnly Form As New FormConnectionManager()
    Friend ReadOnly Messages As New List(Of String)
    Friend ReadOnly FilePaths As New Queue(Of String)
    Friend ReadOnly Dialogs As New Queue(Of Action(Of Form))
    Friend YesNoCancelAnswer As DialogResult = DialogResult.No
    ''' <summary>What the actions of Dialogs threw (the dialog is then closed).</summary>
    Friend ReadOnly Errors As New List(Of Exception)
    Private ReadOnly Running As New HashSet(Of Form)
    Private WithEvents Closer As New Timer With {.Interval = 50}
    Private WithEvents Driver As New Timer With {.Interval = 50}

    ''' <summary>Shows the window and opens the file (if given) through File, Open.</summary>
    Friend Sub New(Optional file As String = Nothing)
        Closer.Start()
        Driver.Start()
        Form.Show()
        Pump()
        Messages.Clear() ' the test runner's first argument was opened as the command line's file
        If file Is Nothing Then Return
        FilePaths.Enqueue(file)
        Click(Form.MenuItemFileOpen)
    End Sub

    ''' <summary>The file's entries as "section|name|providerName|connectionString".</summary>
    Friend Shared Function Entries(file As String) As String()
        Return Xml.Linq.XDocument.Load(file).Root.Elements().Where(Function(s) s.Name.LocalName.EndsWith("onnectionStrings")).
            SelectMany(Function(s) s.Elements("add").Select(Function(a) String.Join("|", s.Name.LocalName, a.@name, a.@providerName, a.@connectionString))).
            OrderBy(Function(x) x).ToArray()
    End Function

    ''' <summary>A new .config in the temp folder with the given add elements in its two sections.</summary>
    Friend Shared Function ConfigFile(name As String, enabled As String, disabled As String) As String
        Dim dir = IO.Path.Combine(IO.Path.GetTempPath(), "connmgr-tests")
        IO.Directory.CreateDirectory(dir)
        Dim file = IO.Path.Combine(dir, name)
        IO.File.WriteAllText(file, "<?xml version=""1.0"" encoding=""utf-8""?><configuration><configSections><section name=""disabledConnectionStrings"" " &
            "type=""System.Configuration.ConnectionStringsSection, System.Configuration, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a"" /></configSections>" &
            "<connectionStrings>" & enabled & "</connectionStrings><disabledConnectionStrings>" & disabled & "</disabledConnectionStrings></configuration>")
        Return file
    End Function

    Friend Shared Sub Pump()
        For i As Integer = 1 To 10
            Application.DoEvents()
        Next
    End Sub

    Friend Sub Click(item As ToolStripItem)
        item.PerformClick()
        Pump()
    End Sub

    Friend Function Grid() As DataGridView
        Return Form.TableConnections
    End Function

    ''' <summary>The rows as "Enabled|Name|ProviderName|ConnectionString".</summary>
    Friend Function Rows() As String()
        Return Grid.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
            Select(Function(r) String.Join("|", {0, 1, 2, 3}.Select(Function(i) CStr(r.Cells(i).Value)))).ToArray()
    End Function

    ''' <summary>Types a value into a cell as the user does (check box: a click).</summary>
    Friend Sub Edit(rowIndex As Integer, column As DataGridViewColumn, value As Object)
        Dim g = Grid()
        g.CurrentCell = g(column.Index, rowIndex)
        If TypeOf column Is DataGridViewCheckBoxColumn Then
            If CBool(g.CurrentCell.EditedFormattedValue) <> CBool(value) Then
                ' The grid hands a click on the box to the cell.
                GetType(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(g, {New DataGridViewCellEventArgs(column.Index, rowIndex)})
            End If
        Else
            g.BeginEdit(True)
            g.EditingControl.Text = CStr(value)
            g.NotifyCurrentCellDirty(True)
            g.EndEdit()
        End If
        Pump()
    End Sub

    ''' <summary>Types into a text box or combo box and leaves it, so its data binding takes the text.</summary>
    Friend Shared Sub Type(control As Control, text As String)
        control.Text = text
        For Each b As Binding In control.DataBindings
            If b.PropertyName = "Text" Then b.WriteValue()
        Next
        Pump()
    End Sub

    ''' <summary>Opens a combo box's list and picks the item (a drop-down list) or types the text.</summary>
    Friend Shared Sub Pick(combo As ComboBox, text As String)
        Dim flags = BindingFlags.NonPublic Or BindingFlags.Instance
        GetType(ComboBox).GetMethod("OnDropDown", flags).Invoke(combo, {EventArgs.Empty})
        Pump()
        If combo.DropDownStyle = ComboBoxStyle.DropDownList Then combo.SelectedIndex = combo.FindStringExact(text) Else combo.Text = text
        GetType(ComboBox).GetMethod("OnSelectionChangeCommitted", flags).Invoke(combo, {EventArgs.Empty})
        Type(combo, combo.Text)
    End Sub

    ''' <summary>Selects whole rows by their row headers.</summary>
    Friend Sub SelectRows(ParamArray indexes() As Integer)
        Dim g = Grid()
        g.ClearSelection()
        g.CurrentCell = g(1, indexes(0))
        For Each i In indexes
            g.Rows(i).Selected = True
        Next
        Pump()
    End Sub

    Private Sub Closer_Tick(sender As Object, e As EventArgs) Handles Closer.Tick
        Dim flags = BindingFlags.NonPublic Or BindingFlags.Instance
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not f.Visible OrElse f Is Form OrElse Running.Contains(f) Then Continue For
            If f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", flags).GetValue(f)))
                Dim buttons = CType(f.GetType().GetField("msgbox_buttons", flags).GetValue(f), MessageBoxButtons)
                f.DialogResult = If(buttons = MessageBoxButtons.YesNo, DialogResult.Yes, If(buttons = MessageBoxButtons.YesNoCancel, YesNoCancelAnswer, DialogResult.OK))
            ElseIf TypeOf f Is ThreadExceptionDialog Then
                Errors.Add(New Exception(String.Join(" ", f.Controls.Cast(Of Control)().Select(Function(c) c.Text))))
                f.DialogResult = DialogResult.Abort
            ElseIf f.GetType().Name = "DialogForm" Then
                For Each dialog As FileDialog In {Form.OpenFileDialog1, Form.SaveFileDialog1}
                    If dialog.GetType().GetField("form", flags).GetValue(dialog) IsNot f OrElse FilePaths.Count = 0 Then Continue For
                    GetType(FileDialog).GetField("fileNameComboBox", flags).GetValue(dialog).Text = FilePaths.Dequeue()
                    DirectCast(GetType(FileDialog).GetField("openSaveButton", flags).GetValue(dialog), Button).PerformClick()
                Next
            End If
        Next
    End Sub

    ''' <summary>A second timer: its ticks go on (answering message boxes) while the first runs an action.</summary>
    Private Sub Driver_Tick(sender As Object, e As EventArgs) Handles Driver.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not f.Visible OrElse f Is Form OrElse Running.Contains(f) OrElse Dialogs.Count = 0 OrElse {"MessageBoxForm", "DialogForm"}.Contains(f.GetType().Name) Then Continue For
            Running.Add(f)
            Try
                Dialogs.Dequeue()(f)
                If f.Visible Then Throw New InvalidOperationException(f.Text & " stayed open: " & String.Join(" | ", Messages))
            Catch ex As Exception
                Errors.Add(ex)
                f.Close()
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Close()
        Pump()
        Closer.Stop()
        Driver.Stop()
        Form.Dispose()
        FormConnectionManager.DisplayLanguage = "en-US"
    End Sub
End Class
