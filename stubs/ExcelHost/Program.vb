' Stands in for Excel's start of a VSTO add-in: creates the Application, loads the add-in assembly and runs ThisAddIn's life cycle as the VSTO runtime does.
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools
Imports Excel = Microsoft.Office.Interop.Excel

Module Program
    Private Const AddInDomainName As String = "ExcelHost add-in domain"

    ''' <summary>Hands the Application to whoever asks for it (the add-in's service provider).</summary>
    Private NotInheritable Class HostServices
        Implements IServiceProvider
        Private ReadOnly _app As Excel.Application
        Public Sub New(app As Excel.Application)
            _app = app
        End Sub
        Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
            Return If(serviceType.IsInstanceOfType(_app), _app, Nothing)
        End Function
    End Class

    ''' <summary>ExcelHost [add-in.dll] [--click id]... [--list]; without a path the SaveToDB.dll beside the host is loaded.
    ''' --click presses ribbon controls once the add-in has started; --list then prints the ribbon (labels and states read
    ''' through the add-in's callbacks) and closes the window, which runs the add-in's shutdown.</summary>
    <STAThread>
    Sub Main(args As String())
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Dim clicks As New List(Of String)
        Dim list = False
        Dim path As String = Nothing
        Dim i = 0
        Do While i < args.Length
            If args(i) = "--list" Then
                list = True
            ElseIf args(i) = "--click" AndAlso i + 1 < args.Length Then
                i += 1 : clicks.Add(args(i))
            Else
                path = IO.Path.GetFullPath(args(i))
            End If
            i += 1
        Loop
        If path Is Nothing Then path = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SaveToDB.dll")
        ' Like the VSTO runtime, the add-in runs in its own application domain based in its folder
        ' and configured by its own .config (where its ADO.NET providers are registered).
        If AppDomain.CurrentDomain.FriendlyName <> AddInDomainName AndAlso IO.File.Exists(path) Then
            Dim setup As New AppDomainSetup() With {.ApplicationBase = IO.Path.GetDirectoryName(path)}
            If IO.File.Exists(path & ".config") Then setup.ConfigurationFile = path & ".config"
            Dim domain = AppDomain.CreateDomain(AddInDomainName, Nothing, setup)
            Dim flags = args.Where(Function(a) a.StartsWith("--") OrElse Not a.EndsWith(".dll", StringComparison.OrdinalIgnoreCase))
            domain.ExecuteAssembly(GetType(Program).Assembly.Location, {path}.Concat(flags).ToArray())
            Return
        End If

        ' Excel opens its blank workbook before it loads add-ins.
        Dim app As New Excel.Application()
        app.Workbooks.Add()
        Dim factory As New Microsoft.Office.Tools.Excel.ApplicationFactory(app)
        Dim form As New HostForm(app, factory)
        app.HostHwnd = form.Handle.ToInt32()

        ' Order of the VSTO runtime: Initialize (and data bindings), the COM automation object,
        ' the ribbon (GetCustomUI, onLoad), then FinishInitialization, which raises Startup.
        ' A failing step is reported and the add-in is left as far as it got, as Office does.
        Dim addIn As AddInBase = Nothing
        Try
            addIn = CreateAddIn(path, factory, app)
            addIn.RunInitialize()
            Dim automation = addIn.RunRequestComAddInAutomationService()
            Dim progId = IO.Path.GetFileNameWithoutExtension(path)
            app.AddIns.Items.Add(New COMAddIn() With {.ProgId = progId, .Description = progId, .[Object] = automation})
            form.LoadRibbon(addIn.RunCreateRibbonExtensibilityObject())
            addIn.RunFinishInitialization()
        Catch ex As Exception
            Dim inner = If(TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing, ex.InnerException, ex)
            Console.Error.WriteLine("The add-in " & path & " failed to load: " & inner.ToString())
            If Not list Then MessageBox.Show("The add-in " & path & " failed to load:" & vbCrLf & inner.ToString(), "Excel host", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        form.AddIn = addIn
        If list OrElse clicks.Count > 0 Then AddHandler form.Shown, Sub() form.BeginInvoke(Sub() form.RunScript(clicks, list))
        Application.Run(form)
    End Sub

    Private Function CreateAddIn(path As String, factory As Microsoft.Office.Tools.Excel.ApplicationFactory, app As Excel.Application) As AddInBase
        Dim asm = Assembly.LoadFrom(path)
        Dim types As Type()
        Try
            types = asm.GetTypes()
        Catch ex As ReflectionTypeLoadException
            types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
        End Try
        Dim candidates = types.Where(Function(t) GetType(AddInBase).IsAssignableFrom(t) AndAlso Not t.IsAbstract).ToList()
        Dim addInType = If(candidates.FirstOrDefault(Function(t) t.Name = "ThisAddIn"), candidates.FirstOrDefault())
        If addInType Is Nothing Then Throw New InvalidOperationException("No class deriving from Microsoft.Office.Tools.AddInBase in " & path)
        Return DirectCast(Activator.CreateInstance(addInType, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Object() {factory, New HostServices(app)}, Nothing), AddInBase)
    End Function

End Module
