Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Opens RegisterProduct's FormRegistration as RegisterProduct.exe does (this process's arguments are the wizard's), then
''' runs the steps of REGISTER_STEPS (";"-separated): "set Control=text", "check Control", "click Control",
''' "select Control=index", "validate", "print Control.Property...". Message boxes are closed and printed ("msgbox=...",
''' with any .eml file in the temp folder at that moment).
''' </summary>
Module Driver
    ''' <summary>
    ''' Set in Main and read by the steps through reflection.
    ''' </summary>
    Private Form As RegisterProduct.FormRegistration

    Sub Main()
        ' Exceptions on the UI thread then end the process, instead of opening a dialog that no
        ' step would answer.
        Application.SetUnhandledExceptionMode(UnhandledExceptionMode.ThrowException)
        Form = New RegisterProduct.FormRegistration()
        ' A modal box runs its own message loop, which blocks the steps. A timer on the UI thread
        ' still ticks inside that loop and can close the box.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, AddressOf CloseMessageBoxes
        timer.Start()
        ' BeginInvoke queues the steps to run on the UI thread after the Shown handler returns.
        AddHandler Form.Shown, Sub() Form.BeginInvoke(New MethodInvoker(AddressOf RunSteps))
        Application.Run(Form)
    End Sub

    Private Sub CloseMessageBoxes(sender As Object, e As EventArgs)
        ' Boxes are found by type name. ToList copies the list first, because closing a box
        ' changes OpenForms.
        For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
            ' The box's text is read from a private field; if the field is absent, the result is
            ' Nothing.
            Dim text = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(box)
            Console.WriteLine("msgbox=" & box.Text & "|" & CStr(text).Replace(vbCrLf, "\n").Replace(vbLf, "\n"))
            For Each eml In Directory.GetFiles(Path.GetTempPath(), "*.eml")
                Console.WriteLine("eml=" & File.ReadAllText(eml).Replace(vbLf, "\n"))
            Next
            box.Close()
        Next
    End Sub

    ''' <summary>
    ''' Controls declared WithEvents are exposed as properties, so a control is found by its name.
    ''' Non-public members are searched too.
    ''' </summary>
    Private Function Find(name As String) As Object
        Return GetType(RegisterProduct.FormRegistration).GetProperty(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(Form)
    End Function

    Private Sub RunSteps()
        ' When the variable is unset, no steps run and the form closes at once.
        For Each stepText In (If(Environment.GetEnvironmentVariable("REGISTER_STEPS"), "")).Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
            ' The verb is split off at the first space. The target is split at the first "=", so
            ' the value may itself contain "=".
            Dim parts = stepText.Trim().Split({" "c}, 2)
            Dim arg = If(parts.Length > 1, parts(1), "")
            Dim target = arg.Split({"="c}, 2)
            Select Case parts(0)
                Case "set" : CType(Find(target(0)), Control).Text = target(1)
                ' Setting Checked by name works for both check boxes and radio buttons.
                Case "check" : CallByName(Find(arg), "Checked", CallType.Set, True)
                Case "click" : CType(Find(arg), Button).PerformClick()
                Case "select" : CType(Find(target(0)), ComboBox).SelectedIndex = CInt(target(1))
                Case "validate" : Console.WriteLine("validate=" & Form.ValidateChildren())
                Case "print"
                    Dim names = arg.Split("."c)
                    Dim value As Object = Find(names(0))
                    ' Follows a property chain. For example, "TabControl1.SelectedTab.Name" finds
                    ' TabControl1, then reads SelectedTab, then Name.
                    For Each name In names.Skip(1)
                        value = CallByName(value, name, CallType.Get)
                    Next
                    Console.WriteLine(arg & "=" & CStr(value).Replace(vbCrLf, "\n"))
            End Select
            ' Lets queued events and handlers run before the next step.
            Application.DoEvents()
        Next
        ' Closing the form ends Application.Run, and with it the process.
        Form.Close()
    End Sub
End Module
