' Creates, shows or hides, and deletes a fixed group of helper worksheets in a workbook, and keeps
' an On/Off SQL debug flag in one of them. Show reads the group's visibility from SaveToDB_Data
' alone. Setting Show applies the value to every listed sheet and to TableViews_Data. Insert adds
' any missing sheets with their headers and then hides the whole group. Remove unhides the sheets
' before deleting them. Every routine that writes cells or deletes sheets saves the Excel event,
' screen-updating or alert settings it changes and puts them back afterward.
Option Strict On
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Galtario.ExcelCore

Namespace SaveToDB
''' <summary>
''' The private constructor blocks instances, so the class is used only through its shared members.
''' </summary>
Friend NotInheritable Class DbSheets
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Insert creates missing sheets in this order, each one after the sheet added before it.
    ''' TableViews_Data is not in this list, so it is only shown or hidden and is never created or
    ''' deleted here.
    ''' </summary>
    Private Shared Sheets As String() = New String() {"SaveToDB_SQLDebug", _
            "SaveToDB_Data", "SaveToDB_LoadedID", "SaveToDB_UpdatedID"}

    ''' <summary>
    ''' The getter returns False when SaveToDB_Data is missing and True only when that sheet is
    ''' xlSheetVisible, so a hidden or very hidden sheet reads as False.
    ''' </summary>
    Friend Shared Property Show(ByVal wb As Workbook) As Boolean
        Get
            If Not ExcelFunctions.SheetExists(wb, "SaveToDB_Data") Then
                Return False
            End If
            Dim ws As Worksheet = CType(wb.Sheets("SaveToDB_Data"), Worksheet)
            If ws.Visible = XlSheetVisibility.xlSheetVisible Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            For Each sheet As String In Sheets
                ShowSheet(wb, sheet, value)
            Next
            ShowSheet(wb, "TableViews_Data", value)
        End Set
    End Property

    ''' <summary>
    ''' A missing sheet is skipped quietly. Hiding uses xlSheetVeryHidden, so the user cannot bring
    ''' the sheet back through Excel's Unhide command.
    ''' </summary>
    Private Shared Sub ShowSheet(ByVal wb As Workbook, ByVal sheetName As String, ByVal show As Boolean)
        If ExcelFunctions.SheetExists(wb, sheetName) Then
            Dim ws As Worksheet = CType(wb.Sheets(sheetName), Worksheet)
            If show Then
                ws.Visible = XlSheetVisibility.xlSheetVisible
            Else
                ws.Visible = XlSheetVisibility.xlSheetVeryHidden
            End If
        End If
    End Sub

    Friend Shared Property SqlDebugEnabled(ByVal wb As Workbook) As Boolean
        Get
            If Not ExcelFunctions.SheetExists(wb, "SaveToDB_SQLDebug") Then
                Return False
            End If
            ' Only the exact text "On" in B1 means enabled. Blank, "Off" or any other value reads
            ' as disabled.
            Return CStr(CType(wb.Worksheets("SaveToDB_SQLDebug"), Worksheet).Range("B1").Value) = "On"
        End Get
        Set(ByVal value As Boolean)
            ' When the debug sheet is missing, the setter does nothing.
            Dim app As Application = wb.Application
            If Not ExcelFunctions.SheetExists(wb, "SaveToDB_SQLDebug") Then
                Exit Property
            End If
            If value Then
                Dim ws As Worksheet = CType(wb.Worksheets("SaveToDB_SQLDebug"), Worksheet)
                ' B1 is written only when its value differs. Events are turned off during the
                ' write so that workbook change handlers do not react to it, and the Finally block
                ' restores them even if the write fails.
                If CType(ws.Range("B1").Value, String) <> "On" Then
                    Dim eventsEnable As Boolean = app.EnableEvents
                    app.EnableEvents = False
                    Try
                        ws.Range("B1").Value = "On"
                    Finally
                        app.EnableEvents = eventsEnable
                    End Try
                End If
                ' Turning debug on shows the debug sheet even while the rest of the group stays
                ' hidden.
                ws.Visible = XlSheetVisibility.xlSheetVisible
            Else
                Dim ws As Worksheet = CType(wb.Worksheets("SaveToDB_SQLDebug"), Worksheet)
                If CType(ws.Range("B1").Value, String) <> "Off" Then
                    Dim eventsEnable As Boolean = app.EnableEvents
                    app.EnableEvents = False
                    Try
                        ws.Range("B1").Value = "Off"
                    Finally
                        app.EnableEvents = eventsEnable
                    End Try
                End If
                ' Turning debug off hides the debug sheet only when SaveToDB_Data is not visible,
                ' which keeps it in step with the rest of the group.
                If CType(wb.Sheets("SaveToDB_Data"), Worksheet).Visible <> _
                        XlSheetVisibility.xlSheetVisible Then
                    ws.Visible = XlSheetVisibility.xlSheetVeryHidden
                End If
            End If
        End Set
    End Property

    Friend Shared Sub Insert(ByVal wb As Workbook)
        Dim app As Application = wb.Application
        Dim activeSheet As Object = wb.ActiveSheet
        Dim screenUpdating As Boolean = app.ScreenUpdating
        app.ScreenUpdatingLogged("DbSheets.Insert", False)
        ' The new sheets go after the workbook's last sheet. lastSheet moves to each new sheet so
        ' the next one is placed after it.
        Dim lastSheet As Object = wb.Sheets(wb.Sheets.Count)
        For Each sheetName As String In Sheets
            If Not ExcelFunctions.SheetExists(wb, sheetName) Then
                Dim ws As Worksheet = CType(wb.Sheets.Add(After:=lastSheet), Worksheet)
                ws.Name = sheetName
                lastSheet = ws
                ' hideRows is the number of header rows to freeze: 1 for the ID sheets and 2 for
                ' the debug sheet, which has a flag row and a column-header row.
                Dim hideRows As Integer = 1
                Dim eventsEnable As Boolean = app.EnableEvents
                app.EnableEvents = False
                Try
                    Select Case sheetName
                        Case "SaveToDB_Data", "SaveToDB_LoadedID", "SaveToDB_UpdatedID"
                            ws.Range("A1").Value = "ID"
                            ws.Range("A1").Font.Bold = True
                            ws.UsedRange.Columns.AutoFit()
                        Case "SaveToDB_SQLDebug"
                            ws.Range("A1:D1").Value = _
                                New String() {Galtario.Core.LocalizationManager.GetString("Use SQL Debug:"), "Off", _
                                   "", Galtario.Core.LocalizationManager.GetString("You can use ""Save to DB"" button to execute commands")}
                            ws.Range("A1:B1").Font.Bold = True
                            With ws.Range("B1").Validation
                                .Delete()
                                ' The list separator comes from the regional settings, so the
                                ' source becomes, for example, "On;Off" where the separator is a
                                ' semicolon.
                                .Add(Type:=XlDVType.xlValidateList, _
                                    AlertStyle:=XlDVAlertStyle.xlValidAlertStop, _
                                    [Operator]:=XlFormatConditionOperator.xlBetween, _
                                    Formula1:="On" & CStr(app.International(XlApplicationInternational.xlListSeparator)) & "Off")
                                .IgnoreBlank = True
                                .InCellDropdown = True
                                .InputTitle = String.Empty
                                .ErrorTitle = String.Empty
                                .InputMessage = String.Empty
                                .ErrorMessage = String.Empty
                                .ShowInput = True
                                .ShowError = True
                            End With

                            ws.Range("A2:E2").Value = New String() {"Sheet", "Server", "Database", "Command", "Executed"}
                            ws.Range("A2:E2").Font.Bold = True
                            ws.UsedRange.Columns.AutoFit()
                            ' The Command column gets a fixed wide width after AutoFit so long SQL
                            ' text has room.
                            CType(ws.Columns(4), Range).ColumnWidth = 99.29
                            hideRows = 2
                    End Select
                    ' Sheets.Add activates the new sheet, so setting the split and freeze on
                    ' ActiveWindow applies to that sheet.
                    app.ActiveWindow.SplitRow = hideRows
                    app.ActiveWindow.FreezePanes = True
                Finally
                    app.EnableEvents = eventsEnable
                End Try
            End If
        Next
        ' The sheet that was active before is restored first. Then the whole group, including
        ' sheets that already existed, is hidden.
        ExcelFunctions.SheetActivate(activeSheet)
        Show(wb) = False
        app.ScreenUpdatingLogged("DbSheets.Insert", screenUpdating)
    End Sub

    Friend Shared Sub Remove(ByVal wb As Workbook)
        Dim app As Application = wb.Application
        Dim screenUpdating As Boolean = app.ScreenUpdating
        app.ScreenUpdatingLogged("DbSheets.Remove", False)
        Dim displayAlerts As Boolean = app.DisplayAlerts
        ' Alerts are turned off so that Excel's delete confirmation does not interrupt the loop.
        ' The saved setting is restored after the loop.
        app.DisplayAlerts = False
        ' All the sheets are made visible before the deletion loop starts.
        Show(wb) = True
        For Each sheetName As String In Sheets
            If ExcelFunctions.SheetExists(wb, sheetName) Then
                Dim ws As Worksheet = CType(wb.Sheets(sheetName), Worksheet)
                ws.Delete()
            End If
        Next
        app.ScreenUpdatingLogged("DbSheets.Remove", screenUpdating)
        app.DisplayAlerts = displayAlerts
    End Sub
End Class
End Namespace
