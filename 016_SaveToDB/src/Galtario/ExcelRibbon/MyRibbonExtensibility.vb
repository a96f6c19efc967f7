' Acts as the COM callback target for an Office ribbon: it returns the ribbon XML from the shared
' MyRibbonBase and routes every control callback to a MyRibbonControl wrapper stored in
' Ribbon.Controls under the control's Id. A wrapper is created the first time its Id is seen. Load
' must run before anything that relies on Ribbon.RibbonUI. Event callbacks catch a fixed set of
' exception types and show them in a message box. Getter callbacks catch nothing, so their
' exceptions pass back to Office.
Option Explicit On
Option Strict On

Imports Microsoft.Office.Core

Namespace Galtario.ExcelRibbon
''' <summary>
''' Marked ComVisible because Office late-binds to the public callback methods named in the ribbon
''' XML.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> Public Class MyRibbonExtensibility 
    Implements IRibbonExtensibility
    
    Private Shared Property DebugEvents As New BooleanSwitch("DebugRibbonEvents", "Debug RibbonEvents")
    Private Ribbon As MyRibbonBase
    ''' <summary>
    ''' These two fields form a one-entry cache and must change together: the last IRibbonControl
    ''' object Office passed in, and the wrapper found or created for it.
    ''' </summary>
    Private LastRibbonControl As IRibbonControl
    Private LastControl As MyRibbonControl

    <DebuggerStepThrough()> _
    Friend Sub New(ByVal ribbonBase As MyRibbonBase)
        Me.Ribbon = ribbonBase
    End Sub

    <DebuggerStepThrough()> _
    Public Function GetCustomUI(ByVal RibbonID As String) As String Implements IRibbonExtensibility.GetCustomUI
        Return Ribbon.GetCustomUI(RibbonID)
    End Function

    ''' <summary>
    ''' Compares by object reference, not by Id. When Office passes the same object again, the
    ''' cached wrapper comes back with no dictionary lookup and no Tag refresh. A new object with an
    ''' Id already known gets the stored wrapper, and its Tag is overwritten with the new object's
    ''' Tag.
    ''' </summary>
    Private Function GetControl(ByVal control As IRibbonControl) As MyRibbonControl
        If Not ReferenceEquals(control, LastRibbonControl) Then
            LastRibbonControl = control
            ' TryGetValue writes into LastControl directly. On a miss it leaves Nothing there,
            ' which the next line replaces with a new wrapper that is also registered.
            If Not Ribbon.Controls.TryGetValue(control.Id, LastControl) Then
                LastControl = New MyRibbonControl(Ribbon, control.Id)
                Ribbon.Controls.Add(control.Id, LastControl)
            End If
            LastControl.Tag = control.Tag
        End If
        Return LastControl
    End Function

    ''' <summary>
    ''' Finds or creates a wrapper by Id alone. It bypasses the one-entry cache and leaves the
    ''' wrapper's Tag unchanged.
    ''' </summary>
    Private Function GetControlById(Id As String) As MyRibbonControl
        Dim control As MyRibbonControl = Nothing
        If Not Ribbon.Controls.TryGetValue(Id, control) Then
            control = New MyRibbonControl(Ribbon, Id)
            Ribbon.Controls.Add(Id, control)
        End If
        Return control
    End Function

    <DebuggerStepThrough()> _
    Public Sub Load(ByVal ribbonUI As IRibbonUI)
        ' Keeps the IRibbonUI on the shared MyRibbonBase so code outside this class can reach the
        ' loaded ribbon.
        Ribbon.RibbonUI = ribbonUI
    End Sub

    Private Shared Sub ShowError(ByVal ex As Exception)
        ' A blank line separates the message from the stack trace.
        MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Exclamation)
    End Sub

    <DebuggerStepThrough()> _
    Public Sub ButtonClick(ByVal control As IRibbonControl)
        ' Only these five exception types are reported. Any other type propagates back to Office
        ' from the callback.
        Try
            GetControl(control).DoClick()
        Catch ex As System.Runtime.InteropServices.ExternalException
            ShowError(ex)
        Catch ex As ArgumentException
            ShowError(ex)
        Catch ex As NullReferenceException
            ShowError(ex)
        Catch ex As FormatException
            ShowError(ex)
        Catch ex As OverflowException
            ShowError(ex)
        End Try
    End Sub

    <DebuggerStepThrough()> _
    Public Sub CheckBoxClick(ByVal control As IRibbonControl, ByVal pressed As Boolean)
        Try
            GetControl(control).DoCheckBoxClick(pressed)
        Catch ex As System.Runtime.InteropServices.ExternalException
            ShowError(ex)
        Catch ex As ArgumentException
            ShowError(ex)
        Catch ex As NullReferenceException
            ShowError(ex)
        Catch ex As FormatException
            ShowError(ex)
        Catch ex As OverflowException
            ShowError(ex)
        End Try
    End Sub

    <DebuggerStepThrough()> _
    Public Sub ItemClick(ByVal control As IRibbonControl, ByVal selectedId As String, ByVal selectedIndex As Integer)
        Try
            ' Only the index is forwarded; selectedId is ignored. The same DoClick name as
            ' ButtonClick is used, with an index argument.
            GetControl(control).DoClick(selectedIndex)
        Catch ex As System.Runtime.InteropServices.ExternalException
            ShowError(ex)
        Catch ex As ArgumentException
            ShowError(ex)
        Catch ex As NullReferenceException
            ShowError(ex)
        Catch ex As FormatException
            ShowError(ex)
        Catch ex As OverflowException
            ShowError(ex)
        End Try
    End Sub

    <DebuggerStepThrough()> _
    Public Sub DynamicMenuItemClick(ByVal control As IRibbonControl)
        Try
            ' An item with an empty Tag is handled as a standalone control. Otherwise the Tag is
            ' taken as the Id of the owning control. For example, an item "Item3" with Tag "MenuA"
            ' calls the "MenuA" wrapper's DoDynamicMenuItemClick("Item3"). That branch does not
            ' update the one-entry cache.
            If String.IsNullOrEmpty(control.Tag) Then
                GetControl(control).DoClick()
            Else
                GetControlById(control.Tag).DoDynamicMenuItemClick(control.Id)
            End If
        Catch ex As System.Runtime.InteropServices.ExternalException
            ShowError(ex)
        Catch ex As ArgumentException
            ShowError(ex)
        Catch ex As NullReferenceException
            ShowError(ex)
        Catch ex As FormatException
            ShowError(ex)
        Catch ex As OverflowException
            ShowError(ex)
        End Try
    End Sub

    <DebuggerStepThrough()> _
    Public Sub SelectionChanged(ByVal control As IRibbonControl, ByVal selectedId As String, ByVal selectedIndex As Integer)
        Try
            ' Like ItemClick, this forwards only selectedIndex to the wrapper.
            GetControl(control).DoSelectionChanged(selectedIndex)
        Catch ex As System.Runtime.InteropServices.ExternalException
            ShowError(ex)
        Catch ex As ArgumentException
            ShowError(ex)
        Catch ex As NullReferenceException
            ShowError(ex)
        Catch ex As FormatException
            ShowError(ex)
        Catch ex As OverflowException
            ShowError(ex)
        End Try
    End Sub

    <DebuggerStepThrough()> _
    Public Sub TextChanged(ByVal control As IRibbonControl, ByVal text As String)
        Try
            GetControl(control).DoTextChanged(text)
        Catch ex As System.Runtime.InteropServices.ExternalException
            ShowError(ex)
        Catch ex As ArgumentException
            ShowError(ex)
        Catch ex As NullReferenceException
            ShowError(ex)
        Catch ex As FormatException
            ShowError(ex)
        Catch ex As OverflowException
            ShowError(ex)
        End Try
    End Sub

    <DebuggerStepThrough()> _
    Public Function GetContent(ByVal control As IRibbonControl) As String
        ' Getter callbacks have no Try block, so a failure here reaches Office instead of showing
        ' a message box.
        GetContent = GetControl(control).Content()
    End Function

    <DebuggerStepThrough()> _
    Public Function GetSelectedItemIndex(ByVal control As IRibbonControl) As Integer
        GetSelectedItemIndex = GetControl(control).SelectedItemIndex
    End Function

    <DebuggerStepThrough()> _
    Public Function GetItemCount(ByVal control As IRibbonControl) As Integer
        ' Office calls GetItemCount before asking for item labels and tips by index, so Items must
        ' already be filled when this runs.
        GetItemCount = GetControl(control).Items.Count
    End Function

    <DebuggerStepThrough()> _
    Public Function GetItemLabel(ByVal control As IRibbonControl, ByVal index As Integer) As String
        ' The index comes straight from Office and indexes Items without a range check.
        GetItemLabel = GetControl(control).Items(index).Label
    End Function

    <DebuggerStepThrough()> _
    Public Function GetItemScreenTip(ByVal control As IRibbonControl, ByVal index As Integer) As String
        GetItemScreenTip = GetControl(control).Items(index).ScreenTip
    End Function

    <DebuggerStepThrough()> _
    Public Function GetItemSuperTip(ByVal control As IRibbonControl, ByVal index As Integer) As String
        GetItemSuperTip = GetControl(control).Items(index).SuperTip
    End Function

    <DebuggerStepThrough()> _
    Public Function GetText(ByVal control As IRibbonControl) As String
        GetText = GetControl(control).Text
    End Function

    <DebuggerStepThrough()> _
    Public Function GetVisible(ByVal control As IRibbonControl) As Boolean
        GetVisible = GetControl(control).Visible
    End Function

    <DebuggerStepThrough()> _
    Public Function GetEnabled(ByVal control As IRibbonControl) As Boolean
        GetEnabled = GetControl(control).Enabled
    End Function

    <DebuggerStepThrough()> _
    Public Function GetPressed(ByVal control As IRibbonControl) As Boolean
        GetPressed = GetControl(control).Pressed
    End Function

    <DebuggerStepThrough()> _
    Public Function GetLabel(ByVal control As IRibbonControl) As String
        GetLabel = GetControl(control).Label
    End Function

    <DebuggerStepThrough()> _
    Public Function GetScreenTip(ByVal control As IRibbonControl) As String
        GetScreenTip = GetControl(control).ScreenTip
    End Function

    <DebuggerStepThrough()> _
    Public Function GetSuperTip(ByVal control As IRibbonControl) As String
        GetSuperTip = GetControl(control).SuperTip
    End Function

    Public Function GetImage(ByVal control As IRibbonControl) As Object
        ' Typed Object, so whatever the wrapper's Image holds is handed to Office unchanged.
        GetImage = GetControl(control).Image
    End Function

End Class
End Namespace
