Option Explicit On
Option Strict On

Imports System.Globalization
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Namespace SaveToDB.ExcelApp
Friend NotInheritable Class dbPivotTable

    ''' <summary>
    ''' One-shot flag. It is set just before the refresh that follows a write-back, and the next
    ''' SheetPivotTableUpdate clears it and returns early, so the pivot's own refresh does not
    ''' re-run the editing checks.
    ''' </summary>
    Private Shared IsPivotCellUpdated As Boolean

    Private Sub New()
        'Disallow creating instances
    End Sub

    Friend Shared Function TryPivotTableDoubleClick(ByVal cell As Range, ByRef cancel As Boolean) As Boolean
        If Not TableViews.DvOptions.ShowDoubleClickPivot Then Return False

        Dim wc As New WorksheetContext(cell)
        Dim pt As PivotTable = wc.GetPivotTable(cell)
        If pt Is Nothing Then Return False

        Dim pc As PivotCell = cell.PivotCell()
        If pc Is Nothing OrElse pc.PivotCellType <> XlPivotCellType.xlPivotCellValue Then Return False

        Dim listObject As Microsoft.Office.Interop.Excel.ListObject = pt.BaseListObject()
        If listObject Is Nothing Then Return False

        Dim ws As Worksheet = CType(listObject.Parent, Worksheet)
        ' The source sheet is activated below, which a hidden sheet would not allow. In that case
        ' Excel's default handling applies.
        If ws.Visible <> XlSheetVisibility.xlSheetVisible Then Return False

        Dim values As New Dictionary(Of String, List(Of String))

        'Page fields
        dbPivotTable.GetPivotTablePageValues(pt, values, False)
        'Column and Row fields
        dbPivotTable.GetPivotTableAxisValues(pc, values)
        ' Page fields showing all items add no entry, so those table columns are left unfiltered.
        FilterListObject(listObject, values, Nothing)
        ws.Activate()
        ' Setting cancel suppresses Excel's own double-click handling of the value cell.
        cancel = True
        Return True
    End Function

    Friend Shared Function SheetPivotTableUpdate(ByVal sh As Object, ByVal pt As PivotTable) As Boolean
        'Do not update the workesheet if the call was caused by SheetChangePivotTable method
        If IsPivotCellUpdated Then
            IsPivotCellUpdated = False
            Return False
        End If

        ' OLAP pivots are left untouched, including their editing setting.
        Dim isOlap As Boolean = pt.PivotCache().OLAP
        If isOlap Then Return False

        ' The original setting is read once so that EnableDataValueEditing is written only when it
        ' actually changes. This function returns False on every path.
        Dim canEdit As Boolean = pt.EnableDataValueEditing
        If Not FixPageFieldNumberFormats(pt) Then
            If canEdit Then
                pt.EnableDataValueEditing = False
            End If
            Return False
        End If

        If HasMultiplePageItems(pt) Then
            If canEdit Then
                pt.EnableDataValueEditing = False
            End If
            Return False
        End If

        'Check if the PivotTable has at least 1 Sum field.
        'If the only value field is Count or Max or Average, that value cannot be updated back the database.
        'Also check that the corresponding data field is not a calculated field
        'Otherwise the assignment may fail if the constituent values are not same
        Dim hasSumField As Boolean = False
        ' Editing stays on only if at least one data field is a plain Sum of a non-calculated
        ' source field.
        For Each f As Microsoft.Office.Interop.Excel.PivotField In CType(pt.DataFields, PivotFields)
            If f.Function <> XlConsolidationFunction.xlSum OrElse _
               f.Calculation <> XlPivotFieldCalculation.xlNoAdditionalCalculation Then Continue For

            Dim df As Microsoft.Office.Interop.Excel.PivotField = CType(pt.PivotFields(f.SourceName), PivotField)
            If df.IsCalculated Then Continue For

            hasSumField = True
            Exit For
        Next

        If Not hasSumField Then
            If canEdit Then
                pt.EnableDataValueEditing = False
            End If
            Return False
        End If

        If Not canEdit Then
            pt.EnableDataValueEditing = True
        End If

        Return False
    End Function

    Friend Shared Function SheetChangePivotTable(ByVal wc As WorksheetContext, ByVal target As Range) As Boolean
        If Not wc.HasEditablePivotTables Then Return False

        Dim pt As PivotTable = wc.GetPivotTable(target)
        If pt Is Nothing Then Return False

        'Make sure that the PivotTable's EnableDataValueEditing is enabled
        If Not pt.EnableDataValueEditing Then Return False

        Dim firstPivotCell As PivotCell = CType(target.Cells(1), Range).PivotCell

        'The first pivot cell in the changed range may not be an Excel PivotTableCell
        'The PivotTableCell has properties RowItems / ColumnItems which have to be checked
        'Different cells may have different values.
        'The code assumes that changes are made to the 1st cell and propagated to subsequent cells

        If firstPivotCell Is Nothing OrElse firstPivotCell.PivotCellType <> XlPivotCellType.xlPivotCellValue Then Return True

        'The changed range may include both DataBodyRange and other cells (e.g Column Labels, Row Labels)
        'We are only interested in changes in DataBodyRange
        Dim changedRange As Range = wc.Application.Intersect(target, pt.DataBodyRange)
        ' Edits that spill outside the data body, or that do not start on a value cell, return
        ' True without writing anything.
        If changedRange Is Nothing OrElse changedRange.Address <> target.Address Then Return True

        Dim pivotObject As DbListObject = DbListObjects.GetDbListObject(pt)
        'Get the database related to the PivotTable
        Dim baseObject As DbListObject = pivotObject.ConnectedObject
        Dim baseListObject As Microsoft.Office.Interop.Excel.ListObject = Nothing
        ' When the connected object is itself a pivot table, baseListObject stays Nothing and nothing is
        ' written.
        If Not baseObject.IsPivotTable Then
            baseListObject = baseObject.ListObject
        End If

        If baseListObject Is Nothing Then 'Query
            'Query Table
            'PivotTable Data fields must be either Count or Max or Average
            '(Sum fields are disallowed on change value since the assignment may fail 
            'if the constituent values are not same)
            Return True
        End If

        ' A page field contributing several values cannot pin down a single source row, so no
        ' write-back is done.
        Dim values As New Dictionary(Of String, List(Of String))
        'Page fields
        If GetPivotTablePageValues(pt, values, True) Then Return True

        Dim countValueFields As Integer = CType(pt.DataFields, PivotFields).Count
        'PivotTable must have at least 1 Data field
        If countValueFields = 0 Then Return True

        'Column Count
        Dim columnCount As Integer = CType(pt.ColumnFields, PivotFields).Count - If(countValueFields > 1, 1, 0)
        'Row Count
        Dim rowCount As Integer = CType(pt.RowFields, PivotFields).Count

        'Pivot cell's RowItems and ColumnItems should have expected axis depths (in case of Subtotals, they do not)
        For Each cell As Range In target.Cells
            firstPivotCell = cell.PivotCell
            If firstPivotCell Is Nothing OrElse firstPivotCell.PivotCellType <> XlPivotCellType.xlPivotCellValue Then Continue For
            ' Subtotal and grand total cells have fewer row or column items than the axis depth,
            ' so only leaf value cells are written back. With two or more data fields, one column
            ' field is taken off the count: 3 column fields and 2 data fields give an expected
            ' column depth of 2.
            If firstPivotCell.ColumnItems.Count <> columnCount OrElse firstPivotCell.RowItems.Count <> rowCount Then Continue For

            'The cell's value field should be a Sum field and its corresponding data field should not be Calculated
            'otherwise the assignment of the changes may fail
            Dim vf As PivotField = firstPivotCell.DataField
            If vf.Function <> XlConsolidationFunction.xlSum OrElse vf.Calculation <> XlPivotFieldCalculation.xlNoAdditionalCalculation Then
                Continue For
            End If

            Dim df As PivotField = CType(pt.PivotFields(vf.SourceName), PivotField)
            If df.IsCalculated Then Continue For

            'Combine the Axis values
            Dim columnRowValues As New Dictionary(Of String, List(Of String))(values)
            ' Each cell works on its own copy, so its axis values do not carry over to the next
            ' cell.
            GetPivotTableAxisValues(firstPivotCell, columnRowValues)

            'Update the row in the database
            If baseListObject IsNot Nothing Then
                UpdateListObjectValue(baseListObject, firstPivotCell.DataField.SourceName, cell.Value, columnRowValues, baseObject.CommandValues)
            End If
        Next

        'Refresh the PivotTable
        Dim isPivotRefreshed As Boolean
        If baseListObject IsNot Nothing Then
            Try
                ' The flag is set before the refresh because the refresh raises the update event
                ' that consumes it.
                IsPivotCellUpdated = True
                pt.RefreshTable()
                isPivotRefreshed = True
            Catch ex As COMException
                IsPivotCellUpdated = False
            End Try
        End If

        Return isPivotRefreshed
    End Function

    Friend Shared Function CleanPivotItems(ByVal ws As Worksheet) As Boolean
        Dim sheetPivotTables As PivotTables = CType(ws.PivotTables, PivotTables)
        For Each pt As PivotTable In sheetPivotTables
            ' The refresh comes first so RecordCount reflects the current source. ManualUpdate
            ' batches the deletions until the final refresh.
            pt.RefreshTable()
            pt.ManualUpdate = True
            Dim valueField As PivotField = pt.DataPivotField
            Dim valueFieldName As String = If(valueField Is Nothing, Nothing, valueField.Name)

            Dim fields As PivotFields = CType(pt.VisibleFields, PivotFields)
            For j As Integer = 1 To fields.Count
                Dim field As PivotField = CType(fields.Item(j), PivotField)
                If String.Equals(field.Name, valueFieldName, StringComparison.Ordinal) Then Continue For
                Dim items As PivotItems = CType(field.PivotItems, PivotItems)
                ' Iterates backwards because deleting an item shifts the indexes of the items
                ' after it.
                For k As Integer = items.Count To 1 Step -1
                    Dim item As PivotItem = CType(items.Item(k), PivotItem)
                    If String.Equals(item.SourceNameStandard, "(blank)", StringComparison.Ordinal) Then Continue For
                    ' Blank and calculated items are kept. A failed delete is ignored, and the
                    ' item stays.
                    If item.RecordCount = 0 AndAlso Not item.IsCalculated Then
                        Try
                            item.Delete()
                        Catch ex As COMException
                            'Nothing to do
                        End Try
                    End If
                Next
            Next
            pt.ManualUpdate = False
            pt.RefreshTable()
        Next
    End Function

    Friend Shared Function HasMultiplePageItems(ByVal pt As PivotTable) As Boolean
        For Each f As PivotField In CType(pt.PageFields, PivotFields)
            If f.AllItemsVisible Then
                Dim items As PivotItems = CType(f.PivotItems, PivotItems)
                Select Case items.Count
                    Case Is > 2 'Can filter only 2 items max
                        Return True
                    ' With exactly two items, the field counts as multi-valued only if both have
                    ' records.
                    Case 2 'Need to filter by the only item which has RecordCount > 0
                        Dim count As Integer = 0
                        For j As Integer = 1 To items.Count
                            Dim item As PivotItem = CType(items.Item(j), PivotItem)
                            If item.RecordCount = 0 Then Continue For

                            count += 1
                            If count > 1 Then Return True
                        Next
                End Select
            ElseIf f.EnableMultiplePageItems Then
                Dim dataRange As Range = f.DataRange
                Dim dataValue As String = CStr(dataRange.Value)
                ' Visible items are counted only when the page cell text contains '('.
                ' Otherwise the field is treated as a single selection.
                If dataValue.IndexOf("("c) >= 0 Then
                    Dim fieldItems As PivotItems = CType(f.PivotItems, PivotItems)
                    Dim count As Integer = 0
                    For Each pi As PivotItem In fieldItems
                        If Not pi.Visible Then Continue For
                        count += 1
                        If count > 1 Then Return True
                    Next
                Else
                    Continue For
                End If
            Else
                Continue For
            End If
        Next

        Return False
    End Function

    Friend Shared Function FixPageFieldNumberFormats(ByVal pt As PivotTable) As Boolean
        Dim app As Application = Nothing
        Dim ws As Worksheet = Nothing

        For Each f As PivotField In CType(pt.PageFields(), PivotFields)
            'Do nothing if the field is multi-selection
            If f.AllItemsVisible Then Continue For

            'Do nothing if the field has no items
            Dim items As PivotItems = CType(f.PivotItems, PivotItems)
            If items.Count = 0 Then Continue For

            'Check that the first item in the list is Date
            Dim sourceName As String = CType(items.Item(1), PivotItem).SourceNameStandard
            Dim firstDate As Date
            ' NoCurrentDateDefault makes a time-only string such as "10:30" parse to 1 Jan 0001,
            ' whose date part equals MinValue. Such items are skipped below.
            If Date.TryParse(sourceName, CultureInfo.InvariantCulture, DateTimeStyles.NoCurrentDateDefault, firstDate) Then
                'If the date equals DateTime.MinValue, we skip it since we cannot get the correct CellNumberFormat
                If firstDate.Date = DateTime.MinValue Then Continue For

                'Get the range of the Data Body
                Dim dataRange As Range = f.DataRange
                'Get the number format of the Data Body
                Dim numberFormat As String = CStr(dataRange.NumberFormat)
                If ws Is Nothing Then
                    ws = CType(dataRange.Parent, Worksheet)
                End If

                'The number format matched by Excel
                Dim cultureNumberFormat As String = GetDateCellNumberFormat(ws, numberFormat)
                If String.Equals(cultureNumberFormat, numberFormat, StringComparison.Ordinal) Then Continue For

                ' A field whose NumberFormat cannot be read is skipped.
                Dim fieldNumberFormat As String = Nothing
                Try
                    fieldNumberFormat = f.NumberFormat
                Catch ex As Exception
                    Continue For
                End Try

                'If the number formats are same do nothing
                If String.Equals(cultureNumberFormat, fieldNumberFormat, StringComparison.Ordinal) Then Continue For

                ' The sheet and application are fetched only once a date field needs changing.
                If app Is Nothing Then
                    app = ws.Application
                End If

                'Disable Application events before changing the Number Format 
                app.EnableEvents = False
                ' Events stay off while the format is written and are restored even if the
                ' assignment throws, which is ignored.
                Try
                    'Set the PivotField's NumberFormat to the correct Number Format for the culture for Date format
                    f.NumberFormat = cultureNumberFormat
                Catch ex As COMException
                Finally
                    app.EnableEvents = True
                End Try
            End If
        Next

        Return True
    End Function

    Friend Shared Function GetPivotTablePageValues(ByVal pt As PivotTable, ByVal values As IDictionary(Of String, List(Of String)), ByVal addAllItems As Boolean) As Boolean
        Dim hasMultipleItemsPageField As Boolean = False

        For Each pageField As PivotField In CType(pt.PageFields, PivotFields)
            ' With addAllItems False, nothing is added for an all-items field, so the matching
            ' table column ends up unfiltered.
            If pageField.AllItemsVisible Then
                'PivotField is multi-select
                'If we add all items then Excel will rename the PivotField to (All) and we won't be able to trace the corresponding DatabaseBound ListObject
                'If not we can check only whether there are at least 3 total items
                'Getting the Visible items may result in error "Selecting too many items in a list is not supported."
                Dim pivotItems As PivotItems = CType(pageField.PivotItems, PivotItems)
                If addAllItems Then
                    'Put all page items to the Dictionary 
                    Dim singlePageFieldValues As New List(Of String)
                    For i As Integer = 1 To pivotItems.Count
                        Dim pageItem As PivotItem = CType(pivotItems.Item(i), PivotItem)
                        ' Items with no records are left out of the filter list.
                        If pageItem.RecordCount = 0 Then Continue For
                        singlePageFieldValues.Add(GetPivotItemValue(pageItem))
                    Next
                    hasMultipleItemsPageField = hasMultipleItemsPageField OrElse singlePageFieldValues.Count > 1
                    values.Item(pageField.SourceName) = singlePageFieldValues
                Else
                    Dim pageItemCount As Integer = pivotItems.Count
                    If pageItemCount > 2 Then
                        hasMultipleItemsPageField = True
                    ElseIf pageItemCount >= 2 Then
                        ' With exactly two items, the field counts as multi-valued only when the
                        ' second item has records.
                        Dim pageItem As PivotItem = CType(pivotItems.Item(2), PivotItem)
                        If pageItem.RecordCount > 0 Then
                            hasMultipleItemsPageField = True
                        End If
                    End If
                End If
            ElseIf pageField.EnableMultiplePageItems Then
                'PivotField is multi-select
                'PivotFields.VisibleItems may not work if there are too many items 
                Dim pivotItems As PivotItems = CType(pageField.PivotItems, PivotItems)

                'Collect all values in each Page item
                Dim singlePageFieldValues As New List(Of String)
                For Each pageItem As PivotItem In pivotItems
                    'Page subtotals are invisible
                    If Not pageItem.Visible Then Continue For
                    singlePageFieldValues.Add(GetPivotItemValue(pageItem))
                Next

                hasMultipleItemsPageField = hasMultipleItemsPageField OrElse singlePageFieldValues.Count > 1
                values.Item(pageField.SourceName) = singlePageFieldValues
            Else
                'PivotField is single-select
                Dim visiblePageItems As PivotItems = CType(pageField.VisibleItems, PivotItems)
                ' A single-select field normally yields one visible item. If there are several,
                ' the last one is kept.
                For Each pageItem As PivotItem In visiblePageItems
                    values.Item(pageField.SourceName) = New List(Of String)(New String() {GetPivotItemValue(pageItem)})
                Next
            End If
        Next

        Return hasMultipleItemsPageField
    End Function

    Friend Shared Sub GetPivotTableAxisValues(ByVal pc As PivotCell, ByVal values As IDictionary(Of String, List(Of String)))
        For Each columnPivotItem As PivotItem In pc.ColumnItems
            ' Keyed by the source field name so the keys match ListObject column names. A later
            ' item for the same field replaces the earlier entry.
            values.Item(columnPivotItem.Parent.SourceName) = New List(Of String)(New String() {GetPivotItemValue(columnPivotItem)})
        Next
        For Each rowPivotItem As PivotItem In pc.RowItems
            values.Item(rowPivotItem.Parent.SourceName) = New List(Of String)(New String() {GetPivotItemValue(rowPivotItem)})
        Next
    End Sub

    Private Shared Function GetPivotItemValue(ByVal item As PivotItem) As String
        Dim value As String = item.SourceNameStandard
        If value Is Nothing Then Return item.Value
        ' "(blank)" maps to Nothing. FilterListObject turns this into an empty-cell filter, and
        ' UpdateListObjectValue leaves such columns unset.
        If String.Equals(value, "(blank)", StringComparison.Ordinal) Then Return Nothing
        Dim dateValue As Date
        ' Dates keep the invariant SourceNameStandard text so they parse the same way later. Other
        ' items use Value.
        If Date.TryParse(value, CultureInfo.InvariantCulture, DateTimeStyles.None, dateValue) Then Return value
        Return item.Value
    End Function

    Private Shared Sub FilterListObject(ByVal lo As Microsoft.Office.Interop.Excel.ListObject, ByVal where As IDictionary(Of String, List(Of String)), ByVal columnIndexes As IDictionary(Of String, Integer))
        Dim r As Range = lo.Range
        Dim columnName As String
        Dim column As Integer
        Dim lc As ListColumn
        Dim values As List(Of String) = Nothing

        For Each lc In lo.ListColumns
            columnName = lc.Name
            column = lc.Index
            If columnIndexes IsNot Nothing Then
                columnIndexes.Item(columnName) = column
            End If

            ' Every list column is visited. Columns with no entry have their filter cleared. A
            ' Nothing or empty entry, as produced for "(blank)" items, filters on "=", which
            ' matches empty cells.
            If Not where.TryGetValue(columnName, values) Then
                'The ListObject column is not defined within the PivotTable columns and rows
                r.AutoFilter(column)
            ElseIf values Is Nothing OrElse values.Count = 0 OrElse (values.Count = 1 AndAlso values(0) Is Nothing) Then
                'No value defined for the ListObject column within the PivotTable.
                r.AutoFilter(column, "=")
            Else
                'Apply the value
                'If the first value is a date, set the AutoFilter to filter by the values as dates
                Dim dateValue As Date
                If values(0) IsNot Nothing AndAlso Date.TryParse(values(0), CultureInfo.InvariantCulture, DateTimeStyles.NoCurrentDateDefault, dateValue) _
                    AndAlso dateValue.Date > DateTime.MinValue Then
                    r.AutoFilter(column, Operator:=XlAutoFilterOperator.xlFilterValues, Criteria2:=Galtario.ExcelFormats.ExcelTableFormat.GetFilteredDateArray(values))
                Else
                    'The PivotItem values should be converted to corresponding text formats before filtering the DataBodyRange text string values
                    'The Excel number format can be Currency, Accounting, Percentage, Fraction, Scienctific, Special etc...
                    Dim filteredValues As List(Of String) = values
                    ' This branch sees a dateValue above MinValue only when values(0) parsed as a
                    ' time-only string (for example "10:30"). Time values use NumberFormat; all
                    ' others use NumberFormatLocal.
                    Dim numberFormat As String = If(dateValue > DateTime.MinValue, GetNumberFormat(lc), GetNumberFormatLocal(lc))
                    If Not String.Equals(numberFormat, "@", StringComparison.Ordinal) Then
                        If Not String.Equals(numberFormat, "General", StringComparison.Ordinal) Then
                            'Convert values to text
                            Dim app As Application = r.Application
                            Dim myFunc As WorksheetFunction = app.WorksheetFunction
                            filteredValues = New List(Of String)
                            For i As Integer = 0 To values.Count - 1
                                ' Pivot items hold raw values while the table shows formatted
                                ' text. Each value is passed through TEXT with the column's format
                                ' so the filter matches the displayed cells.
                                filteredValues.Add(myFunc.Text(values(i), numberFormat))
                            Next
                        End If
                        r.AutoFilter(column, filteredValues.ToArray, XlAutoFilterOperator.xlFilterValues)
                    Else
                        r.AutoFilter(column, values.ToArray, XlAutoFilterOperator.xlFilterValues)
                    End If
                End If
            End If
        Next
    End Sub

    Private Shared Sub UpdateListObjectValue(ByVal lo As Microsoft.Office.Interop.Excel.ListObject, ByVal field As String, ByVal value As Object, ByVal where As IDictionary(Of String, List(Of String)), ByVal commandValues As IDictionary(Of String, Object))
        Dim cols As New Dictionary(Of String, Integer)

        ' Filters the source table to the rows behind the pivot cell and collects the 1-based
        ' column indexes by name. Filters stay applied afterwards.
        FilterListObject(lo, where, cols)

        'Note: The code below should be executed when Excel workbook calculation is set to Manual. 
        'If  workbook calculation is set to Automatic the code below may slow Excel and throw an overflow exception.
        Dim col As Integer
        If Not cols.TryGetValue(field, col) Then Return

        Dim app As Application = lo.Application

        Dim rng As Range = lo.DataBodyRange

        Dim rngVisible As Range = Nothing
        Dim rngIntersect As Range = Nothing
        Try
            ' When no body row survives the filter, the intersection is Nothing, or SpecialCells
            ' throws and it stays Nothing. Either way a new row is added.
            rngVisible = lo.Range.SpecialCells(XlCellType.xlCellTypeVisible)
            rngIntersect = app.Intersect(rngVisible, rng)
        Catch ex As COMException
            'Nothing to do
        End Try
        If rngIntersect Is Nothing Then
            Dim cell As Range
            ' A new row goes directly below the data body. rngColumn turns the 1-based list column
            ' index into a sheet column: for a table whose body starts in column C (3), index 2
            ' maps to 3 - 1 + 2 = column D.
            Dim rngRow As Integer = rng.Row + rng.Rows.Count
            Dim rngColumn As Integer = rng.Column - 1
            Dim ws As Worksheet = rng.Worksheet
            'Disable Events before applying Default and Criteria values
            app.EnableEvents = False
            Try
                ' Steps run in a fixed order: command defaults first, then the pivot's axis and
                ' page values, then the edited value last. Each later step overwrites the earlier
                ' ones in the same cell.
                For Each kvp As KeyValuePair(Of String, Object) In commandValues
                    Dim colIndex As Integer
                    If kvp.Value Is Nothing OrElse Not cols.TryGetValue(kvp.Key, colIndex) Then Continue For
                    cell = CType(ws.Cells.Item(rngRow, rngColumn + colIndex), Range)
                    cell.Value = kvp.Value
                Next

                For Each key As String In where.Keys
                    Dim colIndex As Integer
                    If Not cols.TryGetValue(key, colIndex) Then Continue For
                    Dim colValues As List(Of String) = where(key)
                    If colValues Is Nothing OrElse colValues.Count = 0 Then Continue For
                    'Check that the column is not a formula column
                    If IsFormulaColumn(rng, colIndex) Then Continue For

                    ' Only the first value of a multi-value entry is written into the new row.
                    Dim colValue As String = colValues(0)
                    'If the value is Nothing (Null in DB), we leave the ListObject's Commandvalue
                    If colValue Is Nothing Then Continue For
                    cell = CType(ws.Cells.Item(rngRow, rngColumn + colIndex), Range)
                    If rng Is Nothing Then
                        cell.Value = colValue
                    Else
                        SetCellPivotValue(cell, colValue, lo, key)
                    End If
                Next
            Finally
                app.EnableEvents = True
            End Try

            'Update the value to the databasebound column in the new row
            cell = CType(ws.Cells.Item(rngRow, rngColumn + col), Range)
            If Not IsFormulaCell(cell) Then
                cell.Value = value
            End If
        ElseIf rngIntersect.Rows.Count <= 1 Then
            ' Exactly one matching row is updated. When more than one row is visible, nothing is
            ' written. A comma in the address means the visible cells form several areas, which is
            ' also skipped.
            Dim address As String = rngIntersect.Address()
            If address.IndexOf(","c) > 0 Then Exit Sub
            ' Converts the sheet row to a body-relative row: a body starting at row 5 with the
            ' match at row 9 gives index 5.
            Dim cell As Range = CType(rng.Cells.Item(rngIntersect.Row - rng.Row + 1, col), Range)
            'Update the value to the databasebound column
            If Not IsFormulaCell(cell) Then
                cell.Value = value
            End If
        End If
    End Sub

    Private Shared Function IsFormulaColumn(ByVal r As Range, ByVal column As Integer) As Boolean
        If r Is Nothing Then Return False
        'Check if the 1st cell in the column contains formula
        Dim cell As Range = CType(r.Cells(1, column), Range)
        Return IsFormulaCell(cell)
    End Function

    Private Shared Function IsFormulaCell(ByVal cell As Range) As Boolean
        Dim formula As String = CStr(cell.Formula)
        ' A constant's Formula is its value text, so only text starting with '=' counts as a
        ' formula. Empty cells return False.
        Return (Not String.IsNullOrEmpty(formula) AndAlso formula.Chars(0) = "="c)
    End Function

    Private Shared Sub SetCellPivotValue(ByVal cell As Range, ByVal value As String, _
                                         ByVal lo As Microsoft.Office.Interop.Excel.ListObject, ByVal columnName As String)
        'LO exists
        If IsNumeric(value) Then
            'If the cell is Numeric check whether its number format is General
            '(Text values are stored as Text in Excel, that's why they cannot be covert to numbers, numbers can be stored as Text)
            Dim colrng As Range = lo.ListColumns(columnName).DataBodyRange
            ' Only the first body cell's format is checked, and it stands for the whole column.
            Dim numberFormat As String = CStr(CType(colrng.Cells(1), Range).NumberFormat)
            If String.Equals(numberFormat, "General", StringComparison.Ordinal) OrElse String.Equals(numberFormat, "@", StringComparison.Ordinal) Then
                'Copy the cell with the same value from the database column if exists
                Dim rngFound As Range = colrng.Find(value, LookIn:=XlFindLookIn.xlFormulas, LookAt:=XlLookAt.xlWhole, _
                                                   SearchOrder:=XlSearchOrder.xlByRows, SearchDirection:=XlSearchDirection.xlNext, _
                                                   MatchCase:=False, SearchFormat:=False)
                ' Reusing an existing cell keeps the column's storage type. A number stored as
                ' text is copied with its formatting so it stays text, while typed values are
                ' assigned directly.
                If rngFound IsNot Nothing Then
                    Dim foundValue As Object = rngFound.Value
                    If TypeOf foundValue Is String Then
                        'The value is converted to text by default
                        rngFound.Copy(cell)
                    Else
                        cell.Value = foundValue
                    End If
                    Exit Sub
                End If
            End If
            cell.Value = value
        Else
            'Check that the value is Date
            Dim dateValue As Date
            ' Assigning a Date rather than the string keeps the cell a real date instead of text
            ' read through the current locale.
            If Date.TryParse(value, CultureInfo.InvariantCulture, DateTimeStyles.NoCurrentDateDefault, dateValue) Then
                'To make sure that the date remains real
                'Assign the value as Date
                cell.Value = dateValue
            Else
                cell.Value = value
            End If
        End If
    End Sub

    Private Shared Function GetNumberFormat(ByVal column As ListColumn) As String
        Dim rng As Range = column.DataBodyRange
        ' An empty table has no body, so "General" is returned and values pass through
        ' unformatted.
        If rng Is Nothing Then Return "General"
        rng = CType(rng.Cells(1), Range)
        Return CStr(rng.NumberFormat)
    End Function

    ''' <summary>
    ''' "General" is returned as is. Any other format is read in its local form, which is what TEXT
    ''' expects.
    ''' </summary>
    Private Shared Function GetNumberFormatLocal(ByVal column As ListColumn) As String
        Dim rng As Range = column.DataBodyRange
        If rng Is Nothing Then Return "General"
        rng = CType(rng.Cells(1), Range)
        Dim numberFormat As String = CStr(rng.NumberFormat)
        'If the column has different NumberFormatLocal with "General" NumberFormat,
        'it means that the format was changed through code 
        'and the General format was applied by the BasicController when inserting data
        'In this case the NumberFormatLocal should be applied to the filter
        'Example: a Date column can contain values from different Systems/Cultures
        If String.Equals(numberFormat, "General", StringComparison.Ordinal) Then Return numberFormat
        numberFormat = CStr(rng.NumberFormatLocal)
        Return numberFormat
    End Function

    Friend Shared Function GetDateCellNumberFormat(ByVal ws As Worksheet, ByVal numberFormat As String) As String
        Dim isGeneral As Boolean = String.Equals(numberFormat, "General", StringComparison.Ordinal)
        If Not isGeneral AndAlso Not String.Equals(numberFormat, "m/d/yyyy", StringComparison.Ordinal) Then
            ' A format that is neither "General" nor "m/d/yyyy" and has a 'd' or 'y' after its
            ' first character is already a date pattern and is returned unchanged, without
            ' touching the sheet.
            If numberFormat.IndexOfAny(New Char() {"d"c, "y"c}) > 0 Then Return numberFormat
        End If

        Dim app As Application = ws.Application
        'Disable Application events before changing the Number Format
        app.EnableEvents = False
        Try
            'Get a sample cell
            Dim cell As Range = CType(ws.Cells(2, 255), Range)
            'Save Value & NumberFormat
            Dim value As Object = cell.Value
            Dim cellNumberFormat As String = CStr(cell.NumberFormat)
            'Change number format to the given format
            cell.NumberFormat = numberFormat
            'Set a sample non General value
            cell.Value = New Date(2010, 3, 5)
            'Get the text of the sample value with the non General numberformat
            cell.NumberFormat = cell.NumberFormat 'workaround for XLS
            Dim text As String = CStr(cell.Text)
            'Restore value and NumberFormat
            cell.Value = value
            cell.NumberFormat = cellNumberFormat

            ' The sample date is 5 March 2010, so its formatted text is turned back into a pattern
            ' by replacing each known piece. The longer pieces are replaced first ("2010" before
            ' "10", "03" before "3", "05" before "5") so a year or a padded day is not split. For
            ' example "05.03.10" becomes "05.03.yy", then "05.mm.yy", then "dd.mm.yy".
            If text.IndexOf("3"c) >= 0 Then
                'Replace to the Date Format Specifiers
                numberFormat = text.Replace("2010", "yyyy").Replace("10", "yy").Replace("03", "mm").Replace("3", "m").Replace("05", "dd").Replace("5", "d")
                Return numberFormat
            Else
                'Call this function again and return the Format for the General value
                If isGeneral Then Return numberFormat
                ' The second call passes "General", which returns at the line above when no '3' is
                ' found, so the recursion is at most one level deep.
                Return GetDateCellNumberFormat(ws, "General")
            End If
        Finally
            app.EnableEvents = True
        End Try
    End Function
End Class
End Namespace
