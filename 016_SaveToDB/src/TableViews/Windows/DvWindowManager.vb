Option Explicit On
Option Strict On
Imports System.Collections.Generic
Imports Microsoft.Office.Interop
Imports System.IO

Namespace TableViews.Windows
    ''' <summary>Manages the windows in the Excel application, workbooks and worksheets.</summary>
    Friend Class DvWindowManager
        ''' <summary>
        ''' This switch gates the debug routines below.
        ''' </summary>
        Friend Shared Property DebugWindowArrange As New System.Diagnostics.BooleanSwitch("DebugWindowArrange", "Debug WindowArrange")

        ''' <summary>
        ''' Gaps between adjacent windows; Startup may set both to 0.
        ''' </summary>
        Private Shared Property hSpace As Double = 1.5
        Private Shared Property vSpace As Double = 1.5
        ''' <summary>
        ''' The smallest window the layout produces, and also the tolerance for banding windows into
        ''' rows and columns and for snapping edges.
        ''' </summary>
        Private Shared Property MinHeight As Double = 97.5
        Private Shared Property MinWidth As Double = 57
        Private Shared Property UsableLeft As Double = 1
        Private Shared Property UsableTop As Double = 1

        ''' <summary>
        ''' Read from the application at each arrange and kept for ResizeAppWindows; zero until the
        ''' first arrange.
        ''' </summary>
        Private Shared Property UsableHeight As Double
        Private Shared Property UsableWidth As Double

        Private Shared ReadOnly Property UsableRight As Double
            Get
                Return UsableWidth + 0.25
            End Get
        End Property

        Private Shared ReadOnly Property UsableBottom As Double
            Get
                Return UsableTop + UsableHeight
            End Get
        End Property



        ''' <summary>
        ''' Must run before any arrange. app.Version is a string, so this is a string comparison,
        ''' and the gaps become zero from "15.0" on.
        ''' </summary>
        Friend Shared Sub Startup(ByVal app As Excel.Application)
            If app.Version >= "15.0" Then
                ' Changed in Excel 2013
                vSpace = 0
                hSpace = 0
            End If
        End Sub

        ''' <summary>
        ''' One wrapper per window, in wb.Windows order; each wrapper snapshots its geometry when
        ''' built.
        ''' </summary>
        Private Shared Function GetWindows(ByVal wb As Excel.Workbook) As List(Of DvWindow)
            Dim windows As New List(Of DvWindow)

            Dim wn As Excel.Window
            For Each wn In wb.Windows
                windows.Add(New DvWindow(wn))
            Next

            Return windows
        End Function

#Region " Adjust Size "
        ''' <summary>
        ''' Clamps a window to the minimum size and to the usable area. Any edge within one minimum
        ''' window of the area's edge is snapped onto it, so no strip too small for a window
        ''' remains. Sizes are clamped before positions, because Right and Bottom are derived from
        ''' them. Example: UsableWidth 800, MinWidth 57 and hSpace 0 turn Width 760 into 800 and
        ''' Left 40 into 1.
        ''' </summary>
        Private Shared Sub AdjustSize(ByVal dw As DvWindow)
            If dw.Width < MinWidth Then dw.Width = MinWidth
            If dw.Height < MinHeight Then dw.Height = MinHeight

            If dw.Width > UsableWidth - MinWidth - hSpace Then dw.Width = UsableWidth
            If dw.Height > UsableHeight - MinHeight - vSpace Then dw.Height = UsableHeight

            If dw.Left < UsableLeft + MinWidth Then dw.Left = UsableLeft
            If dw.Top < UsableTop + MinHeight Then dw.Top = UsableTop

            ' Setting Right keeps Left and adjusts Width.
            If dw.Right > UsableRight - MinWidth - hSpace Then dw.Right = UsableRight
            If dw.Bottom > UsableBottom - MinHeight - vSpace Then dw.Bottom = UsableBottom
        End Sub
#End Region 'Adjust Size


#Region " Prepare Windows "
        ''' <summary>
        ''' Clamps every window and flags the active one; aw keeps the caller's value when no number
        ''' matches.
        ''' </summary>
        Private Shared Sub PrepareWindows(ByVal windows As List(Of DvWindow), ByVal activeWindowNumber As Integer, ByRef aw As DvWindow)
            Dim dw As DvWindow
            For Each dw In windows
                AdjustSize(dw)
                If dw.WindowNumber = activeWindowNumber Then
                    aw = dw
                    dw.IsActiveWindow = True
                Else
                    dw.IsActiveWindow = False
                End If
            Next
        End Sub
#End Region 'Prepare Windows


#Region " Layout Table "
        ''' <summary>
        ''' One grid cell. Windows holds the windows whose top-left is filed here. IsUsed marks the
        ''' cell as taken by a window or its span. OverlappedWindowsCount counts the window
        ''' rectangles covering it. KeepWindows marks an active cell whose two windows already fit
        ''' side by side.
        ''' </summary>
        Private Class TableCell
            Friend Property Windows As New List(Of DvWindow)
            Friend Property IsUsed As Boolean
            Friend Property OverlappedWindowsCount As Integer
            Friend Property KeepWindows As Boolean
        End Class

        Private Structure TableColumn
            Friend Left As Double
        End Structure

        Private Structure TableRow
            Friend Top As Double
        End Structure

        ''' <summary>
        ''' Cells is indexed (row, column).
        ''' </summary>
        Private Shared Cells As TableCell(,)
        Private Shared Rows() As TableRow
        Private Shared Columns() As TableColumn
        Private Shared MaxCol As Integer = 0
        Private Shared MaxRow As Integer = 0

        ''' <summary>
        ''' Orders windows by Top band, then by Left band, with a tolerance. Two windows whose tops
        ''' differ by no more than MinHeight + vSpace count as equal on that axis. Among equals the
        ''' active window sorts first, so it enters a shared cell before the window it ties with.
        ''' </summary>
        Private Class DvWindowTopLeftComparer
            Inherits Comparer(Of DvWindow)

            Public Overrides Function Compare(ByVal x As DvWindow, ByVal y As DvWindow) As Integer
                ' The same window number means the same window.
                If x.WindowNumber = y.WindowNumber Then Return 0

                If x.Top + MinHeight + vSpace < y.Top Then
                    Return -1
                ElseIf y.Top + MinHeight + vSpace < x.Top Then
                    Return 1
                End If

                If x.Left + MinWidth + hSpace < y.Left Then
                    Return -1
                ElseIf y.Left + MinWidth + hSpace < x.Left Then
                    Return 1
                End If

                If x.IsActiveWindow Then
                    Return -1
                ElseIf y.IsActiveWindow Then
                    Return 1
                End If

                Return 0
            End Function
        End Class

        ''' <summary>
        ''' Same tolerances, but columns before rows; this order is used to assign columns and fill
        ''' cells.
        ''' </summary>
        Private Class DvWindowLeftTopComparer
            Inherits Comparer(Of DvWindow)

            Public Overrides Function Compare(ByVal x As DvWindow, ByVal y As DvWindow) As Integer
                If x.WindowNumber = y.WindowNumber Then Return 0

                If x.Left + MinWidth + hSpace < y.Left Then
                    Return -1
                ElseIf y.Left + MinWidth + hSpace < x.Left Then
                    Return 1
                End If

                If x.Top + MinHeight + vSpace < y.Top Then
                    Return -1
                ElseIf y.Top + MinHeight + vSpace < x.Top Then
                    Return 1
                End If

                If x.IsActiveWindow Then
                    Return -1
                ElseIf y.IsActiveWindow Then
                    Return 1
                End If

                Return 0
            End Function
        End Class

        ''' <summary>
        ''' Precondition: windows is not empty, MaxRow and MaxCol are 0, and Cells, Rows and Columns
        ''' are sized for windows.Count. Windows are banded into rows by Top and into columns by
        ''' Left. The list is left in left-to-right order, and later steps process it in that order.
        ''' </summary>
        Private Shared Sub FillLayoutTable(ByVal windows As List(Of DvWindow))
            ' clean cells
            For c As Integer = 0 To Cells.GetUpperBound(0)
                For r As Integer = 0 To Cells.GetUpperBound(1)
                    Cells(c, r) = New TableCell
                Next
            Next

            ' Rows must be numbered before columns, because the second pass uses Row to file each
            ' window into its cell.
            windows.Sort(New DvWindowTopLeftComparer)

            Rows(0).Top = windows(0).Top
            Dim dw As DvWindow
            For Each dw In windows
                ' A new row opens only when a window starts more than MinHeight + vSpace below the
                ' current row's top. With MinHeight 97.5 and vSpace 0, tops 1, 50 and 120 give
                ' rows at 1 and 120, and the window at 50 joins row 0.
                If dw.Top > Rows(MaxRow).Top + MinHeight + vSpace Then
                    ' a new row 
                    MaxRow += 1
                    ' The row's top is the top of the first window of that row in sort order.
                    Rows(MaxRow).Top = dw.Top
                End If
                dw.Row = MaxRow
            Next

            windows.Sort(New DvWindowLeftTopComparer)

            Columns(0).Left = windows(0).Left
            Dim dv As DvWindow
            For Each dv In windows
                If dv.Left > Columns(MaxCol).Left + MinWidth + hSpace Then
                    ' a new column 
                    MaxCol += 1
                    Columns(MaxCol).Left = dv.Left
                End If
                dv.Col = MaxCol

                ' Several windows may land in one cell; later steps move or split them.
                Cells(dv.Row, dv.Col).Windows.Add(dv)
                Cells(dv.Row, dv.Col).IsUsed = True
            Next

            ' The first row and column start at the usable origin, whatever their windows'
            ' positions. A border one gap past the usable edge follows the last column and row. So
            ' Columns(MaxCol + 1).Left - hSpace is the usable right edge, and later steps may read
            ' index MaxCol + 1 and MaxRow + 1.
            Rows(0).Top = UsableLeft
            Columns(0).Left = UsableTop
            ' All transition columns and rows are moved for push/pull into the "suspected" cells 
            Columns(MaxCol + 1).Left = UsableRight + hSpace
            Rows(MaxRow + 1).Top = UsableBottom + vSpace
        End Sub
#End Region 'Layout Table


#Region " Process Active Window Move "
        ''' <summary>
        ''' Separates the active window from a second window sharing its cell by moving Windows(1)
        ''' into an unused neighbouring cell. The first four tries (right, left, down, up) require
        ''' the pair's combined size to fit two cells. The last two (right, down) apply when the
        ''' second window already reaches more than MinWidth or MinHeight into that cell. At most
        ''' one move happens.
        ''' </summary>
        Private Shared Sub ProcessActiveWindowMove(ByVal aw As DvWindow)
            ' move windows from cell to free cell, if any
            ' move only from the cell with 2 windows
            If Cells(aw.Row, aw.Col).Windows.Count <> 2 Then Exit Sub

            ' check if the windows have overlapped edges for possible move
            Dim sumHeight As Double = 0
            Dim sumWidth As Double = 0
            Dim dr As DvWindow
            For Each dr In Cells(aw.Row, aw.Col).Windows
                sumHeight += dr.Height
                sumWidth += dr.Width
            Next

            ' If the two widths together fit the cell's width, the windows can sit side by side.
            ' KeepWindows then tells TryPreserveActiveWindowPosition to leave the borders alone.
            ' Example: a cell 400 wide with windows 150 and 200, since 350 < 400.
            If sumWidth < Columns(aw.Col + 1).Left - Columns(aw.Col).Left Then
                ' windows have no overlapped edges horizantally
                Cells(aw.Row, aw.Col).KeepWindows = True
                Exit Sub
            End If
            If sumHeight < Rows(aw.Row + 1).Top - Rows(aw.Row).Top Then
                ' windows have no overlapped edges vertically
                Cells(aw.Row, aw.Col).KeepWindows = True
                Exit Sub
            End If

            ' Columns(aw.Col + 2) is at most the border after the last column, because aw.Col <
            ' MaxCol. The MinWidth term lets the pair exceed two cells by up to one minimum
            ' window.
            If aw.Col < MaxCol AndAlso Not Cells(aw.Row, aw.Col + 1).IsUsed AndAlso Cells(aw.Row, aw.Col).Windows(0).Width + Cells(aw.Row, aw.Col).Windows(1).Width < Columns(aw.Col + 2).Left - Columns(aw.Col).Left + MinWidth Then
                ' if possible make a move right 
                Dim dw As DvWindow = Cells(aw.Row, aw.Col).Windows(1)
                dw.Col += 1
                Cells(aw.Row, aw.Col + 1).IsUsed = True
                Cells(aw.Row, aw.Col + 1).Windows.Add(dw)
                ' Row or Col, IsUsed and both cell lists are updated together, and later steps
                ' rely on them agreeing.
                Cells(aw.Row, aw.Col).Windows.RemoveAt(1)
            ElseIf aw.Col > 0 AndAlso Not Cells(aw.Row, aw.Col - 1).IsUsed AndAlso Cells(aw.Row, aw.Col).Windows(0).Width + Cells(aw.Row, aw.Col).Windows(1).Width < Columns(aw.Col + 1).Left - Columns(aw.Col - 1).Left + MinWidth Then
                ' if possible make a move left 
                Dim dw As DvWindow = Cells(aw.Row, aw.Col).Windows(1)
                dw.Col -= 1
                Cells(aw.Row, aw.Col - 1).IsUsed = True
                Cells(aw.Row, aw.Col - 1).Windows.Add(dw)
                Cells(aw.Row, aw.Col).Windows.RemoveAt(1)
            ElseIf aw.Row < MaxRow AndAlso Not Cells(aw.Row + 1, aw.Col).IsUsed AndAlso Cells(aw.Row, aw.Col).Windows(0).Height + Cells(aw.Row, aw.Col).Windows(1).Height < Rows(aw.Row + 2).Top - Rows(aw.Row).Top + MinHeight Then
                ' if possible make a move down  
                Dim dw As DvWindow = Cells(aw.Row, aw.Col).Windows(1)
                dw.Row += 1
                Cells(aw.Row + 1, aw.Col).IsUsed = True
                Cells(aw.Row + 1, aw.Col).Windows.Add(dw)
                Cells(aw.Row, aw.Col).Windows.RemoveAt(1)
            ElseIf aw.Row > 0 AndAlso Not Cells(aw.Row - 1, aw.Col).IsUsed AndAlso Cells(aw.Row, aw.Col).Windows(0).Height + Cells(aw.Row, aw.Col).Windows(1).Height < Rows(aw.Row + 1).Top - Rows(aw.Row - 1).Top + MinHeight Then
                ' if possible make a move up  
                Dim dw As DvWindow = Cells(aw.Row, aw.Col).Windows(1)
                dw.Row -= 1
                Cells(aw.Row - 1, aw.Col).IsUsed = True
                Cells(aw.Row - 1, aw.Col).Windows.Add(dw)
                Cells(aw.Row, aw.Col).Windows.RemoveAt(1)
            ElseIf aw.Col < MaxCol AndAlso Not Cells(aw.Row, aw.Col + 1).IsUsed AndAlso Cells(aw.Row, aw.Col).Windows(1).Right > Columns(aw.Col + 1).Left + MinWidth Then
                ' if possible move the second window to a free right cell
                Dim dw As DvWindow = Cells(aw.Row, aw.Col).Windows(1)
                dw.Col += 1

                Cells(aw.Row, aw.Col + 1).IsUsed = True
                Cells(aw.Row, aw.Col + 1).Windows.Add(dw)
                Cells(aw.Row, aw.Col).Windows.RemoveAt(1)
            ElseIf aw.Row < MaxRow AndAlso Not Cells(aw.Row + 1, aw.Col).IsUsed AndAlso Cells(aw.Row, aw.Col).Windows(1).Bottom > Rows(aw.Row + 1).Top + MinHeight Then
                ' if possible move the second window to a free bottom cell
                Dim dw As DvWindow = Cells(aw.Row, aw.Col).Windows(1)
                dw.Row += 1

                Cells(aw.Row + 1, aw.Col).IsUsed = True
                Cells(aw.Row + 1, aw.Col).Windows.Add(dw)
                Cells(aw.Row, aw.Col).Windows.RemoveAt(1)
            End If
        End Sub

#End Region 'Process Active Window Move


#Region " Try Keep Active Window Position "
        ''' <summary>
        ''' Moves the active cell's borders toward the active window's own edges, so the user's
        ''' placement survives the grid. Column 0 and row 0 stay at the origin. A left or top border
        ''' never comes closer than MinWidth + hSpace (MinHeight + vSpace) to the previous border.
        ''' </summary>
        Private Shared Sub TryPreserveActiveWindowPosition(ByVal aw As DvWindow)
            ' more active windows can be at same row/col
            If Cells(aw.Row, aw.Col).KeepWindows Then Exit Sub

            If aw.Col > 0 AndAlso aw.Left < Columns(aw.Col).Left Then
                ' need to move the column left
                If Columns(aw.Col - 1).Left + MinWidth + hSpace < aw.Left Then
                    Columns(aw.Col).Left = aw.Left
                Else
                    ' With MinWidth 57 and hSpace 0, a previous border at 1 and a window Left of
                    ' 40 put the border at 58, not 40.
                    Columns(aw.Col).Left = Columns(aw.Col - 1).Left + MinWidth + hSpace
                End If
            ElseIf aw.Col > 0 AndAlso aw.Left > Columns(aw.Col).Left Then
                ' need to move the column right
                If aw.Col = MaxCol Then
                    ' the column to the right is unused column
                    Columns(aw.Col).Left = aw.Left
                ElseIf aw.Left + aw.Width + hSpace < Columns(aw.Col + 2).Left - MinWidth - hSpace Then
                    ' more com ina that cell
                    Columns(aw.Col).Left = aw.Left
                Else
                    Columns(aw.Col).Left = Columns(aw.Col + 2).Left - MinWidth - hSpace - (aw.Width + hSpace)
                End If
            End If

            If aw.Row > 0 AndAlso aw.Top < Rows(aw.Row).Top Then
                ' need to move the row up
                If Rows(aw.Row - 1).Top + MinHeight + vSpace < aw.Top Then
                    Rows(aw.Row).Top = aw.Top
                Else
                    Rows(aw.Row).Top = Rows(aw.Row - 1).Top + MinHeight + vSpace
                End If
            ElseIf aw.Row > 0 AndAlso aw.Top > Rows(aw.Row).Top Then
                ' need to move the row down
                If aw.Row = MaxRow Then
                    ' the row below is unused row
                    Rows(aw.Row).Top = aw.Top
                ElseIf aw.Top + aw.Height + vSpace < Rows(aw.Row + 2).Top - MinHeight - vSpace Then
                    ' more com ina that cell
                    Rows(aw.Row).Top = aw.Top
                Else
                    Rows(aw.Row).Top = Rows(aw.Row + 2).Top - MinHeight - vSpace - (aw.Height + vSpace)
                End If
            End If

            ' The next border follows the window's right edge only if a column of at least
            ' MinWidth plus gaps remains before the border after it.
            If aw.Col < MaxCol AndAlso aw.Right < Columns(aw.Col + 2).Left - hSpace - MinWidth - hSpace Then
                ' => try move the right border to the window right
                Columns(aw.Col + 1).Left = aw.Right + hSpace
            End If

            ' => try move the bottom border to the window bottom 
            If aw.Row < MaxRow AndAlso aw.Bottom < Rows(aw.Row + 2).Top - vSpace - MinHeight - vSpace Then
                ' Same rule for the bottom border; Rows(aw.Row + 2) is at most the border after
                ' the last row.
                Rows(aw.Row + 1).Top = aw.Bottom + vSpace
            End If
        End Sub
#End Region

#Region " Process Active Window Resize "
        ''' <summary>
        ''' Fills the active cell's unused neighbours with nearby single windows, then widens the
        ''' active span right and down. Each of the four neighbour checks makes at most one change.
        ''' Cells holding several windows are left for SplitCellMultipleWindows.
        ''' </summary>
        Private Shared Sub ProcessActiveWindowResize(ByVal aw As DvWindow, ByVal windows As List(Of DvWindow))
            Dim dw As DvWindow

            ' on start the active window is aligned to the cells
            ' and the distance between active window and any cell is less than Min*Mid
            ' Try to stretch current cell borders left to a neighbour window
            If aw.Col > 0 AndAlso Not Cells(aw.Row, aw.Col - 1).IsUsed Then
                If aw.Col > 1 AndAlso Cells(aw.Row, aw.Col - 2).Windows.Count = 1 AndAlso Cells(aw.Row, aw.Col - 2).Windows(0).Bottom < Rows(aw.Row + 1).Top + MinHeight Then
                    ' can extend the window above
                    Cells(aw.Row, aw.Col - 2).Windows(0).Right = Columns(aw.Col).Left - hSpace
                ElseIf aw.Row > 0 AndAlso aw.Col > 0 AndAlso Cells(aw.Row - 1, aw.Col - 1).Windows.Count = 1 AndAlso Cells(aw.Row - 1, aw.Col - 1).Windows(0).Right < Columns(aw.Col).Left + MinWidth AndAlso Cells(aw.Row - 1, aw.Col - 1).Windows(0).Bottom < Rows(aw.Row).Top + MinHeight Then
                    ' the cell above can be extended down
                    Cells(aw.Row - 1, aw.Col - 1).Windows(0).Bottom = Rows(aw.Row + 1).Top - vSpace
                ElseIf aw.Row < MaxRow AndAlso aw.Col > 0 AndAlso Cells(aw.Row + 1, aw.Col - 1).Windows.Count = 1 AndAlso Cells(aw.Row + 1, aw.Col - 1).Windows(0).Right < Columns(aw.Col).Left + MinWidth Then
                    ' the cell below can be extended up and shrinked left 
                    Dim de As DvWindow = Cells(aw.Row + 1, aw.Col - 1).Windows(0)
                    ' A window moving to another cell updates Row or Col, its geometry and both
                    ' cell lists together.
                    de.Row = aw.Row
                    de.Top = Rows(aw.Row).Top
                    ' Height grows by the height of the row the window moves into.
                    de.Height += Rows(aw.Row + 1).Top - Rows(aw.Row).Top

                    Cells(aw.Row, aw.Col - 1).IsUsed = True
                    Cells(aw.Row, aw.Col - 1).Windows.Add(de)
                    Cells(aw.Row + 1, aw.Col - 1).Windows.RemoveAt(0)
                    Cells(aw.Row + 1, aw.Col - 1).IsUsed = False
                End If
            End If

            ' Try to stretch current cell borders right to a neighbour window
            If aw.Col < MaxCol AndAlso Not Cells(aw.Row, aw.Col + 1).IsUsed AndAlso aw.Right < Columns(aw.Col + 1).Left + MinWidth Then
                If aw.Col < MaxCol - 1 AndAlso Cells(aw.Row, aw.Col + 2).Windows.Count = 1 AndAlso Cells(aw.Row, aw.Col + 2).Windows(0).Bottom < Rows(aw.Row + 1).Top + MinHeight Then
                    ' can extend the window above
                    Cells(aw.Row, aw.Col + 2).Windows(0).Left = Columns(aw.Col + 1).Left
                    dw = Cells(aw.Row, aw.Col + 2).Windows(0)
                    dw.Col = aw.Col + 1
                    dw.Left = Columns(aw.Col + 1).Left
                    dw.Width += Columns(aw.Col + 2).Left - Columns(aw.Col + 1).Left

                    Cells(aw.Row, aw.Col + 1).IsUsed = True
                    Cells(aw.Row, aw.Col + 1).Windows.Add(dw)
                    Cells(aw.Row, aw.Col + 2).Windows.RemoveAt(0)
                    Cells(aw.Row, aw.Col + 2).IsUsed = False
                ElseIf aw.Col < MaxCol - 1 AndAlso aw.Row > 0 AndAlso Cells(aw.Row - 1, aw.Col + 1).Windows.Count = 1 AndAlso Cells(aw.Row - 1, aw.Col + 1).Windows(0).Right < Columns(aw.Col + 2).Left + MinWidth AndAlso Cells(aw.Row - 1, aw.Col + 1).Windows(0).Bottom < Rows(aw.Row).Top + MinHeight Then
                    ' the cell above can be extended down
                    Cells(aw.Row - 1, aw.Col + 1).Windows(0).Bottom = Rows(aw.Row + 1).Top - vSpace
                ElseIf aw.Col < MaxCol - 1 AndAlso aw.Row < MaxRow AndAlso Cells(aw.Row + 1, aw.Col + 1).Windows.Count = 1 AndAlso Cells(aw.Row + 1, aw.Col + 1).Windows(0).Right < Columns(aw.Col + 2).Left + MinWidth Then
                    ' the cell below can be extended up and shrinked left 
                    Dim dv As DvWindow = Cells(aw.Row + 1, aw.Col + 1).Windows(0)
                    dv.Row = aw.Row
                    dv.Top = Rows(aw.Row).Top
                    dv.Height += Rows(aw.Row + 1).Top - Rows(aw.Row).Top

                    Cells(aw.Row, aw.Col + 1).IsUsed = True
                    Cells(aw.Row, aw.Col + 1).Windows.Add(dv)
                    Cells(aw.Row + 1, aw.Col + 1).Windows.RemoveAt(0)
                    Cells(aw.Row + 1, aw.Col + 1).IsUsed = False
                End If
            End If

            ' Try to stretch current cell borders up to a neighbour window
            If aw.Row > 0 AndAlso Not Cells(aw.Row - 1, aw.Col).IsUsed Then
                If aw.Row > 1 AndAlso Cells(aw.Row - 2, aw.Col).Windows.Count = 1 AndAlso Cells(aw.Row - 2, aw.Col).Windows(0).Right < Columns(aw.Col + 1).Left + MinWidth Then
                    ' can extend the window above
                    Cells(aw.Row - 2, aw.Col).Windows(0).Bottom = Rows(aw.Row).Top - vSpace
                ElseIf aw.Row > 0 AndAlso aw.Col > 0 AndAlso Cells(aw.Row - 1, aw.Col - 1).Windows.Count = 1 AndAlso Cells(aw.Row - 1, aw.Col - 1).Windows(0).Right < Columns(aw.Col).Left + MinWidth AndAlso Cells(aw.Row - 1, aw.Col - 1).Windows(0).Bottom < Rows(aw.Row).Top + MinHeight Then
                    ' the cell above can be extended down
                    Cells(aw.Row - 1, aw.Col - 1).Windows(0).Right = Columns(aw.Col + 1).Left - vSpace
                ElseIf aw.Row > 0 AndAlso aw.Col < MaxCol AndAlso Cells(aw.Row - 1, aw.Col + 1).Windows.Count = 1 AndAlso Cells(aw.Row - 1, aw.Col + 1).Windows(0).Bottom < Rows(aw.Row).Top + MinHeight Then
                    ' the cell above can be extended down and shrinked left 
                    Dim de As DvWindow = Cells(aw.Row - 1, aw.Col + 1).Windows(0)
                    de.Col = aw.Col
                    de.Left = Columns(aw.Col).Left
                    de.Width += Columns(aw.Col + 1).Left - Columns(aw.Col).Left

                    Cells(aw.Row - 1, aw.Col).IsUsed = True
                    Cells(aw.Row - 1, aw.Col).Windows.Add(de)
                    Cells(aw.Row - 1, aw.Col + 1).Windows.RemoveAt(0)
                    Cells(aw.Row - 1, aw.Col + 1).IsUsed = False
                End If
            End If

            ' Try to stretch current cell borders down to a neighbour window
            If aw.Row < MaxRow AndAlso Not Cells(aw.Row + 1, aw.Col).IsUsed AndAlso aw.Bottom < Rows(aw.Row + 1).Top + MinHeight Then
                If aw.Row < MaxRow - 1 AndAlso Cells(aw.Row + 2, aw.Col).Windows.Count = 1 AndAlso Cells(aw.Row + 2, aw.Col).Windows(0).Right < Columns(aw.Col + 1).Left + MinWidth Then
                    ' can extend the window above
                    Dim de As DvWindow = Cells(aw.Row + 2, aw.Col).Windows(0)
                    de.Row = aw.Row + 1
                    de.Top = Rows(aw.Row + 1).Top
                    de.Height += Rows(aw.Row + 2).Top - Rows(aw.Row + 1).Top

                    Cells(aw.Row + 1, aw.Col).IsUsed = True
                    Cells(aw.Row + 1, aw.Col).Windows.Add(de)
                    Cells(aw.Row + 2, aw.Col).Windows.RemoveAt(0)
                    Cells(aw.Row + 2, aw.Col).IsUsed = False
                ElseIf aw.Row < MaxRow AndAlso aw.Col > 0 AndAlso Cells(aw.Row + 1, aw.Col - 1).Windows.Count = 1 AndAlso Cells(aw.Row + 1, aw.Col - 1).Windows(0).Right < Columns(aw.Col).Left + MinWidth AndAlso Cells(aw.Row + 1, aw.Col - 1).Windows(0).Bottom < Rows(aw.Row + 2).Top + MinHeight Then
                    ' the cell above can be extended down
                    Cells(aw.Row + 1, aw.Col - 1).Windows(0).Right = Columns(aw.Col + 1).Left - vSpace
                ElseIf aw.Row < MaxRow AndAlso aw.Col < MaxCol AndAlso Cells(aw.Row + 1, aw.Col + 1).Windows.Count = 1 AndAlso Cells(aw.Row + 1, aw.Col + 1).Windows(0).Bottom < Rows(aw.Row + 2).Top + MinHeight Then
                    ' the cell below can be extended down and shrinked left 
                    Dim de As DvWindow = Cells(aw.Row + 1, aw.Col + 1).Windows(0)
                    de.Col = aw.Col
                    de.Left = Columns(aw.Col).Left
                    de.Width += Columns(aw.Col + 1).Left - Columns(aw.Col).Left

                    Cells(aw.Row + 1, aw.Col).IsUsed = True
                    Cells(aw.Row + 1, aw.Col).Windows.Add(de)
                    Cells(aw.Row + 1, aw.Col + 1).Windows.RemoveAt(0)
                    Cells(aw.Row + 1, aw.Col + 1).IsUsed = False
                End If
            End If

            Dim rightCol As Integer = aw.Col
            Dim i As Integer
            ' Try to stretch current cells right till a window found
            For i = aw.Col + 1 To MaxCol
                ' The active window does not reach column i, so no further columns are needed.
                If aw.Right < Columns(i).Left Then Exit For ' already enough
                If Cells(aw.Row, i).Windows.Count > 1 Then Exit For ' too many windows. Let split cells process handle it
                ' An unused column is simply taken into the span.
                If Not Cells(aw.Row, i).IsUsed Then
                    rightCol = i
                    Continue For
                End If

                ' Try to stretch current cells right till a free cell found
                If i < MaxCol AndAlso Not Cells(aw.Row, i + 1).IsUsed AndAlso Cells(aw.Row, i).Windows(0).Right > Columns(i + 1).Left + MinWidth Then
                    ' the next right window is too big, can be extended to the right 
                    dw = Cells(aw.Row, i).Windows(0)
                    dw.Col = i + 1
                    dw.Left = Columns(i + 1).Left
                    ' Width shrinks by the skipped column width, so Right stays put. Example:
                    ' borders at 200 and 400 turn a window with Left 200 and Width 500 into Left
                    ' 400 and Width 300, still ending at 700.
                    dw.Width -= Columns(i + 1).Left - Columns(i).Left

                    Cells(aw.Row, i + 1).IsUsed = True
                    Cells(aw.Row, i + 1).Windows.Add(dw)
                    Cells(aw.Row, i).Windows.RemoveAt(0)
                    Cells(aw.Row, i).IsUsed = False
                    ' rightCol is the last column of the active span; the row loop below only
                    ' looks at columns aw.Col to rightCol.
                    rightCol = i
                    Continue For ' can continue
                End If

                Exit For
            Next

            ' Try to stretch rows down till a window found
            For i = aw.Row + 1 To MaxRow
                ' Stops once the active window does not reach MinHeight into row i.
                If aw.Bottom < Rows(i).Top + MinHeight Then Exit For 'the row bottom window is deep enough 

                Dim tooBig As Boolean = False
                ' Try to stretch current cells right till a window found
                Dim j As Integer
                ' A row is taken only if every cell in aw.Col..rightCol is empty or holds one
                ' window that can move past rightCol. Otherwise the row loop ends.
                For j = aw.Col To rightCol
                    If Cells(i, j).Windows.Count > 1 Then
                        tooBig = True
                        Exit For
                    End If

                    If Not Cells(i, j).IsUsed Then
                        Continue For
                    ElseIf rightCol < MaxCol AndAlso Not Cells(i, rightCol + 1).IsUsed AndAlso Cells(i, j).Windows(0).Right > Columns(rightCol + 1).Left + MinWidth Then
                        Continue For
                    End If

                    tooBig = True
                    Exit For
                Next

                If tooBig Then Exit For ' the current row boottom cell contains too many windows. 
                ' try extend row bottoms also (to continue the push windows right) 

                Dim j2 As Integer
                For j2 = aw.Col To rightCol
                    If Not Cells(i, j2).IsUsed Then Continue For
                    If j2 < MaxCol AndAlso Cells(i, j2).Windows(0).Right > Columns(rightCol + 1).Left + MinWidth Then
                        ' the next row bottom window is to big, it can be moved to the right 
                        Dim dv As DvWindow = Cells(i, j2).Windows(0)
                        dv.Col = rightCol + 1
                        dv.Left = Columns(rightCol + 1).Left
                        ' The moved window keeps its Right edge, as above.
                        dv.Width -= Columns(rightCol + 1).Left - Columns(j2).Left

                        Cells(i, rightCol + 1).IsUsed = True
                        Cells(i, rightCol + 1).Windows.Add(dv)
                        Cells(i, j2).Windows.RemoveAt(0)
                        Cells(i, j2).IsUsed = False
                    End If
                Next
            Next


            ' Make the concrete window ready to move with top Left position
            If aw.Col > 0 Then
                ' Windows in columns left of the active one end one gap before its column, so they
                ' cannot overlap it after the active cell grew.
                For Each dw In windows
                    If dw Is aw Then Continue For
                    If dw.Col < aw.Col AndAlso dw.Right > Columns(aw.Col).Left Then
                        ' To prevent the arrange for windows with size unknown for the application
                        ' move the concret window to it`s own left cells after the active cell is prrocessed for its maximized width/height
                        dw.Right = Columns(aw.Col).Left - hSpace
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Adds overlapped (+1 or -1) to every cell the window covers. That is its own cell, plus
        ''' unused cells to the right and below that its Right and Bottom reach, trimmed so that no
        ''' used cell lies inside. Call with -1 before changing Row, Col, Left or Top, and with +1
        ''' afterwards, so the counts move with the window.
        ''' </summary>
        Private Shared Sub SetOverlapped(ByVal dw As DvWindow, ByVal overlapped As Integer)
            Dim confirmedRow As Integer = dw.Row
            Dim confirmedCol As Integer = dw.Col

            ' find how many columns are confirmed
            Dim currCol As Integer
            For currCol = dw.Col + 1 To MaxCol
                If Cells(dw.Row, currCol).IsUsed Then Exit For
                If dw.Right < Columns(currCol).Left Then Exit For
                confirmedCol = currCol
            Next

            ' find how many rows are confirmed
            Dim currRow As Integer
            For currRow = dw.Row + 1 To MaxRow
                If Cells(currRow, dw.Col).IsUsed Then Exit For
                If dw.Bottom < Rows(currRow).Top Then Exit For
                confirmedRow = currRow
            Next

            ' loop through columns/rows bottom lines properties and find the stoped column/row
            For currRow = dw.Row + 1 To confirmedRow
                For currCol = dw.Col + 1 To confirmedCol
                    ' used traveling for gaining the columns occupied by scanning
                    If Cells(currRow, currCol).IsUsed Then
                        confirmedCol = currCol - 1
                        Exit For
                    End If
                Next
            Next

            ' apply the current window 'overlapped' to all found columns
            For currRow = dw.Row To confirmedRow
                For currCol = dw.Col To confirmedCol
                    Cells(currRow, currCol).OverlappedWindowsCount += overlapped
                Next
            Next
        End Sub

        ''' <summary>
        ''' Snaps each window's top-left onto its cell's borders. Width and Height are kept, so
        ''' Right and Bottom shift too. Overlap counts start from the freshly created cells here.
        ''' </summary>
        Private Shared Sub SetTopLeftOverlapped(ByVal windows As List(Of DvWindow))
            For Each dw As DvWindow In windows
                dw.Left = Columns(dw.Col).Left
                dw.Top = Rows(dw.Row).Top
                SetOverlapped(dw, 1)
            Next
        End Sub

        ''' <summary>
        ''' Moves extra windows out of shared cells, first into the nearest free cells of the same
        ''' row, then of the same column. A free cell is neither used nor overlapped.
        ''' </summary>
        Private Shared Sub SplitMultipleWindowsToFreeCells()
            Dim row As Integer
            Dim col As Integer
            For row = 0 To MaxRow
                For col = 0 To MaxCol
                    If Cells(row, col).Windows.Count < 2 Then Continue For

                    ' Left neighbours are listed nearest first and before right ones, so left
                    ' cells fill first.
                    Dim adjoiningColumns As List(Of Integer) = New List(Of Integer)
                    Dim i As Integer
                    ' loop through a left columns to find the adjoining column indexes to the multiple windows cell
                    For i = col - 1 To 0 Step -1
                        ' loop ends when is a cell window used or overlapped
                        If Cells(row, i).IsUsed OrElse Cells(row, i).OverlappedWindowsCount > 0 Then
                            Exit For
                        End If
                        adjoiningColumns.Add(i)
                    Next
                    ' loop through a right columns to find the adjoining column indexes to the multiple windows cell
                    For i = col + 1 To MaxCol
                        If Cells(row, i).IsUsed OrElse Cells(row, i).OverlappedWindowsCount > 0 Then
                            Exit For
                        End If
                        adjoiningColumns.Add(i)
                    Next

                    ' Windows are taken from the last index down, so RemoveAt(k) never shifts an
                    ' unvisited window, and Windows(0) always stays.
                    Dim k As Integer
                    ' "grab" the windows from the cell and move them to the left or right adjacent columns
                    'multiply the windos to free columns
                    For k = Cells(row, col).Windows.Count - 1 To 1 Step -1
                        ' no adjacent columns available
                        If adjoiningColumns.Count = 0 Then Exit For

                        ' get the next column
                        Dim currCol As Integer = adjoiningColumns(0)
                        adjoiningColumns.RemoveAt(0)

                        Dim de As DvWindow = Cells(row, col).Windows(k)
                        ' remove the window overlapped
                        SetOverlapped(de, -1)
                        ' and assign it to the new cell
                        de.Left = Columns(currCol).Left
                        de.Col = currCol
                        Cells(row, currCol).Windows.Add(de)
                        Cells(row, col).Windows.RemoveAt(k)
                        ' remembered the column is used right now
                        Cells(row, currCol).IsUsed = True
                        ' and apply the new overlapped
                        SetOverlapped(de, 1)
                    Next

                    ' Rows are tried only for windows that found no free column.
                    If Cells(row, col).Windows.Count < 2 Then Continue For

                    'multiply the windos to free rows
                    Dim adjoiningRows As List(Of Integer) = New List(Of Integer)
                    ' loop through an up rows to find the adjoining row indexes to the multiple windows cell
                    For i = row - 1 To 0 Step -1
                        If Cells(i, col).IsUsed OrElse Cells(i, col).OverlappedWindowsCount > 0 Then
                            Exit For
                        End If
                        adjoiningRows.Add(i)
                    Next
                    ' loop through an down rows to find the adjoining row indexes to the multiple windows cell
                    For i = row + 1 To MaxRow
                        If Cells(i, col).IsUsed OrElse Cells(i, col).OverlappedWindowsCount > 0 Then
                            Exit For
                        End If
                        adjoiningRows.Add(i)
                    Next

                    ' "grab" the windows from the cell and move them to the up or down adjacent rows
                    'multiply the windos to free rows
                    For k = Cells(row, col).Windows.Count - 1 To 1 Step -1
                        ' no adjacent rows available
                        If adjoiningRows.Count = 0 Then Exit For

                        ' get the next row
                        Dim currRow As Integer = adjoiningRows(0)
                        adjoiningRows.RemoveAt(0)

                        Dim dv As DvWindow = Cells(row, col).Windows(k)
                        ' remove the window overlapped
                        SetOverlapped(dv, -1)
                        ' and assign it to the new cell
                        dv.Top = Rows(currRow).Top
                        dv.Row = currRow
                        Cells(currRow, col).Windows.Add(dv)
                        Cells(row, col).Windows.RemoveAt(k)
                        ' remembered the row is used right now
                        Cells(currRow, col).IsUsed = True
                        ' and apply the new overlapped
                        SetOverlapped(dv, 1)
                    Next

                Next
            Next
        End Sub

        ''' <summary>
        ''' Runs only for the first window of a cell. LastRow and LastCol record how far the cell's
        ''' windows reach into unused cells right and below, and that rectangle is then marked used.
        ''' Windows are handled in list order, so earlier windows claim cells first. Every window in
        ''' the cell gets the same span.
        ''' </summary>
        Private Shared Sub ExpandWindowByActualSize(ByVal dw As DvWindow)
            ' only for the first window of the cell
            If Cells(dw.Row, dw.Col).Windows.Count > 1 AndAlso dw IsNot Cells(dw.Row, dw.Col).Windows(0) Then Exit Sub

            ' on start the window is not expanded
            dw.LastRow = dw.Row
            dw.LastCol = dw.Col

            ' right and bottom start at 0 and become the bounding edges of all windows in the
            ' cell.
            Dim bottom As Double
            Dim right As Double
            ' calculate real window usage (occupation) for the cell
            Dim gr As DvWindow
            For Each gr In Cells(dw.Row, dw.Col).Windows
                If right < gr.Right Then right = gr.Right
                If bottom < gr.Bottom Then bottom = gr.Bottom
            Next

            Dim currCol As Integer
            ' expand the window till and on free column found
            For currCol = dw.Col + 1 To MaxCol
                ' if found an occupied cell left >> stop expanding 
                If Cells(dw.Row, currCol).IsUsed Then Exit For
                ' if the curre window occupies this column 
                ', the occupided cells to the left are checked 
                ' and there are no occupied left
                ' then expand the window in this direction
                ' else if window right > the neighbour column left then stop expanding
                If right < Columns(currCol).Left Then Exit For

                dw.LastCol = currCol
            Next

            Dim currRow As Integer
            ' expand the window till and on free row found
            For currRow = dw.Row + 1 To MaxRow
                ' if found an occupied cell left >> stop expanding 
                If Cells(currRow, dw.Col).IsUsed Then Exit For
                ' if the curre window occupies this row
                ', the occupided cells to the left are checked 
                ' and there are no occupied left
                ' then expand the window in this direction
                ' else if window bottom > the neighbour row top then stop expanding
                If bottom < Rows(currRow).Top Then Exit For

                dw.LastRow = currRow
            Next

            Dim j As Integer
            ' calculate "how many" cells are free in right direction
            For currRow = dw.Row + 1 To dw.LastRow
                ' A used cell in any lower row pulls LastCol back, so the span is a rectangle with
                ' no used cell inside.
                For j = dw.Col + 1 To dw.LastCol
                    ' if found a 'logic' "wall" setup the last column and > stop expanding 
                    If Cells(currRow, j).IsUsed Then dw.LastCol = j - 1 : Exit For
                Next
            Next

            ' expand the cell with the window 
            For currRow = dw.Row To dw.LastRow
                For j = dw.Col To dw.LastCol
                    Cells(currRow, j).IsUsed = True
                Next
            Next

            Dim dv As DvWindow
            For Each dv In Cells(dw.Row, dw.Col).Windows
                dv.LastRow = dw.LastRow
                dv.LastCol = dw.LastCol
            Next

        End Sub

        Private Shared Sub ExpandWindowsByActualSize(ByVal windows As List(Of DvWindow))
            For Each gc As DvWindow In windows
                ExpandWindowByActualSize(gc)
            Next
        End Sub

        ''' <summary>
        ''' Grows each span into whole free columns left and right. A second pass over all windows
        ''' then grows spans into free rows above and below, so horizontal growth takes priority. A
        ''' column or row is taken only if every cell along the window's span is unused.
        ''' </summary>
        Private Shared Sub ExpandWindowsToFreeCells(ByVal windows As List(Of DvWindow))
            Dim row As Integer
            Dim col As Integer
            ' expand the window cells to the left free columns
            For Each dw As DvWindow In windows
                For col = dw.Col - 1 To 0 Step -1
                    Dim canExpand As Boolean = True
                    For row = dw.Row To dw.LastRow
                        ' check if the all column cells of every window rows are free
                        If Cells(row, col).IsUsed Then
                            ' if one occupied >> is impossible to expand
                            canExpand = False
                            Exit For
                        End If
                    Next

                    If Not canExpand Then Exit For

                    ' occupy them by setting the occupaid up/bottom boorder
                    For row = dw.Row To dw.LastRow
                        Cells(row, col).IsUsed = True
                    Next
                    ' Right is saved before Left moves, because it is derived from Left + Width.
                    ' Restoring it widens the window instead of shifting it.
                    Dim right As Double = dw.Right
                    dw.Left = Columns(col).Left
                    dw.Right = right

                    ' put the window to the new cell
                    Dim i As Integer
                    For i = 0 To Cells(dw.Row, dw.Col).Windows.Count
                        ' loop finds the index of the window to remove
                        If Cells(dw.Row, dw.Col).Windows(i) Is dw Then
                            Cells(dw.Row, dw.Col).Windows.RemoveAt(i)
                            Exit For
                        End If
                    Next
                    ' assign the current ocl to the new expanded ocl
                    dw.Col = col
                    ' at th end the window is added
                    Cells(dw.Row, dw.Col).Windows.Add(dw)
                Next

                For col = dw.LastCol + 1 To MaxCol
                    Dim canExpand As Boolean = True
                    For row = dw.Row To dw.LastRow
                        If Cells(row, col).IsUsed Then
                            ' if one occupied >> is impossible to expand
                            canExpand = False
                            Exit For
                        End If
                    Next

                    If Not canExpand Then Exit For

                    For row = dw.Row To dw.LastRow
                        Cells(row, col).IsUsed = True
                    Next
                    ' Right lands one gap before the next border; the border after the last column
                    ' covers the final case.
                    dw.Right = Columns(col + 1).Left - hSpace
                    dw.LastCol = col
                Next

            Next

            ' expand the window cells to the up and down free rows
            For Each dw As DvWindow In windows
                For row = dw.Row - 1 To 0 Step -1
                    Dim canExpand As Boolean = True
                    For col = dw.Col To dw.LastCol
                        If Cells(row, col).IsUsed Then
                            ' if one occupied >> is impossible to expand
                            canExpand = False
                            Exit For
                        End If
                    Next

                    If Not canExpand Then Exit For

                    ' occupy them by setting the occupaid left/right boorder
                    For col = dw.Col To dw.LastCol
                        Cells(row, col).IsUsed = True
                    Next
                    ' Bottom is kept the same way when Top moves up.
                    Dim bottom As Double = dw.Bottom
                    dw.Top = Rows(row).Top
                    dw.Bottom = bottom

                    ' put the window to the new cell
                    Dim i As Integer
                    For i = 0 To Cells(dw.Row, dw.Col).Windows.Count
                        If Cells(dw.Row, dw.Col).Windows(i) Is dw Then
                            Cells(dw.Row, dw.Col).Windows.RemoveAt(i)
                            Exit For
                        End If
                    Next
                    dw.Row = row
                    Cells(dw.Row, dw.Col).Windows.Add(dw)
                Next

                For row = dw.LastRow + 1 To MaxRow
                    Dim canExpand As Boolean = True
                    For col = dw.Col To dw.LastCol
                        If Cells(row, col).IsUsed Then
                            ' if one occupied >> is impossible to expand
                            canExpand = False
                            Exit For
                        End If
                    Next

                    If Not canExpand Then Exit For

                    For col = dw.Col To dw.LastCol
                        Cells(row, col).IsUsed = True
                    Next
                    dw.Bottom = Rows(row + 1).Top - vSpace
                    dw.LastRow = row
                Next

            Next
        End Sub

        ''' <summary>
        ''' A window alone in its cell is fitted to its full span, one gap short of the next
        ''' borders. Example: LastCol 2 with Columns(3).Left 601 and hSpace 0 gives Right 601.
        ''' Shared cells are laid out by SplitCellMultipleWindows.
        ''' </summary>
        Private Shared Sub SetReadyBottomRights(ByVal windows As List(Of DvWindow))
            For Each dw As DvWindow In windows
                If Cells(dw.Row, dw.Col).Windows.Count <= 1 Then
                    dw.Right = Columns(dw.LastCol + 1).Left - hSpace
                    dw.Bottom = Rows(dw.LastRow + 1).Top - vSpace
                End If
            Next
        End Sub

        ''' <summary>
        ''' Lays out windows still sharing a cell within the first window's span. Strategies in
        ''' order: natural widths side by side, natural heights stacked, equal widths, equal
        ''' heights, and a minimum-width row as the last resort. The MinWidth and MinHeight terms
        ''' let natural sizes exceed the span by up to one minimum window, and the last window is
        ''' then fitted to the edge.
        ''' </summary>
        Private Shared Sub SplitCellMultipleWindows()
            ' Squeze multiply windows to the cell
            Dim row As Integer
            Dim col As Integer
            For row = 0 To MaxRow
                For col = 0 To MaxCol
                    Dim countInCell As Integer = Cells(row, col).Windows.Count

                    If countInCell < 2 Then Continue For

                    Dim totalHeight As Double = 0
                    Dim totalWidth As Double = 0

                    Dim de As DvWindow
                    For Each de In Cells(row, col).Windows
                        totalHeight += de.Height
                        totalWidth += de.Width
                    Next

                    Dim dw As DvWindow = Cells(row, col).Windows(0)
                    ' Each window's equal share of the span after one gap per window, rounded with
                    ' Math.Round's default to-even rule. Example: span 600, 3 windows and hSpace
                    ' 1.5 give (600 - 4.5) / 3 = 198.5, which rounds to 198.
                    Dim midWidth As Double = Math.Round((Columns(dw.LastCol + 1).Left - Columns(col).Left - (countInCell * hSpace)) / countInCell, 0)
                    Dim midHeight As Double = Math.Round((Rows(dw.LastRow + 1).Top - Rows(row).Top - (countInCell * vSpace)) / countInCell, 0)

                    Dim currTop As Double
                    Dim currLeft As Double

                    ' horizontal splliter
                    If totalWidth < Columns(dw.LastCol + 1).Left - Columns(col).Left + MinWidth Then
                        currLeft = Columns(col).Left
                        currTop = Rows(dw.LastRow + 1).Top - vSpace
                        Dim ds As DvWindow
                        For Each ds In Cells(row, col).Windows
                            ' Windows are bottom-aligned to the span; Bottom's setter keeps Top
                            ' unless Height drops below MinHeight.
                            ds.Bottom = currTop
                            ds.Left = currLeft
                            currLeft += ds.Width + hSpace
                        Next
                        ' correct the right space between the the right window and bottom row window
                        Cells(row, col).Windows(countInCell - 1).Right = Columns(dw.LastCol + 1).Left - hSpace
                    ElseIf totalHeight < Rows(dw.LastRow + 1).Top - Rows(row).Top + MinHeight Then
                        ' vertical splliter
                        currTop = Rows(row).Top
                        currLeft = Columns(dw.LastCol + 1).Left - hSpace
                        Dim dz As DvWindow
                        For Each dz In Cells(row, col).Windows
                            dz.Right = currLeft
                            dz.Top = currTop
                            currTop += dz.Height + vSpace
                        Next
                        ' correct the bottom space between the the bottom window and right  user window
                        Cells(row, col).Windows(countInCell - 1).Bottom = Rows(dw.LastRow + 1).Top - vSpace

                    ElseIf midWidth > MinWidth Then
                        ' horizontal centered splitter
                        currLeft = Columns(col).Left
                        currTop = Rows(dw.LastRow + 1).Top - vSpace
                        Dim dx As DvWindow
                        For Each dx In Cells(row, col).Windows
                            dx.Bottom = currTop
                            dx.Left = currLeft
                            dx.Width = midWidth
                            currLeft += dx.Width + hSpace
                        Next
                        ' correct the right space between the the right window and bottom row window
                        Cells(row, col).Windows(countInCell - 1).Right = Columns(dw.LastCol + 1).Left - hSpace
                    ElseIf midHeight > MinHeight Then
                        ' vertical centered splliter
                        currTop = Rows(row).Top
                        currLeft = Columns(dw.LastCol + 1).Left - hSpace
                        Dim dy As DvWindow
                        For Each dy In Cells(row, col).Windows
                            dy.Right = currLeft
                            dy.Top = currTop
                            dy.Height = midHeight
                            currTop += dy.Height + vSpace
                        Next
                        ' correct the bottom space between the the bottom window and right  user window
                        Cells(row, col).Windows(countInCell - 1).Bottom = Rows(dw.LastRow + 1).Top - vSpace

                    Else
                        ' For really small usable sheet area for very big count of windows we shrink the windows to Min width
                        currLeft = Columns(col).Left
                        currTop = Rows(dw.LastRow + 1).Top - vSpace
                        Dim dw1 As DvWindow
                        For Each dw1 In Cells(row, col).Windows
                            dw1.Bottom = currTop
                            dw1.Left = currLeft
                            dw1.Width = MinWidth
                            currLeft += 15 + hSpace

                        Next
                    End If
                Next
            Next
        End Sub
#End Region 'Process Active Window Resize 

        ''' <summary>
        ''' Reads every window of wb, computes the layout with wn as the active window, and writes
        ''' back only the changed windows. COM and Win32 errors end the pass silently, and windows
        ''' already written keep their new geometry.
        ''' </summary>
        Friend Shared Sub ArrangeWindows(ByVal wb As Excel.Workbook,
                                         ByVal wn As Excel.Window)
            Dim changed As Boolean = False
            Try
                Dim windows As List(Of DvWindow) = GetWindows(wb)

                AdjustMultipleWindows(windows, wn.WindowNumber)
                Dim dw As DvWindow
                For Each dw In windows
                    If dw.UpdateWindow() Then
                        changed = True
                    End If
                Next

            Catch ex As Runtime.InteropServices.COMException
            Catch ex As System.ComponentModel.Win32Exception
            Finally
                ' The first changing UpdateWindow turned events and screen updating off, so they
                ' are turned back on only in that case.
                If changed Then
                    Dim app As Excel.Application = wb.Application
                    app.EnableEvents = True
                    app.ScreenUpdatingLogged("DvWindowManager.ArrangeWindows", True)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Runs the layout steps in a fixed order, and each step reads the cell state the previous
        ''' one left. An empty list does nothing.
        ''' </summary>
        Private Shared Sub AdjustMultipleWindows(ByVal windows As List(Of DvWindow),
                                      ByVal activeWindowNumber As Integer)
            If windows.Count = 0 Then Exit Sub

            Dim app As Excel.Application = windows(0).Window.Application
            ' These values are also kept for ResizeAppWindows, which scales windows from them.
            UsableHeight = app.AppUsableHeight
            UsableWidth = app.AppUsableWidth

            ' Falls back to the first window when no window has activeWindowNumber.
            Dim aw As DvWindow = windows(0)
            ' startup all windows and get the active window
            PrepareWindows(windows, activeWindowNumber, aw)

            ' create Cells
            'fills the cells with windows and the free cells if any, 
            ReDim Cells(windows.Count - 1, windows.Count - 1)
            ' Cells is square because there is at most one row and one column per window. Rows and
            ' Columns get one extra entry for the border after the last row and column.
            ReDim Rows(windows.Count)
            ReDim Columns(windows.Count)
            ' Reset here because FillLayoutTable only increments them.
            MaxCol = 0
            MaxRow = 0

            ' According to the new window coordinates 
            ' clasify windows to cells
            FillLayoutTable(windows)

            'Lay out the windows as cells. 
            ' Moves the window to next cell if enough free cells 
            ProcessActiveWindowMove(aw)

            ' Moves the cell border if enough free cells exists 
            ' The resize is needed for calculate all next movements and the so called "free" space preserve  
            TryPreserveActiveWindowPosition(aw)

            ' moves the cells borders and windows in
            ' prepare coordinates afer resizing for better show - the free cells after resize are more accurate
            ProcessActiveWindowResize(aw, windows)

            ' Sets the windows to the cell positions and marks the overlapped cells
            SetTopLeftOverlapped(windows)

            ' Let`s see if we can split more windows to free cells 
            SplitMultipleWindowsToFreeCells()

            ' At this moment we are sure the windows are 
            ' prepared and setted on the center of every target cell 
            ' Let`s see if we can span the windows to more then one cell
            ' We try to expand each window by RowsxCol and colomns borders
            ' find the exact col and row after whch thw window is clear extended
            ExpandWindowsByActualSize(windows)

            ' We can expand current windows cells to the free cells 
            ExpandWindowsToFreeCells(windows)

            ' Prepare the windows so the windows know their right and bottom border  
            SetReadyBottomRights(windows)

            ' Let`s see if we can split more than one windows assigned to one cell
            ' we try not to change the cells columns and rows sizes but the window
            SplitCellMultipleWindows()
        End Sub

        Friend Shared Sub ResizeAppWindows(ByVal app As Excel.Application)
            ' UsableHeight and UsableWidth stay zero until the first AdjustMultipleWindows. So
            ' nothing is rescaled before a first arrange, and the ratios below never divide by
            ' zero.
            If UsableHeight <> 0 AndAlso UsableWidth <> 0 Then
                ' not to asert any stupid calculations

                Dim changed As Boolean = False
                Try

                    ' Ratios of new to old usable size; a ratio of 1 leaves that axis alone.
                    Dim heightSpan As Double = app.AppUsableHeight / UsableHeight
                    Dim widthSpan As Double = app.AppUsableWidth / UsableWidth
                    UsableHeight = app.AppUsableHeight
                    UsableWidth = app.AppUsableWidth

                    Dim wb As Excel.Workbook
                    ' Only workbooks with more than one window are rescaled, and hidden windows
                    ' are skipped.
                    For Each wb In app.Workbooks
                        ' just for safety 
                        If wb.Windows.Count = 1 Then Continue For

                        Dim windows As List(Of DvWindow) = GetWindows(wb)
                        Dim dw As DvWindow
                        For Each dw In windows
                            If Not dw.Window.Visible Then Continue For

                            If widthSpan <> 1 Then
                                If dw.Width * widthSpan < MinWidth Then
                                    dw.Width = MinWidth
                                Else
                                    ' Width is the scaled right edge minus the scaled left edge,
                                    ' computed from the old Left, so this must run before Left is
                                    ' rescaled below. With widthSpan 1.5, hSpace 0, Left 201 and
                                    ' Width 200: the right edge 401 * 1.5 = 601.5 rounds to 602
                                    ' and the left edge 301.5 rounds to 302, so Width becomes 300.
                                    ' A window at UsableLeft keeps its Left.
                                    dw.Width = Math.Round((dw.Left + dw.Width + hSpace) * widthSpan, 0) - hSpace - If(dw.Left > UsableLeft, Math.Round(dw.Left * widthSpan, 0), dw.Left)
                                End If
                            End If
                            If heightSpan <> 1 Then
                                If dw.Height * heightSpan < MinHeight Then
                                    dw.Height = MinHeight
                                Else
                                    ' Height is derived the same way, from the old Top, before Top
                                    ' is rescaled.
                                    dw.Height = Math.Round((dw.Top + dw.Height + vSpace) * heightSpan, 0) - vSpace - If(dw.Top > UsableTop, Math.Round(dw.Top * heightSpan, 0), dw.Top)
                                End If
                            End If

                            ' A window at the usable left edge stays there; the others move in
                            ' proportion.
                            If dw.Left <> UsableLeft Then
                                If widthSpan <> 1 Then
                                    dw.Left = Math.Round(dw.Left * widthSpan, 0)
                                End If
                            End If

                            If dw.Top <> UsableTop Then
                                If heightSpan <> 1 Then
                                    dw.Top = Math.Round(dw.Top * heightSpan, 0)
                                End If
                            End If

                            ' Clamping uses the new usable size, which was stored before the loop.
                            AdjustSize(dw)

                            If dw.UpdateWindow() Then
                                changed = True
                            End If
                        Next
                    Next

                Finally
                    ' Events and screen updating come back only if some UpdateWindow turned them
                    ' off. Exceptions from the loop still propagate after this.
                    If changed Then
                        app.EnableEvents = True
                        app.ScreenUpdatingLogged("ResizeAppWindows.AppWindowMoveSize", True)
                    End If
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Splits curWindow's rectangle between it and newWindow with one gap between them. A
        ''' window too narrow for the split is first widened to two minimum widths plus a gap.
        ''' Example: width 300 and hSpace 1.5 give the current window 149.25 and the new one 150.75,
        ''' with the new Left at the current Left + 150.75.
        ''' </summary>
        Friend Shared Sub AddWindow(ByVal wb As Excel.Workbook, ByVal curWindow As Excel.Window, ByVal newWindow As Excel.Window, ByVal side As WindowSide)
            Dim width As Double = curWindow.Width
            Dim height As Double = curWindow.Height
            Select Case side
                Case WindowSide.Right
                    newWindow.Top = curWindow.Top
                    newWindow.Height = curWindow.Height
                    If width < MinWidth * 2 + hSpace Then
                        width = MinWidth * 2 + hSpace
                    End If
                    curWindow.Width = (width - hSpace) / 2
                    newWindow.Width = width - (width - hSpace) / 2
                    newWindow.Left = curWindow.Left + curWindow.Width + hSpace

                ' The new window takes the old Left, and the current window moves to its right.
                Case WindowSide.Left
                    newWindow.Top = curWindow.Top
                    newWindow.Height = curWindow.Height
                    newWindow.Left = curWindow.Left
                    If width < MinWidth * 2 + hSpace Then
                        width = MinWidth * 2 + hSpace
                    End If
                    newWindow.Width = width - (width - hSpace) / 2
                    curWindow.Width = (width - hSpace) / 2
                    curWindow.Left = newWindow.Left + newWindow.Width + hSpace

                ' The new window takes the upper part, and the current window moves below it.
                Case WindowSide.Top
                    newWindow.Left = curWindow.Left
                    newWindow.Width = curWindow.Width
                    newWindow.Top = curWindow.Top
                    If height < MinHeight * 2 + hSpace Then
                        height = MinHeight * 2 + vSpace
                    End If
                    newWindow.Height = height - (height - vSpace) / 2
                    curWindow.Height = (height - vSpace) / 2
                    curWindow.Top = newWindow.Top + newWindow.Height + vSpace

                Case WindowSide.Bottom
                    newWindow.Left = curWindow.Left
                    newWindow.Width = curWindow.Width
                    If height < MinHeight * 2 + hSpace Then
                        height = MinHeight * 2 + vSpace
                    End If
                    newWindow.Height = height - (height - vSpace) / 2
                    curWindow.Height = (height - vSpace) / 2
                    newWindow.Top = curWindow.Top + curWindow.Height + vSpace
                Case Else
            End Select
        End Sub

#Region "Debug"
        ' Debug fix on start
        Private Shared DebugFixed As Boolean
        ''' <summary>
        ''' Only the first call with the switch enabled does anything; later calls return at once.
        ''' </summary>
        Friend Shared Sub FixDebug()
            If Not DebugFixed Then
                If Not DebugWindowArrange.Enabled Then Exit Sub
                DebugFixed = True

                ' to prevent asert log to "grow" infinetelly
                If GetLogFilesize() > 4000 Then Exit Sub
            End If

        End Sub

        ''' <summary>
        ''' The log file sits beside the executing assembly. CodeBase is a URI, so it is turned into
        ''' a local path first. Returns -1 when the file does not exist.
        ''' </summary>
        Private Shared Function GetLogFilesize() As Long
            Dim uriPath As New Uri(System.Reflection.Assembly.GetExecutingAssembly.CodeBase)
            Dim directory As String = Path.GetDirectoryName(uriPath.LocalPath)
            Dim appPath As String = CStr(directory & "\SaveToDB.log")
            If File.Exists(appPath) Then
                Dim fileInfo As New FileInfo(appPath)
                Return fileInfo.Length
            Else
                Return -1
            End If
        End Function

        ''' <summary>
        ''' Calls run only when DEBUG is defined; each cell column is padded to 7 characters.
        ''' </summary>
        <Diagnostics.Conditional("DEBUG")>
        Private Shared Sub WriteDebugCells()
            If Not DebugWindowArrange.Enabled Then Exit Sub
            Dim sb As New Text.StringBuilder
            sb.AppendLine("Window Cells")
            sb.Append("       ")
            Dim i As Integer
            For i = 0 To MaxCol
                sb.AppendFormat(Globalization.CultureInfo.InvariantCulture, "{0,-7}", Columns(i).Left)
            Next
            sb.AppendLine()
            Dim j As Integer
            For j = 0 To MaxRow
                sb.AppendFormat(Globalization.CultureInfo.InvariantCulture, "{0,-7}", Rows(j).Top)
                For i = 0 To MaxCol
                    Dim win As DvWindow
                    For Each win In Cells(j, i).Windows
                        sb.AppendFormat(Globalization.CultureInfo.InvariantCulture, "{0}", win.WindowNumber)
                    Next
                    sb.Append("       ".Substring(0, 7 - Cells(j, i).Windows.Count))
                Next
                sb.AppendLine()
            Next
        End Sub

        <Diagnostics.Conditional("DEBUG")>
        Private Shared Sub WriteDebugWindowSizes(ByVal windows As List(Of DvWindow), ByVal caption As String)
            If Not DebugWindowArrange.Enabled Then Exit Sub
            For Each win As DvWindow In windows
            Next
        End Sub

        <Diagnostics.Conditional("DEBUG")>
        Private Shared Sub WriteDebugWindowSize(ByVal dw As DvWindow)
            Dim spn As DvWindow = dw
            spn = Nothing
        End Sub

        <Diagnostics.Conditional("DEBUG")>
        Private Shared Sub WriteDebugRealWindowSizes(ByVal wb As Excel.Workbook, ByVal caption As String)
            If Not DebugWindowArrange.Enabled Then Exit Sub
            For Each win As Excel.Window In wb.Windows
            Next
        End Sub

        <Diagnostics.Conditional("DEBUG")>
        Private Shared Sub WriteDebugRealWindowSize(ByVal wn As Excel.Window)
            Dim spn As Excel.Window = wn
            spn = Nothing
        End Sub
#End Region

#Region " DvWindow "
        ''' <summary>
        ''' Working copy of an Excel window's geometry and its grid placement. Layout steps edit
        ''' only these properties, and UpdateWindow writes them back. Row and Col give the top-left
        ''' cell; LastRow and LastCol give the last cell of the span.
        ''' </summary>
        Private Class DvWindow
            Friend Property Window As Excel.Window
            Friend Property IsActiveWindow As Boolean
            Friend Property WindowNumber As Integer
            Friend Property WindowState As Excel.XlWindowState
            Friend Property Visible As Boolean
            Friend Property Left As Double
            Friend Property Top As Double
            Friend Property Height As Double
            Friend Property Width As Double
            ''' <summary>
            ''' Values read at construction or last written; UpdateWindow compares against them.
            ''' </summary>
            Private Property SourceLeft As Double
            Private Property SourceTop As Double
            Private Property SourceHeight As Double
            Private Property SourceWidth As Double

            Friend Property Right As Double
                Get
                    Return Left + Width
                End Get
                Set(ByVal value As Double)
                    ' Setting Right keeps Left and changes Width. If Width would drop below
                    ' MinWidth, it is clamped and Left moves instead, so the right edge still
                    ' lands on value. Example: Left 500 and Right set to 530 give Width 57 and
                    ' Left 473.
                    Width = value - Left
                    If Width < MinWidth Then
                        Width = MinWidth
                        Left = value - Width
                    End If
                End Set
            End Property

            Friend Property Bottom As Double
                Get
                    Return Top + Height
                End Get
                Set(ByVal value As Double)
                    ' The same rule applies to Bottom: Top stays unless Height would fall below
                    ' MinHeight, and then Top moves up.
                    Height = value - Top
                    If Height < MinHeight Then
                        Height = MinHeight
                        Top = value - Height
                    End If
                End Set
            End Property

            Friend Property Row As Integer
            Friend Property Col As Integer
            Friend Property LastRow As Integer
            Friend Property LastCol As Integer

            Private Shared EventsDisabled As Boolean = False

            Public Sub New(ByVal wn As Excel.Window)
                Window = wn
                WindowNumber = wn.WindowNumber
                WindowState = wn.WindowState
                Visible = wn.Visible
                Left = wn.Left
                Top = wn.Top
                Height = wn.Height
                Width = wn.Width
                SourceLeft = Left
                SourceTop = Top
                SourceHeight = Height
                SourceWidth = Width
                EventsDisabled = False
            End Sub

            Public Function UpdateWindow() As Boolean
                ' If nothing changed since the snapshot, Excel is not touched and events stay as
                ' they are.
                If SourceLeft = Left AndAlso SourceTop = Top AndAlso SourceHeight = Height AndAlso SourceWidth = Width Then Return False

                ' EventsDisabled is shared and reset in every constructor. GetWindows builds all
                ' wrappers before any update, so only the first changed window in a pass turns
                ' events and screen updating off. The caller turns them back on when UpdateWindow
                ' returned True.
                If Not EventsDisabled Then
                    EventsDisabled = True
                    Dim app As Excel.Application = Window.Application
                    app.EnableEvents = False
                    app.ScreenUpdatingLogged("DvWindow.UpdateWindow", False)
                End If

                ' Geometry is written to a window in normal state, so a maximized or minimized
                ' window is switched back first.
                Try
                    If Window.WindowState <> Excel.XlWindowState.xlNormal Then
                        Window.WindowState = Excel.XlWindowState.xlNormal
                    End If
                Catch ex As Runtime.InteropServices.COMException
                End Try

                Try
                    ' Moving left sets Left before Width, and moving right sets Width before Left.
                    ' This way the in-between rectangle never reaches past the farther of the old
                    ' and new right edges. Example: Left 100 Width 300 moving to Left 250 Width
                    ' 150 passes through 100..250, not 250..550.
                    If Left <= SourceLeft Then
                        ' moving left: move first, then resize
                        If SourceLeft <> Left Then Window.Left = Left
                        If SourceWidth <> Width Then Window.Width = Width
                    Else
                        ' moving right: resize first, then move
                        If SourceWidth <> Width Then Window.Width = Width
                        If SourceLeft <> Left Then Window.Left = Left
                    End If
                Catch ex As Runtime.InteropServices.COMException
                End Try

                ' The same ordering rule applies vertically. Each axis has its own Try, so a
                ' rejected horizontal change does not skip the vertical one.
                Try
                    If Top <= SourceTop Then
                        ' moving up: move first, then resize
                        If SourceTop <> Top Then Window.Top = Top
                        If SourceHeight <> Height Then Window.Height = Height
                    Else
                        ' moving down: resize first, then move
                        If SourceHeight <> Height Then Window.Height = Height
                        If SourceTop <> Top Then Window.Top = Top
                    End If
                Catch ex As Runtime.InteropServices.COMException
                End Try

                ' The snapshot takes the target values, so a second call without new edits returns
                ' False.
                SourceLeft = Left
                SourceTop = Top
                SourceHeight = Height
                SourceWidth = Width
                Return True
            End Function
        End Class
#End Region

    End Class
End Namespace
