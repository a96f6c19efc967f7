' Hosts the content of an Excel custom task pane as child parts (images, tables, HTML text and a
' cell editor), keyed by the ID of each part's TaskPartInfo. The Add methods get or create a part
' of the needed type through GetPartControl, fill it, and show it through SetPartVisible, which
' keeps _VisibleCount in step with part visibility. ResetDock then lays the parts out. A lone
' non-image part fills the pane, while several parts stack top to bottom or side by side depending
' on where the pane is docked. Size changes write the pane's docked size, or its floating window
' rectangle, back into each part's info.
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools
Imports Galtario.Core

Namespace SaveToDB
Public Class TaskPaneControl

    Friend Property Application As Excel.Application
    Friend Property CustomTaskPane As CustomTaskPane

    Friend ReadOnly Property TaskPartCount As Integer
        Get
            Return TaskParts.Count
        End Get
    End Property

    Friend ReadOnly Property VisibleTaskPartCount As Integer
        Get
            Return _VisibleCount
        End Get
    End Property

    ''' <summary>
    ''' Each part sits both in this dictionary and in Controls, so adding or removing a part touches
    ''' both; _VisibleCount is adjusted wherever a part's Visible flag flips.
    ''' </summary>
    Private TaskParts As New Dictionary(Of String, TaskPartBase)
    Private _VisibleCount As Integer

    ''' <summary>
    ''' Reuses the stored part only when its runtime type matches t; otherwise the old part is
    ''' hidden, removed and disposed. A new hidden part of type t then takes its place. For example,
    ''' an ID that held an image but is asked for a table loses the image. The result is passed to
    ''' ResetDock so that even a still-hidden new part is counted in the layout.
    ''' </summary>
    Private Function GetPartControl(info As TaskPartInfo, t As Type) As TaskPartBase

        Dim part As TaskPartBase = Nothing
        If Not TaskParts.TryGetValue(info.ID, part) OrElse Not Object.Equals(part.GetType, t) Then
            If part IsNot Nothing Then
                If part.Visible Then _VisibleCount -= 1
                Controls.Remove(part)
                part.Dispose()
            End If

            ' t must be a TaskPartBase subtype with a parameterless constructor.
            part = DirectCast(Activator.CreateInstance(t), TaskPartBase)
            part.Info = info
            part.Visible = False
            TaskParts(info.ID) = part
            Controls.Add(part)
        End If

        ResetDock(part)

        Return part
    End Function

    ''' <summary>
    ''' BringToFront changes the part's z-order, which decides where it lands among docked siblings;
    ''' the count rises only on a real hidden-to-shown change.
    ''' </summary>
    Private Sub SetPartVisible(part As TaskPartBase)

        part.BringToFront()
        If Not part.Visible Then
            part.Visible = True
            _VisibleCount += 1
        End If
    End Sub

    ''' <summary>
    ''' A floating pane stretches table columns to fill the width, while a docked pane keeps their
    ''' own widths; the layout is then recomputed.
    ''' </summary>
    Friend Sub ResetDockPosition(dockPosition As MsoCTPDockPosition)

        For Each part In TaskParts.Values
            Dim table = TryCast(part, TaskPartTable)
            If table IsNot Nothing Then
                Select Case dockPosition
                    Case MsoCTPDockPosition.msoCTPDockPositionFloating
                        With table
                            .Table.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                        End With
                    Case Else
                        With table
                            .Table.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
                        End With
                End Select
            End If
        Next

        ResetDock(Nothing)
    End Sub

    Friend Sub ResetDock()
        ResetDock(Nothing)
    End Sub

    ''' <summary>
    ''' Counts visible parts plus newPart, stopping at two, since the layout only distinguishes
    ''' none, one and several.
    ''' </summary>
    Private Sub ResetDock(newPart As TaskPartBase)

        Dim visiblePart As TaskPartBase = Nothing
        Dim visibleParts As Integer = 0
        For Each part In TaskParts.Values
            If part.Visible OrElse part Is newPart Then
                visiblePart = part
                visibleParts += 1
                If visibleParts > 1 Then Exit For
            End If
        Next

        Select Case visibleParts
            Case 0
            Case 1
                ' A lone image gets an edge dock instead of Fill, so it keeps its own size along
                ' one axis rather than being stretched.
                If TypeOf visiblePart Is TaskPartImage Then
                    ResetPartDock(visiblePart, GetControlDockStyle(Me.CustomTaskPane))
                Else
                    ResetPartDock(visiblePart, DockStyle.Fill)
                End If
            Case Else
                Dim style = GetControlDockStyle(Me.CustomTaskPane)
                For Each part In TaskParts.Values
                    If part.Visible OrElse part Is newPart Then ResetPartDock(part, style)
                Next
        End Select

        ' The dock position is recorded in every part's info, hidden parts included.
        Dim dock As MsoCTPDockPosition = Me.CustomTaskPane.DockPosition
        For Each part In TaskParts.Values
            part.Info.DockPosition = dock
        Next
    End Sub

    Private Sub ResetPartDock(part As TaskPartBase, style As DockStyle)
        ' Skipping an unchanged style avoids resetting the size below.
        If part.Dock = style Then Exit Sub

        part.Dock = style
        Select Case part.Dock
            Case DockStyle.Top, DockStyle.Bottom
                ' A part newly docked to Top or Bottom is given the control's full width; one
                ' docked Left or Right gets its full height.
                part.Width = Me.Width
            Case DockStyle.Left, DockStyle.Right
                part.Height = Me.Height
        End Select
    End Sub

    ''' <summary>
    ''' A tall pane docked left or right, or a floating pane, stacks parts vertically (Top); a wide
    ''' pane docked top or bottom places them side by side (Left). Any other value falls through and
    ''' returns the default, DockStyle.None.
    ''' </summary>
    Private Shared Function GetControlDockStyle(pane As CustomTaskPane) As DockStyle

        Select Case pane.DockPosition
            Case MsoCTPDockPosition.msoCTPDockPositionLeft, MsoCTPDockPosition.msoCTPDockPositionRight
                Return DockStyle.Top
            Case MsoCTPDockPosition.msoCTPDockPositionTop, MsoCTPDockPosition.msoCTPDockPositionBottom
                Return DockStyle.Left
            Case MsoCTPDockPosition.msoCTPDockPositionFloating
                Return DockStyle.Top
        End Select
    End Function

    ''' <summary>
    ''' Only hides the part; it stays in the dictionary for reuse, and no relayout happens here.
    ''' </summary>
    Friend Sub CloseTaskPart(info As TaskPartInfo)
        Dim part As TaskPartBase = Nothing
        If Me.TaskParts.TryGetValue(info.ID, part) AndAlso part.Visible Then
            part.Visible = False
            _VisibleCount -= 1
        End If
    End Sub

    Friend Sub ClearTaskPart(info As TaskPartInfo)
        Dim part As TaskPartBase = Nothing
        If Me.TaskParts.TryGetValue(info.ID, part) Then
            part.Clear()
        End If
    End Sub

    Friend Sub RemoveTaskPart(info As TaskPartInfo)
        Dim part As TaskPartBase = Nothing
        If Me.TaskParts.TryGetValue(info.ID, part) Then
            If part.Visible Then
                part.Visible = False
                _VisibleCount -= 1
            End If
            Me.TaskParts.Remove(info.ID)
            Me.Controls.Remove(part)
            part.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Only the dictionary key changes; the part and its Info object are kept as they are.
    ''' </summary>
    Friend Sub ListObjectRename(newID As String, oldID As String)
        Dim part As TaskPartBase = Nothing
        If Me.TaskParts.TryGetValue(oldID, part) Then
            Me.TaskParts.Remove(oldID)
            Me.TaskParts(newID) = part
        End If
    End Sub

    Friend Sub AddPicture(info As TaskPartInfo, url As String)
        ' An empty URL or null data leaves any existing part untouched and hidden state unchanged.
        If String.IsNullOrEmpty(url) Then Exit Sub

        Dim image As TaskPartImage = Me.GetPartControl(info, GetType(TaskPartImage))
        image.LoadPicture(url)

        Me.SetPartVisible(image)
    End Sub

    Friend Sub AddPicture(info As TaskPartInfo, data As Byte())
        If data Is Nothing Then Exit Sub

        Dim image As TaskPartImage = Me.GetPartControl(info, GetType(TaskPartImage))
        image.LoadPicture(data)

        Me.SetPartVisible(image)
    End Sub

    Friend Sub AddTable(info As TaskPartInfo, data As DataTable, transpose As FormGrid.ShowDataMode)
        If data Is Nothing Then Exit Sub

        Dim table As TaskPartTable = Me.GetPartControl(info, GetType(TaskPartTable))
        ' Resized means the part was already sized, and Loaded means the info came from saved
        ' settings; in both cases it is shown before the data is set. A brand-new table is shown
        ' only after the pane has been resized to fit it.
        If info.Resized OrElse info.Loaded Then
            Me.SetPartVisible(table)
        End If

        With table
            .TransposeMode = transpose
            .Data = data
        End With

        ' The flag stays set for the whole restore or resize and is cleared afterwards.
        table.IgnoreColumnWidthChanged = True
        If info.Resized Then
            table.RestoreTransposedColumns()
        ElseIf info.Loaded Then
            info.Resized = True
            table.RestoreColumns()
        Else
            info.Resized = True

            Dim preferredSize = table.GetPreferredSize(Me.Size)
            ' The gap between pane size and control size is the space around the control; if the
            ' control is not yet laid out (size 0), 10 and 28 pixels are used. Example: pane 300
            ' wide with control 290 gives 10, so a preferred width of 400 sets the pane to 410.
            Dim width As Integer = If(Me.Size.Width = 0, 10, Me.CustomTaskPane.Width - Me.Size.Width)
            Dim height As Integer = If(Me.Size.Height = 0, 28, Me.CustomTaskPane.Height - Me.Size.Height)

            ' The pane only grows, never shrinks: along the width when docked left or right, along
            ' the height when docked top or bottom, and along both when floating.
            Select Case Me.CustomTaskPane.DockPosition
                Case MsoCTPDockPosition.msoCTPDockPositionLeft, MsoCTPDockPosition.msoCTPDockPositionRight
                    If preferredSize.Width > Me.Size.Width Then
                        Me.CustomTaskPane.Width = preferredSize.Width + width
                    End If
                Case MsoCTPDockPosition.msoCTPDockPositionBottom, MsoCTPDockPosition.msoCTPDockPositionTop
                    If preferredSize.Height > Me.Size.Height Then
                        Me.CustomTaskPane.Height = preferredSize.Height + height
                    End If
                Case MsoCTPDockPosition.msoCTPDockPositionFloating
                    If preferredSize.Width > Me.Size.Width Then
                        Me.CustomTaskPane.Width = preferredSize.Width + width
                    End If
                    If preferredSize.Height > Me.Size.Height Then
                        Me.CustomTaskPane.Height = preferredSize.Height + height
                    End If
            End Select

            Me.SetPartVisible(table)
        End If
        table.IgnoreColumnWidthChanged = False
    End Sub

    Friend Sub AddText(info As TaskPartInfo, text As String)
        Dim html As TaskPartHtml = Me.GetPartControl(info, GetType(TaskPartHtml))
        With html
            .HtmlText = text
        End With
        Me.SetPartVisible(html)
    End Sub

    Friend Sub UpdateTaskPartInfo(info As TaskPartInfo)

        Dim part As TaskPartBase = Nothing
        If Not Me.TaskParts.TryGetValue(info.ID, part) Then Return

        Dim table = TryCast(part, TaskPartTable)
        If table IsNot Nothing Then
            table.SaveColumns()
        End If
    End Sub

    ''' <summary>
    ''' The editor is created once, added on top and filling the control; later calls only replace
    ''' its text.
    ''' </summary>
    Friend Sub SetCellEditorText(text As String)
        If CellEditor Is Nothing Then
            CellEditor = New TaskPartCellEditor
            CellEditor.Application = Application
            Me.Controls.Add(CellEditor)
            CellEditor.Dock = DockStyle.Fill
            CellEditor.BringToFront()
            CellEditor.Show()
        End If
        CellEditor.SetText(text)
    End Sub
    Private CellEditor As TaskPartCellEditor

    Private Sub Me_ClientSizeChanged(sender As Object, e As EventArgs) Handles Me.ClientSizeChanged
        ' While a cell editor exists and the pane floats, the pane size is stored as the cell
        ' editor size. Otherwise image parts are fitted to their preferred height (Top) or width
        ' (Left), and the part sizes are saved.
        If CellEditor IsNot Nothing AndAlso CustomTaskPane.DockPosition = MsoCTPDockPosition.msoCTPDockPositionFloating Then
            SaveToDB.AppReg.DbRegistry.CellEditorHeight = CustomTaskPane.Height
            SaveToDB.AppReg.DbRegistry.CellEditorWidth = CustomTaskPane.Width
        Else
            If CustomTaskPane IsNot Nothing Then
                If TaskParts.Count = 0 Then Exit Sub

                For Each part In TaskParts.Values
                    If TypeOf part Is TaskPartImage Then
                        Select Case part.Dock
                            Case DockStyle.Top
                                Dim s As Size = part.GetPreferredSize(part.Size)
                                part.Height = s.Height
                            Case DockStyle.Left
                                Dim s As Size = part.GetPreferredSize(part.Size)
                                part.Width = s.Width
                        End Select
                    End If
                Next
                SavePartSizes()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Counts calls to SavePartSizes; the first call does not mark HasChanges, and every later call
    ''' does.
    ''' </summary>
    Private SaveCount As Integer
    Private Sub SavePartSizes()
        SaveCount += 1

        If CustomTaskPane.DockPosition <> MsoCTPDockPosition.msoCTPDockPositionFloating Then
            For Each part As TaskPartBase In TaskParts.Values
                Dim info = part.Info
                If SaveCount > 1 Then info.HasChanges = True
                ' When docked, only the pane's size is stored in each part's info.
                info.DockedWidth = CustomTaskPane.Width
                info.DockedHeight = CustomTaskPane.Height
            Next
        Else
            ' When floating, the pane's window is located by the "MsoCommandBar" class and the
            ' pane title; if it is not found or its rectangle cannot be read, nothing is saved.
            Dim hWnd = Galtario.WinAPI.NativeMethods.FindWindow("MsoCommandBar", CustomTaskPane.Title)
            If hWnd = IntPtr.Zero Then Exit Sub

            Dim windowRect As Galtario.WinAPI.NativeMethods.RECT = Nothing
            If Not Galtario.WinAPI.NativeMethods.GetWindowRect(hWnd, windowRect) Then Exit Sub
            For Each part As TaskPartBase In TaskParts.Values
                Dim info = part.Info
                If SaveCount > 1 Then info.HasChanges = True
                ' The floating window's screen position and the pane size are stored, together
                ' with each part's own size.
                info.Top = windowRect.Top
                info.Left = windowRect.Left
                info.Width = CustomTaskPane.Width
                info.Height = CustomTaskPane.Height
                info.ControlWidth = part.Width
                info.ControlHeight = part.Height
            Next
        End If
    End Sub

    Private Sub TaskPaneControl_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
    End Sub

End Class
End Namespace
