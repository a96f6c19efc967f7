' Restores saved pivot table settings onto an Excel pivot table through COM interop: data fields
' with their functions, calculations and number formats, row and column sort order, item filters,
' page selections and detail state, and column alignments, widths, data-field format conditions
' and the grand total width. Each routine reads values with GetProperty under keys built from a
' field's source name or caption plus a suffix such as "_Orientation" or
' "_PivotItems(...).Visible". A setting is skipped when that lookup returns Nothing. OLAP pivot
' tables are driven through their CubeField objects, others through PivotField directly. COM
' errors are either swallowed for optional details or shown with MsgBox inside the field loop, so
' one failing field does not stop the rest.
Imports System.Runtime.InteropServices
Imports System.Globalization
Imports System.Text
Imports xl = Microsoft.Office.Interop.Excel

Namespace Galtario.ExcelFormats
Partial Friend NotInheritable Class ExcelTableFormat

    Partial Friend NotInheritable Class Properties
    End Class

    ''' <summary>
    ''' Adds stored data fields to pt. loadedColumns holds the property prefixes to check, and only
    ''' those whose stored _Orientation is xlDataField and that have a _SourceName are used.
    ''' cubeFields is consulted only when isOLAP, mapping a source name to its cube field. A source
    ''' name not found there, or among the pivot fields, is skipped without error.
    ''' </summary>
    Private Shared Sub LoadPivotDataFields(ByVal pt As xl.PivotTable, ByVal isOLAP As Boolean, ByVal cubeFields As System.Collections.Generic.IDictionary(Of String, xl.CubeField), ByVal loadedColumns As System.Collections.Generic.List(Of String))
        ' Keyed case-insensitively by SourceName, so a stored name differing only in case still
        ' matches. If two fields share a source name, the later one wins.
        Dim fieldDictionary As New Generic.Dictionary(Of String, xl.PivotField)(StringComparer.OrdinalIgnoreCase)

        '1. add all pivotfields to a dictionary
        Dim pf As xl.PivotField
        For Each pf In CType(pt.PivotFields, xl.PivotFields)
            fieldDictionary(pf.SourceName) = pf
        Next
        '2. load all vba fields from worksheet
        'load pivotFields
        Dim caption As String
        Dim calculation As Object
        Dim nf As Object
        For Each propName As String In loadedColumns
            Dim orient As Object = GetProperty(propName & "_Orientation")
            ' Not applies to the whole comparison, so a missing orientation (Nothing) also fails
            ' the test and the column is skipped.
            If Not orient = xl.XlPivotFieldOrientation.xlDataField Then Continue For
            Dim sourceName As String = GetProperty(propName & "_SourceName")
            If String.IsNullOrEmpty(sourceName) Then Continue For
            calculation = GetProperty(propName & "_Calculation")
            nf = GetProperty(propName & "_NumberFormat")
            caption = GetProperty(propName & "_Caption")
            ' Caption falls back to the column name itself, e.g. a column "Sales" with no _Caption
            ' becomes a data field captioned "Sales".
            If caption Is Nothing Then caption = propName
            If isOLAP Then
                'continue with next field
                Dim cubeField As xl.CubeField = Nothing
                If Not cubeFields.TryGetValue(sourceName, cubeField) Then Continue For
                ' For OLAP the cube field becomes a data field by setting its orientation rather
                ' than by AddDataField. The resulting pivot field is then fetched by the cube
                ' field's Name to apply number format and calculation.
                cubeField.Orientation = xl.XlPivotFieldOrientation.xlDataField
                cubeField.Caption = caption
                Dim df As xl.PivotField = pt.PivotFields(cubeField.Name)
                If nf IsNot Nothing Then df.NumberFormat = CStr(nf)
                ' xlNoAdditionalCalculation is never assigned in the OLAP branch, leaving the
                ' field's calculation as Excel set it.
                If calculation IsNot Nothing AndAlso Not calculation = xl.XlPivotFieldCalculation.xlNoAdditionalCalculation Then
                    df.Calculation = CInt(calculation)
                End If
            Else
                'continue with next field
                Dim f As xl.PivotField = Nothing
                If Not fieldDictionary.TryGetValue(sourceName, f) Then Continue For
                Dim [function] As Object = GetProperty(propName & "_Function")
                ' Defaults are sum aggregation and no additional calculation when nothing is
                ' stored, so the Calculation assignment below always has a value.
                If [function] Is Nothing Then [function] = xl.XlConsolidationFunction.xlSum
                If calculation Is Nothing Then calculation = xl.XlPivotFieldCalculation.xlNoAdditionalCalculation
                Dim df As xl.PivotField
                Try
                    ' A COM failure anywhere in this block, including AddDataField itself, is
                    ' reported by MsgBox and the loop moves on to the next column.
                    df = pt.AddDataField(f, caption, CType([function], xl.XlConsolidationFunction))
                    If nf IsNot Nothing Then df.NumberFormat = CStr(nf)
                    df.Calculation = CInt(calculation)
                    ' Running totals, ranks and percent of parent read only a base field.
                    ' Difference-from, percent-difference-from and percent-of also read a base
                    ' item. A COM error while assigning either is ignored, and the data field
                    ' keeps the calculation already set.
                    Select Case calculation
                        Case xl.XlPivotFieldCalculation.xlPercentOfParent, xl.XlPivotFieldCalculation.xlPercentRunningTotal, xl.XlPivotFieldCalculation.xlRunningTotal, _
                            xl.XlPivotFieldCalculation.xlRankAscending, xl.XlPivotFieldCalculation.xlRankDecending
                            Dim baseFld As Object = GetProperty(propName & "_BaseField.SourceName")
                            Try
                                If baseFld IsNot Nothing Then df.BaseField = baseFld
                            Catch ex As COMException
                            End Try
                        Case xl.XlPivotFieldCalculation.xlDifferenceFrom, xl.XlPivotFieldCalculation.xlPercentDifferenceFrom, xl.XlPivotFieldCalculation.xlPercentOf
                            Dim baseFld As Object = GetProperty(propName & "_BaseField.SourceName")
                            Dim baseItem As Object = GetProperty(propName & "_BaseItem.SourceName")
                            Try
                                If baseFld IsNot Nothing Then df.BaseField = baseFld
                                If baseItem IsNot Nothing Then df.BaseItem = baseItem
                            Catch ex As COMException
                            End Try
                    End Select
                Catch ex As COMException
                    'in case a required field is broken
                    MsgBox(ex.Message)
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reapplies stored auto-sort settings to visible row and column fields, keyed by each field's
    ''' SourceName. When _AutoSortPivotLine is stored, AutoSortEx is used with the pivot line and
    ''' custom subtotal. Otherwise AutoSort runs only if an _AutoSortOrder exists. Page fields and
    ''' the data pivot field are passed over.
    ''' </summary>
    Private Shared Sub LoadPivotSortOrder(ByVal pt As xl.PivotTable)
        'it's usually not possible to sort the filter-pagefields, but the vba setting is applied on all pagefields
        Dim dataPF As xl.PivotField = pt.DataPivotField

        '1. load all vba fields from worksheet
        'load pivotFields
        Dim sortOrder As Object
        Dim sortField As Object
        Dim sortPivotLine As Object
        Dim sortSubtotal As Object

        For Each pf As xl.PivotField In pt.VisibleFields
            ' dataPF?.Name yields Nothing instead of throwing when the table has no data pivot
            ' field.
            If pf.Name = dataPF?.Name Then Continue For
            Dim s As String = pf.SourceName
            Dim orientation As xl.XlPivotFieldOrientation = pf.Orientation
            Select Case orientation
                Case xl.XlPivotFieldOrientation.xlRowField, xl.XlPivotFieldOrientation.xlColumnField
                    'sort (or auto-sort) properties are only available on rowfields and columnfields
                    sortOrder = GetProperty(s & "_AutoSortOrder")
                    sortField = GetProperty(s & "_AutoSortField")
                    sortPivotLine = GetProperty(s & "_AutoSortPivotLine")
                    sortSubtotal = GetProperty(s & "_AutoSortCustomSubtotal")
                    Try
                        'when an error occurs, it's probably a datafield in top 10 or sort on custom subtotal
                        If sortPivotLine IsNot Nothing Then
                            pf.AutoSortEx(CInt(sortOrder), CStr(sortField), sortPivotLine, sortSubtotal)
                        ElseIf sortOrder IsNot Nothing Then
                            pf.AutoSort(CInt(sortOrder), CStr(sortField))
                        End If
                    Catch ex As COMException
                        ' The error is shown to the user and the loop continues with the next
                        ' field.
                        MsgBox(ex.Message)
                    End Try
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Restores item filters, page selections and ShowDetail state for visible row, column and page
    ''' fields. OLAP tables read whole numbered item lists per cube field. Non-OLAP tables read one
    ''' Visible, Hidden or ShowDetail value per pivot item.
    ''' </summary>
    Private Shared Sub LoadPivotItems(ByVal pt As xl.PivotTable, ByVal isOLAP As Boolean)
        Dim dataPF As xl.PivotField = pt.DataPivotField

        '1. load all vba fields from worksheet
        'load pivotFields
        'load property: datafield sort order, etc...
        For Each pf As xl.PivotField In pt.VisibleFields
            If pf.Name = dataPF?.Name Then Continue For
            ' Caption, not SourceName, is the key prefix here, unlike the sort and data-field
            ' loaders.
            Dim s As String = pf.Caption
            Dim orientation As xl.XlPivotFieldOrientation = pf.Orientation
            Select Case orientation
                Case xl.XlPivotFieldOrientation.xlRowField, xl.XlPivotFieldOrientation.xlColumnField, xl.XlPivotFieldOrientation.xlPageField
                    Dim isPageField As Boolean = orientation = xl.XlPivotFieldOrientation.xlPageField
                    Dim showDetail As Object
                    If isOLAP Then
                        Dim cf As xl.CubeField = pf.CubeField
                        ' For page fields, filters are cleared first and EnableMultiplePageItems
                        ' is set before CurrentPageName, because the single page selection is only
                        ' loaded when multiple items are off. If multiple items end up disabled,
                        ' no item list is applied and the loop moves to the next field.
                        If isPageField Then
                            'page fields: first clear filter
                            pf.ClearAllFilters()
                            'if EnableMultiplePageItems is set, set this first, since it checks for selected items
                            Dim enableMultiplePageItems As Object = GetProperty(s & "_CubeField.EnableMultiplePageItems")
                            If enableMultiplePageItems IsNot Nothing Then
                                cf.EnableMultiplePageItems = enableMultiplePageItems
                                If enableMultiplePageItems = False Then
                                    'load current page property (used to be one separate item). only load when EnableMultiplePageItems = False
                                    Dim currentPageName As Object = GetProperty(s & "_CurrentPageName")
                                    If currentPageName IsNot Nothing Then
                                        Try
                                            cf.CurrentPageName = currentPageName
                                        Catch ex As COMException
                                            '(in case the CurrentPageName is longer in the excel sheet than in the database)
                                        End Try
                                    End If
                                End If
                            End If
                            ' Tests the cube field's actual setting, so a field with no stored
                            ' flag follows whatever Excel already has.
                            If Not cf.EnableMultiplePageItems Then Continue For
                        End If
                        'multiplePageItems
                        Dim allItemsVisible As Object = GetProperty(s & "_CubeField.AllItemsVisible")
                        If allItemsVisible Is Nothing Then Continue For 'when load is forced, Nothing has to be executed
                        ' When AllItemsVisible is True nothing further is applied. Page fields
                        ' have already had their filters cleared above.
                        If allItemsVisible = False Then
                            Dim includeNewItemsInFilter As Object = GetProperty(s & "_CubeField.IncludeNewItemsInFilter")
                            If includeNewItemsInFilter Is Nothing Then Continue For 'when load is forced, Nothing has to be executed
                            Dim vbaFormat As String
                            ' Page fields use _CurrentPageList. Other fields use _HiddenItemsList
                            ' when new items are included, because the list then names what to
                            ' hide, or _VisibleItemsList otherwise, naming what to show.
                            If isPageField Then
                                vbaFormat = s & "_CurrentPageList({0})"
                            Else
                                If includeNewItemsInFilter Then
                                    vbaFormat = s & "_HiddenItemsList({0})"
                                Else
                                    vbaFormat = s & "_VisibleItemsList({0})"
                                End If
                            End If
                            Dim items As New List(Of String)
                            Dim i As Integer = 0
                            ' Reads numbered entries from 1 until the first missing one. E.g. with
                            ' Region_VisibleItemsList(1) and (2) present and (3) absent, two items
                            ' are collected, and any entry after a gap is never read.
                            Do
                                i += 1
                                Dim itm As Object = GetProperty(String.Format(CultureInfo.InvariantCulture, vbaFormat, i))
                                If itm Is Nothing Then Exit Do
                                items.Add(itm)
                            Loop
                            ' IncludeNewItemsInFilter is set before the list is assigned. An empty
                            ' list leaves the field's items unchanged.
                            cf.IncludeNewItemsInFilter = includeNewItemsInFilter
                            If isPageField Then
                                'Include New Items in Page Field
                                If items.Count > 0 Then
                                    pf.VisibleItemsList = items.ToArray
                                End If
                            ElseIf includeNewItemsInFilter = True Then
                                'include newItems in filter = true => array contains hidden values
                                If items.Count > 0 Then pf.HiddenItemsList = items.ToArray
                            Else
                                If items.Count > 0 Then
                                    pf.VisibleItemsList = items.ToArray
                                End If
                            End If
                        End If
                    Else
                        ' Same order as the OLAP branch, but through the pivot field's own
                        ' EnableMultiplePageItems and CurrentPage.
                        If isPageField Then
                            Dim enableMultiplePageItems As Object = GetProperty(s & "_EnableMultiplePageItems")
                            If enableMultiplePageItems IsNot Nothing Then
                                pf.EnableMultiplePageItems = enableMultiplePageItems
                                If enableMultiplePageItems = False Then
                                    'load current page property (if EnableMultiplePageItems = False)
                                    Dim currentPageName As Object = GetProperty(s & "_CurrentPage")
                                    If currentPageName IsNot Nothing Then
                                        Try
                                            pf.CurrentPage = currentPageName
                                        Catch ex As COMException
                                            '(in case the CurrentPageName is longer in the excel sheet than in the database)
                                        End Try
                                    End If
                                End If
                            End If
                            If Not pf.EnableMultiplePageItems Then Continue For
                        End If
                        'AllItemsVisible
                        Dim allItemsVisible As Object = GetProperty(s & "_AllItemsVisible")
                        ' Exit Select acts like moving to the next field, because nothing follows
                        ' the Select in the loop body.
                        If allItemsVisible Is Nothing Then Exit Select 'when load is forced, Nothing has to be executed
                        If allItemsVisible = False Then
                            Dim includeNewItemsInFilter As Object = GetProperty(s & "_IncludeNewItemsInFilter")
                            If includeNewItemsInFilter Is Nothing Then Exit Select 'when load is forced, Nothing has to be executed
                            pf.IncludeNewItemsInFilter = includeNewItemsInFilter
                            Dim pis As xl.PivotItems = pf.PivotItems
                            ' Each pivot item is visited and keyed by its SourceNameStandard,
                            ' giving keys such as Region_PivotItems("East").Visible.
                            For i As Integer = 1 To pis.Count
                                Dim pi As xl.PivotItem = pis.Item(i)
                                Dim vbaFormat As String = String.Format(CultureInfo.InvariantCulture, "_PivotItems(""{0}"").", pi.SourceNameStandard)
                                'showDetail
                                If Not isPageField Then
                                    showDetail = GetProperty(s & vbaFormat & "ShowDetail")
                                    ' A stored False ShowDetail collapses the item. In every other
                                    ' case a collapsed item is expanded, so items with no stored
                                    ' value return to showing detail.
                                    If showDetail IsNot Nothing AndAlso Not showDetail Then
                                        pi.ShowDetail = False
                                    ElseIf Not pi.ShowDetail Then
                                        pi.ShowDetail = True
                                    End If
                                End If
                                'visibility
                                Dim visible As Boolean = True
                                ' With new items included, an item is visible unless a stored
                                ' Hidden is True. Otherwise it is visible only when a stored
                                ' Visible is True. E.g. an item with no stored key stays shown in
                                ' the first mode and is hidden in the second.
                                If includeNewItemsInFilter = True Then
                                    Dim hidden As Object = GetProperty(s & vbaFormat & "Hidden")
                                    visible = hidden Is Nothing OrElse hidden = False
                                Else
                                    Dim nvisible As Object = GetProperty(s & vbaFormat & "Visible")
                                    visible = (nvisible IsNot Nothing AndAlso nvisible = True)
                                End If
                                ' Assigns only on change, avoiding a COM write for each unchanged
                                ' item.
                                If pi.Visible <> visible Then pi.Visible = visible
                            Next
                            'load show detail
                        ElseIf Not isPageField Then
                            For Each pi As xl.PivotItem In pf.PivotItems
                                Dim vbaFormat As String = String.Format(CultureInfo.InvariantCulture, "_PivotItems(""{0}"").", pi.SourceNameStandard)
                                'showDetail
                                showDetail = GetProperty(s & vbaFormat & "ShowDetail")
                                If showDetail IsNot Nothing AndAlso Not showDetail Then
                                    pi.ShowDetail = False
                                ElseIf Not pi.ShowDetail Then
                                    pi.ShowDetail = True
                                End If
                            Next
                        End If
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Restores layout properties through LoadObjectProperties, using each field's caption with "_"
    ''' as the prefix. Column field labels get HorizontalAlignment. Each data field gets its data
    ''' column width, format conditions and, conditionally, label alignment. The grand total column
    ''' width is restored last.
    ''' </summary>
    Private Shared Sub LoadPivotAlignments(ByVal pt As xl.PivotTable)
        'load columnfields Alignment
        For Each pf As xl.PivotField In pt.VisibleFields
            If pf.Orientation = xl.XlPivotFieldOrientation.xlColumnField Then
                Dim s As String = pf.Caption
                LoadObjectProperties(pf.LabelRange, New String() {"HorizontalAlignment"}, s, "_", Nothing)
            End If
        Next
        'load datafields properties
        Dim formatConditions As New System.Text.StringBuilder
        Dim fcWorksheet As xl.Worksheet = Nothing
        Dim datafields As xl.PivotFields = pt.DataFields
        Dim datafieldCount As Integer = datafields.Count
        For Each df As xl.PivotField In datafields
            Dim s As String = df.Caption
            ' Data field label alignment is loaded only when there are at least two data fields.
            If datafieldCount > 1 Then LoadObjectProperties(df.LabelRange, New String() {"HorizontalAlignment"}, s, "_", Nothing)
            LoadObjectProperties(df.DataRange, New String() {"ColumnWidth"}, s, "_", Nothing)
            'load formatConditions
            For i As Integer = 1 To 1000
                Dim fcVbaFormat As String
                fcVbaFormat = String.Format(CultureInfo.InvariantCulture, "_FormatConditions({0}).", i)
                Dim fcType As Object = GetProperty(s & fcVbaFormat & "Type")
                If fcType Is Nothing Then Exit For
                Dim fcRange As xl.Range = df.DataRange
                Dim formatCondition As Object
                formatCondition = LoadFormatCondition(fcType, fcRange, s, fcVbaFormat, fcWorksheet, formatConditions, Nothing, Nothing)
                If formatCondition Is Nothing Then Continue For
            Next
        Next
        Dim app As xl.Application = pt.Application
        Dim displayAlerts As Boolean = app.DisplayAlerts
        ' When fcWorksheet holds a worksheet after the loops, it is deleted with alerts and events
        ' off, so no confirmation dialog or event handlers run. DisplayAlerts returns to its
        ' earlier value, while EnableEvents is set to True.
        If fcWorksheet IsNot Nothing Then
            app.DisplayAlerts = False
            app.EnableEvents = False
            Try
                'delete old worksheet
                fcWorksheet.Delete()
            Finally
                app.EnableEvents = True
                app.DisplayAlerts = displayAlerts
            End Try
        End If
        ' Grand total cells on the column axis are unhidden and given the stored
        ' _GrandTotal.Range.ColumnWidth. That key has no field prefix, so the same width goes to
        ' every grand total cell found.
        For Each pl As xl.PivotLine In pt.PivotColumnAxis.PivotLines
            Dim plCells As xl.PivotLineCells = pl.PivotLineCells
            For i As Integer = 1 To plCells.Count
                Dim plCell As xl.PivotCell = plCells.Item(i)
                Dim rng As xl.Range = plCell.Range
                Select Case plCell.PivotCellType
                    Case xl.XlPivotCellType.xlPivotCellGrandTotal
                        If rng.EntireColumn.Hidden Then rng.EntireColumn.Hidden = False
                        Dim columnWidth As Object = GetProperty("_GrandTotal.Range.ColumnWidth")
                        If columnWidth IsNot Nothing Then rng.ColumnWidth = columnWidth
                End Select
            Next
        Next
    End Sub

End Class
End Namespace
