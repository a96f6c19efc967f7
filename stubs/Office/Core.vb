' Stands in for Microsoft.Office.Core (office.dll): ribbon interfaces, command bars, COM add-ins, language settings.
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Core

    Public Enum MsoAppLanguageID
        msoLanguageIDInstall = 1
        msoLanguageIDUI = 2
        msoLanguageIDHelp = 3
        msoLanguageIDExeMode = 4
        msoLanguageIDUIPrevious = 5
    End Enum

    Public Enum MsoButtonState
        msoButtonUp = 0
        msoButtonDown = -1
        msoButtonMixed = 2
    End Enum

    Public Enum MsoCTPDockPosition
        msoCTPDockPositionLeft = 0
        msoCTPDockPositionTop = 1
        msoCTPDockPositionRight = 2
        msoCTPDockPositionBottom = 3
        msoCTPDockPositionFloating = 4
    End Enum

    Public Enum MsoControlType
        msoControlCustom = 0
        msoControlButton = 1
        msoControlEdit = 2
        msoControlDropdown = 3
        msoControlComboBox = 4
        msoControlPopup = 10
    End Enum

    Public Interface IRibbonExtensibility
        Function GetCustomUI(RibbonID As String) As String
    End Interface

    Public Interface IRibbonUI
        Sub Invalidate()
        Sub InvalidateControl(ControlID As String)
        Sub ActivateTab(ControlID As String)
        Sub ActivateTabQ(ControlID As String, [Namespace] As String)
    End Interface

    Public Interface IRibbonControl
        ReadOnly Property Id As String
        ReadOnly Property Tag As String
        ReadOnly Property Context As Object
    End Interface

    Public Delegate Sub _CommandBarButtonEvents_ClickEventHandler(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

    ''' <summary>All command bars of the application; built-in controls run their action on the application's selection.</summary>
    Public Class CommandBars
        Implements IEnumerable
        Private ReadOnly _bars As New List(Of CommandBar)
        Private ReadOnly _builtIn As New Dictionary(Of Integer, CommandBarControl)

        Friend Sub New(actions As IDictionary(Of Integer, Action))
            For Each name In {"Worksheet Menu Bar", "Cell", "Row", "Column", "List Range Popup", "PivotTable Context Menu"}
                _bars.Add(New CommandBar(Me, name))
            Next
            For Each kv In actions
                Dim c As New CommandBarButton(_bars(0), kv.Key, True) With {.OnExecute = kv.Value}
                _builtIn(kv.Key) = c
            Next
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As CommandBar
            Get
                If TypeOf Index Is String Then
                    For Each b In _bars
                        If String.Equals(b.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return b
                    Next
                    Throw New COMException("Invalid procedure call or argument", &H80070057)
                End If
                Return _bars(CInt(Index) - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _bars.Count
            End Get
        End Property

        ''' <summary>Returns Nothing when no control matches.</summary>
        Public Function FindControl(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Tag As Object = Nothing, Optional Visible As Object = Nothing) As CommandBarControl
            ' The Type and Visible arguments are ignored here, unlike Office, which also filters
            ' on them. Only Id and Tag are compared, and built-in ids are looked up in a table
            ' rather than on the bars.
            Return Find(Id, Tag)
        End Function

        Friend Function Find(Id As Object, Tag As Object) As CommandBarControl
            If IsGiven(Id) Then
                Dim c As CommandBarControl = Nothing
                If _builtIn.TryGetValue(CInt(Id), c) Then Return c
            End If
            For Each b In _bars
                For Each c As CommandBarControl In b.Controls
                    If IsGiven(Id) AndAlso c.Id <> CInt(Id) Then Continue For
                    If IsGiven(Tag) AndAlso c.Tag <> CStr(Tag) Then Continue For
                    If IsGiven(Id) OrElse IsGiven(Tag) Then Return c
                Next
            Next
            Return Nothing
        End Function

        Friend Shared Function IsGiven(o As Object) As Boolean
            Return o IsNot Nothing AndAlso Not TypeOf o Is Global.System.Reflection.Missing
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _bars.GetEnumerator()
        End Function
    End Class

    Public Class CommandBar
        Friend ReadOnly Owner As CommandBars
        Public ReadOnly Property Name As String
        Public ReadOnly Property Controls As CommandBarControls
        Public Property Enabled As Boolean = True
        Public Property Visible As Boolean = True

        Friend Sub New(owner As CommandBars, name As String)
            Me.Owner = owner : Me.Name = name : Controls = New CommandBarControls(Me)
        End Sub

        Public Function FindControl(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Tag As Object = Nothing, Optional Visible As Object = Nothing, Optional Recursive As Object = Nothing) As CommandBarControl
            ' This searches every bar of the owner rather than this bar alone, and ignores Type,
            ' Visible and Recursive. In Office, a bar's FindControl looks in that bar only.
            Return Owner.Find(Id, Tag)
        End Function

        Public Sub Reset()
            Controls.Items.Clear()
        End Sub
    End Class

    Public Class CommandBarControls
        Implements IEnumerable
        Friend ReadOnly Items As New List(Of CommandBarControl)
        Private ReadOnly _bar As CommandBar

        Friend Sub New(bar As CommandBar)
            _bar = bar
        End Sub

        Public Function Add(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Parameter As Object = Nothing, Optional Before As Object = Nothing, Optional Temporary As Object = Nothing) As CommandBarControl
            ' Type and Temporary are ignored and a CommandBarButton is always made, unlike Office,
            ' which creates the control type asked for, such as a popup or a combo box.
            Dim c As New CommandBarButton(_bar, If(CommandBars.IsGiven(Id), CInt(Id), 1), False)
            If CommandBars.IsGiven(Parameter) Then c.Parameter = CStr(Parameter)
            If CommandBars.IsGiven(Before) Then Items.Insert(Math.Min(Items.Count, Math.Max(0, CInt(Before) - 1)), c) Else Items.Add(c)
            Return c
        End Function

        Default Public ReadOnly Property Item(Index As Object) As CommandBarControl
            Get
                If TypeOf Index Is String Then Return Items.Find(Function(c) c.Caption = CStr(Index))
                Return Items(CInt(Index) - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.ToList().GetEnumerator()
        End Function
    End Class

    Public Class CommandBarControl
        Friend ReadOnly Bar As CommandBar
        Friend OnExecute As Action
        Friend ReadOnly BuiltIn As Boolean
        Public ReadOnly Property Id As Integer
        Public Property Caption As String = ""
        Public Property Tag As String = ""
        Public Property Parameter As String = ""
        Public Property Enabled As Boolean = True
        Public Property Visible As Boolean = True
        Public Property BeginGroup As Boolean
        Public Property TooltipText As String = ""

        Friend Sub New(bar As CommandBar, id As Integer, builtIn As Boolean)
            Me.Bar = bar : Me.Id = id : Me.BuiltIn = builtIn
        End Sub

        Public ReadOnly Property Parent As CommandBar
            Get
                Return Bar
            End Get
        End Property

        Public Overridable Sub Execute()
            If OnExecute IsNot Nothing Then OnExecute()
        End Sub

        Public Sub Delete(Optional Temporary As Object = Nothing)
            If Not BuiltIn Then Bar.Controls.Items.Remove(Me)
        End Sub
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl
        Public Property State As MsoButtonState = MsoButtonState.msoButtonUp
        Public Property FaceId As Integer
        Public Property Style As Integer
        Public Event Click As _CommandBarButtonEvents_ClickEventHandler

        Friend Sub New(bar As CommandBar, id As Integer, builtIn As Boolean)
            MyBase.New(bar, id, builtIn)
        End Sub

        Public Overrides Sub Execute()
            Dim cancel As Boolean = False
            ' The CancelDefault value a handler sets is never read, so the action below runs
            ' anyway, unlike Office, where True cancels the built-in action.
            RaiseEvent Click(Me, cancel)
            MyBase.Execute()
        End Sub
    End Class

    Public Class COMAddIns
        Implements IEnumerable
        Friend ReadOnly Items As New List(Of COMAddIn)

        Public Function Item(ByRef Index As Object) As COMAddIn
            If TypeOf Index Is String Then
                For Each a In Items
                    If String.Equals(a.ProgId, CStr(Index), StringComparison.OrdinalIgnoreCase) OrElse
                       String.Equals(a.Description, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return a
                Next
                Throw New COMException("The COM add-in is not registered.", &H80004005)
            End If
            Return Items(CInt(Index) - 1)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class COMAddIn
        Public Property ProgId As String = ""
        Public Property Description As String = ""
        Public Property Connect As Boolean = True
        Public Property [Object] As Object
    End Class

    Public Class LanguageSettings
        ''' <summary>The locale id Office runs with: the UI culture of this process.</summary>
        Default Public ReadOnly Property LanguageID(Id As MsoAppLanguageID) As Integer
            Get
                Dim lcid As Integer = Globalization.CultureInfo.CurrentUICulture.LCID
                ' The Id argument is ignored, so the install, UI and help languages all give the
                ' same value, unlike Office. The invariant culture's LCID 127 and the
                ' custom-locale LCID 4096 both become 1033.
                Return If(lcid = 127 OrElse lcid = 4096, 1033, lcid)
            End Get
        End Property
    End Class

End Namespace
