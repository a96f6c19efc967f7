' Rebuilds Excel conditional formats on a range from stored properties, each looked up under a key
' made of the column name, a parent prefix and a property path. LoadFormatCondition picks the
' FormatConditions.Add call that matches the stored condition type, then fills in cell, criteria
' or icon settings through the class's loader helpers. For expression conditions it first runs the
' formula through ShiftFormulaColumns and AdaptFormula. COM, reflection and argument errors go
' into a shared error builder instead of being thrown. CreateAbsentSheets adds any sheets named in
' a formula's sheet-qualified references that the workbook lacks.
Imports Galtario.ExcelCore
Imports num = System.Globalization.NumberStyles
Imports xl = Microsoft.Office.Interop.Excel
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Linq
Imports lp = Galtario.Core.LocalizationManager
Imports Galtario.Data

Namespace Galtario.ExcelFormats
Partial Friend NotInheritable Class ExcelTableFormat

    ''' <summary>
    ''' Returns the new condition, or Nothing in three cases: the type is not handled, a required
    ''' stored formula is missing, or Excel rejects a call. Only the last case writes to errors.
    ''' Every key has the form columnName &amp; propParent &amp; property, so the caller picks which
    ''' saved condition is read through propParent.
    ''' </summary>
    Private Shared Function LoadFormatCondition(fcType As Object, fcRange As xl.Range, columnName As String, propParent As String, ByRef tempSheet As xl.Worksheet, errors As System.Text.StringBuilder, srcAddressColumns As Dictionary(Of String, Integer), newAddressColumns As Dictionary(Of String, Integer)) As Object

        Dim fc As Object = Nothing
        Dim errorMessage As String = Nothing
        Dim value As Object
        Dim fcOperator As Object

        Try
            Select Case fcType
                Case xl.XlFormatConditionType.xlBlanksCondition, xl.XlFormatConditionType.xlErrorsCondition, xl.XlFormatConditionType.xlNoBlanksCondition, xl.XlFormatConditionType.xlNoErrorsCondition
                    fc = fcRange.FormatConditions.Add(CType(fcType, xl.XlFormatConditionType))
                    LoadFormatConditionCellProperties(fc, columnName, propParent)
                    ' fc is typed Object, so StopIfTrue is set through late binding and works for
                    ' every condition class returned by the Add calls.
                    fc.StopIfTrue = GetProperty(columnName & propParent & "StopIfTrue")

                Case xl.XlFormatConditionType.xlCellValue
                    value = GetProperty(columnName & propParent & "Formula1")
                    fcOperator = CInt(GetProperty(columnName & propParent & "Operator"))
                    ' If no Formula1 was stored, no condition is created and the method returns
                    ' Nothing without logging anything.
                    If value IsNot Nothing AndAlso fcOperator IsNot Nothing Then
                        fc = fcRange.FormatConditions.Add(CType(fcType, xl.XlFormatConditionType), fcOperator, value)
                        LoadFormatConditionCellProperties(fc, columnName, propParent)
                        fc.StopIfTrue = GetProperty(columnName & propParent & "StopIfTrue")
                    End If

                Case xl.XlFormatConditionType.xlExpression
                    value = GetProperty(columnName & propParent & "Formula1")
                    If Not String.IsNullOrEmpty(CStr(value)) Then
                        ' Absolute column references are remapped to the source layout first.
                        ' After that, AdaptFormula rewrites the formula for the target range,
                        ' using the address stored under columnName & "_Address".
                        value = ShiftFormulaColumns(CStr(value), srcAddressColumns, newAddressColumns)
                        value = AdaptFormula(fcRange, CStr(value), CStr(GetProperty(columnName & "_Address")), tempSheet)
                        ' Excel reads relative references in an expression condition against the
                        ' active cell. Selecting the target range first keeps those references
                        ' anchored to it.
                        fcRange.Select()
                        fc = fcRange.FormatConditions.Add(CType(fcType, xl.XlFormatConditionType), , value)
                        LoadFormatConditionCellProperties(fc, columnName, propParent)
                        fc.StopIfTrue = GetProperty(columnName & propParent & "StopIfTrue")
                    End If

                Case xl.XlFormatConditionType.xlTextString
                    value = GetProperty(columnName & propParent & "Text")
                    fcOperator = CInt(GetProperty(columnName & propParent & "TextOperator"))
                    ' The arguments are positional: Type, Operator, Formula1, Formula2, String,
                    ' TextOperator. The stored text goes into String and the operator into
                    ' TextOperator.
                    fc = fcRange.FormatConditions.Add(CType(fcType, xl.XlFormatConditionType), , , , value, fcOperator)
                    LoadFormatConditionCellProperties(fc, columnName, propParent)
                    fc.StopIfTrue = GetProperty(columnName & propParent & "StopIfTrue")

                Case xl.XlFormatConditionType.xlTimePeriod
                    fcOperator = CInt(GetProperty(columnName & propParent & "DateOperator"))
                    ' The date operator is the seventh positional argument (DateOperator); the
                    ' ones before it are left empty.
                    fc = fcRange.FormatConditions.Add(CType(fcType, xl.XlFormatConditionType), , , , , , fcOperator)
                    LoadFormatConditionCellProperties(fc, columnName, propParent)
                    fc.StopIfTrue = GetProperty(columnName & propParent & "StopIfTrue")

                Case xl.XlFormatConditionType.xlAboveAverageCondition
                    fc = fcRange.FormatConditions.AddAboveAverage()
                    LoadObjectProperties(fc, AboveAverageProperties, columnName, propParent, Nothing)
                    LoadFormatConditionCellProperties(fc, columnName, propParent)
                    fc.StopIfTrue = GetProperty(columnName & propParent & "StopIfTrue")

                Case xl.XlFormatConditionType.xlColorScale
                    value = GetProperty(columnName & propParent & "ColorScaleCriteria(3).Type")
                    ' The number of criteria comes from whether a third criterion was saved. If a
                    ' ColorScaleCriteria(3).Type key exists, a 3-color scale is built; otherwise a
                    ' 2-color scale.
                    value = If(IsNothing(value), 2, 3)
                    fc = fcRange.FormatConditions.AddColorScale(CInt(value))
                    Dim criteria As xl.ColorScaleCriteria = CType(CallByName(fc, "ColorScaleCriteria", CallType.Get), xl.ColorScaleCriteria)
                    For i As Integer = 1 To criteria.Count
                        Dim criterion As xl.ColorScaleCriterion = CType(CallByName(criteria, "Item", CallType.Get, i), xl.ColorScaleCriterion)
                        ' Each criterion reads its values under a numbered prefix. For example,
                        ' for i = 2 the keys start with propParent & "ColorScaleCriteria(2).".
                        LoadObjectProperties(criterion, ColorScaleProperties, columnName, propParent & String.Format(CultureInfo.InvariantCulture, "ColorScaleCriteria({0}).", i), Nothing)
                        Dim formatColor As Object = Nothing
                        formatColor = CallByName(criterion, "FormatColor", CallType.Get)
                        If formatColor IsNot Nothing Then
                            ' FormatColor is loaded under its own nested prefix, and only when the
                            ' criterion returns one.
                            LoadObjectProperties(formatColor, FormatColorProperties, columnName, propParent & String.Format(CultureInfo.InvariantCulture, "ColorScaleCriteria({0}).FormatColor.", i), Nothing)
                        End If
                    Next

                Case xl.XlFormatConditionType.xlDatabar
                    fc = fcRange.FormatConditions.AddDatabar()
                    ' Data bar settings, including any stop flag, are left entirely to
                    ' LoadFormatConditionDataBar. No StopIfTrue is set here.
                    LoadFormatConditionDataBar(CType(fc, xl.Databar), columnName, propParent)

                Case xl.XlFormatConditionType.xlIconSets
                    fc = fcRange.FormatConditions.AddIconSetCondition()
                    Dim iconSetCondition As xl.IconSetCondition = CType(fc, xl.IconSetCondition)
                    With iconSetCondition
                        ' Worksheet.Parent is the workbook. The icon set is chosen from its
                        ' IconSets collection by the stored ID.
                        .IconSet = fcRange.Worksheet.Parent.IconSets(CInt(GetProperty(columnName & propParent & "IconSet.ID")))
                        value = GetProperty(columnName & propParent & "PercentileValues")
                        If value IsNot Nothing Then
                            .PercentileValues = CBool(value)
                        End If
                        .ShowIconOnly = CBool(GetProperty(columnName & propParent & "ShowIconOnly"))
                        .ReverseOrder = CBool(GetProperty(columnName & propParent & "ReverseOrder"))
                        ' Up to five criteria are checked. An icon, type or value is applied only
                        ' when a key for it was stored, so sets with fewer icons never touch the
                        ' extra indexes.
                        For i As Integer = 1 To 5
                            value = GetProperty(columnName & propParent & "IconCriteria(" & CStr(i) & ").Icon")
                            If value IsNot Nothing Then
                                .IconCriteria(i).Icon = CType(value, xl.XlIcon)
                            End If
                            fcOperator = GetProperty(columnName & propParent & "IconCriteria(" & CStr(i) & ").Operator")
                            If fcOperator IsNot Nothing Then
                                value = GetProperty(columnName & propParent & "IconCriteria(" & CStr(i) & ").Type")
                                ' When an operator is stored, criterion 1 receives only that
                                ' operator. Later criteria fall back to a number type and a value
                                ' of 0 when their type or value is missing.
                                If i <> 1 Then
                                    If value Is Nothing Then
                                        .IconCriteria(i).Type = xl.XlConditionValueTypes.xlConditionValueNumber
                                    Else
                                        .IconCriteria(i).Type = CType(value, xl.XlConditionValueTypes)
                                    End If
                                End If
                                value = GetProperty(columnName & propParent & "IconCriteria(" & CStr(i) & ").Value")
                                If i <> 1 Then
                                    If value Is Nothing Then
                                        .IconCriteria(i).Value = 0
                                    Else
                                        .IconCriteria(i).Value = value
                                    End If
                                End If
                                .IconCriteria(i).[Operator] = CInt(fcOperator)
                            Else
                                ' With no stored operator, the type and value are copied only if
                                ' present; otherwise Excel's defaults stay.
                                value = GetProperty(columnName & propParent & "IconCriteria(" & CStr(i) & ").Type")
                                If value IsNot Nothing Then
                                    .IconCriteria(i).Type = CType(value, xl.XlConditionValueTypes)
                                End If
                                value = GetProperty(columnName & propParent & "IconCriteria(" & CStr(i) & ").Value")
                                If value IsNot Nothing Then
                                    .IconCriteria(i).Value = value
                                End If
                            End If
                        Next
                    End With

                Case xl.XlFormatConditionType.xlTop10
                    fc = fcRange.FormatConditions.AddTop10()
                    LoadObjectProperties(fc, Top10Properties, columnName, propParent, Nothing)
                    LoadFormatConditionCellProperties(fc, columnName, propParent)
                    fc.StopIfTrue = GetProperty(columnName & propParent & "StopIfTrue")

                Case xl.XlFormatConditionType.xlUniqueValues
                    fc = fcRange.FormatConditions.AddUniqueValues()
                    LoadObjectProperties(fc, UniqueValuesProperties, columnName, propParent, Nothing)
                    LoadFormatConditionCellProperties(fc, columnName, propParent)
                    fc.StopIfTrue = GetProperty(columnName & propParent & "StopIfTrue")

                Case Else
                    ' An unrecognized type returns here quietly, so no entry is added to errors.
                    Return Nothing
            End Select

            Return fc

        Catch ex As COMException
            errorMessage = ex.Message
        Catch ex As TargetInvocationException
            errorMessage = ex.Message
        Catch ex As ArgumentException
            errorMessage = ex.Message
        End Try

        ' The format arguments fill the placeholders: {0} is a line break, {1} the column, {2} the
        ' condition type and {3} the caught message.
        errors.AppendLine(lp.GetString("Column: {1}{0}Type: {2}{0}Error: {3}", vbCrLf, columnName, fcType.ToString(), errorMessage))
        Return Nothing

    End Function

    ''' <summary>
    ''' Walks each "!" in the formula and takes the sheet name as the text between the last
    ''' FormulaChars character and that "!", with quotes removed. Any name the workbook lacks gets a
    ''' new sheet with that name.
    ''' </summary>
    Friend Shared Sub CreateAbsentSheets(wb As xl.Workbook, activeSheet As xl.Worksheet, formula As String)

        Dim pos As Integer = formula.IndexOf("!"c)
        ' Formulas without a sheet qualifier need no sheets. A "!" at index 0 also skips the loop,
        ' because the loop condition is pos > 0.
        If pos < 0 Then Return

        Dim lastSheet As Object = Nothing
        Dim checkedNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        Do While pos > 0
            Dim leftPart As String = formula.Substring(0, pos)
            ' LastIndexOfAny gives -1 when no delimiter precedes the "!", so start becomes 0 and
            ' the whole left part is taken as the name.
            Dim start As Integer = leftPart.LastIndexOfAny(FormulaChars) + 1
            If start >= 0 Then
                Dim sheetName As String = leftPart.Substring(start).Replace("'", "")
                ' The set ignores case, so each name is checked once per call. Names are added
                ' even when sheet creation failed, so a failing name is never retried.
                If Not checkedNames.Contains(sheetName) Then
                    If Not ExcelFunctions.SheetExists(wb, sheetName) Then
                        Dim newSheet As xl.Worksheet = Nothing
                        Try
                            If lastSheet Is Nothing Then lastSheet = activeSheet
                            ' The first new sheet goes after the active sheet and each later one
                            ' after the previous, so new sheets keep the order in which they
                            ' appear in the formula.
                            newSheet = CType(wb.Sheets.Add(, lastSheet), xl.Worksheet)
                            newSheet.Name = sheetName
                            lastSheet = newSheet
                        Catch ex As COMException
                            ' A sheet that could not take the name is removed again.
                            If newSheet IsNot Nothing Then
                                Try
                                    newSheet.Delete()
                                Catch
                                End Try
                            End If
                        End Try
                    End If
                    checkedNames.Add(sheetName)
                End If
            End If
            ' The search resumes just past the current "!". When no more are found, IndexOf
            ' returns -1 and the loop ends.
            pos = formula.IndexOf("!"c, pos + 1)
        Loop

        If lastSheet IsNot Nothing Then
            ' Sheets.Add makes the new sheet active, so the original sheet is activated again
            ' whenever at least one sheet was added.
            DirectCast(activeSheet, xl._Worksheet).Activate()
        End If

    End Sub

    ''' <summary>
    ''' Rewrites each address key of newAddressColumns that appears in the formula. It is replaced
    ''' with the srcAddressColumns key that maps to the same column number, and only absolute
    ''' references are affected.
    ''' </summary>
    Private Shared Function ShiftFormulaColumns(formula As String, srcAddressColumns As Dictionary(Of String, Integer), newAddressColumns As Dictionary(Of String, Integer)) As String

        ' With no new layout, or no "$" in the formula, there is nothing to remap and the formula
        ' comes back unchanged.
        If newAddressColumns Is Nothing OrElse newAddressColumns.Count = 0 OrElse formula.IndexOf("$"c) < 0 Then Return formula

        Dim replaced As Boolean = False

        ' Longer keys are tried first so a shorter key cannot break a longer match. For example,
        ' "$A$1" must not rewrite part of "$A$10" before "$A$10" itself is handled.
        For Each address As String In newAddressColumns.Keys.OrderByDescending(Function(k) k.Length)
            If formula.IndexOf(address, StringComparison.Ordinal) >= 0 Then
                Dim column As Integer = newAddressColumns(address)
                For Each kv As KeyValuePair(Of String, Integer) In srcAddressColumns
                    ' The first source entry with the same column wins. When no entry matches, the
                    ' address stays as it is.
                    If kv.Value = column Then
                        replaced = True
                        ' Each "$" in the inserted text is tagged with a NUL character. Later,
                        ' shorter keys, which all contain "$", therefore cannot match text that
                        ' was already replaced.
                        formula = formula.Replace(address, kv.Key.Replace("$", "$" & vbNullChar))
                        Exit For
                    End If
                Next
            End If
        Next

        If replaced Then
            ' Once all keys have been processed, the NUL tags are removed so plain "$" references
            ' remain.
            formula = formula.Replace("$" & vbNullChar, "$")
        End If

        Return formula

    End Function

End Class
End Namespace
