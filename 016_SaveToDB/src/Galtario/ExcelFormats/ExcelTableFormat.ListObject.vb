' Saves and restores an Excel table's layout and formatting in a data sheet of the same workbook.
' Each value is keyed by a column header, which can be mapped through ColumnTranslationFunction.
' SaveFormat samples the table and fills the shared SaveArray through AddSaveValue, then writes it
' once through WorkbookAsDB. LoadFormat and LoadFormulasOnly first fill PropertiesCache, from the
' data sheet or from XML, and then read it back with GetProperty using keys such as header &
' "_EntireColumn.Hidden". Both directions activate the table's sheet with events turned off and
' reactivate the user's sheet at the end.
Imports System.Data
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.VisualBasic.FileIO
Imports Galtario.Utils
Imports Galtario.Data
Imports Galtario.Data.DBFunctions
Imports System.Collections.Generic
Imports System.Xml
Imports Galtario.ExcelStorage

Namespace Galtario.ExcelFormats
Partial Friend NotInheritable Class ExcelTableFormat

    ''' <summary>
    ''' True while a debugger runs the add-in; formats are then not saved.
    ''' </summary>
    Private Shared ReadOnly Property IsInDebugMode As Boolean
        Get
            Return Diagnostics.Debugger.IsAttached
        End Get
    End Property

    ''' <summary>
    ''' For each property name, looks up the cached value under columnName &amp; propParent &amp;
    ''' prop and applies it when found. If nothing is cached and a default exists for that property,
    ''' it writes the default only when the current value differs, which avoids needless writes.
    ''' When defaultValues is Nothing, uncached properties keep whatever value they have.
    ''' </summary>
    Private Shared Sub LoadObjectProperties(obj As Object, properties As String(), columnName As String, propParent As String,
                                            Optional defaultValues As IDictionary(Of String, Object) = Nothing)
        Dim p As Object
        Dim currentValue As Object
        Dim defValue As Object = Nothing
        For Each prop As String In properties
            p = GetProperty(columnName & propParent & prop)
            If p IsNot Nothing Then
                SetObjectProperty(obj, prop, p)
            ElseIf defaultValues Is Nothing Then
                'Skip restoring default value
            ElseIf defaultValues.TryGetValue(prop, defValue) Then
                currentValue = GetObjectProperty(obj, prop)
                If Not defValue = currentValue Then
                    SetObjectProperty(obj, prop, defValue)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' HeaderArray is a 1-based 2-D array with one header row, so row 1 is read across every
    ''' column. The list returned is 0-based.
    ''' </summary>
    Private Shared Function GetColumnHeaders(lo As ListObject) As IList(Of String)
        Dim result As New List(Of String)
        Dim headers As Object(,) = lo.HeaderArray
        For colNum As Integer = 1 To headers.GetUpperBound(1)
            result.Add(headers(1, colNum))
        Next
        ' A query table with row numbers turned on gets its first header renamed to "_RowNum", so
        ' that column's saved key stays the same whatever Excel shows. LoadFormat reads this key
        ' as "_RowNum_EntireColumn.Hidden".
        If Not String.Equals(result(0), "_RowNum", StringComparison.Ordinal) Then
            If lo.SourceType = XlListObjectSourceType.xlSrcQuery AndAlso lo.QueryTable.RowNumbers Then
                result(0) = "_RowNum"
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Called with the table, it returns a lookup from displayed header to the header used as the
    ''' storage key. When the function or its result is Nothing, headers are used unchanged.
    ''' </summary>
    Friend Shared Property ColumnTranslationFunction As ColumnTranslationDelegate

    Private Shared Function GetSourceColumnHeaders(lo As ListObject, useTranslationDictionary As Boolean) As IList(Of String)
        Dim result As IList(Of String) = GetColumnHeaders(lo)
        If useTranslationDictionary AndAlso ColumnTranslationFunction IsNot Nothing Then
            Dim translationDictionary = ColumnTranslationFunction.Invoke(lo)
            If translationDictionary IsNot Nothing Then
                ' Only headers found in the lookup are replaced, so untranslated columns keep
                ' their displayed names. For example, a lookup {"Qty" -> "Quantity"} turns the
                ' headers [Qty, Price] into [Quantity, Price].
                For i = 0 To result.Count - 1
                    If translationDictionary.ContainsKey(result(i)) Then
                        result(i) = translationDictionary(result(i))
                    End If
                Next
            End If
        End If
        Return result
    End Function

    Friend Shared Sub SaveFormat(lo As ListObject, setName As String, dataSheetName As String,
                                 isTableViewsFormat As Boolean, useTranslationDictionary As Boolean,
                                 saveValidation As Boolean)
        Dim activeSheet As Object
        Dim app As Application
        Dim loSheet As Worksheet
        Dim loWB As Workbook
        Dim sourceColumns As IList(Of String)
        Dim dataAndTotalsRange As Range
        Dim dataSheet As Worksheet
        Dim defaultColumn0Values As Dictionary(Of String, Object)
        ' Nothing is saved while a debugger is attached.
        If IsInDebugMode Then Exit Sub
        ' From here on, any failing COM call is skipped and execution continues, so a property
        ' that cannot be read is simply left out of the save.
        On Error Resume Next
        '   Default saved values are inferred from a blank column
        '   We will use these to decide whether to save a property
        '     The idea is to minimize the number of values saved

        app = lo.Application
        loSheet = lo.Parent
        loWB = loSheet.Parent
        ' Tables without a header row or with a single column are never saved.
        If Not lo.ShowHeaders Then Exit Sub
        If lo.ListColumns.Count = 1 Then Exit Sub
        dataSheet = loWB.Worksheets(dataSheetName)
        activeSheet = app.ActiveSheet
        ' Events are turned off around each sheet activation so that workbook event handlers do
        ' not fire during the save.
        app.EnableEvents = False
        loSheet.Activate() 'Activating the ListObject sheet avoids problems with 'selective sort' of tables
        app.EnableEvents = True

        ' The array allows 100 saved values per column, in three columns (0..2). For example, a
        ' 5-column table gets rows 0..500. SaveArrayRow = -1 marks it empty, and SaveArrayRow + 1
        ' becomes the row count written at the end.
        ReDim SaveArray(lo.ListColumns.Count * 100, 2)
        SaveArrayRow = -1
        defaultColumn0Values = New Dictionary(Of String, Object)
        '     Set properties to proper default values:

        If Not isTableViewsFormat Then
            'Using a blank rightmost column seems more general, as when sheets column A is occupied by a table...
            Dim defaultRange As Range
            ' This cell is one row above the sheet's last row and one column left of its last
            ' column, assumed blank, so its properties serve as the defaults that column values
            ' are compared against.
            defaultRange = loSheet.Cells(loSheet.Rows.Count - 1, loSheet.Columns.Count - 1)
            LoadRangeDefaultProperties(defaultRange, defaultColumn0Values)
            ' ColumnWidth and NumberFormat are dropped from the defaults, so
            ' SaveColumnRangeProperties gets no default to compare them against.
            defaultColumn0Values.Remove("ColumnWidth")
            defaultColumn0Values.Remove("NumberFormat")
            ' The local "General" number format is captured once from the blank cell and reused on
            ' later calls.
            If String.IsNullOrEmpty(GeneralNumberFormatLocal) Then GeneralNumberFormatLocal = defaultRange.NumberFormatLocal
        End If

        ' The table name is stored under an empty column key.
        AddSaveValue("", "ListObjectName", lo.Name)
        sourceColumns = GetSourceColumnHeaders(lo, useTranslationDictionary)
        dataAndTotalsRange = lo.DataBodyRange
        ' A table with no data rows has no DataBodyRange, so its insert row supplies the cells
        ' sampled below.
        If dataAndTotalsRange Is Nothing Then dataAndTotalsRange = lo.InsertRowRange

        SaveListTotals(lo, sourceColumns)

        '   For each column in the source table, use the source column header as the key
        If Not isTableViewsFormat Then
            SaveTableDesign(lo)
        End If
        ' Only the first data cell of each column is sampled. Header index i maps to table column
        ' i + 1.
        For i = 0 To sourceColumns.Count - 1
            Dim header As String
            Dim currentCol As Range
            header = sourceColumns(i)
            currentCol = dataAndTotalsRange.Cells(1, i + 1)
            AddSaveValue(header, "EntireColumn.Hidden", currentCol.EntireColumn.Hidden)
            ' A table-views format keeps only each column's hidden state, plus the totals, filters
            ' and sort saved outside this loop.
            If isTableViewsFormat Then Continue For
            ' The saved address of the first cell lets LoadFormat work out column order and detect
            ' columns that have moved.
            AddSaveValue(header, "Address", currentCol.Address)
            Dim colFormula As Object
            colFormula = currentCol.FormulaR1C1
            ' Only real formulas are saved. A constant in the first cell does not make its column
            ' a formula column.
            If Left(colFormula, 1) = "=" Then
                AddSaveValue(header, "FormulaR1C1", colFormula)
            End If

            SaveColumnRangeProperties(currentCol, header, defaultColumn0Values)
            If saveValidation Then SaveColumnValidation(currentCol, header)
        Next

        If Not isTableViewsFormat Then
            With dataSheet
                app.EnableEvents = False
                .Rows(.UsedRange.Rows.Count + 100).Delete()
                app.EnableEvents = True
            End With
            SaveFormatConditions(lo, sourceColumns)
        End If
        SaveAutoFilters(lo, sourceColumns)
        SaveSortProperties(lo, sourceColumns)
        If Not isTableViewsFormat Then
            SaveWindowProperties(lo)
            SavePageSetupProperties(loSheet.PageSetup, dataSheet.PageSetup)
        End If

        app.EnableEvents = False
        ' Returns to the sheet that was active before the save.
        activeSheet.Activate()
        app.EnableEvents = True

        ' Writes exactly the filled rows under the key derived from setName.
        WorkbookAsDB.SaveArray(loWB, dataSheetName, DataKey(setName), SaveArray, SaveArrayRow + 1)
    End Sub

    Friend Shared Function LoadFormat(lo As ListObject, setName As String, dataSheetName As String,
                                      isTableViewsFormat As Boolean, useTranslationDictionary As Boolean, root As Xml.XmlNode) As Boolean

        ' Returns False when there is no set name, no header row, or nothing cached for the set,
        ' and True once the load has run.
        If String.IsNullOrEmpty(setName) Then Return False
        On Error Resume Next
        Dim activeSheet As Object
        Dim selectedRange As Range
        Dim app As Application
        Dim dataBodyRange As Range
        Dim targetHeaders As IList(Of String)
        Dim hiddenColumnsRange As Range
        Dim loSheet As Worksheet
        Dim hasRowNumbers As Boolean
        Dim loadedColumns As List(Of String)
        Dim loWS As Workbook

        loSheet = lo.Parent
        loWS = loSheet.Parent

        If Not lo.ShowHeaders Then Return False
        loadedColumns = New List(Of String)
        ' A supplied XML node replaces the data sheet as the source of cached properties.
        If root Is Nothing Then
            LoadPropertiesCache(loWS, setName, dataSheetName, loadedColumns)
        Else
            LoadPropertiesCacheFromXml(root, loadedColumns)
        End If
        If PropertiesCache.Count = 0 Then Return False

        Dim previousSourceAddresses As Dictionary(Of String, Integer) = Nothing
        Dim previousTargetAddresses As Dictionary(Of String, Integer) = Nothing
        Const prefixLength As Integer = 2 'padWidth
        Dim addresses As List(Of String)
        If Not isTableViewsFormat Then
            previousSourceAddresses = New Dictionary(Of String, Integer)
            previousTargetAddresses = New Dictionary(Of String, Integer)
            addresses = New List(Of String)
            '   Addresses are prefixed with their length, so they are listed in column order.
            For Each col In loadedColumns
                Dim val As String
                val = GetProperty(col & "_Address")
                If Not String.IsNullOrEmpty(val) Then
                    ' Each address is prefixed with its two-digit length so a string sort follows
                    ' column order. For example, "$Z$5" becomes "04$Z5" and "$AA$5" becomes
                    ' "05$AA5", so Z sorts before AA. All saved addresses share the first data
                    ' row, so only the column part affects the order.
                    addresses.Add(val.Length.ToString("D2", Globalization.CultureInfo.InvariantCulture) & "$" & val.Replace("$", ""))
                End If
            Next
            addresses.Sort()
            For i = 0 To addresses.Count - 1
                ' Dropping the prefix leaves keys like "$Z5", each mapped to its 1-based position
                ' among the saved columns.
                previousSourceAddresses(addresses(i).Substring(prefixLength)) = i + 1
            Next
        End If
        app = lo.Application
        activeSheet = app.ActiveSheet
        selectedRange = app.Selection

        '       Save active range

        '   select lo sheet to avoid errors when creating tables
        '   lo range is selected on activate, so I have to reset app.Selection to selectedRange
        Dim resetSelectedRange As Range = selectedRange
        ' The table's sheet is activated only when it is not already the active sheet of the same
        ' workbook.
        If activeSheet.Name <> loSheet.Name OrElse activeSheet.Parent.Name <> loWS.Name Then
            app.EnableEvents = False
            loSheet.Activate()
            app.EnableEvents = True
            ' Activating the sheet changes the selection, so that sheet's selection is captured
            ' here and reselected before leaving.
            resetSelectedRange = app.Selection
        End If

        ' This is the whole table range, header included, not just the data body.
        dataBodyRange = lo.Range
        ' Every table column is unhidden first, so only the columns saved as hidden end up hidden.
        dataBodyRange.EntireColumn.Hidden = False
        hasRowNumbers = lo.HasRowNumbers
        If hasRowNumbers Then
            ' The row-number column is hidden by default unless its hidden state was saved.
            If GetProperty("_RowNum_EntireColumn.Hidden") Is Nothing Then
                dataBodyRange.Cells(1, 1).EntireColumn.Hidden = True
            End If
        End If

        If Not isTableViewsFormat Then
            ' Existing validation and conditional formats are cleared before the saved ones are
            ' reapplied. Formula columns are restored before the per-column properties are loaded.
            dataBodyRange.Validation.Delete()
            dataBodyRange.FormatConditions.Delete()
            RestoreFormulaColumns(lo, loadedColumns)
        End If

        targetHeaders = GetSourceColumnHeaders(lo, useTranslationDictionary)
        hiddenColumnsRange = Nothing
        For i = 0 To targetHeaders.Count - 1
            Dim sourceHeader As String = targetHeaders(i)
            Dim columnRange As Range
            Dim hidden As Object = GetProperty(sourceHeader & "_EntireColumn.Hidden")
            ' A column with no saved hidden state gets no properties and no validation applied.
            If hidden Is Nothing Then Continue For 'column properties not in the file.
            columnRange = lo.ListColumns(i + 1).DataBodyRange
            If columnRange Is Nothing Then columnRange = lo.InsertRowRange.Cells(i + 1)
            Dim column0Cell As Range
            column0Cell = columnRange.Cells(1, 1)

            If CBool(hidden) Then
                '   we will hide all hidden columns at once to avoid Excel bug
                If hiddenColumnsRange Is Nothing Then
                    hiddenColumnsRange = column0Cell
                Else
                    ' Hidden columns are collected into one union and hidden in a single step
                    ' after the loop.
                    hiddenColumnsRange = app.Union(column0Cell, hiddenColumnsRange)
                End If
            End If

            If isTableViewsFormat Then Continue For 'Don't update WrapText with tables!

            Dim relativeAddress As String
            relativeAddress = GetProperty(sourceHeader & "_Address")

            If Not String.IsNullOrEmpty(relativeAddress) Then
                ' Builds the same "$" + address-without-dollars key used for the saved positions.
                relativeAddress = "$" & relativeAddress.Replace("$", "")
                Dim locNum As Integer
                '               change the series addresses before we get to it:
                If previousSourceAddresses.TryGetValue(relativeAddress, locNum) Then
                    ' Only moved columns are recorded. For example, if "$C5" was the 3rd saved
                    ' column and now sits at position 5, previousTargetAddresses("$C5") = 5.
                    ' LoadFormatConditions receives both maps.
                    If locNum <> i + 1 Then previousTargetAddresses(relativeAddress) = i + 1
                End If
            End If
            LoadColumnRangeProperties(columnRange, column0Cell, sourceHeader)

            LoadColumnValidation(columnRange, sourceHeader)
        Next

        If hiddenColumnsRange IsNot Nothing Then
            'Hide all hidden columns at once (avoids Excel bug)
            hiddenColumnsRange.EntireColumn.Hidden = True
        End If

        If Not isTableViewsFormat Then
            LoadTableDesign(lo)
            LoadFormatConditions(lo, previousSourceAddresses, previousTargetAddresses)
            LoadWindowProperties(lo)
            LoadPageSetupProperties(lo)
        End If

        LoadSortProperties(lo, targetHeaders, True)
        LoadAutoFilters(lo, targetHeaders)
        LoadListTotals(lo, targetHeaders)

        '   reset Active Sheet & Selected Range
        app.EnableEvents = False
        ' The table sheet's selection is restored first, then the user's sheet is reactivated and
        ' its own selection restored.
        resetSelectedRange.Select()
        activeSheet.Activate()
        selectedRange.Select() 'Restore selection
        app.EnableEvents = True
        Return True
    End Function

    ''' <summary>
    ''' Restores formula columns, hidden columns, wrap text, sort, filters and totals from the data
    ''' sheet only. It uses ListColumn.Name directly, with no header translation and no "_RowNum"
    ''' renaming. Returns False when setName is empty or nothing is cached.
    ''' </summary>
    Friend Shared Function LoadFormulasOnly(lo As ListObject, setName As String, dataSheetName As String) As Boolean
        If String.IsNullOrEmpty(setName) Then Return False
        On Error Resume Next
        Dim loWS As Workbook
        Dim loSheet As Worksheet
        Dim app As Application
        loSheet = lo.Parent
        loWS = loSheet.Parent

        app = lo.Application

        '   Restore FormulaR1C1 columns:
        Dim loadedColumns As New List(Of String)
        LoadPropertiesCache(loWS, setName, dataSheetName, loadedColumns)
        If PropertiesCache.Count = 0 Then Return False

        RestoreFormulaColumns(lo, loadedColumns)

        ' True only when the table has data rows. Wrap text is handled only in that case.
        Dim hasTable = lo.DataBodyRange IsNot Nothing

        Dim headers As New List(Of String)
        Dim hiddenColumns As New List(Of ListColumn)
        Dim visColumns As New List(Of ListColumn)
        Dim wrapTextColumns As New List(Of ListColumn)
        Dim notWrapTextColumns As New List(Of ListColumn)

        Dim isHidden As Object
        For Each myColumn As ListColumn In lo.ListColumns
            Dim currentHeader As String = myColumn.Name
            headers.Add(currentHeader)
            isHidden = GetProperty(currentHeader & "_EntireColumn.Hidden")
            If isHidden IsNot Nothing AndAlso CBool(isHidden) Then
                hiddenColumns.Add(myColumn)
            Else
                visColumns.Add(myColumn)
            End If

            If hasTable Then
                isHidden = GetProperty(currentHeader & "_WrapText")
                ' The variable is reused for WrapText. A column with no saved value counts as not
                ' wrapped.
                If isHidden Is Nothing Then isHidden = False
                If CBool(isHidden) Then
                    wrapTextColumns.Add(myColumn)
                Else
                    notWrapTextColumns.Add(myColumn)
                End If
            End If
        Next

        ' Whichever state has more columns is applied to the whole table, and only the minority is
        ' then changed through one union. For example, 10 columns with 2 hidden: unhide all, then
        ' hide 2. Ties take this branch.
        If visColumns.Count >= hiddenColumns.Count Then
            '   we show whole table to avoid weird exceptions
            lo.Range.EntireColumn.Hidden = False
            If hiddenColumns.Count > 0 Then
                Dim hiddenUnion = hiddenColumns(0).Range
                For i = 1 To hiddenColumns.Count - 1
                    hiddenUnion = app.Union(hiddenUnion, hiddenColumns(i).Range)
                Next
                hiddenUnion.EntireColumn.Hidden = True
            End If
        Else
            lo.Range.EntireColumn.Hidden = True
            If visColumns.Count > 0 Then
                Dim visUnion = visColumns(0).Range
                For i = 1 To visColumns.Count - 1
                    visUnion = app.Union(visUnion, visColumns(i).Range)
                Next
                visUnion.EntireColumn.Hidden = False
            End If
        End If

        If hasTable Then
            ' Same majority rule as for hidden columns, applied to WrapText on the data body only.
            If notWrapTextColumns.Count >= wrapTextColumns.Count Then
                lo.DataBodyRange.WrapText = False
                If wrapTextColumns.Count > 0 Then
                    Dim wrapTextUnion = wrapTextColumns(0).DataBodyRange
                    For i = 1 To wrapTextColumns.Count - 1
                        wrapTextUnion = app.Union(wrapTextUnion, wrapTextColumns(i).DataBodyRange)
                    Next
                    wrapTextUnion.WrapText = True
                End If
            Else
                lo.DataBodyRange.WrapText = True
                If notWrapTextColumns.Count > 0 Then
                    Dim noWrapTextUnion = notWrapTextColumns(0).DataBodyRange
                    For i = 1 To notWrapTextColumns.Count - 1
                        noWrapTextUnion = app.Union(noWrapTextUnion, notWrapTextColumns(i).DataBodyRange)
                    Next
                    noWrapTextUnion.WrapText = False
                End If
            End If
        End If

        LoadSortProperties(lo, headers, False)
        LoadAutoFilters(lo, headers)

        LoadListTotals(lo, headers)

        Return True

    End Function

    ''' <summary>
    ''' Reads only the column lists for a saved set: every loaded column, plus those with saved
    ''' formulas. No table is needed.
    ''' </summary>
    Friend Shared Sub GetFormatColumns(wb As Workbook, setName As String, dataSheetName As String,
                                       loadedColumns As IList(Of String), formulaColumns As ISet(Of String))
        LoadPropertiesCacheColumns(wb, setName, dataSheetName, loadedColumns, formulaColumns)
    End Sub

End Class
End Namespace
