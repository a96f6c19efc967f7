' Holds the state and callbacks of one ribbon control registered in MyRibbonBase. A setter that
' changes a value sets Changed, and MyRibbonBase.Invalidate then asks the ribbon to refresh each
' flagged control. A clone shares its host's MyRibbonControlValues object, so state written
' through either one is the same. The clone's Do* methods forward to the host, which raises the
' events. Content builds dynamic menu XML whose item ids DoDynamicMenuItemClick parses back into
' SelectedItemIndex.
Imports System.Globalization
Imports System.Text

Imports Office = Microsoft.Office.Core


Namespace Galtario.ExcelRibbon
Friend Class MyRibbonControl
    ''' <summary>
    ''' Created once for each host control; a clone refers to its host's instance instead of owning
    ''' one.
    ''' </summary>
    Protected Class MyRibbonControlValues
        Friend Sub New(ByVal control As MyRibbonControl)
            ' The item list receives the control that created it, which is always a host, since
            ' clones reuse this object.
            _Items = New MyRibbonItemList(control)
        End Sub

#Region "Properties"
        Friend Property Changed() As Boolean = False
        Friend Property Label() As String
        Friend Property ScreenTip() As String
        Friend Property SuperTip() As String
        Friend Property Visible() As Boolean = True
        Friend Property Enabled() As Boolean = True
        Friend Property Pressed() As Boolean

        Friend Property Text() As String
        Friend Property SelectedItemIndex() As Integer
        Friend Property Tag() As String
        Friend Property MyTag() As Object
        Friend Property Image() As Object

        Private _Items As MyRibbonItemList
        Friend ReadOnly Property Items() As MyRibbonItemList
            Get
                Return _Items
            End Get
        End Property
#End Region

    End Class
    ''' <summary>
    ''' Assigned in the constructors: a new object for a host, or the host's object for a clone.
    ''' </summary>
    Protected Property Values() As MyRibbonControlValues
    Private _Ribbon As MyRibbonBase
    ''' <summary>
    ''' Nothing for a host; set for a clone, and used to route Changed and every Do* call to the
    ''' host.
    ''' </summary>
    Private _HostControl As MyRibbonControl

    Friend Event Click As EventHandler(Of MyRibbonControlEventArgs)
    Friend Event MenuItemClick As EventHandler(Of MyRibbonControlEventArgs)
    Friend Event SelectionChanged As EventHandler(Of MyRibbonControlEventArgs)
    Friend Event TextChanged As EventHandler(Of MyRibbonControlEventArgs)
    Friend Event StateChanged As EventHandler(Of MyRibbonControlEventArgs)

    <DebuggerStepThrough()> _
    Friend Sub New(ByVal ribbon As MyRibbonBase, ByVal id As String)
        _Ribbon = ribbon
        _ID = id
        Values = New MyRibbonControlValues(Me)
    End Sub
    <DebuggerStepThrough()> _
    Friend Sub New(ByVal ribbon As MyRibbonBase, ByVal id As String, ByVal hostID As String)
        _Ribbon = ribbon
        _ID = id
        _HostID = hostID
        ' Throws KeyNotFoundException if the host id is not yet registered in the ribbon's
        ' Controls.
        _HostControl = _Ribbon.Controls(_HostID)
        Values = _HostControl.Values
        ' When the host raises StateChanged, each clone marks itself changed too, so Invalidate
        ' refreshes the clones along with the host.
        AddHandler _HostControl.StateChanged, AddressOf Me.HostControl_StateChanged
    End Sub

    Friend ReadOnly Property ID() As String
    Friend ReadOnly Property HostID() As String

    Friend Property Label() As String
        Get
            Return Values.Label
        End Get
        Set(ByVal value As String)
            ' The setter compares first, so assigning an equal value leaves Changed alone; in VB,
            ' Nothing and "" compare equal here. The properties below follow the same pattern.
            If Values.Label <> value Then
                Values.Label = value
                Changed = True
            End If
        End Set
    End Property
    Friend Property ScreenTip() As String
        Get
            Return Values.ScreenTip
        End Get
        Set(ByVal value As String)
            If Values.ScreenTip <> value Then
                Values.ScreenTip = value
                Changed = True
            End If
        End Set
    End Property
    Friend Property SuperTip() As String
        Get
            Return Values.SuperTip
        End Get
        Set(ByVal value As String)
            If Values.SuperTip <> value Then
                Values.SuperTip = value
                Changed = True
            End If
        End Set
    End Property
    Friend Property Visible() As Boolean
        Get
            Return Values.Visible
        End Get
        Set(ByVal value As Boolean)
            If Values.Visible <> value Then
                Values.Visible = value
                Changed = True
            End If
        End Set
    End Property
    Friend Property Enabled() As Boolean
        Get
            Return Values.Enabled
        End Get
        Set(ByVal value As Boolean)
            If Values.Enabled <> value Then
                Values.Enabled = value
                Changed = True
            End If
        End Set
    End Property
    Friend Property Pressed() As Boolean
        Get
            Return Values.Pressed
        End Get
        Set(ByVal value As Boolean)
            If Values.Pressed <> value Then
                Values.Pressed = value
                Changed = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Escapes &amp; first so the entities made by the later replacements are not escaped again:
    ''' a&lt;b becomes a&amp;lt;b, not a&amp;amp;lt;b. Nothing and empty strings are returned
    ''' unchanged.
    ''' </summary>
    Private Shared Function QuoteString(ByVal s As String) As String
        If String.IsNullOrEmpty(s) Then
            Return s
        End If
        Return s.Replace("&", "&amp;").Replace("""", "&quot;").Replace("<", "&lt;").Replace(">", "&gt;")
    End Function
    ''' <summary>
    ''' Each item becomes a separator, a nested menu start tag, a closing tag or a button, with id
    ''' ID &amp; "Item" &amp; index; control "mnuX" item 3 gives "mnuXItem3". Start and end items
    ''' must pair up in the list for the XML to be well formed.
    ''' </summary>
    Friend Function Content() As String
        Dim sb As New StringBuilder("<menu xmlns=""http://schemas.microsoft.com/office/2006/01/customui"" >")
        For i As Integer = 0 To Values.Items.Count - 1
            With Values.Items(i)
                .Tag = _ID ' we use tag to store the id of the menu control
                If .IsMenuSeparator Then
                    sb.AppendFormat("<menuSeparator id=""{0}Item{1}"" />", _ID, i)
                ElseIf .IsMenuStart Then
                    ' & is doubled before escaping so the ribbon shows a literal & rather than an
                    ' accelerator. A&B is written as A&amp;&amp;B. Label must not be Nothing here
                    ' or in the button branch.
                    sb.AppendFormat("<menu id=""{0}Item{1}"" tag=""{0}"" label=""{2}"" ", _ID, i, QuoteString(.Label.Replace("&", "&&")))
                    If Not String.IsNullOrEmpty(.ImageMso) Then sb.AppendFormat("imageMso=""{0}"" ", .ImageMso)
                    If Not String.IsNullOrEmpty(.ScreenTip) Then sb.AppendFormat("screentip=""{0}"" ", QuoteString(.ScreenTip))
                    If Not String.IsNullOrEmpty(.SuperTip) Then sb.AppendFormat("supertip=""{0}"" ", QuoteString(.SuperTip))
                    sb.Append(">")
                ElseIf .IsMenuEnd Then
                    sb.Append("</menu>")
                Else
                    ' Clicks on a button call back onAction DynamicMenuItemClick with the id
                    ' written here, which DoDynamicMenuItemClick parses.
                    sb.AppendFormat("<button id=""{0}Item{1}"" tag=""{0}"" label=""{2}"" onAction=""DynamicMenuItemClick"" ", _ID, i, QuoteString(.Label.Replace("&", "&&")))
                    If Not String.IsNullOrEmpty(.ImageMso) Then sb.AppendFormat("imageMso=""{0}"" ", .ImageMso)
                    If Not String.IsNullOrEmpty(.ScreenTip) Then sb.AppendFormat("screentip=""{0}"" ", QuoteString(.ScreenTip))
                    If Not String.IsNullOrEmpty(.SuperTip) Then sb.AppendFormat("supertip=""{0}"" ", QuoteString(.SuperTip))
                    sb.Append("/>")
                End If
            End With
        Next
        ' Closes the outer menu opened by the StringBuilder's initial text.
        sb.Append("</menu>")
        Return sb.ToString()
    End Function

    Friend Property Text() As String
        Get
            Return Values.Text
        End Get
        Set(ByVal value As String)
            If Values.Text <> value Then
                Values.Text = value
                Changed = True
            End If
        End Set
    End Property
    Friend Property SelectedItemIndex() As Integer
        Get
            Return Values.SelectedItemIndex
        End Get
        Set(ByVal value As Integer)
            If Values.SelectedItemIndex <> value Then
                Values.SelectedItemIndex = value
                Changed = True
            End If
        End Set
    End Property
    Friend ReadOnly Property SelectedItem() As MyRibbonItem
        Get
            ' Returns Nothing for an empty list; otherwise SelectedItemIndex must be within the
            ' list's bounds.
            If Values.Items.Count = 0 Then Return Nothing
            Return Values.Items(Values.SelectedItemIndex)
        End Get
    End Property
    Friend ReadOnly Property Items() As MyRibbonItemList
        Get
            Return Values.Items
        End Get
    End Property
    Friend Property Tag() As String
        Get
            Return Values.Tag
        End Get
        Set(ByVal value As String)
            If Values.Tag <> value Then
                Values.Tag = value
                Changed = True
            End If
        End Set
    End Property
    Friend Property MyTag() As Object
        Get
            Return Values.MyTag
        End Get
        Set(ByVal value As Object)
            ' Unlike the other setters, MyTag never sets Changed, so it causes no ribbon refresh.
            Values.MyTag = value
        End Set
    End Property
    Friend Property Image() As Object
        Get
            Return Values.Image
        End Get
        Set(value As Object)
            ' Image sets Changed on every assignment, even when the same object is assigned again.
            Values.Image = value
            Changed = True
        End Set
    End Property
    Private _Changed As Boolean = False
    ''' <summary>
    ''' Only a change from False to True propagates. A host raises StateChanged; a clone sets its
    ''' host's Changed, which raises the host's event and flags every clone. Setting False clears
    ''' only this control's flag.
    ''' </summary>
    Friend Property Changed() As Boolean
        Get
            Return _Changed
        End Get
        Set(ByVal value As Boolean)
            If _Changed <> value Then
                _Changed = value
                If value = True Then
                    If _HostControl Is Nothing Then
                        RaiseEvent StateChanged(Me, New MyRibbonControlEventArgs(Me))
                    Else
                        _HostControl.Changed = value
                    End If
                End If
            End If
        End Set
    End Property
    <DebuggerStepThrough()> _
    Private Sub HostControl_StateChanged(ByVal sender As Object, ByVal e As MyRibbonControlEventArgs)
        ' Writes the field instead of the property, so nothing is forwarded back to the host,
        ' which would start a loop.
        _Changed = True
    End Sub
    <DebuggerStepThrough()> _
    Friend Sub InvalidateControl()
        ' Without a RibbonUI the flag stays set, so the control is refreshed by a later Invalidate
        ' once RibbonUI is assigned.
        If Not (_Ribbon.RibbonUI Is Nothing) Then
            _Ribbon.RibbonUI.InvalidateControl(ID)
            _Changed = False
        End If
    End Sub

    <DebuggerStepThrough()> _
    Protected Friend Sub DoClick()
        ' Events are raised only on the host, with the host as sender, so handlers must be
        ' attached to the host control.
        If _HostControl Is Nothing Then
            RaiseEvent Click(Me, New MyRibbonControlEventArgs(Me))
        Else
            _HostControl.DoClick()
        End If
    End Sub
    <DebuggerStepThrough()> _
    Protected Friend Sub DoClick(ByVal selectedIndex As Integer)
        If _HostControl Is Nothing Then
            ' Writes Values directly, so unlike the SelectedItemIndex property this does not set
            ' Changed.
            Values.SelectedItemIndex = selectedIndex
            RaiseEvent Click(Me, New MyRibbonControlEventArgs(Me))
        Else
            _HostControl.DoClick(selectedIndex)
        End If
    End Sub
    <DebuggerStepThrough()> _
    Protected Friend Sub DoDynamicMenuItemClick(ByVal itemId As String)
        If _HostControl Is Nothing Then
            ' Removes the control id from itemId, then takes the text after "Item": "mnuXItem3"
            ' becomes "Item3", IndexOf gives 0, and Substring(4) leaves "3".
            Dim indexText As String = itemId.Replace(Me.ID, "").Substring(itemId.Replace(Me.ID, "").IndexOf("Item", StringComparison.Ordinal) + 4)
            ' Integer.Parse throws FormatException if what remains is not a plain number.
            Values.SelectedItemIndex = Integer.Parse(indexText, CultureInfo.InvariantCulture)
            RaiseEvent MenuItemClick(Me, New MyRibbonControlEventArgs(Me))
        Else
            _HostControl.DoDynamicMenuItemClick(itemId)
        End If
    End Sub
    <DebuggerStepThrough()> _
    Protected Friend Sub DoCheckBoxClick(ByVal pressed As Boolean)
        If _HostControl Is Nothing Then
            ' Goes through the Pressed property, so a real change also sets Changed.
            Me.Pressed = pressed
            RaiseEvent Click(Me, New MyRibbonControlEventArgs(Me))
        Else
            _HostControl.DoCheckBoxClick(pressed)
        End If
    End Sub
    <DebuggerStepThrough()> _
    Protected Friend Sub DoSelectionChanged(ByVal selectedIndex As Integer)
        If _HostControl Is Nothing Then
            ' As in DoClick(selectedIndex), the index is stored without flagging Changed before
            ' SelectionChanged is raised.
            Values.SelectedItemIndex = selectedIndex
            RaiseEvent SelectionChanged(Me, New MyRibbonControlEventArgs(Me))
        Else
            _HostControl.DoSelectionChanged(selectedIndex)
        End If
    End Sub
    <DebuggerStepThrough()> _
    Protected Friend Sub DoTextChanged(ByVal text As String)
        If _HostControl Is Nothing Then
            ' Stores the text without flagging Changed before TextChanged is raised.
            Values.Text = text
            RaiseEvent TextChanged(Me, New MyRibbonControlEventArgs(Me))
        Else
            _HostControl.DoTextChanged(text)
        End If
    End Sub

End Class
End Namespace
