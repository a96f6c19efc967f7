' Stands in for Office's Fluent ribbon: builds tabs, groups and controls from the add-in's ribbon XML and calls its callbacks by name.
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Microsoft.Office.Core

''' <summary>What Office passes to every callback.</summary>
Friend NotInheritable Class RibbonControl
    Implements IRibbonControl
    Public Sub New(id As String, tag As String, context As Object)
        Me.Id = id : Me.Tag = tag : Me.Context = context
    End Sub
    Public ReadOnly Property Id As String Implements IRibbonControl.Id
    Public ReadOnly Property Tag As String Implements IRibbonControl.Tag
    Public ReadOnly Property Context As Object Implements IRibbonControl.Context
End Class

Friend NotInheritable Class RibbonHost
    Implements IRibbonUI

    ''' <summary>One control of the XML with the WinForms item showing it and how to refresh it.</summary>
    Private NotInheritable Class Item
        Public Xml As XElement
        Public Id As String
        Public Control As RibbonControl
        Public Refresh As Action
    End Class

    Private ReadOnly _rx As Object
    Private ReadOnly _context As Func(Of Object)
    Private ReadOnly _items As New List(Of Item)
    Private ReadOnly _dirty As New HashSet(Of String)
    Private _all As Boolean
    Private _refreshing As Boolean
    Public ReadOnly Tabs As New TabControl() With {.Dock = DockStyle.Top, .Height = 150}

    Public Sub New(rx As Object, xml As String, context As Func(Of Object))
        _rx = rx : _context = context
        If String.IsNullOrEmpty(xml) Then Return
        Dim doc = XDocument.Parse(xml)
        Dim root = doc.Root
        ' Every tab element anywhere in the XML becomes a page, including tabs under
        ' contextualTabs, which Office shows only while their context is active.
        For Each tabEl In root.Descendants().Where(Function(e) e.Name.LocalName = "tab")
            AddTab(tabEl)
        Next
        Dim onLoad = Attr(root, "onLoad")
        If onLoad IsNot Nothing Then Invoke(onLoad, Me)
    End Sub

#Region "Callbacks"
    Private Shared Function Attr(e As XElement, name As String) As String
        Return e.Attributes().FirstOrDefault(Function(a) a.Name.LocalName = name)?.Value
    End Function

    Private Shared Function LocalId(e As XElement) As String
        Dim id = If(Attr(e, "id"), If(Attr(e, "idQ"), If(Attr(e, "idMso"), "")))
        Dim colon = id.IndexOf(":"c)
        Return If(colon >= 0, id.Substring(colon + 1), id)
    End Function

    ''' <summary>Calls the add-in's callback by name; a failing callback is reported and ignored, as Office does.</summary>
    Public Function Invoke(name As String, ParamArray args() As Object) As Object
        Dim m = _rx.GetType().GetMethods(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase).FirstOrDefault(Function(x) String.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase) AndAlso x.GetParameters().Length = args.Length)
        If m Is Nothing Then Console.Error.WriteLine("Ribbon callback not found: " & name) : Return Nothing
        Try
            Return m.Invoke(_rx, args)
        Catch ex As TargetInvocationException
            Console.Error.WriteLine("Ribbon callback " & name & " failed: " & ex.InnerException?.ToString())
            Return Nothing
        End Try
    End Function

    Private Function Value(e As XElement, ctl As RibbonControl, getter As String, attrName As String, dflt As Object) As Object
        Dim g = Attr(e, getter)
        If g IsNot Nothing Then
            Dim v = Invoke(g, ctl)
            If v IsNot Nothing Then Return v
            Return dflt
        End If
        Dim a = Attr(e, attrName)
        If a Is Nothing Then Return dflt
        If TypeOf dflt Is Boolean Then Return a.Equals("true", StringComparison.OrdinalIgnoreCase) OrElse a = "1"
        Return a
    End Function

    Private Function Label(e As XElement, ctl As RibbonControl) As String
        ' A control with an idMso and no label shows the idMso text itself here, whereas Office
        ' shows the built-in control's own label.
        Return CStr(Value(e, ctl, "getLabel", "label", If(Attr(e, "idMso"), LocalId(e))))
    End Function

    Private Function Enabled(e As XElement, ctl As RibbonControl) As Boolean
        Return CBool(Value(e, ctl, "getEnabled", "enabled", True))
    End Function

    Private Function Visible(e As XElement, ctl As RibbonControl) As Boolean
        Return CBool(Value(e, ctl, "getVisible", "visible", True))
    End Function

    Private Function Ctl(e As XElement) As RibbonControl
        Return New RibbonControl(LocalId(e), If(Attr(e, "tag"), ""), _context())
    End Function

    Private Sub Register(e As XElement, c As RibbonControl, refresh As Action)
        Dim it As New Item() With {.Xml = e, .Id = c.Id, .Control = c, .Refresh = refresh}
        _items.Add(it)
        refresh()
    End Sub

    ''' <summary>Static &lt;item&gt; children or the getItemCount/getItemLabel/getItemID callbacks.</summary>
    Private Function ListItems(e As XElement, c As RibbonControl) As List(Of Tuple(Of String, String))
        Dim l As New List(Of Tuple(Of String, String))
        For Each i In e.Elements().Where(Function(x) x.Name.LocalName = "item")
            l.Add(Tuple.Create(LocalId(i), If(Attr(i, "label"), LocalId(i))))
        Next
        Dim getItemCount = Attr(e, "getItemCount")
        If getItemCount IsNot Nothing Then
            Dim n = CInt(If(Invoke(getItemCount, c), 0))
            For i = 0 To n - 1
                Dim lbl = If(Attr(e, "getItemLabel") IsNot Nothing, If(CStr(Invoke(Attr(e, "getItemLabel"), c, i)), ""), "")
                Dim id = If(Attr(e, "getItemID") IsNot Nothing, CStr(Invoke(Attr(e, "getItemID"), c, i)), i.ToString())
                l.Add(Tuple.Create(id, lbl))
            Next
        End If
        Return l
    End Function
#End Region

#Region "Building"
    Private Sub AddTab(tab As XElement)
        Dim c = Ctl(tab)
        Dim page As New TabPage() With {.Name = c.Id}
        Dim flow As New FlowLayoutPanel() With {.Dock = DockStyle.Fill, .WrapContents = False, .AutoScroll = True}
        page.Controls.Add(flow)
        Register(tab, c, Sub()
                             page.Text = Label(tab, c)
                             Dim v = Visible(tab, c)
                             If v AndAlso Not Tabs.TabPages.Contains(page) Then Tabs.TabPages.Add(page)
                             If Not v AndAlso Tabs.TabPages.Contains(page) Then Tabs.TabPages.Remove(page)
                         End Sub)
        For Each g In tab.Elements().Where(Function(x) x.Name.LocalName = "group")
            AddGroup(flow, g)
        Next
    End Sub

    ''' <summary>A group shows its controls in columns of three, as the ribbon does; a separator starts a new column.</summary>
    Private Sub AddGroup(flow As FlowLayoutPanel, g As XElement)
        Dim c = Ctl(g)
        Dim box As New GroupBox() With {.AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .Name = c.Id, .MinimumSize = New Drawing.Size(60, 110)}
        Dim columns As New FlowLayoutPanel() With {.Dock = DockStyle.Fill, .AutoSize = True, .FlowDirection = FlowDirection.TopDown, .WrapContents = True, .MaximumSize = New Drawing.Size(0, 92), .Padding = New Padding(0)}
        box.Controls.Add(columns)
        flow.Controls.Add(box)
        ' Mono's flow panel does not widen to its wrapped columns: it is made as wide as its last column reaches.
        AddHandler columns.Layout, Sub()
                                       Dim w = columns.Controls.Cast(Of Control)().Where(Function(x) x.Visible).Select(Function(x) x.Right + x.Margin.Right).DefaultIfEmpty(0).Max()
                                       If columns.MinimumSize.Width <> w Then columns.MinimumSize = New Drawing.Size(w, 0)
                                   End Sub
        Register(g, c, Sub()
                           box.Text = Label(g, c)
                           box.Visible = Visible(g, c)
                       End Sub)
        Dim holder As New ToolStrip()
        AddChildren(holder.Items, g)
        For Each it In holder.Items.Cast(Of ToolStripItem)().ToList()
            If TypeOf it Is ToolStripSeparator Then Continue For
            Dim strip As New ToolStrip() With {.GripStyle = ToolStripGripStyle.Hidden, .AutoSize = True, .CanOverflow = False, .Dock = DockStyle.None, .Margin = New Padding(0)}
            If TypeOf it Is ToolStripComboBox OrElse TypeOf it Is ToolStripTextBox Then
                ' The box's label (kept in its tool tip) is read again with the box when the ribbon is invalidated.
                Dim lb As New ToolStripLabel(it.ToolTipText)
                strip.Items.Add(lb)
                _items.Add(New Item() With {.Id = it.Name, .Refresh = Sub() lb.Text = it.ToolTipText})
            End If
            strip.Items.Add(it)
            columns.Controls.Add(strip)
            ' Mono's tool strips take no focus: a click on one takes it from a box of the ribbon, so the box's Leave commits its text first.
            AddHandler strip.MouseDown, Sub() If Tabs.ContainsFocus AndAlso Not strip.ContainsFocus Then Tabs.Focus()
            ' A hidden control takes no place in its group.
            AddHandler it.VisibleChanged, Sub() strip.Visible = it.Available
            strip.Visible = it.Available
        Next
    End Sub

    Private Shared Function Strips(c As Control) As IEnumerable(Of ToolStrip)
        Dim own = If(TypeOf c Is ToolStrip, {DirectCast(c, ToolStrip)}, Array.Empty(Of ToolStrip)())
        Return own.Concat(c.Controls.Cast(Of Control)().SelectMany(Function(x) Strips(x)))
    End Function

    Private Sub AddChildren(items As ToolStripItemCollection, parent As XElement, Optional inMenu As Boolean = False)
        For Each e In parent.Elements()
            Dim it = MakeItem(e, inMenu)
            If it IsNot Nothing Then items.Add(it)
            ' The children of a box or buttonGroup are added as plain siblings in the group, so
            ' the box's horizontal or vertical layout and the button group's shared frame, which
            ' Office draws, are not kept.
            If it Is Nothing AndAlso (e.Name.LocalName = "box" OrElse e.Name.LocalName = "buttonGroup") Then AddChildren(items, e, inMenu)
        Next
    End Sub

    Private Function MakeItem(e As XElement, inMenu As Boolean) As ToolStripItem
        Dim c = Ctl(e)
        Dim onAction = Attr(e, "onAction")
        ' Only the label, enabled, visible and screentip are applied here; image, imageMso,
        ' getImage, size and supertip are ignored, so no control shows an icon, unlike in Office.
        Dim common = Sub(t As ToolStripItem)
                         t.Name = c.Id
                         t.Text = Label(e, c)
                         t.Enabled = Enabled(e, c)
                         t.Visible = Visible(e, c)
                         t.ToolTipText = CStr(Value(e, c, "getScreentip", "screentip", ""))
                     End Sub
        ' Any element not matched below, such as dialogBoxLauncher or control, gives Nothing and
        ' is left out, while Office shows it.
        Select Case e.Name.LocalName
            Case "button"
                Dim b As ToolStripItem = If(inMenu, New ToolStripMenuItem(), CType(New ToolStripButton(), ToolStripItem))
                AddHandler b.Click, Sub() If onAction IsNot Nothing Then Invoke(onAction, c)
                Register(e, c, Sub() common(b))
                Return b
            Case "checkBox", "toggleButton"
                Dim b As ToolStripItem = If(inMenu, New ToolStripMenuItem(), CType(New ToolStripButton(), ToolStripItem))
                Dim setPressed = Sub(p As Boolean)
                                     If TypeOf b Is ToolStripMenuItem Then DirectCast(b, ToolStripMenuItem).Checked = p Else DirectCast(b, ToolStripButton).Checked = p
                                 End Sub
                Dim pressed = Function() If(TypeOf b Is ToolStripMenuItem, DirectCast(b, ToolStripMenuItem).Checked, DirectCast(b, ToolStripButton).Checked)
                Dim refresh As Action = Sub()
                                            common(b)
                                            setPressed(CBool(Value(e, c, "getPressed", "pressed", False)))
                                            ' Outside a menu, a check box or toggle button is
                                            ' drawn as a button whose text gets a ☑ or ☐ prefix,
                                            ' not as Office's check box or highlighted toggle.
                                            If Not inMenu Then b.Text = If(pressed(), "☑ ", "☐ ") & b.Text
                                        End Sub
                AddHandler b.Click, Sub()
                                        setPressed(Not pressed())
                                        If onAction IsNot Nothing Then Invoke(onAction, c, pressed())
                                        If Attr(e, "getPressed") IsNot Nothing Then refresh() Else If Not inMenu Then b.Text = If(pressed(), "☑ ", "☐ ") & Label(e, c)
                                    End Sub
                Register(e, c, refresh)
                Return b
            Case "comboBox", "dropDown", "gallery"
                Dim isCombo = e.Name.LocalName = "comboBox"
                ' A gallery becomes a plain drop-down list of its item labels, without the grid of
                ' item images that Office shows.
                Dim cb As New ToolStripComboBox() With {.DropDownStyle = If(isCombo, ComboBoxStyle.DropDown, ComboBoxStyle.DropDownList), .AutoSize = False, .Width = 130}
                Dim ids As New List(Of String)
                Dim onChange = Attr(e, "onChange")
                AddHandler cb.SelectedIndexChanged, Sub()
                                                        If _refreshing OrElse cb.SelectedIndex < 0 Then Return
                                                        If isCombo Then
                                                            If onChange IsNot Nothing Then Invoke(onChange, c, cb.Text)
                                                        ElseIf onAction IsNot Nothing Then
                                                            Invoke(onAction, c, ids(cb.SelectedIndex), cb.SelectedIndex)
                                                        End If
                                                    End Sub
                AddHandler cb.KeyDown, Sub(s, k)
                                           If isCombo AndAlso k.KeyCode = Keys.Enter AndAlso onChange IsNot Nothing Then Invoke(onChange, c, cb.Text)
                                       End Sub
                ' As in Office, typed text is also committed when the box loses the focus (a click on the sheet or the ribbon), if changed.
                AddHandler cb.Leave, Sub() If isCombo AndAlso onChange IsNot Nothing AndAlso cb.Text <> CStr(Value(e, c, "getText", "text", "")) Then Invoke(onChange, c, cb.Text)
                Register(e, c, Sub()
                                   _refreshing = True
                                   Try
                                       common(cb)
                                       cb.ToolTipText = Label(e, c)
                                       Dim l = ListItems(e, c)
                                       ids.Clear() : ids.AddRange(l.Select(Function(t) t.Item1))
                                       cb.Items.Clear()
                                       cb.Items.AddRange(l.Select(Function(t) CObj(t.Item2)).ToArray())
                                       If isCombo Then
                                           cb.Text = CStr(Value(e, c, "getText", "text", ""))
                                       Else
                                           Dim getSelectedItemIndex = Attr(e, "getSelectedItemIndex")
                                           Dim getSelectedItemID = Attr(e, "getSelectedItemID")
                                           Dim idx = If(getSelectedItemIndex IsNot Nothing, CInt(If(Invoke(getSelectedItemIndex, c), -1)), If(getSelectedItemID IsNot Nothing, ids.IndexOf(CStr(Invoke(getSelectedItemID, c))), -1))
                                           If idx >= 0 AndAlso idx < cb.Items.Count Then cb.SelectedIndex = idx
                                       End If
                                   Finally
                                       _refreshing = False
                                   End Try
                               End Sub)
                Return cb
            Case "editBox"
                Dim tb As New ToolStripTextBox() With {.Width = 120}
                Dim onChange = Attr(e, "onChange")
                AddHandler tb.KeyDown, Sub(s, k)
                                           If k.KeyCode = Keys.Enter AndAlso onChange IsNot Nothing Then Invoke(onChange, c, tb.Text)
                                       End Sub
                AddHandler tb.Leave, Sub() If onChange IsNot Nothing Then Invoke(onChange, c, tb.Text)
                Register(e, c, Sub()
                                   common(tb)
                                   tb.ToolTipText = Label(e, c)
                                   tb.Text = CStr(Value(e, c, "getText", "text", ""))
                               End Sub)
                Return tb
            Case "labelControl"
                Dim lb As New ToolStripLabel()
                Register(e, c, Sub() common(lb))
                Return lb
            Case "separator", "menuSeparator"
                Dim s As New ToolStripSeparator()
                Return s
            Case "menu", "dynamicMenu", "splitButton"
                Dim dd As ToolStripDropDownItem = If(inMenu, New ToolStripMenuItem(), CType(New ToolStripDropDownButton(), ToolStripDropDownItem))
                Dim inner = e.Elements().FirstOrDefault(Function(x) x.Name.LocalName = "button" OrElse x.Name.LocalName = "toggleButton")
                Dim labelOf = If(e.Name.LocalName = "splitButton" AndAlso inner IsNot Nothing, inner, e)
                Register(e, c, Sub()
                                   common(dd)
                                   dd.Text = Label(labelOf, Ctl(labelOf))
                               End Sub)
                If e.Name.LocalName = "dynamicMenu" Then
                    dd.DropDownItems.Add(New ToolStripMenuItem("..."))
                    ' getContent is called again on every opening here, while Office calls it on
                    ' the first opening and again only after the menu is invalidated or when
                    ' invalidateContentOnDrop is true.
                    AddHandler dd.DropDownOpening, Sub()
                                                       dd.DropDownItems.Clear()
                                                       Dim content = CStr(Invoke(Attr(e, "getContent"), c))
                                                       If String.IsNullOrEmpty(content) Then Return
                                                       AddChildren(dd.DropDownItems, XDocument.Parse(content).Root, True)
                                                   End Sub
                Else
                    For Each child In e.Elements()
                        If child.Name.LocalName = "menu" AndAlso e.Name.LocalName = "splitButton" Then
                            AddChildren(dd.DropDownItems, child, True)
                        Else
                            Dim it = MakeItem(child, True)
                            If it IsNot Nothing Then dd.DropDownItems.Add(it)
                        End If
                    Next
                End If
                Return dd
        End Select
        Return Nothing
    End Function
#End Region

#Region "IRibbonUI"
    ''' <summary>Invalidations are collected and applied when the host is idle, as Office does.</summary>
    Public Sub Invalidate() Implements IRibbonUI.Invalidate
        _all = True
    End Sub

    Public Sub InvalidateControl(ControlID As String) Implements IRibbonUI.InvalidateControl
        _dirty.Add(ControlID)
    End Sub

    Public Sub ActivateTab(ControlID As String) Implements IRibbonUI.ActivateTab
        Dim id = ControlID.Substring(ControlID.IndexOf(":"c) + 1)
        For Each p As TabPage In Tabs.TabPages
            If p.Name = id Then Tabs.SelectedTab = p
        Next
    End Sub

    Public Sub ActivateTabQ(ControlID As String, [Namespace] As String) Implements IRibbonUI.ActivateTabQ
        ' The namespace argument is ignored here: any tab whose local id matches is selected,
        ' whatever its namespace, whereas Office matches the qualified id.
        ActivateTab(ControlID)
    End Sub

    Public Function Find(id As String) As ToolStripItem
        Dim found As ToolStripItem = Nothing
        Dim walk As Action(Of ToolStripItemCollection) = Nothing
        walk = Sub(items As ToolStripItemCollection)
                   For Each t As ToolStripItem In items
                       If found Is Nothing AndAlso t.Name = id Then found = t
                       If TypeOf t Is ToolStripDropDownItem Then walk(DirectCast(t, ToolStripDropDownItem).DropDownItems)
                   Next
               End Sub
        For Each p As TabPage In Tabs.TabPages
            For Each ts In Strips(p)
                walk(ts.Items)
            Next
        Next
        Return found
    End Function

    ''' <summary>Tabs, groups and controls as shown: label, and what is disabled, hidden or pressed.</summary>
    Public Function Describe() As String
        Dim sb As New Text.StringBuilder()
        Dim walk As Action(Of ToolStripItemCollection, String) = Nothing
        walk = Sub(items As ToolStripItemCollection, indent As String)
                   For Each t As ToolStripItem In items
                       If TypeOf t Is ToolStripSeparator OrElse t.Name = "" Then Continue For
                       Dim st = If(t.Enabled, "", " [disabled]") & If(t.Available, "", " [hidden]") &
                                If(TypeOf t Is ToolStripButton AndAlso DirectCast(t, ToolStripButton).Checked, " [pressed]", "") &
                                If(TypeOf t Is ToolStripComboBox, " {" & String.Join("|", DirectCast(t, ToolStripComboBox).Items.Cast(Of Object)) & "}", "")
                       sb.AppendLine(indent & t.Name & ": " & t.Text & st)
                       If TypeOf t Is ToolStripDropDownItem Then walk(DirectCast(t, ToolStripDropDownItem).DropDownItems, indent & "  ")
                   Next
               End Sub
        For Each p As TabPage In Tabs.TabPages
            sb.AppendLine("tab " & p.Name & ": " & p.Text)
            For Each g As Control In p.Controls(0).Controls
                sb.AppendLine("  group " & g.Name & ": " & g.Text & If(g.Visible, "", " [hidden]"))
                For Each ts In Strips(g)
                    walk(ts.Items, "    ")
                Next
            Next
        Next
        Return sb.ToString()
    End Function

    Public Sub RefreshPending()
        If Not _all AndAlso _dirty.Count = 0 Then Return
        Dim all = _all, ids = _dirty.ToList()
        _all = False : _dirty.Clear()
        For Each it In _items.ToList()
            If all OrElse ids.Contains(it.Id) Then it.Refresh()
        Next
    End Sub
#End Region

End Class
