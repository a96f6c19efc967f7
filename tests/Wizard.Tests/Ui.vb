Imports System.Data.Common
Imports System.Reflection
Imports System.Windows.Forms
Imports Galtario.ConnectionWizard
Imports Galtario.Data

''' <summary>
''' Drives FormConnect as a user does: shows it, fills the page controls and clicks its buttons.
''' Modal dialogs that the wizard opens are answered by a timer: message boxes are recorded and
''' answered Yes (or OK), the SQL editor gets EditorSql and OK.
''' </summary>
Friend NotInheritable Class Wizard
    Implements IDisposable
    Friend ReadOnly Form As New FormConnect()
    Friend ReadOnly Messages As New List(Of String)
    Friend EditorSql As String
    Private WithEvents Closer As New Timer With {.Interval = 50}

    Friend Sub New(mode As ConnectDialogMode, Optional setup As Action(Of DbConnectionData) = Nothing)
        Form.DialogMode = mode
        If setup IsNot Nothing Then setup(Form.ConnectionData)
        Closer.Start()
        Form.Show()
        Pump()
    End Sub

    Friend Function Page(Of T As PageBase)() As T
        Assert.IsType(Of T)(Form.SelectedPage)
        Return DirectCast(Form.SelectedPage, T)
    End Function

    Friend Sub Click(b As Button)
        b.PerformClick()
        Pump()
    End Sub

    Friend Sub NextPage()
        Assert.True(Form.ButtonNext.Enabled, $"Next is disabled on {Form.SelectedPage.Name}: {String.Join(" | ", Messages)}")
        Click(Form.ButtonNext)
    End Sub

    Friend Sub Finish()
        Assert.True(Form.ButtonFinish.Enabled, $"Finish is disabled on {Form.SelectedPage.Name}: {String.Join(" | ", Messages)}")
        Click(Form.ButtonFinish)
    End Sub

    ''' <summary>Types into a control and leaves it with Tab, so its bindings take the value.</summary>
    Friend Sub Type(control As Control, text As String)
        control.Focus()
        control.Text = text
        Form.SelectNextControl(control, True, True, True, True)
        Pump()
    End Sub

    ''' <summary>Opens a drop-down list and picks an item, as a user does with the mouse.</summary>
    Friend Sub Pick(combo As ComboBox, item As String)
        combo.Focus()
        Raise(combo, "OnDropDown")
        combo.SelectedIndex = combo.FindStringExact(item)
        Assert.True(combo.SelectedIndex >= 0, $"{item} is not in {combo.Name}: {String.Join(" | ", Messages)}")
        Raise(combo, "OnSelectionChangeCommitted")
        Raise(combo, "OnDropDownClosed")
        Form.ValidateChildren()
        Pump()
    End Sub

    Private Shared Sub Raise(control As Control, handler As String, Optional e As EventArgs = Nothing)
        control.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {If(e, EventArgs.Empty)})
    End Sub

    Friend Shared Sub Pump()
        For i As Integer = 1 To 10
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>Selects the grid row whose cell in the given column holds text.</summary>
    Friend Shared Sub SelectRow(grid As DataGridView, column As DataGridViewColumn, text As String)
        Dim row = grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) String.Equals(CStr(r.Cells(column.Index).Value), text, StringComparison.OrdinalIgnoreCase))
        grid.ClearSelection()
        grid.CurrentCell = row.Cells(column.Index)
        row.Selected = True
        Pump()
    End Sub

    ''' <summary>Clicks the middle of a grid cell with the left mouse button.</summary>
    Friend Shared Sub ClickCell(grid As DataGridView, column As Integer, row As Integer)
        Dim r = grid.GetCellDisplayRectangle(column, row, False)
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, r.X + r.Width \ 2, r.Y + r.Height \ 2, 0)
        For Each handler In {"OnMouseDown", "OnMouseUp", "OnMouseClick"}
            Raise(grid, handler, e)
        Next
        Pump()
    End Sub

    ''' <summary>
    ''' Clicks a column header and picks a value from the list that the header opens, as a user
    ''' filters an auto-filter column.
    ''' </summary>
    Friend Shared Sub PickHeaderValue(grid As DataGridView, column As DataGridViewColumn, value As String)
        Dim r = grid.GetCellDisplayRectangle(column.Index, -1, False)
        Raise(grid, "OnColumnHeaderMouseClick", New DataGridViewCellMouseEventArgs(column.Index, -1, r.Width \ 2, r.Height \ 2, New MouseEventArgs(MouseButtons.Left, 1, r.X + r.Width \ 2, r.Y + r.Height \ 2, 0)))
        ' The list is a ContextMenuStrip that no control holds; Mono's ToolStripManager keeps every
        ' tool strip it has seen.
        Dim strips = CType(GetType(ToolStripManager).GetField("toolstrips", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), List(Of WeakReference))
        Dim menu = strips.Select(Function(s) TryCast(s.Target, ContextMenuStrip)).Last(Function(m) m IsNot Nothing AndAlso m.Visible)
        Dim item = menu.Items.Cast(Of ToolStripItem)().FirstOrDefault(Function(i) i.Text = value)
        Assert.True(item IsNot Nothing, $"{value} is not in the list of {column.Name}")
        item.PerformClick()
        menu.Close()
        Pump()
    End Sub

    Private Sub Closer_Tick(sender As Object, e As EventArgs) Handles Closer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.GetType().Name = "MessageBoxForm" Then
                Dim flags = BindingFlags.NonPublic Or BindingFlags.Instance
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", flags).GetValue(f)))
                Dim buttons = CType(f.GetType().GetField("msgbox_buttons", flags).GetValue(f), MessageBoxButtons)
                f.DialogResult = If(buttons = MessageBoxButtons.YesNo OrElse buttons = MessageBoxButtons.YesNoCancel, DialogResult.Yes, DialogResult.OK)
            ElseIf TypeOf f Is FormSqlEditor AndAlso f.Visible Then
                DirectCast(f, FormSqlEditor).TextBoxSQL.Text = EditorSql
                DirectCast(f, FormSqlEditor).ButtonOK.PerformClick()
            ElseIf f IsNot Form AndAlso f.Modal Then
                ' Any other dialog (an unhandled exception, say) is recorded and closed.
                Messages.Add(f.GetType().Name & ": " & String.Join(" ", f.Controls.Cast(Of Control)().Select(Function(c) c.Text)))
                f.Close()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Closer.Stop()
        If Not Form.IsDisposed Then Form.Close() : Form.Dispose()
        Pump()
    End Sub
End Class

''' <summary>The test databases (127.0.0.1, testdb, test/test) through the providers that App.config registers.</summary>
Friend Module Db
    Friend Function ProviderName(server As String) As String
        Return If(server = "MySql", "MySql.Data.MySqlClient", "Npgsql")
    End Function

    Friend Function Query(server As String, sql As String) As DataTable
        Dim factory = DbProviderFactories.GetFactory(ProviderName(server))
        Using cn = factory.CreateConnection()
            cn.ConnectionString = If(server = "MySql",
                "Server=127.0.0.1;Port=3306;Database=testdb;User ID=test;Password=test",
                "Host=127.0.0.1;Port=5432;Database=testdb;Username=test;Password=test")
            cn.Open()
            Dim table As New DataTable()
            For Each statement In sql.Split(";"c).Where(Function(s) s.Trim().Length > 0)
                Using cmd = cn.CreateCommand()
                    cmd.CommandText = statement
                    table = New DataTable()
                    table.Load(cmd.ExecuteReader())
                End Using
            Next
            Return table
        End Using
    End Function

    ''' <summary>The connection the add-in keeps for a table, as DbObjectConnection writes it.</summary>
    Friend Function ExcelConnectionString(server As String) As String
        Dim c As New DbObjectConnection()
        c.Provider = DbProviders.GetProvider(ProviderName(server))
        c.Server = "127.0.0.1"
        c.Database = "testdb"
        c.UserName = "test"
        c.Password = "test"
        Return c.ExcelConnectionString
    End Function
End Module
