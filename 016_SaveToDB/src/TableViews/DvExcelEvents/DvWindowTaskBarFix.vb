' Works around a taskbar problem in Excel versions below 15.0, where workbook windows can be
' missing from the taskbar. The first call sets the "FixShowWindows" idle subscription. The
' idle-time method then turns ShowWindowsInTaskbar off and on, and sets the subscription again
' until a top-level window with the workbook's caption is found.
Imports System.Runtime.InteropServices
Imports Excel = Microsoft.Office.Interop.Excel

Namespace TableViews.DvExcelEvents
    Friend NotInheritable Class DvWindowTaskBarFix

        ''' <summary>
        ''' Shared by all workbooks; once set, both public methods return at once for every later
        ''' call.
        ''' </summary>
        Private Shared ShowWindowsInTaskbarFixed As Boolean = False

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Schedules the taskbar fix for Excel versions before 2013
        ''' </summary>
        Friend Shared Sub FixShowWindowsInTaskbar(wb As Excel.Workbook)
            If ShowWindowsInTaskbarFixed Then Return

            Dim app As Excel.Application = wb.Application
            ' String comparison: "14.0" goes on to schedule the fix, "15.0" or "16.0" returns.
            If app.Version >= "15.0" Then Return

            Galtario.ExcelEvents.ExcelHook.IdleSubcription("FixShowWindows") = True
        End Sub

        ''' <summary>
        ''' Toggles the taskbar setting until the workbook windows appear in the taskbar
        ''' </summary>
        Friend Shared Sub FixShowWindowsInTaskbarOnIdle(wb As Excel.Workbook)
            If ShowWindowsInTaskbarFixed Then Return
            If wb.Windows.Count = 0 Then Return

            Dim app As Excel.Application = wb.Application
            If Not app.ShowWindowsInTaskbar Then Return

            If WorkbookWindowFoundInTaskbar(wb) Then
                ShowWindowsInTaskbarFixed = True
                Return
            End If

            ' COM failures are ignored, so the recheck below still runs and a miss schedules
            ' another attempt.
            Try
                app.ShowWindowsInTaskbar = False
                app.ShowWindowsInTaskbar = True
            Catch ex As ExternalException
            End Try

            If WorkbookWindowFoundInTaskbar(wb) Then
                ShowWindowsInTaskbarFixed = True
            Else
                Galtario.ExcelEvents.ExcelHook.IdleSubcription("FixShowWindows") = True
            End If
        End Sub

        Private Shared Function WorkbookWindowFoundInTaskbar(wb As Excel.Workbook) As Boolean
            ' With one window the caption is the bare workbook name, otherwise "Book1.xlsx:1"; the
            ' older "Microsoft Excel - " title is tried next.
            Dim hWndWindow As IntPtr = Galtario.WinAPI.NativeMethods.FindWindowByCaption(IntPtr.Zero, wb.Name & If(wb.Windows.Count = 1, "", ":1"))
            If hWndWindow.Equals(IntPtr.Zero) Then
                If Galtario.WinAPI.NativeMethods.FindWindowByCaption(IntPtr.Zero, "Microsoft Excel - " & wb.Name).Equals(IntPtr.Zero) Then
                    Return False
                End If
            End If
            Return True
        End Function

    End Class

End Namespace
