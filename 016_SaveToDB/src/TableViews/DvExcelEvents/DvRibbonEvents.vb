' Routes clicks and selection changes from the table-views Ribbon to the DvApp, DvOptions,
' localization and help routines. One shared Ribbon reference gives every handler the Excel
' application, the last list object and the Ribbon controls, so Startup must run before any
' handler or SetupDebugHandler. Handlers that change the sheet turn screen updating off, call a
' DvApp method, and turn it back on. Most of them then call DvRibbonUpdate.UpdateRibbon so the
' controls match the new state. Handlers shared by several controls choose their action from the
' sender's control ID.
Imports Galtario.Core
Imports Excel = Microsoft.Office.Interop.Excel

Namespace TableViews.DvExcelEvents
    ''' <summary>
    ''' This class handles all user interactions with the Ribbon.
    ''' </summary>
    ''' <remarks>All functions are shared.</remarks>
    Friend NotInheritable Class DvRibbonEvents

        ''' <summary>
        ''' Set once by Startup and read by every handler; until then it is Nothing, and any handler
        ''' would fail on it.
        ''' </summary>
        Private Shared MyRibbon As RibbonTableViews

        ''' <summary>
        ''' The private constructor keeps the class from being created, so it is used only through
        ''' its shared members.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Registers the procedures for handling events. This procedure should only be called once, when the Ribbon is initialized.
        ''' </summary>
        ''' <param name="ribbon">The Ribbon loading the MyRibbon object.</param>
        Friend Shared Sub Startup(ByVal ribbon As RibbonTableViews)

            'Set reference.
            MyRibbon = ribbon

            ' Handlers are attached by code, so a control wired here needs no Handles clause; a
            ' handler defined below but never wired here never runs.
            With MyRibbon
                ' Adding handlers to events.
                AddHandler .DropDownTableView.SelectionChanged, AddressOf DropDownTableView_SelectionChanged 'this has the same effect as using Handles Combobox.Selection in VB
                AddHandler .ButtonShowAll.Click, AddressOf ButtonShowAll_Click
                AddHandler .ButtonSave.Click, AddressOf ButtonSaveAs_Click 'Groups cannot be saved, so a 'Save' asks the user to pick a name, which is the Save As functionality. The Save button subroutine then passes to Save As when no group is selected.
                AddHandler .ButtonCopyAndInsertRows.Click, AddressOf ButtonCopyAndInsertRows_Click
                AddHandler .ButtonOrganizeTableViews.Click, AddressOf ButtonOrganizeTableViews_Click
                ' The organize button and the dialog button open the same form through one
                ' handler.
                AddHandler .ButtonTableViewsDialog.Click, AddressOf ButtonOrganizeTableViews_Click
                ' The four add-window buttons share one handler, which tells them apart by control
                ' ID.
                AddHandler .ButtonAddWindowRight.Click, AddressOf ButtonAddWindow_Click
                AddHandler .ButtonAddWindowLeft.Click, AddressOf ButtonAddWindow_Click
                AddHandler .ButtonAddWindowTop.Click, AddressOf ButtonAddWindow_Click
                AddHandler .ButtonAddWindowBottom.Click, AddressOf ButtonAddWindow_Click
                AddHandler .ButtonArrangeWindows.Click, AddressOf ButtonArrangeWindows_Click

            End With

        End Sub

        ''' <summary>
        ''' Calls to this method are compiled only in DEBUG builds; in other builds the call sites
        ''' are dropped and the normal organize handler stays attached.
        ''' </summary>
        <System.Diagnostics.Conditional("DEBUG")>
        Friend Shared Sub SetupDebugHandler(ByVal handler As EventHandler(Of Galtario.ExcelRibbon.MyRibbonControlEventArgs))
            'Setup preliminary handlers
            RemoveHandler MyRibbon.ButtonOrganizeTableViews.Click, AddressOf ButtonOrganizeTableViews_Click
            ' The method removes the Startup handler before adding the supplied one, so only the
            ' supplied handler runs for the organize button; it must run after Startup, or there
            ' is nothing to remove and MyRibbon is Nothing.
            AddHandler MyRibbon.ButtonOrganizeTableViews.Click, handler
        End Sub


        ''' <summary>
        ''' Loads a table's view from the registry, with user's last settings for the table, or creates a new view for the user.
        ''' </summary>
        Private Shared Sub DropDownTableView_SelectionChanged(ByVal sender As Object, ByVal e As Galtario.ExcelRibbon.MyRibbonControlEventArgs)

            Dim App As Excel.Application = MyRibbon.Application
            Dim ViewName As String
            Dim ws As Excel.Worksheet
            ws = App.ActiveSheet

            ' The label of the newly selected item is the view name; this runs before the Try, so
            ' a missing selected item is not caught by it.
            ViewName = e.Control.SelectedItem.Label

            Try

                'If the user is selecting a label, then the SelectionChanged runs when the Ribbon updates.
                ApplicationExtensions.ScreenUpdatingLogged(App, "DvRibbonEvents.DropDownTableView_SelectionChanged", False)
                ' The named view is applied to the list object the Ribbon last tracked, not to
                ' whatever table is now active.
                DvApp.LoadView(MyRibbon.LastListObject, ViewName)

            Catch COMExcept As System.Runtime.InteropServices.COMException

                ' A COM failure while loading clears the remembered list object and is not
                ' rethrown; the Ribbon is still refreshed below.
                MyRibbon.LastListObject = Nothing

            Finally

                ' Inside Finally, screen updating comes back whether the load worked or failed.
                ApplicationExtensions.ScreenUpdatingLogged(App, "DvRibbonEvents.DropDownTableView_SelectionChanged", True)

            End Try

            ' The refresh uses the sheet captured before the load, not the sheet active
            ' afterwards.
            DvRibbonUpdate.UpdateRibbon(ws)

        End Sub

        Private Shared Sub ButtonSave_Click(ByVal sender As Object, ByVal e As Galtario.ExcelRibbon.MyRibbonControlEventArgs)

            ' An empty drop-down has no selected item to name the view, so saving falls through to
            ' the Save As prompt.
            If MyRibbon.DropDownTableView.Items.Count = 0 Then
                ButtonSaveAs_Click(sender, e)
            Else

                Dim ViewName As String
                Dim App As Excel.Application

                ViewName = MyRibbon.DropDownTableView.SelectedItem.Label

                ' A blank label, such as the empty item that Show All inserts, also goes to Save
                ' As rather than saving under an empty name.
                If String.IsNullOrEmpty(ViewName) Then
                    ButtonSaveAs_Click(sender, e)
                Else

                    App = MyRibbon.Application

                    Try
                        ApplicationExtensions.ScreenUpdatingLogged(App, "DvRibbonEvents.ButtonSave_Click", False)
                        ' An existing named view is saved again under its current name without a
                        ' prompt, and this path does not refresh the Ribbon.
                        DvApp.SaveView(MyRibbon.LastListObject, ViewName)
                    Finally
                        ApplicationExtensions.ScreenUpdatingLogged(App, "DvRibbonEvents.ButtonSave_Click", True)
                    End Try

                End If
            End If
        End Sub

        Private Shared Sub ButtonSaveAs_Click(ByVal sender As Object, ByVal e As Galtario.ExcelRibbon.MyRibbonControlEventArgs)

            Dim App As Excel.Application = MyRibbon.Application
            Dim ws As Excel.Worksheet
            Dim ViewName As String

            ws = App.ActiveSheet

            ViewName = Nothing
            ' ViewName stays Nothing when nothing is selected and is handed to the Save As form as
            ' it is.
            If MyRibbon.DropDownTableView.SelectedItem IsNot Nothing Then ViewName = MyRibbon.DropDownTableView.SelectedItem.Label

            ' A False result from the form ends the handler before anything is saved or the Ribbon
            ' is refreshed.
            If DvApp.RunSaveAsForm(MyRibbon.LastListObject, ViewName) = False Then Exit Sub

            'If user clicked OK...

            Try
                ApplicationExtensions.ScreenUpdatingLogged(App, "DvRibbonEvents.ButtonSaveAs_Click", False)

                DvApp.SaveView(MyRibbon.LastListObject, ViewName)
            Finally
                ApplicationExtensions.ScreenUpdatingLogged(App, "DvRibbonEvents.ButtonSaveAs_Click", True)
            End Try

            DvRibbonUpdate.UpdateRibbon(ws)

        End Sub

        Private Shared Sub ButtonShowAll_Click(ByVal sender As Object, ByVal e As Galtario.ExcelRibbon.MyRibbonControlEventArgs)

            Dim App As Excel.Application = MyRibbon.Application
            Dim mRange As Excel.Range
            Dim ShowAllDone As Boolean
            Dim ws As Excel.Worksheet
            ws = App.ActiveSheet

            ' The range covers the whole table, headers included, so column positions below are
            ' measured from its first column.
            mRange = MyRibbon.LastListObject.Range

            ApplicationExtensions.ScreenUpdatingLogged(App, "DvRibbonEvents.ButtonShowAll_Click", False)

            For Each objCol As Excel.Range In mRange.Columns
                If objCol.Hidden Then
                    ' Hidden columns right of the table's first column are always shown again. The
                    ' first column stays hidden only when the table's top-left cell starts with an
                    ' underscore: a hidden first column headed "_Key" stays hidden, while one
                    ' headed "Key" is shown.
                    If objCol.Column > mRange.Column Then
                        objCol.Hidden = False
                    ElseIf Left(mRange.Cells(1, 1).Value, 1) = "_" Then
                        ' Leave the column hidden.
                    Else
                        objCol.Hidden = False
                    End If
                End If
            Next

            ' The worksheet-level filter is cleared first; ShowAllDone stays False when Excel
            ' raises a COM error here, and then the table's own AutoFilter is tried.
            Try
                'HACK - One user got an error at the ShowAllData line, claiming no column was hidden when trying to Show All. Catching the error for that specific condition.
                ws.ShowAllData()
                ShowAllDone = True
            Catch COMExcept As System.Runtime.InteropServices.COMException

                'do nothing.

            End Try

            ' VB's And evaluates both sides, but the ListObject check only reads a property, so
            ' nothing is triggered by it.
            If Not ShowAllDone And mRange.ListObject IsNot Nothing Then

                ' COM errors from the table's AutoFilter are swallowed too, so Show All goes on to
                ' reset the drop-down even if no filter could be cleared.
                Try
                    'ListObject.AutoFilter cannot be compared to Nothing. It gives an error.
                    If mRange.ListObject.AutoFilter IsNot Nothing Then mRange.ListObject.AutoFilter.ShowAllData()
                Catch COMExcept As System.Runtime.InteropServices.COMException
                    'do nothing.
                End Try

            End If

            ' When the first item has a label, a blank item is inserted at index 0 and the old
            ' first item, now at index 1, is removed. For example ["Sales","Q1"] becomes
            ' ["","Q1"]. Invalidate then makes the Ribbon redraw the list.
            With MyRibbon
                If .DropDownTableView.Items.Count > 0 Then
                    If Not String.IsNullOrEmpty(.DropDownTableView.Items(0).Label) Then
                        .DropDownTableView.Items.Insert(0, New Galtario.ExcelRibbon.MyRibbonItem())
                        .DropDownTableView.Items.RemoveAt(1)
                        .Invalidate()
                    End If
                End If
            End With

            ' An empty last-view name is stored for the table, in line with the blank first item.
            DvApp.SetLastView(MyRibbon.LastListObject, "")

            ApplicationExtensions.ScreenUpdatingLogged(App, "DvRibbonEvents.ButtonShowAll_Click", True)

            DvRibbonUpdate.UpdateRibbon(ws)

        End Sub


        Private Shared Sub ButtonCopyAndInsertRows_Click(sender As Object, e As Galtario.ExcelRibbon.MyRibbonControlEventArgs)
            Dim App As Excel.Application = MyRibbon.Application
            ' The current Excel selection, whatever its type, is handed on as it is.
            DvApp.CopyAndInsertRows(App.Selection)
        End Sub

        Friend Shared Sub ButtonAddWindow_Click(ByVal sender As Object, ByVal e As Galtario.ExcelRibbon.MyRibbonControlEventArgs)

            Dim app As Excel.Application
            app = MyRibbon.Application

            ' DirectCast throws if the sender is not a Ribbon control; an unknown ID leaves
            ' without adding a window or refreshing.
            Select Case DirectCast(sender, Galtario.ExcelRibbon.MyRibbonControl).ID
                Case "ButtonAddWindowRight"
                    DvApp.AddWindow(app, WindowSide.Right)
                Case "ButtonAddWindowLeft"
                    DvApp.AddWindow(app, WindowSide.Left)
                Case "ButtonAddWindowTop"
                    DvApp.AddWindow(app, WindowSide.Top)
                Case "ButtonAddWindowBottom"
                    DvApp.AddWindow(app, WindowSide.Bottom)
                Case Else
                    Exit Sub
            End Select

            ' This overload is called without a worksheet, unlike the view handlers that pass the
            ' active sheet.
            DvRibbonUpdate.UpdateRibbon()

        End Sub

        Friend Shared Sub ButtonArrangeWindows_Click(ByVal sender As Object, ByVal e As Galtario.ExcelRibbon.MyRibbonControlEventArgs)

            Dim app As Excel.Application
            app = MyRibbon.Application

            DvApp.ArrangeWindows(app)

            DvRibbonUpdate.UpdateRibbon()

        End Sub

#Region "CheckBoxes"
        ''' <summary>
        ''' Each checkbox stores its pressed state in the matching DvOptions property; the three
        ''' group checkboxes also show or hide their Ribbon group at once, without waiting for the
        ''' refresh.
        ''' </summary>
        Friend Shared Sub CheckBoxOption_Click(ByVal sender As Object, ByVal e As Galtario.ExcelRibbon.MyRibbonControlEventArgs)

            Dim IsPressed As Boolean

            With DirectCast(sender, Galtario.ExcelRibbon.MyRibbonControl)

                IsPressed = .Pressed

                Select Case .ID
                    Case "CheckBoxShowTableViewsAtDataTab"
                        DvOptions.ShowGroupAtDataTab = IsPressed
                        MyRibbon.GroupData.Visible = IsPressed
                    Case "CheckBoxShowTableViewsAtViewTab"
                        DvOptions.ShowGroupAtViewTab = IsPressed
                        MyRibbon.GroupView.Visible = IsPressed
                    Case "CheckBoxShowTableViewsAtDesignTab"
                        DvOptions.ShowGroupAtDesignTab = IsPressed
                        MyRibbon.GroupDesign.Visible = IsPressed
                    Case "CheckBoxShowTableViewsUrlMenu"
                        DvOptions.ShowUrlMenu = IsPressed
                    Case "CheckBoxShowTableViewsContextMenu"
                        DvOptions.ShowContextMenu = IsPressed
                    Case "CheckBoxAutoActivateTableRelatedWindows"
                        DvOptions.AutoActivateTableRelatedWindows = IsPressed
                    Case "CheckBoxAutoArrangeWindows"
                        DvOptions.AutoArrangeWindows = IsPressed
                    Case "CheckBoxAutoHideTaskbarMdiWindows"
                        DvOptions.AutoHideTaskbarMdiWindows = IsPressed
                        Dim App As Excel.Application
                        App = MyRibbon.Application
                        ' The child windows are shown or hidden after the new option value has
                        ' been stored.
                        DvWindowTaskBar.ShowHideChildWindows(App)
                    Case "CheckBoxDoubleClickCalendar"
                        DvOptions.ShowDoubleClickCalendar = IsPressed
                    Case "CheckBoxAutoFilterRow"
                        DvOptions.AutoFilterRow = IsPressed
                    Case "CheckBoxAutoOpenLastFile"
                        DvOptions.AutoOpenLastFile = IsPressed
                    Case Else
                        ' An unknown checkbox ID leaves before the Ribbon refresh.
                        Exit Sub
                End Select

            End With

            DvRibbonUpdate.UpdateRibbon()

        End Sub
#End Region

        Friend Shared Sub ButtonOrganizeTableViews_Click(ByVal sender As Object, ByVal e As Galtario.ExcelRibbon.MyRibbonControlEventArgs)
            Dim App As Excel.Application
            App = MyRibbon.Application

            ' The form gets the last tracked list object, and the Ribbon is refreshed after the
            ' form returns.
            DvApp.RunFormTableViews(App, MyRibbon.LastListObject)

            DvRibbonUpdate.UpdateRibbon()
        End Sub

#Region "Menu Gallery Items - Menu Item"

        Private Shared Sub MenuLanguages_Click(ByVal sender As Object, ByVal e As Galtario.ExcelRibbon.MyRibbonControlEventArgs)

            Dim ItemIndex As Integer
            ' The menu's selected index is used directly as an index into the culture list, so the
            ' menu items must be in the same order as that list.
            ItemIndex = DirectCast(sender, Galtario.ExcelRibbon.MyRibbonControl).SelectedItemIndex

            Dim AppPrefix As String = "TableViews-"

            ' The new culture's strings are loaded only when the chosen culture differs from the
            ' current one; picking the current language does nothing.
            If LocalizationManager.CultureInfo.Name <> LocalizationManager.AvailableInterfaceCultures(AppPrefix)(ItemIndex).Name Then

                LocalizationManager.Load(AppPrefix, LocalizationManager.AvailableInterfaceCultures(AppPrefix)(ItemIndex))

                'Also resave the helpfile access info:
                MyRibbon.AddInCultureInfo = LocalizationManager.CultureInfo
                ' CodeBase is a URI, so it is turned into a local path first. The help folder is
                ' "Help" beside the assembly, and the help file name is the assembly's file name
                ' without its extension.
                Dim Loc As New System.Uri(Reflection.Assembly.GetExecutingAssembly.CodeBase)
                AppHelp.Load(System.IO.Path.GetDirectoryName(Loc.LocalPath) & "\Help", System.IO.Path.GetFileNameWithoutExtension(Loc.LocalPath), MyRibbon.AddInCultureInfo)

                'Save culture setting
                DvRegistry.DisplayLanguage = LocalizationManager.CultureInfo.Name

            End If

        End Sub

#End Region

#Region "Ribbon Controls - Button"

        Private Shared Sub ButtonHelp_Click(sender As Object, e As Galtario.ExcelRibbon.MyRibbonControlEventArgs)
            ' Opens help at a fixed topic ID with no owner window.
            AppHelp.ShowHelp(Nothing, System.Windows.Forms.HelpNavigator.TopicId, "1101")
        End Sub

#Region "Buttons that Run a Form"
        Private Shared Sub ButtonRunForm_Click(ByVal sender As Object, ByVal e As Galtario.ExcelRibbon.MyRibbonControlEventArgs)

            Dim MyControl As Galtario.ExcelRibbon.MyRibbonControl = DirectCast(sender, Galtario.ExcelRibbon.MyRibbonControl)

            Select Case MyControl.ID
                Case "ButtonTableViewsRateProduct"
                    ' A False result only leaves the handler early; since nothing follows the
                    ' Select, both outcomes end the same way.
                    If DvApp.RunFormRate() = False Then Exit Sub
                Case "ButtonTableViewsRecommend"
                    If DvApp.RunFormRecommend() = False Then Exit Sub
                Case "ButtonTableViewsAbout"
                    If DvApp.RunFormAbout() = False Then Exit Sub
                Case Else
                    ' An unknown control ID shows a localized warning that names the ID, and no
                    ' form is opened.
                    MsgBox(LocalizationManager.GetString("Unknown Control ID: {0}", MyControl.ID), MsgBoxStyle.Exclamation, "TableViews ButtonRunForm_Click") 'DEBUG
            End Select

        End Sub
#End Region

#Region "Buttons that Run a Web Page"
        Private Shared Sub ButtonRunPage_Click(ByVal sender As Object, ByVal e As Galtario.ExcelRibbon.MyRibbonControlEventArgs)

            Dim MyControl As Galtario.ExcelRibbon.MyRibbonControl = DirectCast(sender, Galtario.ExcelRibbon.MyRibbonControl)
            Dim strID As String

            ' Each control ID maps to a page key for RunWebpage; an unknown ID shows a warning and
            ' returns before any page is opened.
            Select Case MyControl.ID
                Case "ButtonTableViewsOnlineHelp"
                    strID = "tableviews_help"
                Case "ButtonTableViewsSupport"
                    strID = "tableviews_support"
                Case "ButtonTableViewsVisitWebsite"
                    strID = "tableviews"
                Case "ButtonTableViewsRateAtPinpoint"
                    strID = "tableviews_pinpoint"
                Case "ButtonTableViewsCheckUpdates"
                    strID = "tableviews_updates"
                Case Else
                    MsgBox(LocalizationManager.GetString("Unknown Control ID: {0}", MyControl.ID), MsgBoxStyle.Exclamation, "TableViews ButtonRunPage_Click") 'DEBUG
                    Exit Sub
            End Select

            DvApp.RunWebpage(strID)

        End Sub
#End Region

#End Region


    End Class

End Namespace
