' Collects per-column metadata from an Excel table so it can be published to a database, then
' builds a new table to match the source's formulas and formats. Load builds the list of
' DbPublishColumnInfo entries: a synthetic integer key at index 0, then one entry per list column.
' It types each entry from the linked database object through UpdateFromDbListObject or, failing
' that, from cell values through DefineExcelColumnType. FormatNewListObject later consumes the
' same list: it re-inserts formula columns, rewrites their formulas with AdaptFormula and copies
' the base table's saved format through RestoreFormatsFull. NewExcelColumnName, set in its first
' pass, ties these later renaming steps together.
Option Explicit On
Option Strict On

Imports System.Globalization
Imports Excel = Microsoft.Office.Interop.Excel
Imports Galtario.ConnectionWizard
Imports Galtario.Core
Imports Galtario.Data
Imports Galtario.ExcelCore

Namespace SaveToDB
''' <summary>
''' Restructure/format a list object in preparation for publishing
''' </summary>
Friend NotInheritable Class PublishTable

    ''' <summary>
    ''' Private constructor keeps the class from being instantiated; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Load column information from a list object into the given collection
    ''' </summary>
    ''' <param name="lo">List object to load column information for</param>
    ''' <param name="columnInfoList">Collection to add the column information to</param>
    Friend Shared Sub Load(ByVal lo As Excel.ListObject, _
                           ByVal columnInfoList As IList(Of DbPublishColumnInfo))
        ' When the table shows row numbers, only the first list column is treated as the
        ' row-number column; the flag is cleared once it is used.
        Dim bIsRowNum As Boolean = lo.HasRowNumbers
        ' Index 0 is a synthetic integer key with no column index or Excel name, ranging over the
        ' row positions; a 5-row table gives 0 to 4. It keeps the key role only if no real column
        ' qualifies.
        Dim info As New DbPublishColumnInfo
        With info
            .IsPrimaryKey = True
            .ExcelUniqueValues = True
            .ExcelDataType = DbExcelType.IntegerType
            .ExcelMinValue = 0
            .ExcelMaxValue = lo.ListRows.Count - 1
        End With
        columnInfoList.Add(info)

        For iCol As Integer = 1 To lo.ListColumns.Count
            Dim c As Excel.ListColumn = lo.ListColumns(iCol)
            ' Width, visibility, number format, alignment, wrapping and formula are all read from
            ' the first data cell, so each column is described by its first row.
            Dim valueCell As Excel.Range = CType(c.DataBodyRange.Cells(1, 1), Excel.Range)

            info = New DbPublishColumnInfo
            With info
                .ColumnIndex = iCol
                .ExcelColumnName = c.Name
                .ColumnWidth = CType(valueCell.ColumnWidth, Integer)
                .ColumnHidden = CBool(valueCell.EntireColumn.Hidden)
                .NumberFormat = CStr(valueCell.NumberFormat)
                .HorizontalAlignment = CType(valueCell.HorizontalAlignment, Integer)
                .VerticalAlignment = CType(valueCell.VerticalAlignment, Integer)
                .WrapText = CBool(valueCell.WrapText)
                ' The row-number column gets Variant type and no FieldName, so database matching
                ' and key selection pass over it.
                If bIsRowNum Then
                    bIsRowNum = False
                    .IsRowNum = True
                    .ExcelDataType = DbExcelType.VariantType
                ElseIf CBool(valueCell.HasFormula) Then
                    .IsFormula = True
                    .ExcelDataType = DbExcelType.VariantType
                    .ExcelFormulaR1C1 = CStr(valueCell.FormulaR1C1)
                Else
                    ' Sets the inferred data type, length, scale, value range and
                    ' ExcelUniqueValues from the column's cell values.
                    PublishTable.DefineExcelColumnType(c, info)

                    ' in case excel column has not db correspondent
                    .FieldName = c.Name
                End If
            End With
            columnInfoList.Add(info)
        Next

        ' If every eligible column matched a database field, the key flags come from the database
        ' and the synthetic key is dropped. Otherwise the first column that can be a key and holds
        ' unique values is used.
        If PublishTable.UpdateFromDbListObject(lo, columnInfoList) Then
            columnInfoList(0).IsPrimaryKey = False
        Else
            With columnInfoList
                For i As Integer = 1 To .Count - 1
                    If .Item(i).CanPrimaryKey AndAlso CBool(.Item(i).ExcelUniqueValues) Then
                        .Item(i).IsPrimaryKey = True
                        ' need to reset PK in case row numbers were automatically requested
                        .Item(0).IsPrimaryKey = False
                        Exit For
                    End If
                Next
                If .Item(0).IsPrimaryKey Then
                    ' Only when no real column qualified does the synthetic key stay, and it then
                    ' gets the field name ID.
                    .Item(0).FieldName = "ID"
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Compare the table format in the given list object against standardized, database formats.
    ''' </summary>
    ''' <param name="lo">List object to be compared</param>
    ''' <param name="columnInfoList">Collection of column information</param>
    ''' <returns>True if standardized function available, false if not</returns>
    Private Shared Function UpdateFromDbListObject(ByVal lo As Excel.ListObject, _
                                                   ByVal columnInfoList As IList(Of DbPublishColumnInfo)) _
                                                   As Boolean
        ' Returns False when the table has no linked database object, or when the object is
        ' neither a table/view nor OData. It also returns False as soon as an eligible column has
        ' no matching field; entries checked before that point have already been overwritten.
        Dim loDb As DbListObject = DbListObjects.GetDbListObject(lo)
        If loDb Is Nothing Then
            Return False
        ElseIf loDb.ObjectType.IsDbTableOrView OrElse loDb.ObjectType.IsOData Then
            Dim fieldInfo As DbFieldBaseInfo = Nothing

            ' Use header translations, if any, to override automatic name matching.
            Dim translations As IDictionary(Of String, String) = loDb.HeaderTranslations
            Dim dbFieldName As String = Nothing
            ' Header translations map an Excel header to a database field name. They are applied
            ' first so the field lookup below uses the translated name.
            If Not translations Is Nothing AndAlso translations.Count > 0 Then
                For Each info As DbPublishColumnInfo In columnInfoList
                    If Not info.IsRowNum AndAlso Not info.IsFormula AndAlso _
                            Not String.IsNullOrEmpty(info.ExcelColumnName) AndAlso _
                            translations.TryGetValue(info.ExcelColumnName, dbFieldName) _
                        Then
                        info.FieldName = dbFieldName
                    End If
                Next
            End If

            For Each info As DbPublishColumnInfo In columnInfoList
                If Not info.IsRowNum AndAlso Not info.IsFormula AndAlso Not String.IsNullOrEmpty(info.ExcelColumnName) Then
                    ' Looks up by FieldName when one is set, else by the Excel header. Load
                    ' already sets FieldName to the header for plain columns, so a translation is
                    ' what changes the result.
                    fieldInfo = loDb.GetFieldByName(If(String.IsNullOrEmpty(info.FieldName), info.ExcelColumnName, info.FieldName))
                    If fieldInfo Is Nothing Then
                        Return False
                    Else
                        info.FieldName = fieldInfo.Name
                        info.ExcelDataType = fieldInfo.ExcelDataType
                        info.DbDataType = fieldInfo.DataTypeProperties.FormatDataType( _
                                                fieldInfo.MaxLength, fieldInfo.Precision, fieldInfo.Scale)
                        ' Identity fields also count as keys. The synthetic entry at index 0 has
                        ' no Excel name, so this loop never changes it.
                        info.IsPrimaryKey = fieldInfo.IsPrimaryKey OrElse fieldInfo.IsIdentity
                    End If
                End If
            Next info
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Attempt to derive the best Excel data type from the data available in a list object column.
    ''' </summary>
    Private Shared Sub DefineExcelColumnType(ByVal column As Excel.ListColumn, _
                                             ByVal info As DbPublishColumnInfo)
        ' Every type flag starts True and is cleared by any value that contradicts it. bHasNothing
        ' stays True only when no cell in the column holds a value.
        Dim bHasNothing As Boolean = True
        Dim bIsText As Boolean = True, bIsNumber As Boolean = True, bIsDate As Boolean = True, _
            bIsTime As Boolean = True, bIsBoolean As Boolean = True, bIsUniqueID As Boolean = True
        Dim iMaxLen As Integer = 0, iMaxInt As Integer = 0, iMaxDec As Integer = 0, dMaxValue As Double = 0, _
            dMinValue As Double = 0
        Dim sWarnings As String = String.Empty

        Dim dValue As Double = 0
        Dim sNumString As String
        Dim ipPoint As Integer = 0, iDec As Integer = 0, iInt As Integer = 0
        Dim s As String
        Dim dtValue As Date = Nothing
        Dim bValue As Boolean = False
        Dim guidValue As Guid = Nothing
        Dim timeZero As New TimeSpan(0, 0, 0)

        Dim valueRng As Excel.Range = column.DataBodyRange
        ' The loop reads this array as 1-based, with rows in the first dimension and a single
        ' column.
        Dim valueArray As Object(,) = valueRng.GetRangeValueArray
        Dim uniqueArray As Object()
        Dim uniqueValue As Object
        Dim nextValue As Object
        Dim uniqueIndex As Integer
        ' Sized for every row, but filled only with non-empty values seen before the first empty
        ' cell.
        ReDim uniqueArray(valueRng.Rows.Count - 1)
        For i As Integer = 1 To valueArray.GetUpperBound(0)
            Dim val As Object = valueArray(i, 1)
            If val Is Nothing Then
                info.ExcelHasNothing = True
            Else
                bHasNothing = False
                ' After the first empty cell no more values are collected. uniqueIndex then falls
                ' short of the row count, and the uniqueness check below is skipped.
                If Not info.ExcelHasNothing Then
                    uniqueArray(uniqueIndex) = val
                    uniqueIndex += 1
                End If
                Select Case val.GetType.ToString
                    Case "System.String"
                        ' Strings are trimmed first. Blank strings skip all further checks,
                        ' including the number range tracking, although they were already added to
                        ' uniqueArray.
                        s = Trim(CStr(val))
                        If String.IsNullOrEmpty(s) Then
                            Continue For
                        End If
                        If s.Length > iMaxLen Then
                            iMaxLen = s.Length
                        End If
                        ' A leading zero such as "007" marks the column as text, keeping codes
                        ' with leading zeros out of numeric types.
                        If s.StartsWith("0", StringComparison.Ordinal) Then
                            bIsNumber = False
                        End If
                        If bIsBoolean Then
                            If Not Boolean.TryParse(s, bValue) Then
                                bIsBoolean = False
                            End If
                        End If
                        If bIsNumber Then
                            ' Parsing is tried with the invariant culture and then with Excel's
                            ' culture, so either decimal convention is accepted.
                            ' NumberStyles.Number allows thousands separators, as in "1,234.5".
                            If Not Double.TryParse(s, NumberStyles.Number, CultureInfo.InvariantCulture, dValue) Then
                                If Not Double.TryParse(s, NumberStyles.Number, AddInGlobal.ExcelCultureInfo, dValue) Then
                                    bIsNumber = False
                                End If
                            End If
                        End If
                        If bIsDate Then
                            ' Parsing uses default rules first, then the current culture without a
                            ' default date. bIsTime stays True only while every parsed date has a
                            ' midnight time, which later selects a date-only type.
                            If Not Date.TryParse(s, dtValue) AndAlso _
                                    Not Date.TryParse(s, CultureInfo.CurrentCulture, DateTimeStyles.NoCurrentDateDefault, dtValue) Then
                                bIsDate = False
                                bIsTime = False
                            Else
                                If dtValue.TimeOfDay <> timeZero Then
                                    bIsTime = False
                                End If
                            End If
                        End If
                        If bIsUniqueID Then
                            ' A string of at least 36 characters that parses as a GUID rules out
                            ' date, number and boolean. Any other non-blank string rules out GUID.
                            If s.Length >= 36 AndAlso Guid.TryParse(s, guidValue) Then
                                bIsDate = False
                                bIsTime = False
                                bIsNumber = False
                                bIsBoolean = False
                            Else
                                bIsUniqueID = False
                            End If
                        End If
                    Case "System.Double", "System.Decimal", "System.Int32", "System.Int64"
                        ' type Double is generated by COM automation
                        dValue = CDbl(val)
                        If bIsBoolean AndAlso dValue <> 0 AndAlso dValue <> 1 Then
                            bIsBoolean = False
                        End If
                        bIsUniqueID = False
                    Case "System.DateTime"
                        ' Date cells rule out number, boolean and GUID; a non-midnight time rules
                        ' out a date-only type.
                        bIsBoolean = False
                        bIsNumber = False
                        bIsUniqueID = False
                        dtValue = CDate(val)
                        If dtValue.TimeOfDay <> timeZero Then
                            bIsTime = False
                        End If
                    Case "System.Boolean"
                        ' Boolean cells rule out date, number and GUID but leave text and boolean
                        ' possible.
                        bIsDate = False
                        bIsNumber = False
                        bIsUniqueID = False
                    Case Else
                        sNumString = val.GetType.ToString
                        If sWarnings.IndexOf(sNumString, StringComparison.Ordinal) < 0 Then
                            sWarnings = sWarnings & " " & sNumString
                            ' Each unhandled value type is reported once per column, tracked by
                            ' its name in sWarnings.
                            MsgBox(LocalizationManager.GetString("Unprocessed Excel data type {0}", sNumString), MsgBoxStyle.Exclamation)
                        End If
                End Select

                ' Min and max start at 0, so the range always includes 0. Digits come from the
                ' invariant "G" form: "-12.5" gives 3 integer characters (sign included) and 1
                ' decimal. An exponent form like "1E+20" has no point and counts 5 integer
                ' characters.
                If bIsNumber Then
                    If dValue > dMaxValue Then
                        dMaxValue = dValue
                    ElseIf dValue < dMinValue Then
                        dMinValue = dValue
                    End If
                    sNumString = dValue.ToString("G", CultureInfo.InvariantCulture)
                    ipPoint = sNumString.IndexOf("."c)
                    If ipPoint > 0 Then
                        iInt = ipPoint
                        iDec = sNumString.Length - ipPoint - 1
                        If iDec > iMaxDec Then
                            iMaxDec = iDec
                        End If
                    Else
                        iInt = sNumString.Length
                    End If
                    If iInt > iMaxInt Then
                        iMaxInt = iInt
                    End If
                End If
            End If
        Next i
        ' Uniqueness is tested only when every row contributed a value. The values are sorted and
        ' neighbours compared with Object.Equals. Values that cannot be compared to each other
        ' make the sort throw, and the column is then treated as not unique.
        If uniqueIndex = valueArray.GetUpperBound(0) Then
            info.ExcelUniqueValues = True
            ReDim Preserve uniqueArray(uniqueIndex - 1)
            Try
                Array.Sort(uniqueArray)
                uniqueValue = uniqueArray(0)
                For i As Integer = 1 To uniqueIndex - 1
                    nextValue = uniqueArray(i)
                    If Object.Equals(nextValue, uniqueValue) Then
                        info.ExcelUniqueValues = False
                        Exit For
                    Else
                        uniqueValue = uniqueArray(i)
                    End If
                Next i
            Catch ex As InvalidOperationException
                info.ExcelUniqueValues = False
            Catch ex As ArgumentException
                info.ExcelUniqueValues = False
            Catch ex As InvalidCastException
                info.ExcelUniqueValues = False
            End Try
        End If

        With info
            ' An all-empty column leaves ExcelDataType untouched. The checks run in order: GUID,
            ' boolean, date, number, text. Boolean and date apply only when the values are not
            ' also numbers, so a column of numeric 0 and 1 becomes Integer.
            If bHasNothing Then
            ElseIf bIsUniqueID Then
                .ExcelDataType = DbExcelType.GuidType
            ElseIf bIsBoolean AndAlso Not bIsNumber Then
                .ExcelDataType = DbExcelType.BooleanType
            ElseIf bIsDate AndAlso Not bIsNumber Then
                If bIsTime Then
                    .ExcelDataType = DbExcelType.DateType
                Else
                    .ExcelDataType = DbExcelType.DateTimeType
                End If
            ElseIf bIsNumber Then
                ' No decimals gives Integer. Fractions between 0 and 1 with a ":" in the number
                ' format give Time, since Excel stores times as fractions of a day.
                If iMaxDec = 0 Then
                    .ExcelDataType = DbExcelType.IntegerType
                ElseIf dMinValue >= 0 AndAlso dMaxValue <= 1 AndAlso _
                        .NumberFormat.Contains(":") Then
                    .ExcelDataType = DbExcelType.TimeType
                Else
                    .ExcelDataType = DbExcelType.DoubleType
                End If
                ' Length counts integer digits plus the point and decimals: 3 integer digits and 2
                ' decimals give 6.
                .ExcelMaxLength = iMaxInt + If(iMaxDec = 0, 0, 1 + iMaxDec)
                .ExcelMaxScale = iMaxDec
                .ExcelMaxValue = dMaxValue
                .ExcelMinValue = dMinValue
            Else
                ' Text length is the longest trimmed string seen.
                .ExcelDataType = DbExcelType.StringType
                .ExcelMaxLength = iMaxLen
            End If
        End With
    End Sub

    ''' <summary>
    ''' Places formula columns in the new table, writes their adapted formulas, then copies the base
    ''' table's format onto it. It relies on columnInfoList as filled by Load for baseListObject.
    ''' </summary>
    Public Shared Sub FormatNewListObject(ByVal baseListObject As Excel.ListObject, _
                                          ByVal lo As Excel.ListObject, _
                                          ByVal queryObject As String, _
                                          ByVal columnInfoList As IList(Of DbPublishColumnInfo))
        Dim headerRng As Excel.Range = lo.HeaderRowRange
        Dim app As Excel.Application = headerRng.Application
        Dim bodyRng As Excel.Range
        Dim iFound As Integer
        Dim iNewCol As Excel.ListColumn

        For i As Integer = 0 To columnInfoList.Count - 1
            With columnInfoList.Item(i)
                If .IsFormula Then
                    iFound = -1
                    ' Searches backward for the nearest earlier entry whose FieldName is a header
                    ' of the new table; ApplicationMatch gives its 1-based position.
                    For j As Integer = i - 1 To 0 Step -1
                        iFound = ExcelFunctions.ApplicationMatch(app, columnInfoList.Item(j).FieldName, headerRng, 0)
                        If iFound > 0 Then Exit For
                    Next j
                    ' Events are switched off while columns are added and switched back on in
                    ' Finally, even when Add fails.
                    app.EnableEvents = False
                    Try
                        ' With no match, or a match on the last column, the column is appended and
                        ' the header range re-read. Otherwise it goes right after the match: a
                        ' match at 3 of 5 inserts at 4.
                        If iFound < 1 Or iFound = headerRng.Columns.Count Then
                            iNewCol = lo.ListColumns.Add()
                            headerRng = lo.HeaderRowRange
                        Else
                            iNewCol = lo.ListColumns.Add(iFound + 1)
                        End If
                        iNewCol.Name = .ExcelColumnName
                        ' The name is read back so later renaming uses the name Excel actually
                        ' kept.
                        .NewExcelColumnName = iNewCol.Name
                    Catch ex As System.Runtime.InteropServices.COMException
                        MsgBox(ex.Message & vbNewLine & vbNewLine & ex.StackTrace, MsgBoxStyle.Exclamation, "SaveToDB New ListObject Format Initialization")
                    Finally
                        app.EnableEvents = True
                    End Try
                Else
                    ' Plain columns whose field name is a header of the new table record it as
                    ' their new name. AdaptFormula and RestoreFormatsFull use it to rename
                    ' references.
                    If Not String.IsNullOrEmpty(.FieldName) Then
                        iFound = ExcelFunctions.ApplicationMatch(app, _
                            .FieldName, headerRng, 0)
                        If iFound > 0 Then
                            .NewExcelColumnName = .FieldName
                        End If
                    End If
                End If
            End With
        Next i
        ' A table with no data rows only has its insert row, which then receives the formulas.
        bodyRng = lo.DataBodyRange
        If bodyRng Is Nothing Then
            bodyRng = lo.InsertRowRange
        End If
        app.EnableEvents = False
        Try
            For i As Integer = 0 To columnInfoList.Count - 1
                With columnInfoList.Item(i)
                    ' Only entries placed in the first pass get a formula; it is written to the
                    ' first row of their column.
                    If .IsFormula And Not String.IsNullOrEmpty(.NewExcelColumnName) Then
                        iFound = ExcelFunctions.ApplicationMatch(app, .NewExcelColumnName, headerRng, 0)
                        Try
                            CType(bodyRng.Cells(1, iFound), Excel.Range).FormulaR1C1 = AdaptFormula(.ExcelFormulaR1C1, _
                                                                                                    baseListObject.Name, lo.Name, columnInfoList)
                        Catch ex As System.Runtime.InteropServices.COMException
                            MsgBox(ex.Message & vbNewLine & vbNewLine & ex.StackTrace, MsgBoxStyle.Exclamation, "SaveToDB New ListObject Format Formulas")
                        End Try
                    End If
                End With
            Next i
        Finally
            app.EnableEvents = True
        End Try
        ' Formats are copied after the formulas are in place.
        RestoreFormatsFull(baseListObject, lo, queryObject, columnInfoList)
    End Sub

    Private Shared Function AdaptFormula(ByVal formula As String, _
                                          ByVal oldName As String, _
                                          ByVal newName As String, _
                                          ByVal columnInfoList As IList(Of DbPublishColumnInfo)) As String
        For iFormulaCol As Integer = 0 To columnInfoList.Count - 1
            With columnInfoList.Item(iFormulaCol)
                ' Names that differ only by case are left alone.
                If Not String.IsNullOrEmpty(.NewExcelColumnName) And _
                        Not String.Equals(.NewExcelColumnName, .ExcelColumnName, StringComparison.OrdinalIgnoreCase) Then
                    formula = formula.Replace(String.Format(CultureInfo.InvariantCulture, "[@{0}]", .ExcelColumnName), _
                                              String.Format(CultureInfo.InvariantCulture, "[@{0}]", .NewExcelColumnName))
                    formula = formula.Replace(String.Format(CultureInfo.InvariantCulture, "[@[{0}]]", .ExcelColumnName), _
                                              String.Format(CultureInfo.InvariantCulture, "[@{0}]", .NewExcelColumnName))
                    formula = formula.Replace(String.Format(CultureInfo.InvariantCulture, "],[{0}]", .ExcelColumnName), _
                                              String.Format(CultureInfo.InvariantCulture, "],[{0}]", .NewExcelColumnName))
                End If
            End With
        Next iFormulaCol
        formula = formula.Replace(oldName, newName)
        Return formula
    End Function

    ''' <summary>
    ''' Saves the base table's format under the temporary name Temp, reads it back as XML and clears
    ''' the saved copy. It then edits the XML and applies it to the new table.
    ''' </summary>
    Private Shared Sub RestoreFormatsFull(ByVal baseListObject As Excel.ListObject, _
                                          ByVal lo As Excel.ListObject, _
                                          ByVal queryObject As String, _
                                          ByVal columnInfoList As IList(Of DbPublishColumnInfo))
        Galtario.ExcelFormats.ExcelTableFormat.SaveFormat(baseListObject, "Temp", _
                     "SaveToDB_Data", False, True, True)

        Dim useGenericFormats As Boolean = True
        Dim sFormat As String = DbTableFormat.LoadFormatXML(CType(CType(lo.Parent, Excel.Worksheet).Parent, Excel.Workbook), "Temp", False, useGenericFormats)

        Galtario.ExcelFormats.ExcelTableFormat.ClearFormat(CType(CType(lo.Parent, Excel.Worksheet).Parent, Excel.Workbook), "Temp", _
                     "SaveToDB_Data")
        ' FormulaR1C1 property entries are renamed, so the stored formulas are not applied as that
        ' property over the formulas just written.
        sFormat = sFormat.Replace("property=""FormulaR1C1""", "property=""FormulaR1C1_""")

        For i As Integer = 0 To columnInfoList.Count - 1
            With columnInfoList.Item(i)
                If Not String.IsNullOrEmpty(.NewExcelColumnName) Then
                    ' Column entries keyed by the old Excel name are switched to the new name so
                    ' each format lands on the matching column of the new table.
                    sFormat = sFormat.Replace(String.Format(CultureInfo.InvariantCulture, "column name=""{0}""", .ExcelColumnName), _
                                              String.Format(CultureInfo.InvariantCulture, "column name=""{0}""", .NewExcelColumnName))
                End If
            End With
        Next i

        DbTableFormat.FormatTableFromXML(lo, queryObject, sFormat)
    End Sub

    ''' <summary>
    ''' Applies the per-column formats captured by Load to columns of lo, matched by new name first,
    ''' then by field name.
    ''' </summary>
    Private Shared Sub RestoreFormats(ByVal lo As Excel.ListObject, _
                                      ByVal columnInfoList As IList(Of DbPublishColumnInfo))
        Dim app As Excel.Application = lo.Application
        Dim bodyRng As Excel.Range
        Dim headerRng As Excel.Range
        Dim iFound As Integer

        headerRng = lo.HeaderRowRange
        bodyRng = lo.DataBodyRange
        If bodyRng Is Nothing Then
            bodyRng = lo.InsertRowRange
        End If
        ' The Try wraps the whole loop, so one COM error ends formatting for every later column.
        Try
            For i As Integer = 0 To columnInfoList.Count - 1
                With columnInfoList.Item(i)
                    If Not String.IsNullOrEmpty(.NewExcelColumnName) Then
                        iFound = ExcelFunctions.ApplicationMatch(app, .NewExcelColumnName, headerRng, 0)
                    ElseIf Not String.IsNullOrEmpty(.FieldName) Then
                        iFound = ExcelFunctions.ApplicationMatch(app, .FieldName, headerRng, 0)
                    Else
                        iFound = -1
                    End If
                    If iFound > 0 Then
                        ' A column with no data rows is formatted through its cell in the insert
                        ' row.
                        bodyRng = lo.ListColumns(iFound).DataBodyRange
                        If bodyRng Is Nothing Then
                            bodyRng = CType(lo.InsertRowRange.Cells(1, iFound), Excel.Range)
                        End If
                        ' Entries with no captured NumberFormat are skipped entirely, including
                        ' their width, visibility and alignment.
                        If .NumberFormat IsNot Nothing Then
                            bodyRng.NumberFormat = .NumberFormat
                            bodyRng.ColumnWidth = .ColumnWidth
                            bodyRng.EntireColumn.Hidden = .ColumnHidden
                            bodyRng.HorizontalAlignment = .HorizontalAlignment
                            bodyRng.VerticalAlignment = .VerticalAlignment
                            bodyRng.WrapText = .WrapText
                        End If
                    End If
                End With
            Next i
        Catch ex As System.Runtime.InteropServices.COMException
            MsgBox(ex.Message & vbNewLine & vbNewLine & ex.StackTrace, MsgBoxStyle.Exclamation, "SaveToDB New ListObject Format Apply")
        End Try
    End Sub

End Class
End Namespace
