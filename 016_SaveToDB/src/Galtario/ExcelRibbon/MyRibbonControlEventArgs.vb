' Event data that carries the ribbon control concerned; the control is set once at construction.
Namespace Galtario.ExcelRibbon
Friend Class MyRibbonControlEventArgs
    Inherits System.EventArgs

    Friend ReadOnly Property Control() As MyRibbonControl

    <System.Diagnostics.DebuggerStepThrough()> _
    Friend Sub New(ByVal control As MyRibbonControl)
        _Control = control
    End Sub
End Class
End Namespace
