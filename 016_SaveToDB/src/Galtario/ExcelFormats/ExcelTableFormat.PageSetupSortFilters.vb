' Saves a table's page setup, sort fields, totals row and AutoFilter state as named values, and
' applies such values back to a table. The save routines write through AddSaveValue and the
' SaveObjectProperty helpers. The load routines read with GetProperty, using keys that start with
' an underscore, such as "_PageSetup.Zoom" or "<header>_TotalsCalculation". Sort, totals and
' filter values are keyed by column header text, not by position, so the headers list maps table
' columns to names in both directions. The filter helpers switch numeric criteria between the
' current culture's decimal separator and ".".
Imports Microsoft.Office.Interop

Namespace Galtario.ExcelFormats
Partial Friend NotInheritable Class ExcelTableFormat
#Region " Page Setup "

    ''' <summary>
    ''' Builds a dictionary of values from defaultPageSetup and passes it to both
    ''' SaveObjectProperties calls. The Orientation and Zoom entries are removed, so those two keys
    ''' never appear in it.
    ''' </summary>
    Private Shared Sub SavePageSetupProperties(pageSetup As Excel.PageSetup, defaultPageSetup As Excel.PageSetup)
        Dim savedValues As New System.Collections.Generic.Dictionary(Of String, Object)
        LoadObjectPropertiesDefault(defaultPageSetup, PageSetupManualProperties, "PageSetup.", savedValues)
        LoadObjectPropertiesDefault(defaultPageSetup, PageSetupProperties, "PageSetup.", savedValues)
        savedValues.Remove("PageSetup.Orientation")
        savedValues.Remove("PageSetup.Zoom")
        With pageSetup
            ' A positive Zoom means a numeric zoom is in effect. The FitToPages entries are then
            ' set to this page setup's own current values; when Zoom is not positive, both entries
            ' are dropped instead.
            If .Zoom > 0 Then
                savedValues("PageSetup.FitToPagesWide") = .FitToPagesWide
                savedValues("PageSetup.FitToPagesTall") = .FitToPagesTall
            Else
                savedValues.Remove("PageSetup.FitToPagesWide")
                savedValues.Remove("PageSetup.FitToPagesTall")
            End If
        End With

        SaveObjectProperties(pageSetup, PageSetupManualProperties, "", "PageSetup.", savedValues)
        SaveObjectProperties(pageSetup, PageSetupProperties, "", "PageSetup.", savedValues)

        Dim prop As String
        ' Header and footer text of the even-page and first-page layouts is read by property name
        ' through CallByName. It is stored under keys such as "PageSetup.EvenPage.<header/footer
        ' name>.".
        For Each pageName As String In {"EvenPage", "FirstPage"}
            prop = pageName

            Dim page As Excel.Page = CallByName(pageSetup, prop, CallType.Get)

            If page IsNot Nothing Then
                For Each headerfooter As String In HeaderFooterProperties
                    prop = headerfooter

                    Dim hf As Excel.HeaderFooter = CallByName(page, prop, CallType.Get)
                    If hf IsNot Nothing Then
                        ' Passes Nothing as the dictionary, so each Text is handed to the helper
                        ' with no dictionary of values.
                        SaveObjectProperty(hf, "Text", "", "PageSetup." + pageName + "." + prop + ".", Nothing)
                    End If
                Next
            End If
        Next
    End Sub

    Private Shared Sub LoadPageSetupProperties(lo As Excel.ListObject)
        Dim application As Excel.Application = lo.Application
        Dim defaultValues As New System.Collections.Generic.Dictionary(Of String, Object)
        ' When no saved orientation exists, portrait is the value passed to LoadObjectProperties.
        defaultValues("Orientation") = Excel.XlPageOrientation.xlPortrait

        Dim prevPrintCommunication As Boolean = True
        ' PrintCommunication is switched off while many page setup properties are written. The
        ' Finally block restores the previous setting even when a step throws.
        If application.Version > "12.0" Then
            prevPrintCommunication = application.PrintCommunication
            application.PrintCommunication = False
        End If
        Try
            Dim pageSetup As Excel.PageSetup = lo.Parent.PageSetup
            LoadObjectProperties(pageSetup, PageSetupProperties, "", "_PageSetup.", defaultValues)
            Dim zoom = GetProperty("_PageSetup.Zoom")
            ' With no saved zoom but at least one saved FitToPages value, Zoom is set to False so
            ' the page count takes effect. A missing dimension is written as 0.
            If zoom Is Nothing Then
                If GetProperty("_PageSetup.FitToPagesWide") IsNot Nothing Or GetProperty("_PageSetup.FitToPagesTall") IsNot Nothing Then
                    pageSetup.Zoom = False
                    pageSetup.FitToPagesWide = GetProperty("_PageSetup.FitToPagesWide", 0)
                    pageSetup.FitToPagesTall = GetProperty("_PageSetup.FitToPagesTall", 0)
                End If
            End If


            Dim prop As String
            For Each pageName As String In {"EvenPage", "FirstPage"}
                prop = pageName

                Dim page As Excel.Page = CallByName(pageSetup, prop, CallType.Get)

                If page IsNot Nothing Then
                    For Each headerfooter As String In HeaderFooterProperties
                        ' Mirrors the save side's key shape, with a leading underscore, for
                        ' example "_PageSetup.FirstPage.<header/footer name>.Text". Only pages
                        ' that exist and texts that were saved are written.
                        Dim value As Object = GetProperty("_PageSetup." + pageName + "." + headerfooter + ".Text")
                        If value IsNot Nothing Then
                            SetObjectProperty(page, headerfooter + ".Text", value)
                        End If
                    Next
                End If
            Next
        Finally
            If application.Version > "12.0" Then
                application.PrintCommunication = prevPrintCommunication
            End If
        End Try
    End Sub

#End Region

#Region " Sort "

    ''' <summary>
    ''' Numbers the sort fields from 1 in their current order, so the loader can read them back in
    ''' the same order.
    ''' </summary>
    Private Shared Sub SaveSortProperties(ByVal lo As Excel.ListObject, ByVal headers As System.Collections.Generic.IList(Of String))
        Dim firstColumn As Integer = lo.Range.Column
        Dim i As Integer = 0
        For Each sortCol As Excel.SortField In lo.Sort.SortFields
            i += 1
            With sortCol
                ' Converts the key's absolute column into a zero-based header index. For example,
                ' a table starting in column C (3) with the key in column E (5) gives headers(2).
                AddSaveValue("SortFields(" & i & ")", "KeyfieldName", headers(.Key.Column - firstColumn))
                AddSaveValue("SortFields(" & i & ")", "SortOn", .SortOn)
                AddSaveValue("SortFields(" & i & ")", "Order", .Order)
                AddSaveValue("SortFields(" & i & ")", "DataOption", .DataOption)
            End With

        Next
    End Sub

    Private Shared Sub LoadSortProperties(ByVal lo As Excel.ListObject, ByVal headers As System.Collections.Generic.IList(Of String), ByVal sheetSelected As Boolean)
        ' Errors are skipped and execution goes on to the next statement. A failing field or
        ' activation does not stop the rest of the sort from loading.
        On Error Resume Next
        Dim fprop As String
        With lo.Sort
            ' Existing sort fields are always cleared first. A table with no saved sort keeps no
            ' sort fields, although Apply is not called in that case.
            .SortFields.Clear()
            Dim i As Integer = 1
            fprop = "SortFields(" & i & ")"
            Dim fieldName = GetProperty(fprop & "_KeyfieldName")

            ' Reads SortFields(1), SortFields(2) and so on until a KeyfieldName is missing. A gap
            ' in the numbering ends the list.
            While Not IsNothing(fieldName)
                Dim c As Excel.Range = Nothing
                ' IndexOf returns -1 for a header no longer in the table, which gives fieldID 0.
                ' That field is skipped, but the numbering still advances.
                Dim fieldID = headers.IndexOf(fieldName) + 1
                If fieldID > 0 Then
                    c = lo.ListColumns(fieldID).DataBodyRange
                End If
                If c IsNot Nothing Then
                    .SortFields.Add(c, GetProperty(fprop + "_SortOn"), GetProperty(fprop + "_Order"))
                End If
                i += 1
                fprop = "SortFields(" & i & ")"
                fieldName = GetProperty(fprop & "_KeyfieldName")
            End While
            ' i > 1 means at least one saved entry was found, even if none of its columns still
            ' exist.
            If i > 1 Then
                Dim prvSheet As Object = Nothing
                Dim application As Excel.Application = Nothing
                ' When the table's sheet is not already active, it is activated with events
                ' disabled. Sheet activation handlers therefore do not run, and the previous sheet
                ' is reactivated after Apply.
                If Not sheetSelected Then
                    application = lo.Application
                    prvSheet = application.ActiveSheet
                    Dim sheet As Excel.Worksheet = lo.Parent
                    If sheet.Name = prvSheet.Name Then
                        sheetSelected = True
                    Else
                        application.EnableEvents = False
                        CType(lo.Parent, Excel.Worksheet).Activate()
                        application.EnableEvents = True
                    End If
                End If
                ' Shows all rows before sorting. The sort options are then fixed: header row
                ' present, case-insensitive, by columns, PinYin method.
                lo.AutoFilter.ShowAllData()
                .Header = Excel.XlYesNoGuess.xlYes
                .MatchCase = False
                .Orientation = Excel.XlSortOrientation.xlSortColumns
                .SortMethod = Excel.XlSortMethod.xlPinYin
                .Apply()
                If Not sheetSelected Then
                    application.EnableEvents = False
                    prvSheet.Activate()
                    application.EnableEvents = True
                End If
            End If
        End With
    End Sub

#End Region

#Region " List Total "

    Private Shared Sub SaveListTotals(ByVal lo As Excel.ListObject, ByVal headers As System.Collections.Generic.IList(Of String))
        With lo
            ' ShowTotals is always saved. Per-column calculations are saved only when the totals
            ' row is shown, and only for columns whose calculation is not None.
            AddSaveValue("", "ShowTotals", .ShowTotals)
            If .ShowTotals Then
                Dim c As Excel.XlTotalsCalculation
                For i As Integer = 0 To headers.Count - 1
                    c = .ListColumns(i + 1).TotalsCalculation
                    If c <> Excel.XlTotalsCalculation.xlTotalsCalculationNone Then
                        AddSaveValue(headers(i), "TotalsCalculation", c)
                    End If
                Next
            End If
        End With
    End Sub


    Private Shared Sub LoadListTotals(ByVal lo As Excel.ListObject, ByVal headers As System.Collections.Generic.IList(Of String))
        Dim showTotals = GetProperty("_ShowTotals")
        ' Three cases. No saved value leaves the table as it is. True turns the totals row on and
        ' restores calculations. False turns the totals row off.
        If showTotals Is Nothing Then
            'default
        ElseIf CBool(showTotals) Then
            With lo
                .ShowTotals = True
                For i As Integer = 0 To headers.Count - 1
                    Dim c = GetProperty(headers(i) & "_TotalsCalculation")
                    ' Only saved values from 0 through 8 are applied; any other number is ignored.
                    If (Not IsNothing(c) AndAlso (c >= 0 And c < 9)) Then
                        .ListColumns(i + 1).TotalsCalculation = CInt(c)
                    End If
                Next
            End With
        Else
            If lo.ShowTotals Then
                lo.ShowTotals = False
            End If
        End If
    End Sub

#End Region

#Region " Filter "

    ''' <summary>
    ''' Produces the distinct cell values of the range as one comma-separated string, formatted
    ''' culture-invariantly. Dates use MM/dd/yyyy and empty cells become empty strings. For example,
    ''' cells 1.5, "a", 1.5 build ",1.5,a", which is returned as "1.5,a".
    ''' </summary>
    Private Shared Function GetFilteredValues(ByVal r As Excel.Range) As String
        Dim result As String = String.Empty
        For Each cell As Excel.Range In r
            Dim value As Object = cell.Value
            If value Is Nothing Then value = String.Empty
            Select Case value.GetType.ToString
                Case "System.Double"
                    value = CDbl(value).ToString(System.Globalization.CultureInfo.InvariantCulture)
                Case "System.String"
                Case "System.DateTime"
                    value = CDate(value).ToString("MM\/dd\/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                Case "System.Boolean"
                    value = CBool(value).ToString(System.Globalization.CultureInfo.InvariantCulture)
            End Select
            ' Wrapping both the result and the candidate in commas makes the search match whole
            ' items only, so "1" is not taken as a duplicate of "12".
            If InStr(1, result & ",", "," & value & ",") = 0 Then
                result = result + "," + value
            End If
        Next
        Return Mid(result, 2)
    End Function

    ''' <summary>
    ''' Turns a comma-separated list into a flat array of (xlDay, value) pairs with single quotes
    ''' removed. For example, "a,b" becomes {xlDay, "a", xlDay, "b"}.
    ''' </summary>
    Friend Shared Function GetFilteredDateArray(ByVal filter As String) As Object
        Dim arr() As String = Split(filter, ",")
        If arr.Length < 1 Then
            Return Nothing
        End If
        Dim result(UBound(arr) * 2 + 1) As Object
        For i As Integer = 0 To UBound(arr)
            result(i * 2) = CInt(Excel.XlFilterDateGroupItem.xlDay)
            result(i * 2 + 1) = arr(i).Replace("'", "")
        Next
        Return result
    End Function

    Friend Shared Function GetFilteredDateArray(ByVal filters As Generic.IList(Of String)) As Object
        If filters Is Nothing OrElse filters.Count = 0 Then
            Return Nothing
        End If
        ' Same pair layout as the string overload: 2 × Count slots, with Nothing returned for a
        ' null or empty list.
        Dim result(filters.Count * 2 - 1) As Object
        For i As Integer = 0 To filters.Count - 1
            result(i * 2) = CInt(Excel.XlFilterDateGroupItem.xlDay)
            result(i * 2 + 1) = filters(i).Replace("'", "")
        Next
        Return result
    End Function

    ''' <summary>
    ''' Normalises a numeric comparison criterion to "." as the decimal separator when the current
    ''' culture uses another separator. For example, "&gt;1,5" becomes "&gt;1.5". Criteria
    ''' containing "*" wildcards or no comparison sign are returned unchanged.
    ''' </summary>
    Private Shared Function GetInvariantFilter(ByVal filter As Object) As Object
        If TypeOf filter Is String Then
            If System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator <> "." Then
                If CStr(filter).IndexOf("*"c) < 0 AndAlso CStr(filter).IndexOfAny({"<"c, ">"c, "="c}) >= 0 Then 'И числовой фильтр
                    Return CStr(filter).Replace(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, ".")
                End If
            End If
        End If
        Return filter
    End Function

    ''' <summary>
    ''' Goes the other way from GetInvariantFilter. Criteria with "&lt;" or "&gt;" stay as they are.
    ''' A wildcard-free criterion with only "=" gets "." replaced by the culture's separator, so
    ''' "=1.5" becomes "=1,5".
    ''' </summary>
    Private Shared Function GetExcelFilter(ByVal filter As Object) As Object
        If TypeOf filter Is String Then
            If System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator <> "." Then
                If CStr(filter).IndexOf("*"c) < 0 AndAlso CStr(filter).IndexOfAny({"<"c, ">"c}) >= 0 Then 'И числовой больше/меньше фильтр
                    Return filter
                End If
                If CStr(filter).IndexOf("*"c) < 0 AndAlso CStr(filter).IndexOfAny({"="c}) >= 0 Then 'Числовой одно значение
                    Return CStr(filter).Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                End If
            End If
        End If
        Return filter
    End Function


    Private Shared Sub SaveAutoFilters(ByVal lo As Excel.ListObject, ByVal headers As System.Collections.Generic.IList(Of String))
        ' Errors are skipped, so a column whose filter cannot be read does not stop the other
        ' columns from being saved. A table with no data rows saves nothing.
        On Error Resume Next
        Dim r As Excel.Range = lo.DataBodyRange
        If r Is Nothing Then
            Exit Sub
        End If
        Dim application As Excel.Application = lo.Application

        Dim filter As Excel.AutoFilter
        filter = lo.AutoFilter
        Dim fieldID As Integer
        Dim r1 As Excel.Range
        Dim co As String
        For i As Integer = 0 To headers.Count - 1
            fieldID = i + 1
            With filter.Filters(fieldID)
                If .On Then
                    co = headers(i)
                    Select Case .Operator
                        Case Excel.XlAutoFilterOperator.xlFilterValues
                            ' Value filters are saved as the distinct values of the visible cells,
                            ' so rows hidden by other columns' filters are left out too. If the
                            ' first visible cell is a date, the list goes to Criteria2 instead of
                            ' Criteria1.
                            r1 = r.Columns(fieldID)
                            Dim r2 = r1.SpecialCells(Excel.XlCellType.xlCellTypeVisible)
                            If IsDate(r2.Cells(1, 1).Value) Then
                                AddSaveValue(co, "AutoFilter.Operator", .Operator) 'only for dates
                                AddSaveValue(co, "AutoFilter.Criteria2", GetFilteredValues(r2))
                            Else
                                AddSaveValue(co, "AutoFilter.Criteria1", GetFilteredValues(r2))
                                AddSaveValue(co, "AutoFilter.Operator", .Operator)
                            End If
                        Case Excel.XlAutoFilterOperator.xlBottom10Items, Excel.XlAutoFilterOperator.xlTop10Items
                            r1 = r.Columns(fieldID)
                            ' Top/bottom N is saved as a row count: the number of cells in the
                            ' column matching the current Criteria1, computed with COUNTIF.
                            Dim c As Integer = CInt(application.WorksheetFunction.CountIf(r1, GetInvariantFilter(.Criteria1)))
                            AddSaveValue(co, "AutoFilter.Operator", .Operator)
                            AddSaveValue(co, "AutoFilter.Criteria1", CStr(c))
                        Case Excel.XlAutoFilterOperator.xlBottom10Percent, Excel.XlAutoFilterOperator.xlTop10Percent
                            r1 = r.Columns(fieldID)
                            ' Saved as a whole percentage of the column's rows. For example, 3
                            ' matching cells out of 20 rows give 3 / 20 * 100 = 15.
                            Dim c As Integer = CInt(application.WorksheetFunction.CountIf(r1, GetInvariantFilter(.Criteria1)) / r1.Rows.Count * 100)
                            AddSaveValue(co, "AutoFilter.Operator", .Operator)
                            AddSaveValue(co, "AutoFilter.Criteria1", CStr(c))
                        Case Excel.XlAutoFilterOperator.xlFilterDynamic
                            AddSaveValue(co, "AutoFilter.Operator", .Operator)
                            AddSaveValue(co, "AutoFilter.Criteria1", .Criteria1)
                        Case Excel.XlAutoFilterOperator.xlFilterCellColor
                            AddSaveValue(co, "AutoFilter.Operator", .Operator)
                            Dim obj As Object = .Criteria1
                            If obj IsNot Nothing Then
                                ' A cell-colour criterion is an object, so its colour properties
                                ' are saved under the "AutoFilter.Criteria1." prefix instead of as
                                ' one value.
                                SaveObjectProperties(obj, FormatColorProperties, co, "AutoFilter.Criteria1.")
                            End If
                        Case Excel.XlAutoFilterOperator.xlFilterFontColor
                            AddSaveValue(co, "AutoFilter.Operator", .Operator)
                            AddSaveValue(co, "AutoFilter.Criteria1", .Criteria1)
                        Case Excel.XlAutoFilterOperator.xlFilterIcon
                            AddSaveValue(co, "AutoFilter.Operator", .Operator)
                            ' An icon criterion is saved as the ID of its parent icon set plus the
                            ' icon's index within that set.
                            AddSaveValue(co, "AutoFilter.Criteria1.IconSet.ID", .Criteria1.Parent.ID)
                            AddSaveValue(co, "AutoFilter.Criteria1.Index", .Criteria1.Index)
                        Case Excel.XlAutoFilterOperator.xlFilterNoFill
                            AddSaveValue(co, "AutoFilter.Operator", .Operator)
                        Case Excel.XlAutoFilterOperator.xlFilterNoIcon
                            AddSaveValue(co, "AutoFilter.Operator", .Operator)
                        Case Else
                            ' Plain criteria always save Criteria1. The operator and Criteria2 are
                            ' added only when the operator is nonzero, which covers criteria
                            ' combined with And or Or.
                            AddSaveValue(co, "AutoFilter.Criteria1", GetInvariantFilter(.Criteria1))
                            If .Operator <> 0 Then
                                AddSaveValue(co, "AutoFilter.Operator", .Operator)
                                AddSaveValue(co, "AutoFilter.Criteria2", GetInvariantFilter(.Criteria2))
                            End If
                    End Select
                End If
            End With
        Next
    End Sub

#End Region

End Class
End Namespace
