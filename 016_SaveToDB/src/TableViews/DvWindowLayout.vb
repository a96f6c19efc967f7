Imports Excel = Microsoft.Office.Interop.Excel
Imports Galtario.ExcelCore
Imports System.Collections.Generic

Namespace TableViews

  #Region " Window Information "

  ''' <summary>
  ''' Holds one window's saved sheet, position, size, state and display options.
  ''' </summary>
  Friend Class DvWindowInfo
    Private Shared Property hSpace As Double = 1.5
    Private Shared Property vSpace As Double = 1.5

    Private Shared Property MinHeight As Double = 97.5
    Private Shared Property MinWidth As Double = 57

    Private Shared Property UsableLeft As Double = 1
    Private Shared Property UsableTop As Double = 1

    Friend Property SheetName As String
    Friend Property SheetType As Excel.XlSheetType

    Friend Property WindowState As Excel.XlWindowState

    Friend Property Left As Double
    Friend Property Top As Double

    Friend Property Width As Double
    Friend Property Height As Double
    Friend Property UsableWidth As Double
    Friend Property UsableHeight As Double

    Friend Property DisplayGridlines As Boolean = True
    Friend Property DisplayHeadings As Boolean = True

    Friend Property DisplayHorizontalScrollBar As Boolean = True
    Friend Property DisplayVerticalScrollBar As Boolean = True
    Friend Property DisplayWorkbookTabs As Boolean = True

    Friend Sub New()

    End Sub

    Friend Sub New(ByVal wn As Excel.Window)
      Dim sheet As Object = wn.ActiveSheet

      SheetName = ExcelFunctions.GetSheetName(sheet)
      SheetType = ExcelFunctions.GetSheetType(sheet)

      WindowState = wn.WindowState

      Left = wn.Left
      Top = wn.Top

      Width = wn.Width
      Height = wn.Height

      ' The usable area is stored with the layout so a restore can scale it to the current screen.
      Dim app As Excel.Application = wn.Application
      UsableWidth = app.AppUsableWidth
      UsableHeight = app.AppUsableHeight

      ' Gridlines and headings are read only for worksheets; other sheet types keep the True
      ' defaults.
      Select Case Me.SheetType
        Case Excel.XlSheetType.xlWorksheet
          DisplayGridlines = wn.DisplayGridlines
          DisplayHeadings = wn.DisplayHeadings
      End Select

      DisplayHorizontalScrollBar = wn.DisplayHorizontalScrollBar
      DisplayVerticalScrollBar = wn.DisplayVerticalScrollBar
      DisplayWorkbookTabs = wn.DisplayWorkbookTabs

    End Sub

    ''' <summary>Apply the saved layout sizing and feature properties to the specified window.</summary>
    ''' <param name="wn">Window to reformat.</param>
    ''' <returns>True is resizing was needed (required), False if resizing was not needed (zoom screen).</returns>
    Friend Function ApplyToWindow(ByVal wn As Excel.Window) As Boolean
      Dim app As Excel.Application = wn.Application

      ' Scale is current usable size over saved usable size, so a layout saved at a usable height
      ' of 800 and restored at 1000 gives 1.25. A saved size of zero gives a scale of 1, leaving
      ' the window unscaled.
      Dim vScale As Double = app.AppUsableHeight / If(Me.UsableHeight = 0, app.AppUsableHeight, Me.UsableHeight)
      Dim hScale As Double = app.AppUsableWidth / If(Me.UsableWidth = 0, app.AppUsableWidth, Me.UsableWidth)

      Dim vp As Double, hp As Double, vs As Double, hs As Double

      ' Define new position
      Select Case True
        ' A window at the usable left edge stays pinned there instead of being scaled away from
        ' it.
        Case Me.Left = Me.UsableLeft OrElse hScale = 1
          hp = Me.Left
        Case Else
          hp = Math.Round(Me.Left * hScale, 0)
      End Select
      Select Case True
        Case Me.Top = Me.UsableTop OrElse vScale = 1
          vp = Me.Top
        Case Else
          vp = Math.Round(Me.Top * vScale, 0)
      End Select

      Select Case True
        Case hScale = 1
          hs = Me.Width
        ' The minimum size applies only when scaling, so a tiny saved window stays usable on a
        ' smaller screen.
        Case Me.Width * hScale < MinWidth
          hs = MinWidth
        Case Else
          ' Scales the right edge plus spacing, then subtracts the new left, so windows keep their
          ' gaps. For Left 100, Width 300 and scale 1.5: Round(401.5 * 1.5) = 602, less 1.5, less
          ' Round(150) = 150, gives 450.5.
          hs = Math.Round(((Me.Left + Me.Width + hSpace) * hScale), 0) - hSpace - If(Me.Left > Me.UsableLeft, Math.Round(Me.Left * hScale, 0), Me.Left)
      End Select
      Select Case True
        Case vScale = 1
          vs = Me.Height
        Case Me.Height * vScale < MinHeight
          vs = MinHeight
        Case Else
          vs = Math.Round(((Me.Top + Me.Height + vSpace) * vScale), 0) - vSpace - If(Me.Top > Me.UsableTop, Math.Round(Me.Top * vScale, 0), Me.Top)
      End Select

      With wn

        If Not .Top = vp Then .Top = vp
        If Not .Left = hp Then .Left = hp

        If Not .Width = hs Then .Width = hs
        If Not .Height = vs Then .Height = vs

        ' Do Not set the visibiltiy for window 1 (cannot be set to false)
        ' Do Not set the active sheet; the user will decide what is active
        If wn.WindowNumber > 1 Then

          ' When activating a window you apply it to the WorkBook
          ' This action changes the ActiveSheet for the workbook
          ' To keep the active sheet stable, we do not (in)directly reference workbook members
          '   and pass all sheets as arguments as Object

          ' Make sure we are on the seleted sheet for this window.activesheet
          If ExcelFunctions.GetSheetName(.ActiveSheet) <> Me.SheetName Then
            .Activate()
            ' Application.Sheets resolves against the active workbook, so this window is activated
            ' first.
            ExcelFunctions.SheetActivate(app.Sheets(Me.SheetName))
          End If

          Select Case Me.SheetType
            Case Excel.XlSheetType.xlWorksheet
              If .DisplayGridlines <> Me.DisplayGridlines Then .DisplayGridlines = Me.DisplayGridlines
              If .DisplayHeadings <> Me.DisplayHeadings Then .DisplayHeadings = Me.DisplayHeadings
          End Select

          If Not .DisplayHorizontalScrollBar = Me.DisplayHorizontalScrollBar Then .DisplayHorizontalScrollBar = Me.DisplayHorizontalScrollBar
          If Not .DisplayVerticalScrollBar = Me.DisplayVerticalScrollBar Then .DisplayVerticalScrollBar = Me.DisplayVerticalScrollBar
          If Not .DisplayWorkbookTabs = Me.DisplayWorkbookTabs Then .DisplayWorkbookTabs = Me.DisplayWorkbookTabs

        End If
      End With

      ' True when either axis was scaled.
      Return Not (hScale = 1 AndAlso vScale = 1)

    End Function

  End Class

  #End Region

  #Region " Window Layout "

  Friend Class DvWindowLayout

    Friend IsLoaded As Boolean

    Private _Windows As New List(Of DvWindowInfo)
    Friend ReadOnly Property Windows As System.Collections.Generic.IList(Of DvWindowInfo)
      Get
        Return _Windows
      End Get
    End Property

  End Class

  #End Region

End Namespace
