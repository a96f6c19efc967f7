Imports System.Windows.Forms

Namespace Core
    ''' <summary>A ToolStrip whose first click on an inactive window also clicks the item (ClickThrough).</summary>
    Public Class ToolStripEx
        Inherits ToolStrip

        Public Property ClickThrough As Boolean

        Public Sub New()
            MyBase.New()
        End Sub

        Protected Overrides Sub WndProc(ByRef m As Message)
            MyBase.WndProc(m)
            Const WM_MOUSEACTIVATE As Integer = &H21, MA_ACTIVATE As Integer = 1, MA_ACTIVATEANDEAT As Integer = 2
            If ClickThrough AndAlso m.Msg = WM_MOUSEACTIVATE AndAlso m.Result = New IntPtr(MA_ACTIVATEANDEAT) Then m.Result = New IntPtr(MA_ACTIVATE)
        End Sub

    End Class
End Namespace
