Option Strict Off
Option Explicit On

Namespace SaveToDB
    <Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0), _
     System.Security.Permissions.PermissionSetAttribute(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
    Partial Public NotInheritable Class ThisAddIn
        Inherits Microsoft.Office.Tools.AddInBase

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Public Sub New(ByVal factory As Microsoft.Office.Tools.Excel.ApplicationFactory, ByVal serviceProvider As System.IServiceProvider)
            MyBase.New(factory, serviceProvider, "AddIn", "ThisAddIn")
            Globals.Factory = factory
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
         System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Protected Overrides Sub Initialize()
            MyBase.Initialize()
            Me.Application = Me.GetHostItem(Of Microsoft.Office.Interop.Excel.Application)(GetType(Microsoft.Office.Interop.Excel.Application), "Application")
            Globals.ThisAddIn = Me
            System.Windows.Forms.Application.EnableVisualStyles()
            Me.InitializeCachedData()
            Me.InitializeControls()
            Me.InitializeComponents()
            Me.InitializeData()
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
         System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Protected Overrides Sub FinishInitialization()
            Me.OnStartup()
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
         System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Protected Overrides Sub InitializeDataBindings()
            Me.BeginInitialization()
            Me.BindToData()
            Me.EndInitialization()
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
         System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private Sub InitializeCachedData()
            If (Me.DataHost Is Nothing) Then
                Return
            End If
            If (Me.DataHost.IsCacheInitialized = True) Then
                Me.DataHost.FillCachedData(Me)
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
         System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private Sub InitializeData()
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
         System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private Sub BindToData()
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Private Overloads Sub StartCaching(ByVal MemberName As String)
            Me.DataHost.StartCaching(Me, MemberName)
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Private Overloads Sub StopCaching(ByVal MemberName As String)
            Me.DataHost.StopCaching(Me, MemberName)
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Private Overloads Function IsCached(ByVal MemberName As String) As Boolean
            Return Me.DataHost.IsCached(Me, MemberName)
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
         System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private Sub BeginInitialization()
            Me.BeginInit()
            Me.CustomTaskPanes.BeginInit()
            Me.VstoSmartTags.BeginInit()
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
         System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private Sub EndInitialization()
            Me.VstoSmartTags.EndInit()
            Me.CustomTaskPanes.EndInit()
            Me.EndInit()
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
         System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private Sub InitializeControls()
            Me.CustomTaskPanes = Globals.Factory.CreateCustomTaskPaneCollection(Nothing, Nothing, "CustomTaskPanes", "CustomTaskPanes", Me)
            Me.VstoSmartTags = Globals.Factory.CreateSmartTagCollection(Nothing, Nothing, "VstoSmartTags", "VstoSmartTags", Me)
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
         System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private Sub InitializeComponents()
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Private Function NeedsFill(ByVal MemberName As String) As Boolean
            Return Me.DataHost.NeedsFill(Me, MemberName)
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
         System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Protected Overrides Sub OnShutdown()
            Me.VstoSmartTags.Dispose()
            Me.CustomTaskPanes.Dispose()
            MyBase.OnShutdown()
        End Sub

    End Class
End Namespace

Namespace SaveToDB

    <System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
    System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend NotInheritable Class ThisRibbonCollection
        Inherits Microsoft.Office.Tools.Ribbon.RibbonCollectionBase

        Friend Sub New(ByVal factory As Microsoft.Office.Tools.Ribbon.RibbonFactory)
            MyBase.New(factory)
        End Sub

    End Class
End Namespace
