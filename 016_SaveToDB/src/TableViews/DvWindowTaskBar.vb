Option Strict On : Option Explicit On : Option Infer Off
Imports Excel = Microsoft.Office.Interop.Excel
Imports Galtario
Imports TableViews

Namespace TableViews
    Friend NotInheritable Class DvWindowTaskBar
        Private Sub New()
        End Sub

#Region "Debug options"
        Private Shared Property DebugWindowTaskbar As New BooleanSwitch("DebugWindowTaskbar", "Debug WindowTaskbar")

#End Region
        ''' <summary>
        ''' Ensures that tool windows are not visible on the taskbar
        ''' </summary>
        Friend Shared Sub ShowHideChildWindows(app As Excel.Application)
            ' Window numbers start at 1, and the window numbered 1 always keeps its taskbar
            ' button.
            Dim firstMdiChild As Integer = 1

            For Each wb As Excel.Workbook In app.Workbooks
                Dim WorkbookName As String = wb.Name
                Dim wnd As Excel.Windows = wb.Windows
                For wndx As Integer = 1 To wnd.Count
                    Dim iWnd As Excel.Window = wnd(wndx) : Dim iWndNum As Integer = iWnd.WindowNumber
                    If iWnd.Visible Then
                        ' The caption searched for is the workbook name plus ":" and the window
                        ' number, e.g. "Book1:2" for its second window.
                        If iWndNum = firstMdiChild Then
                            ' The first window for a workbook always is visible
                            ShowWorkbookWindowInTaskbar(WorkbookName + ":" & firstMdiChild, True)
                        Else
                            ' .. other windows may be hidden
                            ShowWorkbookWindowInTaskbar(WorkbookName + ":" & iWndNum, Not DvOptions.AutoHideTaskbarMdiWindows)
                        End If
                    End If
                Next wndx
            Next wb
        End Sub
        ''' <summary>
        ''' Ensures that tool windows are not visible on the taskbar
        ''' </summary>
        Friend Shared Sub ShowHideChildWindows(wb As Excel.Workbook, aw As Excel.Window)
            ' When the option is off, this overload changes no buttons at all.
            If Not DvOptions.AutoHideTaskbarMdiWindows Then Return
            Dim firstMdiChild As Integer = 1

            Dim app As Excel.Application = wb.Application
            ' Without per-window taskbar buttons there is nothing to add or remove.
            If Not app.ShowWindowsInTaskbar Then Return
            If wb.Windows.Count = 1 Then
                ' Workbook with a single window is visible
                ShowWorkbookWindowInTaskbar(wb.Name, True)
            Else
                ' Other windows are hidden, except for the active one.
                Dim fActiveWindow As Boolean = False
                ' If any window is maximized or minimized, the extra windows stay on the taskbar.
                ' They are hidden only when every window is in the normal state.
                For Each w As Excel.Window In wb.Windows
                    If w.WindowState <> Excel.XlWindowState.xlNormal Then
                        fActiveWindow = True : Exit For
                    End If
                Next

                For Each w As Excel.Window In wb.Windows
                    Dim wNum As Integer = w.WindowNumber
                    If wNum = firstMdiChild Then
                        ' The first window for a workbook always is visible
                        ShowWorkbookWindowInTaskbar(wb.Name & ":" & firstMdiChild, True)
                    Else
                        ' .. other windows may be hidden
                        ShowWorkbookWindowInTaskbar(wb.Name & ":" & wNum, fActiveWindow)
                    End If
                Next w
            End If
        End Sub

        ''' <summary>
        ''' Makes the workbook window visible or hidden in the taskbar
        ''' </summary>
        Private Shared Sub ShowWorkbookWindowInTaskbar(caption As String, show As Boolean)
            Dim hWndWindow As IntPtr = WinAPI.NativeMethods.FindWindowByCaption(IntPtr.Zero, caption)
            If hWndWindow.Equals(IntPtr.Zero) Then Return

            Dim className As String = WinAPI.NativeMethods.GetClassName(hWndWindow)
            ' Only a window of this class is changed, so another top-level window with the same
            ' caption is left alone.
            If Not String.Equals(className, "MS-SDIb", StringComparison.OrdinalIgnoreCase) Then Return

            ' Any COM failure jumps to Done and leaves the taskbar as it was.
            On Error GoTo Done
            Dim taskbarListType As Type = Type.GetTypeFromCLSID(New Guid("56fdf344-fd6d-11d0-958a-006097c9a090"))
            Dim taskbarList As WinAPI.ITaskbarList = DirectCast(Activator.CreateInstance(taskbarListType), WinAPI.ITaskbarList)
            ' HrInit must succeed before AddTab or DeleteTab can be used on the shell TaskbarList
            ' object.
            taskbarList.HrInit()    ' Initialize TaskbarList object
            If (Not show) Then
                ' Remove a toolwindow from the taskbar
                taskbarList.DeleteTab(hWndWindow)
            Else
                ' Add a toolwindow to the Taskbar
                taskbarList.AddTab(hWndWindow)
            End If
Done:
            taskbarList = Nothing
        End Sub

    End Class

End Namespace
