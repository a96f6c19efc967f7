' Holds the display and menu data for one ribbon entry: label, tips, built-in Office image id, two
' tags, and separator and menu start or end flags. Only the label can be given at construction.
Namespace Galtario.ExcelRibbon
Friend Class MyRibbonItem
    Friend Property Label() As String
    Friend Property ScreenTip() As String
    Friend Property SuperTip() As String
    Friend Property ImageMso() As String
    Friend Property Tag() As String
    Friend Property MyTag() As Object
    Friend Property IsMenuSeparator() As Boolean
    Friend Property IsMenuStart() As Boolean
    Friend Property IsMenuEnd() As Boolean

    <System.Diagnostics.DebuggerStepThrough()> _
    Friend Sub New()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Friend Sub New(ByVal label As String)
        Me.Label = label
    End Sub
End Class
End Namespace
