' Saves and restores a table's formula columns and conditional formats through named stored
' properties. RestoreFormulaColumns re-creates missing formula columns and writes each stored R1C1
' formula into the first data row. SaveFormatConditions narrows multi-column conditions to their
' first column, stores each one under its column, and then puts the original AppliesTo ranges
' back. LoadFormatConditions rebuilds the conditions column by column, widens them again, and
' re-applies their stored priority order. The data bar helpers store and load the nested point,
' color, border and negative-bar settings.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Excel
Imports Galtario.ExcelFormats
Imports Galtario.Core

Namespace Galtario.ExcelFormats
Partial Friend NotInheritable Class ExcelTableFormat

	''' <summary>
	''' A stored formula is skipped if it is missing, does not start with "=", or has a "|" before a
	''' "!". A column that is missing from the table is inserted right after the nearest earlier
	''' loaded column that exists. Example: headers {A,B}, loaded {A,X,B}, and X has a formula: A is
	''' found at posc 0, so X is added at list position 2 and the headers become {A,X,B}.
	''' </summary>
	Private Shared Sub RestoreFormulaColumns(ByVal lo As ListObject, ByVal loadedColumns As IList(Of String))
		Dim transactionApp As Application = Nothing
		Dim actualHeaders As IList(Of String) = GetColumnHeaders(lo)
		Dim columnFormula As New Dictionary(Of String, String)
		For c As Integer = 0 To loadedColumns.Count - 1
			Dim fn As String = loadedColumns(c)
			Dim fv As Object = GetProperty(fn & "_FormulaR1C1")
			If fv Is Nothing Then Continue For
			If Not CStr(fv).StartsWith("=", StringComparison.Ordinal) Then Continue For
			If CStr(fv).IndexOf("|"c) > 0 AndAlso CStr(fv).IndexOf("!"c) > 0 AndAlso CStr(fv).IndexOf("|"c) < CStr(fv).IndexOf("!"c) Then Continue For

			If actualHeaders.Contains(fn) Then
				columnFormula(fn) = CStr(fv)
				Continue For
			End If

			Dim posc As Integer = -1
			For c2 = c - 1 To 0 Step -1
				posc = actualHeaders.IndexOf(loadedColumns(c2))
				If posc >= 0 Then Exit For
			Next c2

			If transactionApp Is Nothing Then transactionApp = lo.Application
			Dim lc As ListColumn
			transactionApp.EnableEvents = False
			Try
				' posc -1 means no earlier loaded column exists, and posc+2 past the count means
				' that column is last. In both cases the new column is appended.
				If posc = -1 Or posc + 2 > actualHeaders.Count Then
					lc = lo.ListColumns.Add
					actualHeaders.Add(fn)
				Else
					lc = lo.ListColumns.Add(posc + 2)
					actualHeaders.Insert(posc + 1, fn)
				End If
			Finally
				transactionApp.EnableEvents = True
			End Try
			' If the rename fails, the column keeps the name Excel gave it, and the formula is
			' keyed by that actual name so the header scan below still finds it.
			Try
				lc.Name = fn
			Catch ex As COMException
			End Try
			columnFormula(lc.Name) = CStr(fv)
		Next c
		If columnFormula.Count = 0 Then Exit Sub
		Dim srcListName = CStr(GetProperty("_ListObjectName"))
		Dim actualListName = lo.Name
		Dim header As Array = lo.HeaderArray

		If transactionApp Is Nothing Then transactionApp = lo.Application
		transactionApp.EnableEvents = False
		Try
			' Headers are scanned from the second column on. Only an empty first-data-row cell
			' (Range row 2) gets the formula, so existing formulas are never overwritten.
			For c As Integer = 2 To header.GetUpperBound(1)
				Dim cn As String = CStr(header(1, c))
				Dim formula As String = Nothing

				If columnFormula.TryGetValue(cn, formula) Then
					If String.IsNullOrEmpty(srcListName) Then
					Else
						' Every occurrence of the saved table name in the formula text is
						' replaced, so structured references point at the table's current name.
						If srcListName <> actualListName Then formula = formula.Replace(srcListName, actualListName)
					End If
					Dim newFormulaErrorMessage As String = Nothing
					Try
						If String.IsNullOrEmpty(lo.Range.Cells(2, c).FormulaR1C1) Then
							lo.Range.Cells(2, c).FormulaR1C1 = formula
						End If
					Catch excpt As COMException
						newFormulaErrorMessage = excpt.Message
					End Try
					If Not String.IsNullOrEmpty(newFormulaErrorMessage) Then MsgBox(Galtario.Core.LocalizationManager.GetString("It is an error during formula restoring.{0}{0}Column: {1}{0}Formula: {2}{0}Source Message: {3}", vbNewLine, cn, formula, newFormulaErrorMessage), MsgBoxStyle.Exclamation, "SaveToDB Formula Restoring")
				End If
			Next c
		Finally
			transactionApp.EnableEvents = True
		End Try

	End Sub

	''' <summary>
	''' lastConditionAppliesToColumnsCount actually holds the body's row count. Conditions covering
	''' fewer rows than the body are neither trimmed nor saved.
	''' </summary>
	Private Shared Sub SaveFormatConditions(ByVal lo As ListObject, ByVal headers As IList(Of String))
		Dim app = lo.Application
		Dim bodyRange As Range = lo.DataBodyRange
		If bodyRange Is Nothing Then bodyRange = lo.InsertRowRange
		Dim lastConditionAppliesToColumnsCount As Integer = bodyRange.Rows.Count
		Dim colsCount As New Dictionary(Of Integer, Integer)
		Dim listSeparator As String

		Dim fconds = bodyRange.FormatConditions

		'Start trying to trim "AppliesTo" range for strange "Unique Value Conditional Format" (without this trimming SaveToDB creates very slow (400 conditions for 40 second))
		Dim appliesToRanges As New Dictionary(Of Integer, String)
		' Each condition's original address and column count are recorded by priority and used
		' later by the save loop and by the final restore. Example: a rule on C5:E20 over a 16-row
		' body is trimmed to C5:C20 and recorded with 3 columns.
		For ci As Integer = 1 To fconds.Count
			Dim fc = fconds.Item(ci)
			Dim appliesToRange = CType(fc.AppliesTo, Range)
			Dim appliesToColumns As Integer = appliesToRange.Columns.Count
			appliesToRanges.Add(CInt(fc.Priority), appliesToRange.Address())
			colsCount.Add(CInt(fc.Priority), appliesToColumns)
			If appliesToColumns > 1 And appliesToRange.Rows.Count >= lastConditionAppliesToColumnsCount Then
				app.EnableEvents = False
				Try
					fc.ModifyAppliesToRange(appliesToRange.Columns(1))
				Finally
					app.EnableEvents = True
				End Try
			End If
		Next ci

		Dim fcIndex As Integer
		Dim formatPath As String
		Dim ln As String
		Dim c As Integer
		Dim commentColumn As Integer
		Dim sd As Integer
		Dim colRange As Range
		Dim fcColumnsCount As Integer
		fconds = Nothing
		commentColumn = bodyRange.Column
		' bodyRange.Column is the sheet column of the first header, so c + commentColumn is the
		' sheet column of header c. A condition is saved only under the column where its AppliesTo
		' starts.
		For c = 0 To headers.Count - 1
			ln = headers(c)
			fcIndex = 0
			colRange = bodyRange.Columns(c + 1)
			Dim colFConds = colRange.FormatConditions
			For sd = 1 To colFConds.Count
				Try
					Dim fc = colFConds.Item(sd)
					Dim fcAppliesToRange = CType(fc.AppliesTo, Range)
					If fcAppliesToRange.Rows.Count < lastConditionAppliesToColumnsCount Then Continue For

					If fcAppliesToRange.Column <> c + commentColumn Then Continue For
					' fcIndex numbers the saved conditions of each column from 1 in the order they
					' were kept, and it forms the property path prefix.
					fcIndex += 1
					formatPath = String.Format(Globalization.CultureInfo.InvariantCulture, "FormatConditions({0}).", fcIndex)
					fcColumnsCount = colsCount(CInt(fc.Priority))
					' A condition spanning as many columns as there are headers is marked as
					' table-wide. Any other multi-column condition stores its width, and a
					' single-column condition stores neither.
					If fcColumnsCount = headers.Count Then
						AddSaveValue(ln, formatPath & "AppliesToTable", True)
					ElseIf fcColumnsCount > 1 Then
						AddSaveValue(ln, formatPath & "ColumnsCount", fcColumnsCount)
					End If
					AddSaveValue(ln, formatPath & "AppliesTo.Address", appliesToRanges.Item(CInt(fc.Priority)))
					SaveFormatCondition(fc, ln, formatPath)
				Catch ex As COMException
					MsgBox(ex.Message & vbNewLine & vbNewLine & ex.StackTrace, MsgBoxStyle.Exclamation, "Table Conditional Format Save")
				End Try
			Next sd
			colFConds = Nothing
		Next c

		listSeparator = CStr(app.International(XlApplicationInternational.xlListSeparator))
		'Restoring the original AppliesTo ranges
		Dim body = bodyRange.FormatConditions
		Dim addressValue As String
		For sd = 1 To body.Count
			Dim dy = body.Item(sd)
			addressValue = appliesToRanges.Item(CInt(dy.Priority))
			If dy.AppliesTo.Address <> addressValue Then
				' Multi-area addresses are comma-joined. Commas become Excel's list separator
				' before the address is given to Range. A failure is reported and leaves the
				' trimmed range in place.
				addressValue = addressValue.Replace(",", listSeparator)
				Try
					dy.ModifyAppliesToRange(app.Range(addressValue))
				Catch ex As COMException
					MsgBox(ex.Message & vbNewLine & vbNewLine & addressValue, MsgBoxStyle.Exclamation, "Table Conditional Format Save")
				End Try
			End If
		Next sd
		body = Nothing
	End Sub

	''' <summary>
	''' The first column is read under the name "_RowNum" when the table has row numbers. Each
	''' column's conditions are read from index 1 until the first missing Type, with at most 1000
	''' per column.
	''' </summary>
	Private Shared Sub LoadFormatConditions(ByVal lo As ListObject, ByVal srcAddressColumns As Dictionary(Of String, Integer), ByVal newAddressColumns As Dictionary(Of String, Integer))
		Dim bodyRange As Range = lo.DataBodyRange
		If bodyRange Is Nothing Then bodyRange = lo.InsertRowRange
		Dim app As Application = lo.Application
		Dim displayAlertsCache As Boolean
		Dim loSheet As Worksheet = CType(lo.Parent, Worksheet)
		Dim resultString = New System.Text.StringBuilder
		Dim tempSheet As Worksheet
		tempSheet = Nothing
		Dim appliesToRangeList = New List(Of Boolean)
		Dim columnsCount As New List(Of Integer)
		Dim prioritySorted As New SortedList(Of Integer, Object)
		Dim hasRowNumbersColumn As Boolean = HasRowNumbers(lo)
		For Each c As ListColumn In lo.ListColumns
			Dim ln = c.Name
			If hasRowNumbersColumn Then
				ln = "_RowNum"
				hasRowNumbersColumn = False
			End If

			For sd = 1 To 1000
				Dim formatPath = String.Format(Globalization.CultureInfo.InvariantCulture, "_FormatConditions({0}).", sd)
				Dim objectType As Object = GetProperty(ln & formatPath & "Type")
				If objectType Is Nothing Then Exit For
				' If the table has no data rows, the column's cell in the insert row is used as
				' the target.
				Dim dbr As Range = c.DataBodyRange
				If dbr Is Nothing Then dbr = lo.InsertRowRange.Cells(c.Index)
				Dim lastConditionsFc As Object = LoadFormatCondition(objectType, dbr, ln, formatPath, tempSheet, resultString, srcAddressColumns, newAddressColumns)
				' A condition that failed to load adds nothing to the three lists, so they stay
				' aligned with the conditions created.
				If lastConditionsFc Is Nothing Then Continue For
				appliesToRangeList.Add(CBool(GetProperty(ln & formatPath & "AppliesToTable")))
				columnsCount.Add(CInt(GetProperty(ln & formatPath & "ColumnsCount")))
				' Setting by key means a repeated priority keeps only the last condition loaded
				' with it. A missing flag or width becomes False or 0 through CBool and CInt.
				prioritySorted.Item(CInt(GetProperty(ln & formatPath & "Priority"))) = lastConditionsFc
			Next sd
		Next c

		displayAlertsCache = app.DisplayAlerts
		' A temporary sheet, if set during loading, is removed with alerts and events off, and the
		' user's DisplayAlerts setting is then put back.
		If tempSheet IsNot Nothing Then
			app.DisplayAlerts = False
			app.EnableEvents = False
			Try
				tempSheet.Delete()
			Finally
				app.EnableEvents = True
				app.DisplayAlerts = displayAlertsCache
			End Try
		End If

		' This loop expects the body's conditions, by index, to match the order of the flags and
		' widths collected above.
		For c As Integer = 1 To bodyRange.FormatConditions.Count
			'Turn unique value conditions to AppliesTo.Table
			If appliesToRangeList(c - 1) Then
				Dim fc = bodyRange.FormatConditions.Item(c)
				fc.ModifyAppliesToRange(bodyRange)
			ElseIf columnsCount(c - 1) > 1 Then
				'Restore multicolumn conditional format
				Dim fc = bodyRange.FormatConditions.Item(c)
				Dim rng = CType(fc.AppliesTo, Range)
				' The width is rebuilt over all body rows from the condition's current column.
				' Example: width 3 on column D becomes D through F.
				fc.ModifyAppliesToRange(loSheet.Range(loSheet.Cells(bodyRange.Row, rng.Column), loSheet.Cells(bodyRange.Row + bodyRange.Rows.Count - 1, rng.Column + columnsCount(c - 1) - 1)))
			End If
		Next c

		' Walking from the highest priority key down to the lowest and moving each condition to
		' first leaves the lowest key on top. Keys 1, 2, 3 are set in the order 3, 2, 1, which
		' ends as 1, 2, 3.
		For c As Integer = prioritySorted.Count - 1 To 0 Step -1
			Try
				prioritySorted.Values(c).SetFirstPriority()
			Catch ex As COMException
				resultString.AppendLine("Restoring Priorities:")
				resultString.AppendLine(ex.Message & vbNewLine & vbNewLine & ex.StackTrace)
			End Try
		Next c
		' Collected errors are shown only when alerts were on when the load began.
		If displayAlertsCache AndAlso resultString.Length > 0 Then MsgBox(resultString.ToString, MsgBoxStyle.Exclamation, "SaveToDB Loading Conditional Formats")
	End Sub

	Private Shared Sub SaveFormatConditionDataBar(ByVal fcObj As Databar, ByVal columnName As String, ByVal propParent As String)
		' Any property the condition lacks or refuses raises an error. That error is skipped and
		' saving goes on with the next statement.
		On Error Resume Next

		SaveObjectProperties(fcObj, DataBarProperties, columnName, propParent)

		' Each point's settings are stored under a path like propParent & "MinPoint.".
		' LoadFormatConditionDataBar reads the same paths back.
		For Each p As String In New String() {"MinPoint", "MaxPoint"}
			Dim min As Object = CallByName(fcObj, p, CallType.Get)
			If min IsNot Nothing Then SaveObjectProperties(min, PointProperties, columnName, propParent & p & ".")
		Next p

		Dim axisColor As Object = CallByName(fcObj, "AxisColor", CallType.Get)
		If axisColor IsNot Nothing Then SaveObjectProperties(axisColor, FormatColorProperties, columnName, propParent & "AxisColor.")

		Dim barColor As Object = CallByName(fcObj, "BarColor", CallType.Get)
		If barColor IsNot Nothing Then SaveObjectProperties(barColor, FormatColorProperties, columnName, propParent & "BarColor.")

		Dim barBorder As DataBarBorder = CType(CallByName(fcObj, "BarBorder", CallType.Get), DataBarBorder)
		If barBorder IsNot Nothing Then
			SaveObjectProperty(barBorder, "Type", columnName, propParent & "BarBorder.", Nothing)
			Dim borderColor = CallByName(barBorder, "Color", CallType.Get)
			If borderColor IsNot Nothing Then SaveObjectProperties(borderColor, FormatColorProperties, columnName, propParent & "BarBorder.Color.")
		End If

		Dim negativeBarFormat As Object = CallByName(fcObj, "NegativeBarFormat", CallType.Get)
		If negativeBarFormat IsNot Nothing Then
			SaveObjectProperties(negativeBarFormat, NegativeBarFormatProperties, columnName, propParent & "NegativeBarFormat.")
			Dim color As Object = CallByName(negativeBarFormat, "Color", CallType.Get)
			If color IsNot Nothing Then SaveObjectProperties(color, FormatColorProperties, columnName, propParent & "NegativeBarFormat.Color.")
			Dim borderColor As Object = CallByName(negativeBarFormat, "BorderColor", CallType.Get)
			If borderColor IsNot Nothing Then SaveObjectProperties(borderColor, FormatColorProperties, columnName, propParent & "NegativeBarFormat.BorderColor.")
		End If
	End Sub

	Private Shared Sub LoadFormatConditionDataBar(ByVal fcObj As Databar, ByVal columnName As String, ByVal propParent As String)
		' Errors are skipped here too, so a missing or invalid stored value leaves that setting as
		' it is while the rest still load.
		On Error Resume Next
		Dim dataBar As Databar = fcObj
		Dim currentValue As Object


		' The min and max points are applied through Modify, with their stored type and value,
		' before the generic data bar properties are loaded.
		currentValue = GetProperty(columnName & propParent & "MinPoint.Type")
		Dim pointValue As Object = GetProperty(columnName & propParent & "MinPoint.Value")
		dataBar.MinPoint.Modify(CType(currentValue, XlConditionValueTypes), pointValue)

		currentValue = GetProperty(columnName & propParent & "MaxPoint.Type")
		pointValue = GetProperty(columnName & propParent & "MaxPoint.Value")
		dataBar.MaxPoint.Modify(CType(currentValue, XlConditionValueTypes), pointValue)
		dataBar = Nothing

		LoadObjectProperties(fcObj, DataBarProperties, columnName, propParent, Nothing)

		Dim axisColor As Object = CallByName(fcObj, "AxisColor", CallType.Get)
		If axisColor IsNot Nothing Then LoadObjectProperties(axisColor, FormatColorProperties, columnName, propParent & "AxisColor.", Nothing)

		Dim barColor As Object = CallByName(fcObj, "BarColor", CallType.Get)
		If barColor IsNot Nothing Then LoadObjectProperties(barColor, FormatColorProperties, columnName, propParent & "BarColor.", Nothing)

		Dim barBorder As DataBarBorder = CType(CallByName(fcObj, "BarBorder", CallType.Get), DataBarBorder)
		If barBorder IsNot Nothing Then
			currentValue = GetProperty(columnName & propParent & "BarBorder.Type")
			' The border type is changed only when a value was stored for it.
			If currentValue IsNot Nothing Then barBorder.Type = CType(currentValue, XlDataBarBorderType)
			Dim borderColor = CallByName(barBorder, "Color", CallType.Get)
			If borderColor IsNot Nothing Then LoadObjectProperties(borderColor, FormatColorProperties, columnName, propParent & "BarBorder.Color.", Nothing)
		End If

		Dim negativeBarFormat As Object = CallByName(fcObj, "NegativeBarFormat", CallType.Get)
		If negativeBarFormat IsNot Nothing Then
			LoadObjectProperties(negativeBarFormat, NegativeBarFormatProperties, columnName, propParent & "NegativeBarFormat.", Nothing)
			Dim color As Object = CallByName(negativeBarFormat, "Color", CallType.Get)
			If color IsNot Nothing Then LoadObjectProperties(color, FormatColorProperties, columnName, propParent & "NegativeBarFormat.Color.", Nothing)
			Dim borderColor As Object = CallByName(negativeBarFormat, "BorderColor", CallType.Get)
			If borderColor IsNot Nothing Then LoadObjectProperties(borderColor, FormatColorProperties, columnName, propParent & "NegativeBarFormat.BorderColor.", Nothing)
		End If
	End Sub

End Class
End Namespace
