Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools
Imports Excel = Microsoft.Office.Interop.Excel

Friend Class Ctl
    Implements IRibbonControl
    Public Sub New(id As String, tag As String, ctx As Object)
        Me.Id = id : Me.Tag = tag : Me.Context = ctx
    End Sub
    Public ReadOnly Property Id As String Implements IRibbonControl.Id
    Public ReadOnly Property Tag As String Implements IRibbonControl.Tag
    Public ReadOnly Property Context As Object Implements IRibbonControl.Context
End Class

Friend Class RUI
    Implements IRibbonUI
    Public Sub Invalidate() Implements IRibbonUI.Invalidate
    End Sub
    Public Sub InvalidateControl(ControlID As String) Implements IRibbonUI.InvalidateControl
    End Sub
    Public Sub ActivateTab(ControlID As String) Implements IRibbonUI.ActivateTab
    End Sub
    Public Sub ActivateTabQ(ControlID As String, [Namespace] As String) Implements IRibbonUI.ActivateTabQ
    End Sub
End Class

Friend Class Svc
    Implements IServiceProvider
    Public App As Excel.Application
    Public Function GetService(t As Type) As Object Implements IServiceProvider.GetService
        Return If(t.IsInstanceOfType(App), App, Nothing)
    End Function
End Class

Friend Class Sess
    Implements IDisposable
    Public App As New Excel.Application()
    Public AddIn As AddInBase
    Public Rx As Object
    Public Messages As New List(Of String)
    Public Handlers As New List(Of KeyValuePair(Of Type, Action(Of Form)))
    Private WithEvents T As New Timer With {.Interval = 50}
    Private busy As New HashSet(Of Form)

    Public Sub New()
        App.Workbooks.Add()
        Dim f As New Microsoft.Office.Tools.Excel.ApplicationFactory(App)
        AddIn = DirectCast(Activator.CreateInstance(GetType(SaveToDB.ThisAddIn), BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Object() {f, New Svc With {.App = App}}, Nothing), AddInBase)
        AddIn.RunInitialize()
        Dim auto = AddIn.RunRequestComAddInAutomationService()
        App.AddIns.Items.Add(New COMAddIn() With {.ProgId = "SaveToDB", .Description = "SaveToDB", .[Object] = auto})
        Rx = AddIn.RunCreateRibbonExtensibilityObject()
        Dim xml = DirectCast(Rx, IRibbonExtensibility).GetCustomUI("Microsoft.Excel.Workbook")
        CallByName(Rx, "Load", CallType.Method, New RUI())
        AddIn.RunFinishInitialization()
        T.Start()
    End Sub

    Public Sub Click(id As String, Optional tag As String = "")
        CallByName(Rx, "ButtonClick", CallType.Method, New Ctl(id, tag, App.ActiveWindow))
        Pump()
    End Sub
    Public Function Enabled(id As String) As Boolean
        Return CBool(CallByName(Rx, "GetEnabled", CallType.Method, New Ctl(id, "", App.ActiveWindow)))
    End Function
    Public Function Content(id As String) As String
        Return CStr(CallByName(Rx, "GetContent", CallType.Method, New Ctl(id, "", App.ActiveWindow)))
    End Function
    Public Sub OnDialog(Of TF As Form)(a As Action(Of TF))
        Handlers.Add(New KeyValuePair(Of Type, Action(Of Form))(GetType(TF), Sub(f) a(DirectCast(f, TF))))
    End Sub

    Public Shared Sub Pump()
        For i = 1 To 10 : Application.DoEvents() : Next
    End Sub

    Private Sub T_Tick(s As Object, e As EventArgs) Handles T.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If busy.Contains(f) OrElse Not f.Visible Then Continue For
            If f.GetType().Name = "MessageBoxForm" Then
                Dim flags = BindingFlags.NonPublic Or BindingFlags.Instance
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", flags).GetValue(f)))
                Console.WriteLine("MSG: " & Messages.Last())
                Dim buttons = CType(f.GetType().GetField("msgbox_buttons", flags).GetValue(f), MessageBoxButtons)
                f.DialogResult = If(buttons = MessageBoxButtons.YesNo OrElse buttons = MessageBoxButtons.YesNoCancel, DialogResult.Yes, DialogResult.OK)
                Continue For
            End If
            Dim h = Handlers.FirstOrDefault(Function(p) p.Key.IsInstanceOfType(f))
            If h.Value IsNot Nothing Then
                Handlers.Remove(h)
                busy.Add(f)
                Try
                    h.Value.Invoke(f)
                Catch ex As Exception
                    Messages.Add("HANDLER: " & ex.ToString())
                    Console.WriteLine("HANDLER: " & ex.ToString())
                    f.Close()
                End Try
            ElseIf f.Modal Then
                Messages.Add("DIALOG " & f.GetType().Name)
                Console.WriteLine("DIALOG " & f.GetType().Name)
                f.Close()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        T.Stop()
        For Each wb As Excel.Workbook In App.Workbooks.Cast(Of Excel.Workbook).ToList()
            wb.Close(False)
        Next
        AddIn.RunShutdown()
    End Sub
End Class
