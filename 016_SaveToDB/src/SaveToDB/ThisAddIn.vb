' Hosts the Excel add-in. Office runs the constructor and Initialize, asks
' CreateRibbonExtensibilityObject for the ribbon, raises Startup once initialization finishes, and
' raises Shutdown at exit. CreateRibbonExtensibilityObject builds the shared MyRibbon, reads
' Excel's UI culture and starts the ribbon and event modules, so ThisAddIn_Startup and
' ThisAddIn_Shutdown both depend on it having run first. LoadLanguage resolves the display culture
' from the registry and points help and localization at files beside the add-in assembly.
' GetCustomUI is handed to the ribbon to translate its XML for non-English cultures, and
' DEBUG-only helpers save translation templates or time loops.
Imports System.Globalization
Imports Galtario.Core
Imports Galtario.Core.AppHelp
Imports Galtario.Core.NetHelper
Imports Galtario.Data
Imports Galtario.ExcelEvents
Imports Galtario.ExcelRibbon
Imports Galtario.WebAuth
Imports SaveToDB.AddInGlobal
Imports SaveToDB.AppReg.DbRegFunctions
Imports SaveToDB.DbExcelEvents
Imports SaveToDB.ExcelApp
Imports Microsoft.Office.Interop.Excel
Namespace SaveToDB
<Global.Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0), _
 Global.System.Security.Permissions.PermissionSetAttribute(Global.System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Partial Public NotInheritable Class ThisAddIn
    Inherits Global.Microsoft.Office.Tools.AddInBase

    ''' <summary>
    ''' Task pane and smart tag collections are created in InitializeControls, bracketed by
    ''' BeginInit/EndInit during data binding, and disposed in OnShutdown.
    ''' </summary>
    Friend WithEvents CustomTaskPanes As Global.Microsoft.Office.Tools.CustomTaskPaneCollection

    Friend WithEvents VstoSmartTags As Global.Microsoft.Office.Tools.SmartTagCollection

    ''' <summary>
    ''' Host Excel application, fetched in Initialize; CreateRibbonExtensibilityObject fetches the
    ''' same host item separately for MyRibbon.Application, and the debug button reads this one.
    ''' </summary>
    Friend WithEvents Application As Global.Microsoft.Office.Interop.Excel.Application

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub New(ByVal factory As Global.Microsoft.Office.Tools.Excel.ApplicationFactory, ByVal serviceProvider As Global.System.IServiceProvider)
        MyBase.New(factory, serviceProvider, "AddIn", "ThisAddIn")
        ' The factory is stored globally before Initialize runs, because InitializeControls builds
        ' both collections through Globals.Factory.
        Globals.Factory = factory
    End Sub

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        ' The host application and Globals.ThisAddIn are set before the other steps, so each later
        ' Initialize step can reach them.
        Me.Application = Me.GetHostItem(Of Global.Microsoft.Office.Interop.Excel.Application)(GetType(Global.Microsoft.Office.Interop.Excel.Application), "Application")
        Globals.ThisAddIn = Me
        Global.System.Windows.Forms.Application.EnableVisualStyles()
        Me.InitializeCachedData()
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
    Protected Overrides Sub FinishInitialization()
        ' OnStartup raises the Startup event, which runs ThisAddIn_Startup.
        Me.OnStartup()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Protected Overrides Sub InitializeDataBindings()
        ' EndInitialization closes these brackets in the reverse order that BeginInitialization
        ' opens them.
        Me.BeginInitialization()
        Me.BindToData()
        Me.EndInitialization()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeCachedData()
        ' Without a data host there is no cache to restore; with one, cached members are filled
        ' only once the host reports its cache initialized.
        If (Me.DataHost Is Nothing) Then
            Return
        End If
        If Me.DataHost.IsCacheInitialized Then
            Me.DataHost.FillCachedData(Me)
        End If
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub InitializeData()
    End Sub

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub BindToData()
    End Sub

    ''' <summary>
    ''' These cache helpers pass Me as the owning object and, unlike InitializeCachedData, require
    ''' DataHost to be set.
    ''' </summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub StartCaching(ByVal MemberName As String)
        Me.DataHost.StartCaching(Me, MemberName)
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub StopCaching(ByVal MemberName As String)
        Me.DataHost.StopCaching(Me, MemberName)
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function IsCached(ByVal MemberName As String) As Boolean
        Return Me.DataHost.IsCached(Me, MemberName)
    End Function

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub BeginInitialization()
        Me.BeginInit()
        Me.CustomTaskPanes.BeginInit()
        Me.VstoSmartTags.BeginInit()
    End Sub

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub EndInitialization()
        Me.VstoSmartTags.EndInit()
        Me.CustomTaskPanes.EndInit()
        Me.EndInit()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
    Private Sub InitializeControls()
        ' This add-in is passed as the owner of both collections, and OnShutdown disposes them.
        Me.CustomTaskPanes = Globals.Factory.CreateCustomTaskPaneCollection(Nothing, Nothing, "CustomTaskPanes", "CustomTaskPanes", Me)
        Me.VstoSmartTags = Globals.Factory.CreateSmartTagCollection(Nothing, Nothing, "VstoSmartTags", "VstoSmartTags", Me)
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub InitializeComponents()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        Return Me.DataHost.NeedsFill(Me, MemberName)
    End Function

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Protected Overrides Sub OnShutdown()
        ' The collections are disposed before the base shutdown runs.
        Me.VstoSmartTags.Dispose()
        Me.CustomTaskPanes.Dispose()
        MyBase.OnShutdown()
    End Sub

#Region " Debug helper routines "
    ''' <summary>SwitchGroup that can be used to debug ThisAddin events.</summary>
    Friend Shared Property DebugEvents As _
        New BooleanSwitch("DebugThisAddin", "Debug ThisAddin Events")

    ''' <summary>
    ''' Calls to this and the other Conditional("DEBUG") methods are dropped from builds without the
    ''' DEBUG symbol.
    ''' </summary>
    <Conditional("DEBUG")> Private Sub DebugActivateRibbonAtStartup()
        DbRibbonUpdate.ActivateTab()
    End Sub

    Private Shared Sub DeleteLogFile()
        ' These Clear calls run before On Error Resume Next, so an error here is not ignored and
        ' reaches the handler in CreateRibbonExtensibilityObject.
        WebAuthSecurity.Salt.Clear()
        WebAuthSecurity.IV.Clear()
        WebAuthSecurity.Password.Clear()
        On Error Resume Next
        ' From here every error is ignored, so a bad CodeBase or a locked log file does not stop
        ' startup. CodeBase is a file URI, and LocalPath turns it into a file system path for the
        ' assembly folder.
        Dim path As String = IO.Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase).LocalPath)
        Dim file As String = path + "\SaveToDB.log"
        If IO.File.Exists(file) Then IO.File.Delete(file)
    End Sub
#End Region

    Friend Shared Sub LoadLanguage(ByRef addInCultureInfo As CultureInfo)
        Dim languageName As String = AppReg.DbRegistry.DisplayLanguage
        ' The culture is rebuilt only when none is set or the registry name differs, compared
        ' without case: "de-DE" stored and "de-de" in the registry keeps the current object.
        ' ExcelCultureInfo is passed along, so it must be set before this runs.
        If addInCultureInfo Is Nothing OrElse Not String.Equals(addInCultureInfo.Name, languageName, StringComparison.OrdinalIgnoreCase) Then
            addInCultureInfo = LocalizationManager.GetCultureInfoByName(languageName, SaveToDB.AddInGlobal.ExcelCultureInfo)
        End If

        Dim path As String = IO.Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase).LocalPath)
        ' Help is loaded from the assembly folder under the assembly's file name without
        ' extension, and language files come from its Languages subfolder.
        AppHelp.Load(path, IO.Path.GetFileNameWithoutExtension(New Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase).LocalPath), addInCultureInfo)
        LocalizationManager.Path = path + "\Languages"

        Try
            ' The Languages folder's creation time becomes InstallDate; an IO or security failure
            ' leaves InstallDate as it was.
            Dim di As IO.DirectoryInfo = New IO.DirectoryInfo(LocalizationManager.Path)
            InstallDate = di.CreationTime
        Catch ex As IO.IOException
        Catch ex As Security.SecurityException
        End Try

        LocalizationManager.Load("SaveToDB-", addInCultureInfo)

        'Set the language for the Excel functions.
        DbApp.LoadLanguage()
    End Sub

    Protected Overrides Function CreateRibbonExtensibilityObject() As Microsoft.Office.Core.IRibbonExtensibility
        Try
            ' Office asks for the ribbon before raising Startup, so MyRibbon, ExcelCultureInfo and
            ' the event modules are prepared here for ThisAddIn_Startup. DataComplete is reset for
            ' the session.
            DeleteLogFile()
            DataComplete = False
            MyRibbon = New DbExcelEvents.RibbonSaveToDB("RibbonSaveToDB.xml")
            ' GetCustomUI is handed to the ribbon so its XML passes through translation before
            ' Office loads it.
            MyRibbon.MyGetCustomUI = New MyGetCustomUI(AddressOf GetCustomUI)
            MyRibbon.Application = Me.GetHostItem(Of Microsoft.Office.Interop.Excel.Application)(GetType(Microsoft.Office.Interop.Excel.Application), "Application")
            ' Only the main group starts visible; the info group, the update-check button and the
            ' language menu start hidden.
            MyRibbon.GroupInfo.Visible = False
            MyRibbon.GroupSaveToDB.Visible = True
            MyRibbon.ButtonTableViewsCheckUpdates.Visible = False
            MyRibbon.MenuTableViewsLanguage.Visible = False
            With MyRibbon
                ' The six parameter combo boxes and six drop-downs are grouped into arrays so they
                ' can be addressed by position.
                .ComboBoxParameters = New MyRibbonControl() {.ComboBoxParameter1, .ComboBoxParameter2, .ComboBoxParameter3, _
                    .ComboBoxParameter4, .ComboBoxParameter5, .ComboBoxParameter6}
                .DropDownParameters = New MyRibbonControl() {.DropDownParameter1, .DropDownParameter2, .DropDownParameter3, _
                    .DropDownParameter4, .DropDownParameter5, .DropDownParameter6}
            End With
            ' Excel's UI language ID becomes ExcelCultureInfo, which LoadLanguage uses below, so
            ' this must come first.
            ExcelCultureInfo = New CultureInfo(MyRibbon.Application. _
                LanguageSettings.LanguageID(Microsoft.Office.Core.MsoAppLanguageID.msoLanguageIDUI))
            ExcelEvents.Startup(MyRibbon.Application)
            DbRibbonUpdate.Startup(MyRibbon)
            DbRibbonEvents.Startup(MyRibbon)
            DbExcelEvents.DbExcelEvents.Startup(MyRibbon)
            TableViews.DvExcelEvents.DvRibbonUpdate.Startup(MyRibbon)
            TableViews.DvExcelEvents.DvRibbonEvents.Startup(MyRibbon)
            TableViews.DvExcelEvents.DvExcelEvents.Startup(MyRibbon)
            DbApp.Startup(MyRibbon.Application)
            ' AddInCultureInfo is passed ByRef; whether it is a field or a property, VB stores the
            ' culture chosen by LoadLanguage back on the ribbon.
            LoadLanguage(MyRibbon.AddInCultureInfo)
            DbRibbonUpdate.UpdateRibbonStartupInfo()
            TableViews.DvExcelEvents.DvRibbonUpdate.ReloadOptions()
        Catch ex As System.Exception
            ' Any failure is shown and the remaining steps are skipped, but the ribbon object is
            ' still returned.
            MsgBox(ex.Message)
        End Try
        Return MyRibbon.RibbonExtensibilityObject
    End Function

    Public Function GetCustomUI(ByVal xml As String) As String
        'Translate XML file.
        If Not MyRibbon.AddInCultureInfo.Name = "en-US" Then
            Dim oIdList As IDictionary(Of String, String) = MyRibbon.GetCloneIDList()
            ' The same three GroupData mappings are added in SaveLanguageRibbon, and the two lists
            ' must agree. Add throws if the returned list already holds one of these keys.
            oIdList.Add("GroupView", "GroupData")
            oIdList.Add("GroupDesign", "GroupData")
            oIdList.Add("GroupSaveToDB", "GroupData")
            xml = Galtario.Core.LocalizationManager.TranslateRibbonXml("RibbonSaveToDB", xml, oIdList)
            ' VB strings have no escape sequences, so "\r\n" here is the literal four characters
            ' backslash, r, backslash, n, not a line break. Each such sequence becomes the XML
            ' character reference for a carriage return.
            Return xml.Replace("\r\n", "&#13;")
        Else
            Return xml
        End If
    End Function

    Private Sub ThisAddIn_Startup() Handles Me.Startup
        Try
            'Change SQLOLEDB connections to the .NET provider.
            DbObjectConnection.DefaultChangeSqlOleDbToNet = True
            ' MyRibbon was created in CreateRibbonExtensibilityObject, which Office calls before
            ' Startup. The steps run in order, and a failure skips the rest and shows the message
            ' with its stack trace.
            ExcelEvents.LoadWorkbooksAtStartup(MyRibbon.Application)
            DbRibbonUpdate.UpdateRibbon()
            TableViews.DvExcelEvents.DvRibbonUpdate.UpdateRibbon()
            TableViews.DvApp.Startup(MyRibbon.Application)
            ExcelHook.SetupHook()
            DbLoader.LoadOAuthProviders()
            NetHelper.UserAgent = "SaveToDB"
            CheckRegIniFile()
            ' Debug and Trace share the AutoFlush setting, so output stays buffered from here
            ' until Trace.Flush in ThisAddIn_Shutdown.
            Diagnostics.Debug.AutoFlush = False
        Catch ex As System.Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub ThisAddIn_Shutdown() Handles Me.Shutdown
        ' Event handlers are disconnected before the hook is removed, the reverse of the startup
        ' order.
        Try
            'Disconnect handlers.
            ExcelEvents.Shutdown(MyRibbon.Application)
            DbExcelEvents.DbExcelEvents.Shutdown()
            TableViews.DvExcelEvents.DvExcelEvents.Shutdown()
            'Unhook application.
            ExcelHook.RemoveHook()
            ' This writes out output buffered since AutoFlush was turned off at startup.
            Trace.Flush()
        Catch ex As System.Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private utilities As AddInUtilities

    Protected Overrides Function RequestComAddInAutomationService() As Object
        ' One AddInUtilities instance is created on the first request, and the same object is
        ' returned for every later one; Office exposes it to COM callers of the add-in.
        If utilities Is Nothing Then utilities = New AddInUtilities
        Return utilities
    End Function

    <Conditional("DEBUG")> _
    Private Sub SaveLanguageRibbon()
        ' This writes the ribbon translation template with the same three GroupData mappings that
        ' GetCustomUI uses.
        Dim xml As String = MyRibbon.GetCustomUI("RibbonSaveToDB.xml")
        Dim oIdList As IDictionary(Of String, String) = MyRibbon.GetCloneIDList()
        oIdList.Add("GroupView", "GroupData")
        oIdList.Add("GroupDesign", "GroupData")
        oIdList.Add("GroupSaveToDB", "GroupData")
        LocalizationManager.SaveRibbonXmlTranslation("RibbonSaveToDB", xml, oIdList)
    End Sub

    <Conditional("DEBUG")> _
    Private Sub SaveLanguage()
        ' Each form is disposed in Finally even when saving its strings throws; the parameterless
        ' Save runs once after all forms.
        For Each form As System.Windows.Forms.Form In New System.Windows.Forms.Form() {New Forms.FormOptions}
            Try
                LocalizationManager.Save(form)
            Finally
                form.Dispose()
            End Try
        Next
        LocalizationManager.Save()
    End Sub

    <Conditional("DEBUG")> _
    Private Sub ButtonTest_Click(ByVal sender As Object, _
            ByVal e As MyRibbonControlEventArgs)
        ' Screen updating is captured before the work and restored in Finally, with the button
        ' name passed for logging.
        Dim screenUpdating As Boolean = Application.ScreenUpdating
        Try
        Catch ex As System.Runtime.InteropServices.ExternalException
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Exclamation)
        Catch ex As ArgumentException
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Exclamation)
        Catch ex As NullReferenceException
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Exclamation)
        Catch ex As FormatException
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Exclamation)
        Catch ex As OverflowException
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Exclamation)
        Finally
            Application.ScreenUpdatingLogged("ButtonTest", screenUpdating)
        End Try
    End Sub

    <Conditional("DEBUG")> _
    Public Shared Sub Test(ByVal count As Integer)
        ' And Integer.MaxValue clears the sign bit, so a TickCount that has wrapped negative still
        ' gives a non-negative value. Each average is milliseconds per iteration: 50 ms over 1000
        ' iterations shows 0.05. With count 0 each division is 0/0 as a Double and shows NaN.
        Dim t0 As Integer = System.Environment.TickCount And Integer.MaxValue
        For i As Integer = 1 To count
        Next
        Dim t1 As Integer = System.Environment.TickCount And Integer.MaxValue
        For i As Integer = 1 To count
        Next
        Dim t2 As Integer = System.Environment.TickCount And Integer.MaxValue
        MsgBox(String.Format(CultureInfo.InvariantCulture, _
            "Count: {0} 1: {1} 2: {2}", count, (t1 - t0) / count, (t2 - t1) / count))
    End Sub

End Class
End Namespace
