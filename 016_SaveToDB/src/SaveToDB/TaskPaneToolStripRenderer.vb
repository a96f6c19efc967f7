' A toolbar renderer based on the professional renderer whose border and background overrides draw
' nothing, so TaskPaneCellEditor's toolbar shows no frame or background fill.
Imports System.Windows.Forms

Namespace SaveToDB
Public Class TaskPaneToolStripRenderer
    Inherits ToolStripProfessionalRenderer

    Protected Overrides Sub OnRenderToolStripBorder(ByVal e As System.Windows.Forms.ToolStripRenderEventArgs)
    End Sub

    Protected Overrides Sub OnRenderToolStripBackground(ByVal e As ToolStripRenderEventArgs)
    End Sub


End Class

End Namespace
