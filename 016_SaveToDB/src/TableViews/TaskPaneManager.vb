' Creates, reuses and shows Excel custom task panes that each host a TaskPane control, keeping all
' its state in shared fields. Startup must run first to capture the application, the pane
' collection and the dock position saved in the registry, and Shutdown writes the last dock
' position back. GetTaskPane chooses between the pane already made under a name, any docked pane,
' or a new pane, and the Add methods hand their text or picture to the chosen pane's control.
' Moving a pane made here changes the dock position given to later new panes.
Imports System.Collections.Generic
Imports System.Linq
Imports Excel = Microsoft.Office.Interop.Excel
Imports Office = Microsoft.Office.Core
Imports Tools = Microsoft.Office.Tools
Imports Galtario.WinAPI

Namespace TableViews
Public NotInheritable Class TaskPaneManager

    Private Shared TaskPanes As Tools.CustomTaskPaneCollection
    Private Shared Application As Excel.Application

    ''' <summary>
    ''' Keys match case-insensitively and hold only panes made by CreateTaskPane.
    ''' </summary>
    Private Shared TaskPaneByName As New Dictionary(Of String, Tools.CustomTaskPane)(StringComparer.OrdinalIgnoreCase)
    Private Shared GlobalDockPosition As Office.MsoCTPDockPosition = Office.MsoCTPDockPosition.msoCTPDockPositionLeft

    Private Sub New()
    End Sub

    Private Shared _IsActive As Boolean = True
    Public Shared Property IsActive() As Boolean
        Get
            Return _IsActive
        End Get
        Set(ByVal value As Boolean)
            _IsActive = value
        End Set
    End Property

    Friend Shared Sub Startup(app As Excel.Application, customTaskPanes As Tools.CustomTaskPaneCollection)
        Application = app
        TaskPanes = customTaskPanes

        GlobalDockPosition = SaveToDB.AppReg.DbRegistry.TaskPaneDockPosition
    End Sub

    Friend Shared Sub Shutdown()
        SaveToDB.AppReg.DbRegistry.TaskPaneDockPosition = GlobalDockPosition
    End Sub

    Public Shared Sub ClearData()
        For Each ctp As Tools.CustomTaskPane In TaskPanes
            DirectCast(ctp.Control, TaskPane).ClearData()
        Next
    End Sub

    Private Shared Function CreateTaskPane(name As String) As Tools.CustomTaskPane
        Dim ctp As Tools.CustomTaskPane = TaskPanes.Add(New TaskPane(), name)

        ctp.DockPosition = GlobalDockPosition

        ctp.Visible = True

        ' A floating pane is found by its window class and caption and moved to screen position
        ' 100, 200, keeping the pane's current width and height.
        If ctp.DockPosition = Office.MsoCTPDockPosition.msoCTPDockPositionFloating Then
            Dim hwnd As IntPtr = NativeMethods.FindWindow("MsoCommandBar", name)
            NativeMethods.MoveWindow(hwnd, 100, 200, ctp.Width, ctp.Height, False)
        End If

        TaskPaneByName(name) = ctp

        ' This handler lets a dock change on any pane made here set GlobalDockPosition for the
        ' panes created after it.
        AddHandler ctp.DockPositionChanged, AddressOf DockPositionChanged
        AddHandler ctp.VisibleChanged, AddressOf VisibleChanged

        Return ctp
    End Function

    Private Shared Function GetTaskPane(name As String) As Tools.CustomTaskPane
        Dim tp As Tools.CustomTaskPane = Nothing
        If TaskPaneByName.TryGetValue(name, tp) Then
            tp.Visible = True
            Return tp
        End If

        ' In floating mode, or before any pane exists, a new pane is made under the requested
        ' name.
        If GlobalDockPosition = Office.MsoCTPDockPosition.msoCTPDockPositionFloating OrElse TaskPanes.Count = 0 Then
            tp = CreateTaskPane(name)
            Return tp
        End If

        ' Otherwise the first docked pane is reused whatever its name, so docked content shares
        ' one pane; it is not stored under the new name, so the next call scans again.
        For Each tp In TaskPanes
            If tp.DockPosition <> Office.MsoCTPDockPosition.msoCTPDockPositionFloating Then
                tp.Visible = True
                Return tp
            End If
        Next

        tp = CreateTaskPane(name)
        Return tp
    End Function

    Public Shared Sub AddTextEdit(text As String)
        Dim ctp As Tools.CustomTaskPane = GetTaskPane("CellEditor")
        DirectCast(ctp.Control, TaskPane).AddTextEdit(text)
    End Sub

    Public Shared Sub AddPicture(data As Byte(), name As String)
        Dim ctp As Tools.CustomTaskPane = GetTaskPane(name)
        DirectCast(ctp.Control, TaskPane).AddPicture(data)
    End Sub

    Public Shared Sub AddPicture(url As String, name As String)
        Dim ctp As Tools.CustomTaskPane = GetTaskPane(name)
        DirectCast(ctp.Control, TaskPane).AddPicture(url)
    End Sub

    Private Shared Sub DockPositionChanged(sender As Object, e As EventArgs)
        Dim ctp As Tools.CustomTaskPane = DirectCast(sender, Tools.CustomTaskPane)
        GlobalDockPosition = ctp.DockPosition
    End Sub

    Private Shared Sub VisibleChanged(sender As Object, e As EventArgs)
    End Sub

End Class
End Namespace
