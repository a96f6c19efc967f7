' Saves and restores the formatting of Excel conditional formats for a table column, writing each
' value under a dotted key that starts with the caller's propParent prefix. SaveFormatCondition
' writes the properties every condition shares, then branches on the condition's Type to pick the
' property list for that kind. For kinds that format cells, it hands number format, font, interior
' and borders to SaveFormatConditionCellProperties. LoadFormatConditionCellProperties reads cell
' formatting back using the same Font., Interior. and BorderN. key prefixes. All three methods run
' under On Error Resume Next, so a property one condition lacks is skipped instead of stopping the
' rest.
Imports System.Globalization
Imports Galtario.Core

Namespace Galtario.ExcelFormats
    Partial Friend NotInheritable Class ExcelTableFormat

        ''' <summary>
        ''' Reads the condition's cell formatting through late binding and saves it under
        ''' propParent. Font, Interior and each listed border are saved with their own sub-prefix.
        ''' </summary>
        Private Shared Sub SaveFormatConditionCellProperties(ByVal fcObj As Object, ByVal columnName As String, ByVal propParent As String)
            On Error Resume Next
            Dim tmpObj As Object
            Dim tmpValue As Object
            Dim tmpBorder As Object
            Dim tmpBorderIndex As Integer

            ' A NumberFormat equal to GeneralNumberFormatLocal is stored as the literal "General";
            ' any other value is stored unchanged.
            tmpValue = CallByName(fcObj, "NumberFormat", CallType.Get)
            If Not tmpValue Is Nothing Then
                If tmpValue.ToString = GeneralNumberFormatLocal Then tmpValue = "General"
                AddSaveValue(columnName, propParent & "NumberFormat", tmpValue)
            End If

            tmpObj = CallByName(fcObj, "Font", CallType.Get)
            If Not tmpObj Is Nothing Then
                SaveObjectProperties(tmpObj, FormatConditionFontProperties, columnName, propParent & "Font.")
            End If

            ' Under On Error Resume Next, a failed assignment leaves the variable's old value in
            ' place. Without this reset, a missing Interior would save the Font object again under
            ' the Interior prefix.
            tmpObj = Nothing
            tmpObj = CallByName(fcObj, "Interior", CallType.Get)
            If Not tmpObj Is Nothing Then
                SaveObjectProperties(tmpObj, FormatConditionInteriorProperties, columnName, propParent & "Interior.")
            End If

            For Each tmpBorderIndex In FormatConditionBorders
                ' Reset on every pass for the same reason, so a border that can't be fetched is
                ' skipped rather than saved with the previous border's values.
                tmpBorder = Nothing
                tmpBorder = fcObj.Borders(tmpBorderIndex)
                If Not tmpBorder Is Nothing Then
                    ' Invariant culture keeps the index as plain digits. For example, an entry of
                    ' 7 gives the prefix propParent & "Border7.".
                    SaveObjectProperties(tmpBorder, FormatConditionBorderProperties, columnName, propParent & String.Format(CultureInfo.InvariantCulture, "Border{0}.", tmpBorderIndex))
                End If
            Next
        End Sub
        ''' <summary>
        ''' Applies saved values back onto an existing condition, in the same order and with the
        ''' same key prefixes as the save routine.
        ''' </summary>
        Private Shared Sub LoadFormatConditionCellProperties(ByVal fcObj As Object, ByVal columnName As String, ByVal propParent As String)
            On Error Resume Next
            Dim tmpObj As Object
            Dim tmpBorder As Object
            Dim tmpBorderIndex As Integer

            ' The cell-level list is applied directly to the condition object under propParent
            ' itself, with no sub-prefix.
            LoadObjectProperties(fcObj, FormatConditionsCellProperties, columnName, propParent, Nothing)

            tmpObj = CallByName(fcObj, "Font", CallType.Get)
            If Not tmpObj Is Nothing Then
                LoadObjectProperties(tmpObj, FormatConditionFontProperties, columnName, propParent & "Font.", Nothing)
            End If

            ' Cleared so that a failed Interior lookup can't reapply the Font values to the Font
            ' object.
            tmpObj = Nothing
            tmpObj = CallByName(fcObj, "Interior", CallType.Get)
            If Not tmpObj Is Nothing Then
                LoadObjectProperties(tmpObj, FormatConditionInteriorProperties, columnName, propParent & "Interior.", Nothing)
            End If

            For Each tmpBorderIndex In FormatConditionBorders
                tmpBorder = Nothing
                tmpBorder = fcObj.Borders(tmpBorderIndex)
                If Not tmpBorder Is Nothing Then
                    LoadObjectProperties(tmpBorder, FormatConditionBorderProperties, columnName, propParent & String.Format(CultureInfo.InvariantCulture, "Border{0}.", tmpBorderIndex), Nothing)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Saves one conditional format. The common list is written first, then a type-specific
        ''' list, plus cell formatting for the kinds that have it.
        ''' </summary>
        Private Shared Sub SaveFormatCondition(ByVal fcObj As Object, ByVal columnName As String, ByVal propParent As String)
            On Error Resume Next
            Dim tmpType As Object
            Dim tmpColorScaleCriteria As Microsoft.Office.Interop.Excel.ColorScaleCriteria
            Dim tmpColorScaleCriterion As Microsoft.Office.Interop.Excel.ColorScaleCriterion
            Dim tmpColor As Object
            Dim tmpCrtIndex As Integer
            Dim tmpiCrtCnt As Integer
            Dim tmpIconCrit As Microsoft.Office.Interop.Excel.IconCriteria

            ' Written for every condition, including types that match none of the Case branches
            ' below.
            SaveObjectProperties(fcObj, FormatConditionsCommonProperties, columnName, propParent)

            tmpType = fcObj.Type
            Select Case tmpType
                Case Microsoft.Office.Interop.Excel.XlFormatConditionType.xlBlanksCondition, _
                     Microsoft.Office.Interop.Excel.XlFormatConditionType.xlErrorsCondition, _
                     Microsoft.Office.Interop.Excel.XlFormatConditionType.xlNoBlanksCondition, _
                     Microsoft.Office.Interop.Excel.XlFormatConditionType.xlNoErrorsCondition, _
                     Microsoft.Office.Interop.Excel.XlFormatConditionType.xlCellValue, _
                     Microsoft.Office.Interop.Excel.XlFormatConditionType.xlExpression, _
                     Microsoft.Office.Interop.Excel.XlFormatConditionType.xlTextString, _
                     Microsoft.Office.Interop.Excel.XlFormatConditionType.xlTimePeriod
                    ' These eight kinds share one generic property list and then save their cell
                    ' formatting.
                    SaveObjectProperties(fcObj, FormatConditionsProperties, columnName, propParent)
                    SaveFormatConditionCellProperties(fcObj, columnName, propParent)

                Case Microsoft.Office.Interop.Excel.XlFormatConditionType.xlAboveAverageCondition
                    SaveObjectProperties(fcObj, AboveAverageProperties, columnName, propParent)
                    SaveFormatConditionCellProperties(fcObj, columnName, propParent)

                Case Microsoft.Office.Interop.Excel.XlFormatConditionType.xlColorScale
                    ' Criteria are indexed from 1. Each one gets its own key, so the second
                    ' criterion is saved under "ColorScaleCriteria(2).", and its colour is saved
                    ' under "ColorScaleCriteria(2).FormatColor.".
                    tmpColorScaleCriteria = CallByName(fcObj, "ColorScaleCriteria", CallType.Get)
                    For tmpCrtIndex = 1 To tmpColorScaleCriteria.Count
                        tmpColorScaleCriterion = tmpColorScaleCriteria.Item(tmpCrtIndex)
                        SaveObjectProperties(tmpColorScaleCriterion, ColorScaleProperties, columnName, propParent & String.Format(CultureInfo.InvariantCulture, "ColorScaleCriteria({0}).", tmpCrtIndex))

                        ' Cleared so a criterion without a readable FormatColor doesn't save the
                        ' previous criterion's colour.
                        tmpColor = Nothing
                        tmpColor = CallByName(tmpColorScaleCriterion, "FormatColor", CallType.Get)
                        If Not tmpColor Is Nothing Then
                            SaveObjectProperties(tmpColor, FormatColorProperties, columnName, propParent & String.Format(CultureInfo.InvariantCulture, "ColorScaleCriteria({0}).FormatColor.", tmpCrtIndex))
                        End If
                    Next

                Case Microsoft.Office.Interop.Excel.XlFormatConditionType.xlDatabar
                    SaveFormatConditionDataBar(fcObj, columnName, propParent)

                Case Microsoft.Office.Interop.Excel.XlFormatConditionType.xlIconSets
                    SaveObjectProperties(fcObj, IconSetProperties, columnName, propParent)
                    ' The icon set object itself is saved only through its ID.
                    AddSaveValue(columnName, propParent & "IconSet.ID", fcObj.IconSet.ID)

                    tmpIconCrit = CallByName(fcObj, "IconCriteria", CallType.Get)
                    ' Icon criteria are also indexed from 1. The first is keyed
                    ' "IconCriteria(1).", and so on up to Count.
                    For tmpiCrtCnt = 1 To tmpIconCrit.Count
                        SaveObjectProperties(tmpIconCrit.Item(tmpiCrtCnt), IconCriteriaProperties, columnName, propParent & String.Format(CultureInfo.InvariantCulture, "IconCriteria({0}).", tmpiCrtCnt))
                    Next

                ' Top-ten and unique-value conditions each save their own list and then their cell
                ' formatting, like the generic kinds above.
                Case Microsoft.Office.Interop.Excel.XlFormatConditionType.xlTop10
                    SaveObjectProperties(fcObj, Top10Properties, columnName, propParent)
                    SaveFormatConditionCellProperties(fcObj, columnName, propParent)

                Case Microsoft.Office.Interop.Excel.XlFormatConditionType.xlUniqueValues
                    SaveObjectProperties(fcObj, UniqueValuesProperties, columnName, propParent)
                    SaveFormatConditionCellProperties(fcObj, columnName, propParent)
            End Select
        End Sub

    End Class
End Namespace
