' Stands in for the VSTO runtime (Microsoft.Office.Tools, .Tools.Excel, .Tools.Ribbon, Microsoft.VisualStudio.Tools.Applications.Runtime): the add-in base class and task panes.
Imports System.Windows.Forms
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Tools

    ''' <summary>What an add-in's factory is (the VSTO runtime hands one to the add-in's constructor).</summary>
    Public Interface Factory
    End Interface

    ''' <summary>Base of ThisAddIn. The host drives its life cycle through the Friend Run* members.</summary>
    Public MustInherit Class AddInBase
        Inherits Global.System.ComponentModel.Component
        Private ReadOnly _factory As Factory
        Private ReadOnly _serviceProvider As IServiceProvider

        Public Event Startup As EventHandler
        Public Event Shutdown As EventHandler

        Protected Sub New(factory As Factory, serviceProvider As IServiceProvider, primaryCookie As String, identifier As String)
            _factory = factory : _serviceProvider = serviceProvider
        End Sub

        Protected Overridable Sub Initialize()
        End Sub

        Protected Overridable Sub InitializeDataBindings()
        End Sub

        Protected Overridable Sub FinishInitialization()
        End Sub

        Protected Overridable Sub OnStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnShutdown()
            RaiseEvent Shutdown(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Function CreateRibbonExtensibilityObject() As IRibbonExtensibility
            Return Nothing
        End Function

        Protected Overridable Function RequestComAddInAutomationService() As Object
            Return Nothing
        End Function

        ''' <summary>No VSTO data cache here: the add-in skips cached data when this is Nothing.</summary>
        Protected ReadOnly Property DataHost As Global.Microsoft.VisualStudio.Tools.Applications.Runtime.ICachedDataProvider
            Get
                Return Nothing
            End Get
        End Property

        Protected Function GetHostItem(Of T)(type As Type, primaryCookie As String) As T
            ' When the factory is an ApplicationFactory, every requested type gets its
            ' Application. The type only serves the service-provider fallback, and the cookie only
            ' the error text, unlike VSTO, which resolves the host item by type and cookie.
            Dim f = TryCast(_factory, Global.Microsoft.Office.Tools.Excel.ApplicationFactory)
            Dim item As Object = If(f IsNot Nothing, f.Application, _serviceProvider?.GetService(type))
            If item Is Nothing Then Throw New Global.System.Runtime.InteropServices.COMException("Host item not found: " & primaryCookie)
            Return DirectCast(item, T)
        End Function

        Public Sub BeginInit()
        End Sub

        Public Sub EndInit()
        End Sub

        ' What the VSTO runtime calls, in the order it calls them.
        Friend Sub RunInitialize()
            Initialize()
            InitializeDataBindings()
        End Sub

        Friend Function RunRequestComAddInAutomationService() As Object
            Return RequestComAddInAutomationService()
        End Function

        Friend Function RunCreateRibbonExtensibilityObject() As IRibbonExtensibility
            Return CreateRibbonExtensibilityObject()
        End Function

        Friend Sub RunFinishInitialization()
            FinishInitialization()
        End Sub

        Friend Sub RunShutdown()
            OnShutdown()
        End Sub
    End Class

    Public Class CustomTaskPane
        Implements IDisposable
        Private _visible As Boolean
        Private _dock As MsoCTPDockPosition = MsoCTPDockPosition.msoCTPDockPositionRight
        Private _width As Integer = 300
        Private _height As Integer = 300

        Public Event VisibleChanged As EventHandler
        Public Event DockPositionChanged As EventHandler
        ''' <summary>For the host: size, dock or visibility changed.</summary>
        Friend Event LayoutChanged As EventHandler

        Friend Sub New(control As UserControl, title As String, window As Object)
            Me.Control = control : Me.Title = title : Me.Window = window
        End Sub

        Public ReadOnly Property Control As UserControl
        Public ReadOnly Property Title As String
        Public ReadOnly Property Window As Object
        ''' <summary>
        ''' This is an Integer here, where VSTO types it as MsoCTPDockPositionRestrict, and setting
        ''' it does not restrict DockPosition changes in this stub.
        ''' </summary>
        Public Property DockPositionRestrict As Integer

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                If value = _visible Then Return
                _visible = value
                RaiseEvent LayoutChanged(Me, EventArgs.Empty)
                RaiseEvent VisibleChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property DockPosition As MsoCTPDockPosition
            Get
                Return _dock
            End Get
            Set(value As MsoCTPDockPosition)
                If value = _dock Then Return
                _dock = value
                RaiseEvent LayoutChanged(Me, EventArgs.Empty)
                RaiseEvent DockPositionChanged(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>Like Office, setting the width of a pane docked top or bottom fails.</summary>
        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(value As Integer)
                If _dock = MsoCTPDockPosition.msoCTPDockPositionTop OrElse _dock = MsoCTPDockPosition.msoCTPDockPositionBottom Then
                    Throw New Global.System.Runtime.InteropServices.COMException("The width of a task pane docked at the top or bottom cannot be set.", &H80004005)
                End If
                _width = value
                RaiseEvent LayoutChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Height As Integer
            Get
                Return _height
            End Get
            Set(value As Integer)
                If _dock = MsoCTPDockPosition.msoCTPDockPositionLeft OrElse _dock = MsoCTPDockPosition.msoCTPDockPositionRight Then
                    Throw New Global.System.Runtime.InteropServices.COMException("The height of a task pane docked at the left or right cannot be set.", &H80004005)
                End If
                _height = value
                RaiseEvent LayoutChanged(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>For the host: the size the user gave the pane, without the docked-side checks.</summary>
        Friend Sub SetSize(w As Integer, h As Integer)
            _width = w : _height = h
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Visible = False
            Control?.Dispose()
        End Sub
    End Class

    Public Class CustomTaskPaneCollection
        Implements IEnumerable(Of CustomTaskPane), IDisposable
        Private ReadOnly _panes As New List(Of CustomTaskPane)
        ''' <summary>For the host: a pane was added or removed.</summary>
        Friend Event PanesChanged As EventHandler

        Friend Sub New()
        End Sub

        Public Function Add(control As UserControl, title As String) As CustomTaskPane
            Return Add(control, title, Nothing)
        End Function

        Public Function Add(control As UserControl, title As String, window As Object) As CustomTaskPane
            Dim p As New CustomTaskPane(control, title, window)
            _panes.Add(p)
            RaiseEvent PanesChanged(Me, EventArgs.Empty)
            Return p
        End Function

        Public Function Remove(customTaskPane As CustomTaskPane) As Boolean
            Dim ok = _panes.Remove(customTaskPane)
            If ok Then customTaskPane.Dispose() : RaiseEvent PanesChanged(Me, EventArgs.Empty)
            Return ok
        End Function

        Public Sub RemoveAt(index As Integer)
            Remove(_panes(index))
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As CustomTaskPane
            Get
                Return _panes(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _panes.Count
            End Get
        End Property

        Public Sub BeginInit()
        End Sub

        Public Sub EndInit()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each p In _panes.ToList()
                p.Dispose()
            Next
            _panes.Clear()
            RaiseEvent PanesChanged(Me, EventArgs.Empty)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of CustomTaskPane) Implements IEnumerable(Of CustomTaskPane).GetEnumerator
            Return _panes.ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>Smart tags are not shown here; the collection only exists.</summary>
    Public Class SmartTagCollection
        Implements IDisposable

        Friend Sub New()
        End Sub

        Public Sub BeginInit()
        End Sub

        Public Sub EndInit()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace

Namespace Microsoft.Office.Tools.Excel

    ''' <summary>The factory the VSTO runtime gives the Excel add-in; the host makes it with its Application.</summary>
    Public Class ApplicationFactory
        Implements Global.Microsoft.Office.Tools.Factory
        Friend ReadOnly Application As Global.Microsoft.Office.Interop.Excel.Application
        Friend ReadOnly TaskPaneCollections As New List(Of Global.Microsoft.Office.Tools.CustomTaskPaneCollection)
        Friend Event TaskPaneCollectionCreated As EventHandler

        Friend Sub New(application As Global.Microsoft.Office.Interop.Excel.Application)
            Me.Application = application
        End Sub

        Public Function CreateCustomTaskPaneCollection(serviceProvider As IServiceProvider, hostItemProvider As Object, primaryCookie As String, identifier As String, containerComponent As Object) As Global.Microsoft.Office.Tools.CustomTaskPaneCollection
            Dim c As New Global.Microsoft.Office.Tools.CustomTaskPaneCollection()
            TaskPaneCollections.Add(c)
            RaiseEvent TaskPaneCollectionCreated(c, EventArgs.Empty)
            Return c
        End Function

        Public Function CreateSmartTagCollection(serviceProvider As IServiceProvider, hostItemProvider As Object, primaryCookie As String, identifier As String, containerComponent As Object) As Global.Microsoft.Office.Tools.SmartTagCollection
            Return New Global.Microsoft.Office.Tools.SmartTagCollection()
        End Function

        ''' <summary>
        ''' This returns Nothing here, where the VSTO runtime's factory returns a RibbonFactory for
        ''' designer ribbons.
        ''' </summary>
        Public Function GetRibbonFactory() As Global.Microsoft.Office.Tools.Ribbon.RibbonFactory
            Return Nothing
        End Function
    End Class

End Namespace

Namespace Microsoft.Office.Tools.Ribbon

    ''' <summary>Factory of designer ribbons (the add-in uses ribbon XML, so none is made).</summary>
    Public Interface RibbonFactory
    End Interface

    Public MustInherit Class RibbonCollectionBase
        Protected Sub New(factory As RibbonFactory)
        End Sub
    End Class

End Namespace

Namespace Microsoft.VisualStudio.Tools.Applications.Runtime

    <AttributeUsage(AttributeTargets.Class)>
    Public NotInheritable Class StartupObjectAttribute
        Inherits Attribute
        Public Sub New(index As Integer)
            Me.Index = index
        End Sub
        Public ReadOnly Property Index As Integer
    End Class

    Public Interface ICachedDataProvider
        ReadOnly Property IsCacheInitialized As Boolean
        Sub FillCachedData(component As Object)
        Sub StartCaching(component As Object, memberName As String)
        Sub StopCaching(component As Object, memberName As String)
        Function IsCached(component As Object, memberName As String) As Boolean
        Function NeedsFill(component As Object, memberName As String) As Boolean
    End Interface

End Namespace
