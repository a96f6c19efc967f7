Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports ExcelHost
Imports Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The add-in in the test process, started as stubs/ExcelHost/Program.vb starts it: Excel with Book1, the host window,
''' ThisAddIn (Initialize, automation object, ribbon: GetCustomUI and onLoad, FinishInitialization); Dispose closes the
''' window, which closes the workbooks and runs the add-in's shutdown. Ribbon controls are pressed through the host's
''' ribbon (the add-in's callbacks); a failing callback fails the test. Dialogs are answered by a timer: OnDialog actions
''' for the forms a test expects, message boxes are recorded in Messages and answered with MessageAnswer (OK where
''' there is only OK), any other modal dialog is recorded and closed.
''' </summary>
Friend NotInheritable Class AddInSession
    Implements IDisposable
    Friend ReadOnly App As New Excel.Application()
    Friend ReadOnly Form As HostForm
    Friend ReadOnly AddIn As Microsoft.Office.Tools.AddInBase
    Friend ReadOnly Ribbon As RibbonHost
    ''' <summary>Texts of the message boxes shown (and of unexpected modal dialogs).</summary>
    Friend ReadOnly Messages As New List(Of String)
    ''' <summary>The answer to a Yes/No(/Cancel) message box.</summary>
    Friend MessageAnswer As DialogResult = DialogResult.Yes
    Private ReadOnly _handlers As New List(Of Tuple(Of Func(Of Form, Boolean), Action(Of Form)))
    Private ReadOnly _handled As New HashSet(Of Form)
    Private ReadOnly _errors As New StringWriter()
    Private ReadOnly _stderr As TextWriter = Console.Error
    Private WithEvents Answerer As New Timer With {.Interval = 50}

    Friend Sub New()
        Dim dir = AppDomain.CurrentDomain.BaseDirectory
        ' As installed: translations beside the add-in (the folder's creation time is the install date).
        Directory.CreateDirectory(Path.Combine(dir, "Languages"))
        Console.SetError(_errors)
        Answerer.Start()
        App.Workbooks.Add()
        Dim factory As New Microsoft.Office.Tools.Excel.ApplicationFactory(App)
        Form = New HostForm(App, factory)
        App.HostHwnd = Form.Handle.ToInt32()
        Dim t = GetType(SaveToDB.ThisAddIn)
        AddIn = DirectCast(Activator.CreateInstance(t, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance, Nothing,
                                                    New Object() {factory, New Services(App)}, Nothing), Microsoft.Office.Tools.AddInBase)
        AddIn.RunInitialize()
        App.AddIns.Items.Add(New COMAddIn() With {.ProgId = "SaveToDB", .Description = "SaveToDB", .[Object] = AddIn.RunRequestComAddInAutomationService()})
        Form.LoadRibbon(AddIn.RunCreateRibbonExtensibilityObject())
        Ribbon = DirectCast(GetType(HostForm).GetField("_ribbon", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form), RibbonHost)
        Assert.True(Ribbon IsNot Nothing, "no ribbon: " & _errors.ToString())
        AddIn.RunFinishInitialization()
        Form.AddIn = AddIn
        Form.Show()
        Pump()
        CheckErrors("start")
    End Sub

    Private NotInheritable Class Services
        Implements IServiceProvider
        Private ReadOnly _app As Excel.Application
        Public Sub New(app As Excel.Application)
            _app = app
        End Sub
        Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
            Return If(serviceType.IsInstanceOfType(_app), _app, Nothing)
        End Function
    End Class

#Region "Ribbon"
    Friend Function Item(id As String) As ToolStripItem
        Pump()
        Dim it = Ribbon.Find(id)
        Assert.True(it IsNot Nothing, id & " is not on the ribbon")
        Return it
    End Function

    ''' <summary>Presses a button (also one in a menu) or toggles a check box, as the user does; it must be enabled.</summary>
    Friend Sub Click(id As String)
        Dim it = Item(id)
        Assert.True(it.Enabled, id & " is disabled")
        it.PerformClick()
        Pump()
        CheckErrors(id)
    End Sub

    ''' <summary>Picks an item of a drop-down or combo box by its label; a combo box takes any text (typed, then Enter).</summary>
    Friend Sub [Select](id As String, text As String)
        Dim cb = DirectCast(Item(id), ToolStripComboBox)
        Assert.True(cb.Enabled, id & " is disabled")
        Dim i = cb.FindStringExact(text)
        If i >= 0 AndAlso i <> cb.SelectedIndex Then
            cb.SelectedIndex = i
        ElseIf cb.DropDownStyle = ComboBoxStyle.DropDown Then
            cb.Text = text
            GetType(ToolStripControlHost).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(cb, {New KeyEventArgs(Keys.Enter)})
        Else
            Assert.True(i >= 0, text & " is not in " & id & ": " & String.Join("|", Items(id)))
        End If
        Pump()
        CheckErrors(id)
    End Sub

    Friend Function Enabled(id As String) As Boolean
        Return Item(id).Enabled
    End Function

    Friend Function Label(id As String) As String
        Return Item(id).Text
    End Function

    ''' <summary>The items a drop-down or combo box lists.</summary>
    Friend Function Items(id As String) As String()
        Return DirectCast(Item(id), ToolStripComboBox).Items.Cast(Of Object).Select(Function(o) CStr(o)).ToArray()
    End Function
#End Region

#Region "Sheet"
    Friend ReadOnly Property Sheet As Excel.Worksheet
        Get
            Return DirectCast(App.ActiveSheet, Excel.Worksheet)
        End Get
    End Property

    ''' <summary>Selects a cell or range of the active sheet, as a click in the grid does (raises SheetSelectionChange).</summary>
    Friend Sub SelectCell(address As String)
        Sheet.Range(address).Select()
        Pump()
        CheckErrors("select " & address)
    End Sub

    ''' <summary>Types a value into a cell of the active sheet as the host grid does (Range.Enter: a table takes in the row
    ''' right below it, then Range.Value, raising SheetChange).</summary>
    Friend Sub Type(address As String, value As String)
        Dim r = Sheet.Range(address)
        r.Select()
        r.Enter(value)
        Pump()
        CheckErrors("type " & address)
    End Sub
#End Region

#Region "Dialogs"
    ''' <summary>Runs action on the next shown form of type TForm (the action closes it or clicks its buttons).</summary>
    Friend Sub OnDialog(Of TForm As Form)(action As Action(Of TForm))
        _handlers.Add(Tuple.Create(CType(Function(f As Form) TypeOf f Is TForm, Func(Of Form, Boolean)), CType(Sub(f As Form) action(DirectCast(f, TForm)), Action(Of Form))))
    End Sub

    ''' <summary>The same for a form whose type is not visible here (FormAbout, FormTableFormats, ...): by its type name.</summary>
    Friend Sub OnDialog(typeName As String, action As Action(Of Form))
        _handlers.Add(Tuple.Create(CType(Function(f As Form) f.GetType().Name = typeName, Func(Of Form, Boolean)), action))
    End Sub

    ''' <summary>Answers the next input box (Excel's Application.InputBox, VB's InputBox) with text, or cancels it when text is Nothing.</summary>
    Friend Sub OnInputBox(text As String)
        _handlers.Add(Tuple.Create(CType(Function(f As Form) f.GetType() Is GetType(Form) AndAlso f.Controls.OfType(Of TextBox)().Any(), Func(Of Form, Boolean)),
                                   CType(Sub(f As Form)
                                             If text Is Nothing Then f.DialogResult = DialogResult.Cancel : Return
                                             f.Controls.OfType(Of TextBox)().First().Text = text
                                             f.DialogResult = DialogResult.OK
                                         End Sub, Action(Of Form))))
    End Sub

    Private Sub Answerer_Tick(sender As Object, e As EventArgs) Handles Answerer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f Is Form OrElse Not f.Visible OrElse _handled.Contains(f) Then Continue For
            Dim h = _handlers.FirstOrDefault(Function(x) x.Item1(f))
            If h IsNot Nothing Then
                _handlers.Remove(h) : _handled.Add(f)
                ' Run from the dialog's own message loop, so that this timer answers the dialogs the action opens.
                Dim form = f
                f.BeginInvoke(CType(Sub()
                                        Try
                                            h.Item2.Invoke(form)
                                        Catch ex As Exception
                                            Messages.Add(form.GetType().Name & " handler failed: " & ex.ToString())
                                            If form.Modal AndAlso Not form.IsDisposed Then form.Close()
                                        End Try
                                    End Sub, MethodInvoker))
            ElseIf f.GetType().Name = "MessageBoxForm" Then
                Dim flags = BindingFlags.NonPublic Or BindingFlags.Instance
                _handled.Add(f)
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", flags).GetValue(f)))
                Dim buttons = CType(f.GetType().GetField("msgbox_buttons", flags).GetValue(f), MessageBoxButtons)
                f.DialogResult = If(buttons = MessageBoxButtons.OK, DialogResult.OK, If(buttons = MessageBoxButtons.OKCancel AndAlso MessageAnswer = DialogResult.Yes, DialogResult.OK, MessageAnswer))
            ElseIf f.Modal Then
                _handled.Add(f)
                Messages.Add(f.GetType().Name & ": " & String.Join(" ", f.Controls.Cast(Of Control)().Select(Function(c) c.Text)))
                f.Close()
            End If
        Next
    End Sub
#End Region

#Region "Connection wizard (FormConnect), driven by its controls as the user does"
    ''' <summary>The provider of a test server: "MySql" or "PostgreSQL".</summary>
    Friend Shared Function ProviderName(server As String) As String
        Return If(server = "MySql", "MySql.Data.MySqlClient", "Npgsql")
    End Function

    Friend Shared Function Ctl(Of T As Control)(f As Control, name As String) As T
        Dim c = f.Controls.Find(name, True).OfType(Of T)().FirstOrDefault(Function(x) x.Visible)
        Assert.True(c IsNot Nothing, name & " is not shown on " & f.Name)
        Return c
    End Function

    ''' <summary>Types into a control and leaves it with Tab, so its bindings take the value; it must be enabled.</summary>
    Friend Shared Sub TypeInto(c As Control, text As String)
        Assert.True(c.Enabled, c.Name & " is disabled")
        c.Focus() : c.Text = text
        c.FindForm().SelectNextControl(c, True, True, True, True)
        PumpEvents()
    End Sub

    ''' <summary>Types text into a control key by key, as the keyboard does (WM_CHAR), so its KeyPress handlers run.</summary>
    Friend Shared Sub TypeKeys(c As Control, text As String)
        c.Focus()
        For Each ch In text
            Send(c, &H102, New IntPtr(AscW(ch)), IntPtr.Zero)
        Next
        PumpEvents()
    End Sub

    ''' <summary>Clicks the middle of a grid cell with the left mouse button, as the mouse does (WM_LBUTTONDOWN, WM_LBUTTONUP):
    ''' the grid takes the focus, which validates the control that had it, then gets the click.</summary>
    Friend Shared Sub ClickCell(grid As DataGridView, column As String, row As Integer)
        Dim r = grid.GetCellDisplayRectangle(grid.Columns(column).Index, row, False)
        Dim xy = New IntPtr((r.Y + r.Height \ 2) << 16 Or (r.X + r.Width \ 2))
        For Each msg In {&H201, &H202}
            Send(grid, msg, New IntPtr(If(msg = &H201, 1, 0)), xy)
        Next
        PumpEvents()
    End Sub

    ''' <summary>Hands a window message to a control, as Windows does.</summary>
    Private Shared Sub Send(c As Control, msg As Integer, wParam As IntPtr, lParam As IntPtr)
        GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {Message.Create(c.Handle, msg, wParam, lParam)})
    End Sub

    Friend Shared Sub PressButton(f As Form, name As String)
        Dim b = Ctl(Of Button)(f, name)
        Assert.True(b.Enabled, name & " is disabled")
        b.PerformClick()
        PumpEvents()
    End Sub

    ''' <summary>Opens a drop-down list and picks an item, as a user does with the mouse.</summary>
    Friend Shared Sub Pick(combo As ComboBox, item As String)
        Dim raise = Sub(n As String) GetType(ComboBox).GetMethod(n, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(combo, {EventArgs.Empty})
        combo.Focus()
        raise("OnDropDown")
        combo.SelectedIndex = combo.FindStringExact(item)
        Assert.True(combo.SelectedIndex >= 0, item & " is not in " & combo.Name)
        raise("OnSelectionChangeCommitted")
        raise("OnDropDownClosed")
        combo.FindForm().ValidateChildren()
        PumpEvents()
    End Sub

    ''' <summary>A property of a wizard's row object (some are Friend).</summary>
    Friend Shared Function Prop(o As Object, name As String) As Object
        Return o.GetType().GetProperty(name, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(o)
    End Function

    ''' <summary>Selects the grid row for which value gives text.</summary>
    Friend Shared Sub PickRow(grid As DataGridView, value As Func(Of DataGridViewRow, String), text As String)
        Dim row = grid.Rows.Cast(Of DataGridViewRow)().FirstOrDefault(Function(r) String.Equals(value(r), text, StringComparison.OrdinalIgnoreCase))
        Assert.True(row IsNot Nothing, text & " is not in " & grid.Name & ": " & String.Join("|", grid.Rows.Cast(Of DataGridViewRow)().Select(value)))
        grid.ClearSelection()
        grid.CurrentCell = row.Cells.Cast(Of DataGridViewCell)().First(Function(c) c.Visible)
        row.Selected = True
        PumpEvents()
    End Sub

    ''' <summary>FormParameters: puts value into the Value cell of the named parameter (or column), as the cell's combo box
    ''' does when the user leaves it (Mono's grid does not keep a combo cell in edit mode outside a real window manager).</summary>
    Friend Shared Sub SetParameterValue(f As Form, name As String, value As String)
        Dim grid = Ctl(Of DataGridView)(f, "TableParameters")
        Dim row = grid.Rows.Cast(Of DataGridViewRow)().FirstOrDefault(Function(r) CStr(r.Cells("ColumnParameter").Value) = name)
        Assert.True(row IsNot Nothing, name & " is not in the parameters")
        Dim column = DirectCast(grid.Columns("ColumnValue"), DataGridViewComboBoxColumn)
        Assert.False(row.Cells(column.Index).ReadOnly, name & ": the value cannot be edited")
        If Not column.Items.Contains(value) Then column.Items.Add(value)
        grid.CurrentCell = row.Cells(column.Index)
        row.Cells(column.Index).Value = value
        PumpEvents()
    End Sub

    ''' <summary>The connect page: 127.0.0.1, "Use the following user name and password", test and the password.</summary>
    Friend Shared Sub SignIn(f As Form, password As String)
        TypeInto(Ctl(Of ComboBox)(f, "ComboBoxServer"), "127.0.0.1")
        Ctl(Of RadioButton)(f, "RadioButtonNativeAuth").PerformClick()
        TypeInto(Ctl(Of TextBox)(f, "TextBoxUserName"), "test")
        TypeInto(Ctl(Of TextBox)(f, "TextBoxPassword"), password)
    End Sub

    ''' <summary>FormConnect: the server's .NET provider, 127.0.0.1 and testdb as test/test, then the named table, view or
    ''' procedure; Finish. (The pages show only what the mode asks: a page that is not shown is skipped.)</summary>
    Friend Shared Sub ConnectWizard(f As Form, server As String, objectName As String, Optional queryList As Boolean = False)
        If f.Controls.Find("TableProviders", True).Any(Function(c) c.Visible) Then
            PickRow(Ctl(Of DataGridView)(f, "TableProviders"), Function(r) CType(Prop(r.DataBoundItem, "Provider"), Galtario.Data.DbProvider).ProviderName, ProviderName(server))
            PressButton(f, "ButtonNext")
        End If
        If f.Controls.Find("ComboBoxServer", True).Any(Function(c) c.Visible) Then
            SignIn(f, "test")
            Pick(Ctl(Of ComboBox)(f, "ComboBoxDatabase"), "testdb")
            PressButton(f, "ButtonNext")
        End If
        PickRow(Ctl(Of DataGridView)(f, "TableObjects"), Function(r) CStr(r.Cells("ColumnObjectName").Value), objectName)
        ' "Enable query list" (it enables the add-in in the workbook too).
        If queryList Then
            Dim c = Ctl(Of CheckBox)(f, "CheckBoxEnableQueryList")
            Assert.True(c.Enabled, "the query list cannot be enabled for " & objectName)
            c.Checked = True
        End If
        PressButton(f, "ButtonFinish")
    End Sub
#End Region

    ''' <summary>ButtonConnectToDB: the wizard as ConnectWizard, the parameter dialog with values (name, value, ...) and OK,
    ''' the cell asked for; the list object that is then at cell.</summary>
    Friend Function Connect(server As String, objectName As String, Optional cell As String = "$B$3", Optional queryList As Boolean = False,
                            Optional values As String() = Nothing) As Excel.ListObject
        OnDialog(Of Galtario.ConnectionWizard.FormConnect)(Sub(f) ConnectWizard(f, server, objectName, queryList))
        OnDialog(Of SaveToDB.Forms.FormParameters)(Sub(f)
                                                       For i = 0 To If(values, {}).Length - 2 Step 2
                                                           SetParameterValue(f, values(i), values(i + 1))
                                                       Next
                                                       PressButton(f, "ButtonOK")
                                                   End Sub)
        OnInputBox("=" & cell)
        Click("ButtonConnectToDB")
        _handlers.Clear()
        Dim lo = Sheet.Range(cell).ListObject
        Assert.True(lo IsNot Nothing, "no table at " & cell & ": " & String.Join(" | ", Messages))
        Return lo
    End Function

    ''' <summary>The values of a list object's data rows (header excluded), each row joined by spaces; the _RowNum column is left out.</summary>
    Friend Shared Function Rows(lo As Excel.ListObject) As String()
        Dim skip = If(CStr(CType(lo.HeaderRowRange.Cells(1, 1), Excel.Range).Value) = "_RowNum", 1, 0)
        If lo.DataBodyRange Is Nothing Then Return {}
        Dim v = DirectCast(lo.DataBodyRange.Value, Object(,))
        Return Enumerable.Range(v.GetLowerBound(0), v.GetLength(0)).Select(
            Function(r) String.Join(" ", Enumerable.Range(v.GetLowerBound(1) + skip, v.GetLength(1) - skip).Select(Function(c) CStr(v(r, c))))).ToArray()
    End Function

    ''' <summary>Lets the host run its message loop (timers, idle ribbon refresh, BeginInvoke).</summary>
    Friend Sub Pump()
        For i = 1 To 10
            Application.DoEvents()
            Ribbon?.RefreshPending()
        Next
    End Sub

    Friend Shared Sub PumpEvents()
        For i = 1 To 10
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>A ribbon callback that failed (the host reports it on the error output, as Office ignores it) fails the test.</summary>
    Private Sub CheckErrors(what As String)
        Dim s = _errors.ToString()
        Assert.False(s.Contains("Ribbon callback") OrElse s.Contains("Exception"), what & ": " & s)
        Dim failed = Messages.FirstOrDefault(Function(m) m.Contains(" handler failed: "))
        Assert.True(failed Is Nothing, what & ": " & failed)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If Not Form.IsDisposed Then Form.Close()
            Pump()
            If Not Form.IsDisposed Then Form.Dispose()
        Finally
            Answerer.Stop()
            Console.SetError(_stderr)
        End Try
    End Sub
End Class

''' <summary>The test databases (127.0.0.1, testdb, test/test) through the providers that App.config registers.</summary>
Friend Module Db
    ''' <summary>Runs the statements (separated by "|") on a test server; the result of the last one.</summary>
    Friend Function Query(server As String, sql As String) As DataTable
        Dim factory = Data.Common.DbProviderFactories.GetFactory(AddInSession.ProviderName(server))
        Using cn = factory.CreateConnection()
            cn.ConnectionString = If(server = "MySql", "Server=127.0.0.1;Port=3306;Database=testdb;User ID=test;Password=test",
                "Host=127.0.0.1;Port=5432;Database=testdb;Username=test;Password=test")
            cn.Open()
            Dim table As New DataTable()
            For Each statement In sql.Split({"|"c}, StringSplitOptions.RemoveEmptyEntries)
                Using cmd = cn.CreateCommand()
                    cmd.CommandText = statement
                    table = New DataTable()
                    table.Load(cmd.ExecuteReader())
                End Using
            Next
            Return table
        End Using
    End Function
End Module
