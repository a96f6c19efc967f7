' Extends Excel.Application with four helpers: a conditional ScreenUpdating setter, usable height
' and width, and an edit-mode check. For newer versions, usable height and width come from one
' measurement of the maximized active window. That measurement is cached in module fields shared
' by both getters, so whichever getter runs first fills both values.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Friend Module ApplicationExtensions
    Private DebugScreenUpdating As New BooleanSwitch("DebugScreenUpdating", "Debug ScreenUpdating")
    <Runtime.CompilerServices.Extension()>
    Public Sub ScreenUpdatingLogged(ByVal app As Excel.Application, ByVal logName As String, ByVal screenUpdating As Boolean)
        ' Writes ScreenUpdating only when the value differs, so an unchanged setting causes no
        ' property set on Excel.
        If app.ScreenUpdating <> screenUpdating Then app.ScreenUpdating = screenUpdating
    End Sub

    ''' <summary>
    ''' Zero means not yet measured; CalculateAppHeightAndWidth fills both fields together, and
    ''' after that the getters return them without measuring again.
    ''' </summary>
    Private _UsableHeight As Double = 0
    Private _UsableWidth As Double = 0

    Private Sub CalculateAppHeightAndWidth(ByVal app As Excel.Application)
        Dim activeWindow As Excel.Window = app.ActiveWindow
        Dim activeWindowState As Excel.XlWindowState = activeWindow.WindowState
        Dim oldEnableEvents As Boolean = app.EnableEvents
        ' Events are switched off so the temporary maximize and restore raise no Excel events, and
        ' the Finally block restores the window state even if reading a size fails.
        app.EnableEvents = False
        Try
            activeWindow.WindowState = Excel.XlWindowState.xlMaximized
            ' Each size is the maximized window's dimension minus 12: a window of 800 by 1200
            ' yields a height of 788 and a width of 1188.
            _UsableHeight = activeWindow.Height - 12
            _UsableWidth = activeWindow.Width - 12
        Finally
            activeWindow.WindowState = activeWindowState
            If oldEnableEvents Then app.EnableEvents = oldEnableEvents
        End Try
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Function AppUsableHeight(ByVal app As Excel.Application) As Double
        ' When the version string compares below "15.0", Excel's own value is returned; otherwise
        ' the cached measurement is used.
        If app.Version < "15.0" Then
            Return app.UsableHeight
        Else
            If _UsableHeight = 0 Then
                CalculateAppHeightAndWidth(app)
            End If
            Return _UsableHeight
        End If
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function AppUsableWidth(ByVal app As Excel.Application) As Double
        If app.Version < "15.0" Then
            Return app.UsableWidth
        Else
            If _UsableWidth = 0 Then
                CalculateAppHeightAndWidth(app)
            End If
            Return _UsableWidth
        End If
    End Function

    ''' <summary>
    ''' Determine if the current cell is being edited
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Friend Function AppInEditMode(ByVal app As Excel.Application) As Boolean
        Dim exEditMode As CommandBarControl = app.CommandBars("Worksheet Menu Bar").FindControl(
                                                    Type:=MsoControlType.msoControlButton,
                                                    Id:=18,
                                                    Recursive:=True)
        ' Edit mode is reported only when the control exists and is disabled; a missing control
        ' counts as not editing.
        If exEditMode Is Nothing OrElse exEditMode.Enabled Then
            Return False
        Else
            Return True
        End If
    End Function

End Module
