' Stands in for Galtario.WinAPI (user32/kernel32 window, keyboard and hook calls, shell ITaskbarList): managed (but for X's input focus, through libX11), answering as Windows does when nothing is done.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace Galtario.WinAPI

    Public NotInheritable Class NativeMethods
        Private Sub New()
        End Sub

        Public Const HCBT_MOVESIZE As Integer = 0
        Public Const HCBT_MINMAX As Integer = 1

        Public Enum HookType As Integer
            WH_CBT = 5
            WH_FOREGROUNDIDLE = 11
        End Enum

        Public Delegate Function HookCallBack(code As Integer, wParam As IntPtr, lParam As IntPtr) As Integer

        <StructLayout(LayoutKind.Sequential)>
        Public Structure RECT
            Public Left As Integer
            Public Top As Integer
            Public Right As Integer
            Public Bottom As Integer
        End Structure

        ' No hook is installed here: the id 0 tells the caller that installing failed.
        Public Shared Function SetWindowsHookEx(idHook As HookType, lpfn As HookCallBack, hMod As IntPtr, dwThreadId As Integer) As Integer
            Return 0
        End Function

        Public Shared Function UnhookWindowsHookEx(idHook As Integer) As Boolean
            Return idHook <> 0
        End Function

        Public Shared Function CallNextHookEx(idHook As Integer, nCode As Integer, wParam As IntPtr, lParam As IntPtr) As Integer
            Return 0
        End Function

        Public Shared Function GetCurrentThreadId() As Integer
            Return Threading.Thread.CurrentThread.ManagedThreadId
        End Function

        ' Excel's windows (XLMAIN, XLDESK, EXCEL7, MsoCommandBar) do not exist here: no window is found. Windows of this
        ' process (forms the add-in shows) are moved, sized and activated through Windows Forms.
        Public Shared Function FindWindow(lpClassName As String, lpWindowName As String) As IntPtr
            Return IntPtr.Zero
        End Function

        Public Shared Function FindWindowEx(hwndParent As IntPtr, hwndChildAfter As IntPtr, lpszClass As String, lpszWindow As String) As IntPtr
            Return IntPtr.Zero
        End Function

        Public Shared Function FindWindowByCaption(zeroOnly As IntPtr, lpWindowName As String) As IntPtr
            Return IntPtr.Zero
        End Function

        Public Shared Function GetClassName(hWnd As IntPtr) As String
            If hWnd = IntPtr.Zero Then Return ""
            Dim c As Control = Control.FromHandle(hWnd)
            Return If(c Is Nothing, "", "WindowsForms10.Window")
        End Function

        Public Shared Function GetWindowRect(hWnd As IntPtr, ByRef lpRect As RECT) As Boolean
            Dim c As Control = Control.FromHandle(hWnd)
            If c Is Nothing Then Return False
            Dim r = c.RectangleToScreen(c.ClientRectangle)
            lpRect.Left = r.Left : lpRect.Top = r.Top : lpRect.Right = r.Right : lpRect.Bottom = r.Bottom
            Return True
        End Function

        Public Shared Function MoveWindow(hWnd As IntPtr, x As Integer, y As Integer, nWidth As Integer, nHeight As Integer, bRepaint As Boolean) As Boolean
            Dim c As Control = Control.FromHandle(hWnd)
            If c Is Nothing Then Return False
            c.Bounds = New Drawing.Rectangle(x, y, nWidth, nHeight)
            Return True
        End Function

        ' uFlags: SWP_NOSIZE 1, SWP_NOMOVE 2 (the caller only keeps size and position).
        Public Shared Function SetWindowPos(hWnd As IntPtr, hWndInsertAfter As IntPtr, x As Integer, y As Integer, cx As Integer, cy As Integer, uFlags As Integer) As Boolean
            Dim c As Control = Control.FromHandle(hWnd)
            If c Is Nothing Then Return False
            If (uFlags And 2) = 0 Then c.Location = New Drawing.Point(x, y)
            If (uFlags And 1) = 0 Then c.Size = New Drawing.Size(cx, cy)
            Return True
        End Function

        ' As Windows, the window gets the keyboard focus: X's input focus (where SendKeys sends; X without a window manager
        ' leaves it where it was) and, within the form, its active control.
        Public Shared Function SetForegroundWindow(hWnd As IntPtr) As Boolean
            Dim f = TryCast(Control.FromHandle(hWnd), Form)
            If f Is Nothing Then Return False
            f.Activate()
            Dim d = If(f.Visible, XOpenDisplay(IntPtr.Zero), IntPtr.Zero)
            If d <> IntPtr.Zero Then XSetInputFocus(d, hWnd, 1, IntPtr.Zero) : XCloseDisplay(d)
            If f.ActiveControl IsNot Nothing Then f.ActiveControl.Focus() Else f.Focus()
            Return True
        End Function

        <DllImport("libX11")> Private Shared Function XOpenDisplay(name As IntPtr) As IntPtr
        End Function
        <DllImport("libX11")> Private Shared Function XSetInputFocus(display As IntPtr, w As IntPtr, revertTo As Integer, time As IntPtr) As Integer
        End Function
        <DllImport("libX11")> Private Shared Function XCloseDisplay(display As IntPtr) As Integer
        End Function

        Public Shared Function SetForegroundWindow(hWnd As Integer) As Boolean
            Return SetForegroundWindow(New IntPtr(hWnd))
        End Function

        Public Shared Function SetActiveWindow(hWnd As IntPtr) As IntPtr
            Dim f = TryCast(Control.FromHandle(hWnd), Form)
            Dim prev = Form.ActiveForm
            If f IsNot Nothing Then f.Activate()
            Return If(prev Is Nothing, IntPtr.Zero, prev.Handle)
        End Function

        ' The high-order bit (&H8000) is set while the key is down; only Shift, Ctrl and Alt are known (Control.ModifierKeys).
        Public Shared Function GetKeyState(nVirtKey As Integer) As Short
            Dim m = Control.ModifierKeys
            Dim down As Boolean = (nVirtKey = 16 AndAlso (m And Keys.Shift) <> 0) OrElse
                                  (nVirtKey = 17 AndAlso (m And Keys.Control) <> 0) OrElse
                                  (nVirtKey = 18 AndAlso (m And Keys.Alt) <> 0)
            Return If(down, CShort(-32768), 0S)
        End Function

        ' EM_SETTABSTOPS: a TextBox here keeps its own tab width; nothing to set.
        Public Shared Function SetTabStops(hWnd As IntPtr, tabSize As Integer) As Boolean
            Return False
        End Function

        ' CoInternetSetFeatureEnabled(FEATURE_DISABLE_NAVIGATION_SOUNDS): S_OK.
        Public Shared Function DisableWebBrowserClick() As Integer
            Return 0
        End Function
    End Class

    ' Stands in for the shell's ITaskbarList (the add-in shows or hides workbook windows on the taskbar).
    <ComImport, Guid("56FDF342-FD6D-11d0-958A-006097C9A090"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface ITaskbarList
        Sub HrInit()
        Sub AddTab(hwnd As IntPtr)
        Sub DeleteTab(hwnd As IntPtr)
        Sub ActivateTab(hwnd As IntPtr)
        Sub SetActiveAlt(hwnd As IntPtr)
    End Interface

End Namespace
