' Persists and restores Excel formatting for a named set of columns by reading and writing COM
' object properties by name through late binding. On the save side, each listed property is read,
' empty, zero and default values are dropped, and column/field/value rows are appended to the
' shared SaveArray through AddSaveValue. On the load side, the stored three-column block is read
' back from WorkbookAsDB into a case-insensitive cache keyed by column and field. Defaults
' gathered by LoadObjectPropertiesDefault let saving skip anything equal to a default. Because the
' cache and row counter are shared, save and load runs must not overlap, and LoadPropertiesCache
' must run before GetProperty lookups mean anything.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Galtario.ExcelStorage
Imports Excel = Microsoft.Office.Interop.Excel

Namespace Galtario.ExcelFormats
    Partial Friend NotInheritable Class ExcelTableFormat
        ''' <summary>
        ''' A private constructor keeps the class from being instantiated; every other member is
        ''' Shared.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Binding flags that select public instance properties for a get-property reflection
        ''' lookup.
        ''' </summary>
        Private Const GetPublicProperty As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or _
                                                                     Reflection.BindingFlags.Public Or _
                                                                     Reflection.BindingFlags.GetProperty

        ''' <summary>
        ''' Because of the Conditional attribute, calls to this sub are removed from builds without
        ''' DEBUG defined, so in those builds the ByRef flag keeps whatever value the caller passed.
        ''' </summary>
        <System.Diagnostics.Conditional("DEBUG")> _
        Private Shared Sub CheckDisableTableFormat(ByRef disableTableFormat As Boolean)
            ' The switch is read from the diagnostics switches in the application configuration
            ' under the name DisableTableFormat. It can only turn the flag on, never reset it to
            ' False.
            Dim disableTableFormatSwitch As New BooleanSwitch("DisableTableFormat", _
                                                              "Disable table format functionality")
            If disableTableFormatSwitch.Enabled Then
                disableTableFormat = True
            End If
        End Sub

        ''' <summary>
        ''' Every stored block for a set lives under this key in the data sheet, so ClearFormat,
        ''' HasFormat and both cache loaders must build it the same way; invariant culture keeps the
        ''' text identical across locales.
        ''' </summary>
        Private Shared Function DataKey(ByVal setName As String) As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "Column Properties of object [{0}]", setName)
        End Function

        ''' <summary>
        ''' Removes the stored block for the set from the data sheet; HasFormat tests for the same
        ''' key.
        ''' </summary>
        Friend Shared Sub ClearFormat(ByVal wb As Excel.Workbook, ByVal setName As String, _
                                       ByVal dataSheetName As String)
            WorkbookAsDB.ClearData(wb, dataSheetName, DataKey(setName))
        End Sub

        Friend Shared Function HasFormat(ByVal wb As Excel.Workbook, ByVal setName As String, _
                                         ByVal dataSheetName As String) As Boolean
            Return WorkbookAsDB.HasData(wb, dataSheetName, DataKey(setName))
        End Function

        ''' <summary>
        ''' Reads a dotted property path such as Borders(7).LineStyle: each part but the last is
        ''' resolved as a property get, optionally with one argument in parentheses, and the last
        ''' part is read from the object reached. Any runtime error jumps to L0 and leaves the
        ''' result as Nothing.
        ''' </summary>
        Private Shared Function GetObjectProperty(ByVal obj As Object, ByVal prop As String) As Object

            On Error GoTo L0
            Dim PropertyParts() As String
            Dim intParen As Integer
            Dim varArgument As Object
            Dim intCloseParen As Integer
            Dim intPropLoop As Integer

            PropertyParts = Split(prop, ".")

            ' The loop stops one short of the last part, which is read separately after the walk.
            For intPropLoop = LBound(PropertyParts) To UBound(PropertyParts) - 1

                intParen = InStr(1, PropertyParts(intPropLoop), "(")

                If intParen > 0 Then
                    intCloseParen = InStr(1, PropertyParts(intPropLoop), ")")

                    ' An unclosed parenthesis ends the walk early, so the final part is then read
                    ' from the object reached so far.
                    If intCloseParen = 0 Then

                        Exit For

                    End If

                    ' Worked example: for Borders(7), intParen is 8 and intCloseParen is 10, so
                    ' Mid takes 1 character from position 9, giving 7.
                    varArgument = Mid(PropertyParts(intPropLoop), intParen + 1, intCloseParen - intParen - 1)

                    ' Numeric arguments become Long so collections are indexed by position; other
                    ' arguments lose their double quotes, so Item("Sheet1") passes the text Sheet1
                    ' as a key.
                    If IsNumeric(varArgument) Then

                        varArgument = CLng(varArgument)

                    Else

                        varArgument = Replace(varArgument, Chr(34), "")

                    End If

                    obj = CallByName(obj, Mid(PropertyParts(intPropLoop), 1, intParen - 1), VbGet, varArgument)
                Else

                    obj = CallByName(obj, (PropertyParts(intPropLoop)), VbGet)

                End If

            Next intPropLoop

            ' If a step returned Nothing, the final read is skipped and the function returns
            ' Nothing.
            If Not obj Is Nothing Then

                GetObjectProperty = CallByName(obj, PropertyParts(UBound(PropertyParts)), VbGet)

            End If
L0:
        End Function

        ''' <summary>
        ''' Writes a value at the end of a dotted path, walking intermediate parts the same way as
        ''' GetObjectProperty. On Error Resume Next means a failing step is passed over rather than
        ''' ending the sub, and a failed assignment leaves obj holding its previous object.
        ''' </summary>
        Private Shared Sub SetObjectProperty(ByVal obj As Object, ByVal prop As String, ByVal value As Object)

            On Error Resume Next
            Dim PropertyParts() As String
            Dim intParen As Integer
            Dim varArgument As Object
            Dim varNewObject As Object
            Dim varCurrentValue As Object
            Dim ParenPos2 As Integer
            Dim intPropLoop As Integer

            PropertyParts = Split(prop, ".")

            For intPropLoop = LBound(PropertyParts) To UBound(PropertyParts) - 1

                intParen = InStr(1, PropertyParts(intPropLoop), "(")

                If intParen > 0 Then

                    ParenPos2 = InStr(1, PropertyParts(intPropLoop), ")")

                    If ParenPos2 = 0 Then

                        Exit For

                    End If

                    varArgument = Mid(PropertyParts(intPropLoop), _
                           intParen + 1, ParenPos2 - intParen - 1)

                    If IsNumeric(varArgument) Then

                        varArgument = CLng(varArgument)

                    Else : varArgument = Replace(varArgument, Chr(34), "")

                    End If

                    ' Cleared first so that, with errors resumed, a failing indexed get cannot
                    ' leave an object from an earlier step in place.
                    varNewObject = Nothing

                    varNewObject = CallByName(obj, Mid(PropertyParts(intPropLoop), 1, _
                                        intParen - 1), _
                                        VbGet, varArgument)

                    ' If the indexed get gave nothing, the same member is tried without the
                    ' argument before giving up.
                    If varNewObject Is Nothing Then

                        varNewObject = _
                            CallByName(obj, _
                                       Mid(PropertyParts(intPropLoop), 1, intParen - 1), VbGet)
                    End If

                    ' With neither form yielding an object there is nothing to set, so the sub
                    ' ends without writing.
                    If varNewObject Is Nothing Then

                        Exit Sub

                    End If

                    obj = varNewObject

                Else : obj = CallByName(obj, (PropertyParts(intPropLoop)), _
                                        VbGet)

                End If

            Next intPropLoop

            If Not obj Is Nothing Then

                varCurrentValue = CallByName(obj, PropertyParts( _
                                        UBound(PropertyParts)), VbGet)

                ' DBNull on either side is normalized to Nothing, so the comparison below treats a
                ' stored empty value and an unset property alike.
                If Not value Is Nothing AndAlso IsDBNull(value) Then
                    value = Nothing
                End If
                If Not varCurrentValue Is Nothing AndAlso IsDBNull(varCurrentValue) Then
                    varCurrentValue = Nothing
                End If

                ' The property is written only when the value differs, which avoids a COM write of
                ' an unchanged value.
                If varCurrentValue <> value Then
                    CallByName(obj, PropertyParts(UBound(PropertyParts)), VbLet, value)

                End If

            End If

        End Sub

        ''' <summary>
        ''' Captures the current value of each listed property into defaultValues under propParent
        ''' plus the property name, the same key the save methods build, overwriting any earlier
        ''' entry. Nothing values are not recorded.
        ''' </summary>
        Private Shared Sub LoadObjectPropertiesDefault(ByVal obj As Object, ByVal properties() As String, ByVal propParent As String, ByVal defaultValues As IDictionary(Of String, Object))

            Dim value As Object
            For Each currentProperty As String In properties
                value = CallByName(obj, currentProperty, VbGet)

                If value IsNot Nothing Then
                    defaultValues(propParent & currentProperty) = value
                End If
            Next

        End Sub

        ''' <summary>
        ''' Appends one row to SaveArray by advancing SaveArrayRow first, so starting from -1 the
        ''' first row lands at index 0. Nothing adds no row. The column name gets a leading
        ''' apostrophe so Excel keeps it as text, and LoadPropertiesCache strips that prefix on
        ''' reading. Reference values such as strings get the same prefix, so text like =A1 or 001
        ''' is stored literally rather than as a formula or number.
        ''' </summary>
        Private Shared Sub AddSaveValue(ByVal columnName As String, ByVal fieldName As String, ByVal value As Object)
            If Not IsNothing(value) Then
                SaveArrayRow += 1
                SaveArray(SaveArrayRow, 0) = "'" & columnName
                SaveArray(SaveArrayRow, 1) = fieldName
                If IsReference(value) Then
                    SaveArray(SaveArrayRow, 2) = "'" & value
                Else
                    SaveArray(SaveArrayRow, 2) = value
                End If
            End If
        End Sub

        ''' <summary>
        ''' These overloads supply no defaults and a saveFalse of False, forwarding to the
        ''' six-argument version.
        ''' </summary>
        Private Shared Sub SaveObjectProperties(ByVal obj As Object, ByVal properties() As String, ByVal columnName As String, ByVal propParent As String)

            SaveObjectProperties(obj, properties, columnName, propParent, Nothing, False)

        End Sub

        Private Shared Sub SaveObjectProperties(ByVal obj As Object, ByVal properties() As String, ByVal columnName As String, ByVal propParent As String, ByVal saveFalse As Boolean)

            SaveObjectProperties(obj, properties, columnName, propParent, Nothing, saveFalse)

        End Sub

        Private Shared Sub SaveObjectProperties(ByVal obj As Object, ByVal properties() As String, ByVal columnName As String, ByVal propParent As String, ByVal defaultValues As IDictionary(Of String, Object))

            SaveObjectProperties(obj, properties, columnName, propParent, defaultValues, False)

        End Sub

        ''' <summary>
        ''' Reads each listed property and records it through AddSaveValue unless it is empty, zero
        ''' or equal to its recorded default. A getter failure of any of the four caught kinds skips
        ''' only that property, so one unsupported member does not stop the rest.
        ''' </summary>
        Private Shared Sub SaveObjectProperties(ByVal obj As Object, ByVal properties() As String, ByVal columnName As String, ByVal propParent As String, ByVal defaultValues As IDictionary(Of String, Object), ByVal saveFalse As Boolean)
            If obj Is Nothing Then
                Return
            End If
            Dim defaultValue As Object = Nothing
            Dim value As Object
            For Each currentProperty As String In properties
                value = Nothing

                Try
                    value = CallByName(obj, currentProperty, VbGet)
                Catch comExc As COMException
                    ' Not implemented functions in old Excel versions
                    Continue For
                Catch targetExc As TargetInvocationException
                    ' Nested COM exception with code 800A03EC:
                    '  Aplicación-error definido o de objeto
                    '  ocurre accessing CF.BackColor with icon type "3 Arrows Shaded"
                    ' Happens only in Excel 2007 (execution on Excel 2013 occurred OK)
                    Continue For
                Catch argExc As ArgumentException
                    ' A property like Table2.Scope returns this exception when it is
                    ' does not contain a valid object
                    ' This seems to be an heritage of VBA, who did not use to raise 
                    ' exceptions, although Microsoft.Vb.Strings does the same
                    Continue For
                Catch memberExc As MissingMemberException
                    ' Member not found
                    Continue For
                End Try

                ' Nothing and DBNull both mean the property has no value to store.
                If value Is Nothing Then
                    Continue For
                End If
                If IsDBNull(value) Then
                    Continue For
                End If
                If TypeOf value Is String Then
                    If String.IsNullOrEmpty(value) Then
                        Continue For
                    End If
                Else
                    ' Value types pass only when non-zero, except that False, which equals 0, is
                    ' kept when saveFalse is True. Example: Bold False with saveFalse True is
                    ' saved, while Size 0 is skipped either way.
                    If Not IsReference(value) Then
                        If value = 0 Then
                            If saveFalse = False OrElse TypeOf value IsNot Boolean Then
                                Continue For
                            End If
                        ElseIf IsNumeric(value) Then
                            ' It should not happen, but comparing a string with zero may throw
                            '  an exception
                        ElseIf String.IsNullOrEmpty(value) Then
                            Continue For
                        End If
                    Else
                        ' Non-string reference values, such as returned COM objects, are never
                        ' saved by this method.
                        Continue For
                    End If
                End If
                ' With defaults, a value is saved when its key has no default or differs from it,
                ' so only changes from the defaults are stored.
                If defaultValues Is Nothing Then
                    AddSaveValue(columnName, propParent & currentProperty, value)
                Else
                    If Not defaultValues.TryGetValue(propParent & currentProperty, defaultValue) Then
                        AddSaveValue(columnName, propParent & currentProperty, value)
                    Else
                        If Not defaultValue = value Then
                            AddSaveValue(columnName, propParent & currentProperty, value)
                        End If
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Single-property variant: it has no saveFalse option, so False and 0 are always dropped,
        ''' and reference values are filtered only by being empty rather than skipped outright. An
        ''' exception of the caught kinds leaves the property unsaved.
        ''' </summary>
        Private Shared Sub SaveObjectProperty(ByVal obj As Object, ByVal prop As String, ByVal columnName As String, ByVal propParent As String, Optional ByVal defaultValues As IDictionary(Of String, Object) = Nothing)
            Dim value As Object
            Dim defaultValue As Object
            Try
                value = CallByName(obj, prop, VbGet)
                If value Is Nothing Then
                    Return
                End If
                If IsDBNull(value) Then
                    Return
                End If
                If IsReference(value) Then
                    If String.IsNullOrEmpty(value) Then
                        Return
                    End If
                Else
                    If value = 0 Then
                        Return
                    End If
                    If IsNumeric(value) Then
                    ElseIf String.IsNullOrEmpty(value) Then
                        Return
                    End If
                End If
                If defaultValues Is Nothing Then
                    AddSaveValue(columnName, propParent & prop, value)
                Else
                    defaultValue = Nothing
                    If Not defaultValues.TryGetValue(propParent & prop, defaultValue) Then
                        AddSaveValue(columnName, propParent & prop, value)
                    Else
                        If Not defaultValue = value Then
                            AddSaveValue(columnName, propParent & prop, value)
                        End If
                    End If
                End If
            Catch e As COMException
                ' Not implemented functions in old Excel versions
            Catch e As TargetInvocationException
            Catch e As ArgumentException
                ' A property like Table2.Scope returns this exception when it is
                ' does not contain a valid object
                ' This seems to be an heritage of VBA, who did not use to raise 
                ' exceptions, although Microsoft.Vb.Strings does the same
            End Try
        End Sub

        ''' <summary>
        ''' Maps "column_field" keys to stored values; keys compare case-insensitively, so Bold and
        ''' bold refer to the same entry.
        ''' </summary>
        Private Shared PropertiesCache As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>
        ''' Index of the last row written to SaveArray; -1 means no rows yet.
        ''' </summary>
        Private Shared SaveArrayRow As Integer = -1

        ''' <summary>
        ''' Rebuilds the cache from the three-column block stored for the set, replacing the
        ''' contents of both the cache and loadedColumns. A missing block leaves both empty.
        ''' </summary>
        Private Shared Sub LoadPropertiesCache(ByVal wb As Excel.Workbook, ByVal setName As String, ByVal dataSheetName As String, ByVal loadedColumns As IList(Of String))
            PropertiesCache.Clear()
            loadedColumns.Clear()
            Dim values = WorkbookAsDB.LoadArray(wb, dataSheetName, DataKey(setName), 3)
            If values Is Nothing Then
                Return
            End If
            Dim columnName As String = String.Empty
            Dim columns As New HashSet(Of String)
            ' Rows and columns are indexed from 1 here, matching the 1-based array LoadArray
            ' returns.
            For row As Integer = 1 To values.GetUpperBound(0)
                If values(row, 1) Is Nothing Then
                ElseIf CStr(values(row, 1)).StartsWith("'"c, StringComparison.Ordinal) Then
                    values(row, 1) = CStr(values(row, 1)).Substring(1)
                End If
                ' A row without a column name is still cached, under a key that begins with the
                ' underscore.
                PropertiesCache(CStr(values(row, 1)) & "_" & CStr(values(row, 2))) = _
                    values(row, 3)
                ' Column names are collected in order of first appearance, and the HashSet keeps a
                ' column that reappears after others from being listed twice. Example: rows A, A,
                ' B, A give loadedColumns A, B.
                If columnName <> CStr(values(row, 1)) Then
                    columnName = CStr(values(row, 1))
                    If String.IsNullOrEmpty(columnName) Then
                        Continue For
                    End If
                    If columns.Contains(columnName) = False Then
                        columns.Add(columnName)
                        loadedColumns.Add(columnName)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Reads only the column and field columns of the stored block, listing the distinct column
        ''' names and adding to formulaColumns those with a FormulaR1C1 entry. formulaColumns is
        ''' added to but not cleared here, and PropertiesCache is left as it was.
        ''' </summary>
        Private Shared Sub LoadPropertiesCacheColumns(ByVal wb As Excel.Workbook, _
                                                      ByVal setName As String, _
                                                      ByVal dataSheetName As String, _
                                                      ByVal loadedColumns As IList(Of String), _
                                                      ByVal formulaColumns As ISet(Of String))
            loadedColumns.Clear()
            Dim values As Object(,) = WorkbookAsDB.LoadArray(wb, dataSheetName, DataKey(setName), 2)
            If values Is Nothing Then
                Return
            End If
            Dim columnName As String = String.Empty
            Dim columns As New HashSet(Of String)
            For row As Integer = 1 To values.GetUpperBound(0)
                ' Rows with no column name, or an empty one, are skipped entirely, including for
                ' the formula check.
                If values(row, 1) Is Nothing Then
                    Continue For
                End If
                If CStr(values(row, 1)).StartsWith("'"c, StringComparison.Ordinal) Then
                    values(row, 1) = CStr(values(row, 1)).Substring(1)
                End If
                If String.IsNullOrEmpty(CStr(values(row, 1))) Then
                    Continue For
                End If
                If columnName <> CStr(values(row, 1)) Then
                    columnName = CStr(values(row, 1))
                    If columns.Contains(columnName) = False Then
                        columns.Add(columnName)
                        loadedColumns.Add(columnName)
                    End If
                End If
                If CStr(values(row, 2)) = "FormulaR1C1" Then
                    formulaColumns.Add(CStr(values(row, 1)))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns the cached value, or Nothing when the key is absent; both branches return the
        ''' same variable because TryGetValue leaves it Nothing on a miss.
        ''' </summary>
        Private Shared Function GetProperty(ByVal key As String) As Object
            Dim value As Object = Nothing
            If PropertiesCache.TryGetValue(key, value) Then
                Return value
            Else
                Return value
            End If
        End Function

        ''' <summary>
        ''' Same lookup but with a caller-chosen fallback. A missing key can be told apart from a
        ''' stored Nothing only by passing a distinct default.
        ''' </summary>
        Private Shared Function GetProperty(ByVal key As String, ByVal defaultValue As Object) As Object
            Dim value As Object = Nothing
            If PropertiesCache.TryGetValue(key, value) Then
                Return value
            Else
                Return defaultValue
            End If
        End Function

        ''' <summary>
        ''' Property-name lists read or written by name through CallByName; the propParent prefix
        ''' joined to each name forms the stored field key.
        ''' </summary>
        Private Shared PointProperties() As String = {"Type", "Value"}
        Private Shared FormatColorProperties() As String = {"Color", "ThemeColor", "TintAndShade"}
        Private Shared NegativeBarFormatProperties() As String = {"BorderColorType", "ColorType"}
        Private Shared DataBarProperties() As String = {"AxisPosition", "BarFillType", "Direction", "Formula", "PercentMax", "PercentMin", "ShowValue"}
        Private Shared FormatConditionsCellProperties() As String = {"NumberFormat"}
        Private Shared FormatConditionFontProperties() As String = {"Color", "ThemeColor", "TintAndShade", "Name", "Bold", "Italic", "Size", "Strikethrough", "Underline"}
        Private Shared FormatConditionInteriorProperties() As String = {"Color", "Gradient", "InvertIfNegative", "Pattern", "PatternColor", "PatternThemeColor", "PatternTintAndShade", "ThemeColor", "TintAndShade"}
        ''' <summary>
        ''' Border index lists hold XlBordersIndex values: conditional formats cover all four edges,
        ''' while ColumnBorders covers only the left and right edges.
        ''' </summary>
        Private Shared FormatConditionBorders() As Integer = {Excel.XlBordersIndex.xlEdgeLeft, Excel.XlBordersIndex.xlEdgeRight, _
                                                              Excel.XlBordersIndex.xlEdgeTop, Excel.XlBordersIndex.xlEdgeBottom}
        Private Shared FormatConditionBorderProperties() As String = {"LineStyle", "Color", "ThemeColor", "TintAndShade", "Weight"}
        Private Shared GeneralNumberFormatLocal As String
        Private Shared FormatConditionsCommonProperties() As String = {"Type", "Priority", "StopIfTrue"}
        Private Shared FormatConditionsProperties() As String = {"DateOperator", "Formula1", "Formula2", "Operator", "Text", "TextOperator"}
        Private Shared AboveAverageProperties() As String = {"AboveBelow"}
        Private Shared ColorScaleProperties() As String = {"Type", "Value"}
        Private Shared IconSetProperties() As String = {"Formula", "PercentileValues", "ReverseOrder", "ShowIconOnly"}
        Private Shared IconCriteriaProperties() As String = {"Type", "Value", "Operator"}
        Private Shared Top10Properties() As String = {"Percent", "Rank", "TopBottom"}
        Private Shared UniqueValuesProperties() As String = {"DupeUnique"}
        Private Shared FormulaChars() As Char = {"="c, "("c, "+"c, "-"c, "*"c, "/"c, ":"c, ","c, ";"c}

        Private Shared FormatProperties() As String = {"ColumnWidth", "NumberFormat", "HorizontalAlignment", "VerticalAlignment", "WrapText"}

        Private Shared FontProperties() As String = {"Name", "Bold", "Italic", "Size", "Color", "ThemeColor", "TintAndShade"}
        Private Shared InteriorProperties() As String = {"Pattern", "PatternColorIndex", "ThemeColor", "TintAndShade", "PatternTintAndShade"}
        Private Shared ColumnBorders() As Integer = {Excel.XlBordersIndex.xlEdgeLeft, Excel.XlBordersIndex.xlEdgeRight}
        Private Shared ColumnBorderProperties() As String = {"LineStyle", "ColorIndex", "Weight"}

        Private Shared ValidationManualProperties() As String = {"Type", "AlertStyle", "Operator", "Formula1", "Formula2"}
        Private Shared ValidationProperties() As String = {"IgnoreBlank", "InCellDropdown", "InputTitle", "InputMessage", "ErrorTitle", "ErrorMessage", "ShowInput", "ShowError"}

        Private Shared PageSetupManualProperties() As String = {"Orientation", "FitToPagesWide", "FitToPagesTall", "Zoom"}
        ''' <summary>
        ''' PageSetupProperties repeats the six header and footer names that HeaderFooterProperties
        ''' lists on its own.
        ''' </summary>
        Private Shared PageSetupProperties() As String = {"PaperSize", "LeftHeader", "CenterHeader", "RightHeader", "LeftFooter", _
            "CenterFooter", "RightFooter", "LeftMargin", "RightMargin", "TopMargin", "BottomMargin", _
            "HeaderMargin", "FooterMargin", "PrintHeadings", "PrintGridlines", "PrintComments", _
            "CenterHorizontally", "CenterVertically", "Draft", "FirstPageNumber", _
            "Order", "BlackAndWhite", "PrintErrors", "OddAndEvenPagesHeaderFooter", _
            "DifferentFirstPageHeaderFooter", "ScaleWithDocHeaderFooter", "AlignMarginsHeaderFooter"}
        Private Shared HeaderFooterProperties() As String = {"LeftHeader", "CenterHeader", "RightHeader", _
                                                             "LeftFooter", "CenterFooter", "RightFooter"}

    End Class

End Namespace
