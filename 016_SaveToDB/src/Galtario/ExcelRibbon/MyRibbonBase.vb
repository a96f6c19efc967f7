' Keeps the registry of controls for one custom ribbon and supplies the ribbon's XML. The
' constructor stores a manifest resource name and creates a MyRibbonExtensibility bound to this
' instance. GetCustomUI reads that resource and passes the text through the optional MyGetCustomUI
' delegate. Controls are registered through CreateRibbonControl, and a clone names its host by
' HostID. Once RibbonUI is assigned, Invalidate refreshes just the controls whose Changed flag is
' set.
Imports System.IO
Imports System.Reflection
Imports Office = Microsoft.Office.Core


Namespace Galtario.ExcelRibbon
''' <summary>
''' Receives the XML read from the resource and returns the text to use instead; it is passed
''' Nothing when no resource name matches.
''' </summary>
Friend Delegate Function MyGetCustomUI(ByVal customUI As String) As String

Friend Class MyRibbonBase
    Private _RibbonXmlResourceName As String
    Private _RibbonUI As Office.IRibbonUI
    Private _MyGetCustomUI As MyGetCustomUI
    ''' <summary>
    ''' Keyed by control id with the default case-sensitive comparer; a clone's host must already be
    ''' in here when the clone is created.
    ''' </summary>
    Private _Controls As New Dictionary(Of String, MyRibbonControl)

    Friend Property RibbonUI() As Office.IRibbonUI
        Get
            Return _RibbonUI
        End Get
        Set(ByVal value As Office.IRibbonUI)
            _RibbonUI = value
        End Set
    End Property
    Friend Property MyGetCustomUI() As MyGetCustomUI
        Get
            Return _MyGetCustomUI
        End Get
        Set(ByVal value As MyGetCustomUI)
            _MyGetCustomUI = value
        End Set
    End Property


    Friend ReadOnly Property Controls() As IDictionary(Of String, MyRibbonControl)
        Get
            Return _Controls
        End Get
    End Property
    <DebuggerStepThrough()> _
    Friend Function GetCloneIDList() As IDictionary(Of String, String)
        Dim CloneIDList As IDictionary(Of String, String) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        For Each COEntry As KeyValuePair(Of String, MyRibbonControl) In Controls
            If Not String.IsNullOrEmpty(COEntry.Value.HostID) Then
                CloneIDList.Add(COEntry.Key, COEntry.Value.HostID)
            End If
        Next
        Return CloneIDList
    End Function

    <DebuggerStepThrough()> _
    Friend Sub New(ByVal ribbonXmlResourceName As String)
        _RibbonXmlResourceName = ribbonXmlResourceName
        ' Passes Me so the extensibility object can reach this registry; the property has no
        ' setter, so its backing field is assigned directly.
        _RibbonExtensibilityObject = New MyRibbonExtensibility(Me)
    End Sub
    Public ReadOnly Property RibbonExtensibilityObject() As MyRibbonExtensibility


    <DebuggerStepThrough()> _
    Friend Function CreateRibbonControl(ByVal id As String) As MyRibbonControl
        Try
            Dim myrc As New MyRibbonControl(Me, id)
            Controls.Add(id, myrc)
            Return myrc
        Catch ex As System.ArgumentException
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Exclamation, "SaveToDB CreateRibbonControl")
            Return Nothing
        End Try
    End Function
    <DebuggerStepThrough()> _
    Friend Function CreateRibbonControl(ByVal id As String, ByVal hostID As String) As MyRibbonControl
        Try
            Dim myrc As New MyRibbonControl(Me, id, hostID)
            Controls.Add(id, myrc)
            Return myrc
        Catch ex As System.ArgumentException
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Exclamation, "SaveToDB CreateRibbonControl")
            Return Nothing
        End Try
    End Function


    <DebuggerStepThrough()> _
    Friend Sub Invalidate()
        If Not (RibbonUI Is Nothing) Then
            For Each COEntry As KeyValuePair(Of String, MyRibbonControl) In Controls
                If COEntry.Value.Changed Then
                    COEntry.Value.InvalidateControl()
                End If
            Next
        End If
    End Sub
    <DebuggerStepThrough()> _
    Friend Function GetCustomUI(ByVal ribbonID As String) As String
        Dim customUI As String = GetResourceText(_RibbonXmlResourceName)
        If MyGetCustomUI IsNot Nothing Then
            customUI = MyGetCustomUI.Invoke(customUI)
        End If
        Return customUI
    End Function

    <DebuggerStepThrough()> _
    Private Shared Function GetResourceText(ByVal resourceName As String) As String
        Dim asm As Assembly = Assembly.GetExecutingAssembly()
        Dim resourceNames() As String = asm.GetManifestResourceNames()
        For i As Integer = 0 To resourceNames.Length - 1
            If String.Compare(resourceName, resourceNames(i), StringComparison.OrdinalIgnoreCase) = 0 Then
                Using resourceReader As StreamReader = New StreamReader(asm.GetManifestResourceStream(resourceNames(i)))
                    If resourceReader IsNot Nothing Then
                        Return resourceReader.ReadToEnd()
                    End If
                End Using
            End If
        Next
        Return Nothing
    End Function

End Class

End Namespace
