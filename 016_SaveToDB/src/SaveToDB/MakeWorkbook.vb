' Builds a new Excel configuration workbook in which each requested database object gets its own
' worksheet holding a connected table. The workbook starts from a template chosen by the data
' culture. Each sheet list entry is then checked, its object metadata loaded, and a formatted
' sheet with named header cells and a list object added. The original last sheet is reactivated at
' the end unless loading aborts early.
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Reflection
Imports System.Globalization
Imports Galtario.Core
Imports Galtario.Data
Imports Galtario.ExcelCore
Imports Galtario.ExcelEvents
Imports Galtario.ConnectionWizard
Imports SaveToDB.Forms

Namespace SaveToDB
Public NotInheritable Class MakeWorkbook
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Looks in the Resources folder next to the assembly, first for a language-specific template
    ''' and then for the plain one. For example, TwoLetterISOLanguageName "de" tries
    ''' SaveToDB_Configuration_de.xlsx, then SaveToDB_Configuration.xlsx. Returns Nothing if neither
    ''' exists.
    ''' </summary>
    Private Shared Function GetWorkbookTemplateFileName(dataCultureInfo As CultureInfo) As String
        ' CodeBase is a URI, so LocalPath is needed to get a file system path.
        Dim uri As New Uri(Assembly.GetExecutingAssembly.CodeBase)
        Dim fileName As String
        For Each suffix As String In New String() {"_" & dataCultureInfo.TwoLetterISOLanguageName, ""}
            fileName = System.IO.Path.GetDirectoryName(uri.LocalPath) & "\Resources\" _
                        & "SaveToDB_Configuration" & suffix & ".xlsx"
            If IO.File.Exists(fileName) Then
                Return fileName
            End If
        Next
        Return Nothing
    End Function

    Friend Shared Sub CreateConfigurationWorkbook(app As Excel.Application, connection As DbObjectConnection, _
                                                  sheetList As System.Collections.Generic.IList(Of DbSheetConfig), dataCultureInfo As CultureInfo)

        Dim sSheet As Excel.Worksheet
        Dim xlWSLast As Excel.Worksheet
        Dim dbWB As DbWorkbook

        ' Declared as Object because Workbooks.Add accepts either a template file name or an
        ' XlWBATemplate value.
        Dim xlWBTemplate As Object = GetWorkbookTemplateFileName(dataCultureInfo)
        If String.IsNullOrEmpty(xlWBTemplate) Then
            ' With no template file, a blank single-worksheet workbook is created instead.
            xlWBTemplate = Excel.XlWBATemplate.xlWBATWorksheet
        End If
        Dim xlWBNew As Excel.Workbook = app.Workbooks.Add(xlWBTemplate)
        xlWBNew.Activate()
        ' The template's last sheet is kept so the first new sheet goes after it and it can be
        ' reactivated when done.
        xlWSLast = xlWBNew.Worksheets(xlWBNew.Worksheets.Count)
        sSheet = xlWSLast
        If AddInEnabled(xlWBNew) = False Then
            DbSheets.Insert(xlWBNew)
            DbSheets.Show(xlWBNew) = False
        End If
        ExcelFunctions.SheetActivate(sSheet)
        dbWB = DbApplication.GetDbWorkbook(xlWBNew)
        dbWB.DataCultureInfo = dataCultureInfo

        Dim w As Excel.Window = app.ActiveWindow
        For Each aSheetInfo As DbSheetConfig In sheetList
            ' Entries whose sheet name already exists are skipped, so a duplicate name yields only
            ' one sheet.
            If Not WorksheetExists(xlWBNew, aSheetInfo.SheetName) Then
                If aSheetInfo.Found = True Then
                    ' Entries without a query type have nothing to load and are skipped.
                    If String.IsNullOrEmpty(aSheetInfo.QueryType) Then
                        Continue For
                    End If
                    Dim objectInfo As New DbConnectedObjectInfo(dbWB)
                    objectInfo.Connection.ExcelConnectionString = connection.ExcelConnectionString
                    objectInfo.QueryObject = aSheetInfo.QueryObject
                    objectInfo.ObjectType.TypeName = aSheetInfo.QueryType
                    objectInfo.QueryList = aSheetInfo.QueryList
                    objectInfo.QueryLocked = aSheetInfo.QueryLocked
                    ' On failure, connection-level errors skip only this entry. Any other status
                    ' ends the whole method, keeping sheets already added and leaving the final
                    ' sheet activation undone.
                    If DbLoader.LoadObjectInformation(objectInfo) Then
                    Else
                        DbLoader.ShowLastMessage()
                        If DbLoader.LastStatus = DbExecuteStatus.ServerNotFound OrElse DbLoader.LastStatus = DbExecuteStatus.DatabaseNotFound OrElse DbLoader.LastStatus = DbExecuteStatus.LoginNotFound Then
                            Continue For
                        End If
                        Return
                    End If
                    ' Chaining each Add after the previous sheet keeps the sheets in sheetList
                    ' order.
                    sSheet = xlWBNew.Worksheets.Add(After:=sSheet)
                    sSheet.Name = aSheetInfo.SheetName
                    CheckSheet(sSheet)
                    ' The names point at C2 and C4, which are merged through column N below as
                    ' comment and description areas.
                    sSheet.Names.Add(Name:="SaveToDB_Comment", RefersTo:=sSheet("C2"))
                    sSheet.Names.Add(Name:="SaveToDB_Desc", RefersTo:=sSheet("C4"))
                    sSheet.Columns(1).ColumnWidth = 1.86
                    With sSheet("C2:N2")
                        .MergeCells = True
                    End With
                    With sSheet("C4").Font
                        .Size = 12
                        .Bold = True
                    End With
                    With sSheet("C4:N4")
                        .MergeCells = True
                    End With
                    w.DisplayGridlines = False
                    ' LANGUAGE_NAME is preset to the data culture's language, and the schema
                    ' fields are cleared unless the server type is Text. A failed LoadValues stops
                    ' presetting the remaining fields.
                    For Each commandRibbonName As String In New String() _
                    {"LANGUAGE_NAME", "TABLE_SCHEMA", "SPECIFIC_SCHEMA"}
                        Dim field As DbFieldInfo = objectInfo.GetFieldByName(commandRibbonName)
                        If field Is Nothing Then
                            Continue For
                        End If
                        If String.Equals(field.Name, "LANGUAGE_NAME", StringComparison.OrdinalIgnoreCase) Then
                            field.IsOnRibbon = True
                            objectInfo.CommandRibbonValue(field.Name) = dataCultureInfo.TwoLetterISOLanguageName
                        Else
                            If connection.Provider.Server.ServerType = DbServerType.Text Then
                                Continue For
                            End If
                            field.IsOnRibbon = True
                            objectInfo.CommandRibbonValue(field.Name) = Nothing
                        End If
                        If DbLoader.LoadValues(objectInfo, False) = False Then
                            Exit For
                        End If
                    Next
                    ' The table is placed at B6, below the comment and description rows.
                    DbDataTable.InsertListObject(sSheet, "B6", objectInfo)
                    'This fixes the width of C2 if it is 0 (or less than 0.08)
                    With sSheet("C2")
                        If .ColumnWidth < 0.08 OrElse .EntireColumn.Hidden Then
                            sSheet("C2").ColumnWidth = 0.08
                        End If
                    End With

                    'Reload query list if there is a master query list
                    If Not objectInfo.QueryLocked Then
                        ' An unlocked query list is reloaded through the sheet's active list
                        ' object, if one is found.
                        Dim lo As DbListObject = DbListObjects.GetActiveDbListObject(sSheet)
                        If lo IsNot Nothing Then
                            DbQueryList.ReloadQueryList(lo.Workbook, lo.Connection, lo.QueryList)
                        End If
                    End If
                End If
            End If
        Next
        ' Returns the user to the template's last sheet after all new sheets are added.
        ExcelFunctions.SheetActivate(xlWSLast)

    End Sub

End Class
End Namespace
