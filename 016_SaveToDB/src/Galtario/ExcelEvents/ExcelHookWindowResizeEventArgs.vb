' Event arguments that carry one window handle, fixed by the constructor and exposed read-only
' afterwards.
Namespace Galtario.ExcelEvents

Friend Class ExcelHookWindowResizeEventArgs
    Inherits ExcelEventArgs

    Friend ReadOnly Property WindowHandle As IntPtr

    Public Sub New(ByVal handle As IntPtr)
        _WindowHandle = handle
    End Sub

End Class

End Namespace
