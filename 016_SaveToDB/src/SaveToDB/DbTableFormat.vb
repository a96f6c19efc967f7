' Moves table formats and view definitions between workbooks, the database and live Excel tables,
' using one XML document with a table root, an optional columnFormats section and views and
' pivotviews sections. LoadFormatXML builds that document from the SaveToDB_Data and
' TableViews_Data worksheets. SaveFormatXML splits it back into those sheets and registers the
' object in the Queries list, and CopyTableViews chains the two to move views from one object to
' another. LoadFormat and GetFormatColumns look in the workbook first, and only if nothing is
' there do they load the XML from the database, store it and then apply it. LoadDefaultFormat
' builds number formats, data validation and blank-cell highlighting from field metadata alone.
Imports Galtario.Core
Imports Galtario.Data
Imports Galtario.ExcelCore
Imports Galtario.ExcelFormats
Imports Galtario.ExcelStorage
Imports Microsoft.Office.Interop
Imports System.Globalization

Namespace SaveToDB
''' <summary>
''' Holds only shared members and is never instantiated.
''' </summary>
Friend NotInheritable Class DbTableFormat

   ''' <summary>
   ''' The private constructor stops callers from creating instances of a class that has only shared
   ''' members.
   ''' </summary>
   Private Sub New()
   End Sub

   ''' <summary>Copies all views from the source object to the output object.</summary>
   Friend Shared Sub CopyTableViews(sd As DbListObject, srcSd As DbListObject)
      ' skipPivotViews starts as False, so pivot views are copied as well as table views.
      Dim skipPivotViews As Boolean
      ' tableViewsOnly is True, so column formats are left out and only the views of the source
      ' key are read and then written under the target object's key.
      Dim xml = LoadFormatXML(srcSd.Workbook, srcSd.ObjectSaveKey, True, skipPivotViews)
      SaveFormatXML(sd.Workbook, sd.ObjectSaveKey, xml)
   End Sub

   Friend Shared Function DbLoadFormatXML(connection As DbObjectConnection, queryObject As String) As String
      Dim xml As String = Nothing
      ' Returns Nothing, not partial text, when the loader reports failure, so callers can test
      ' the result with String.IsNullOrEmpty.
      If Not DbLoader.LoadTableFormat(connection, queryObject, xml) Then Return Nothing
      Return xml
   End Function

   Friend Shared Function LoadFormatXML(wb As Microsoft.Office.Interop.Excel.Workbook, objectSaveKey As String,
                                        tableViewsOnly As Boolean, ByRef skipPivotViews As Boolean) As String
      Dim sb As New System.Text.StringBuilder
      sb.AppendLine("<?xml version=""1.0"" encoding=""Unicode""?>")
      ' The & must be replaced first; otherwise the & inside the later entities would be escaped
      ' again, turning A<B into A&#38;#60;B instead of A&#60;B.
      sb.AppendFormat("<table name=""{0}"">{1}", objectSaveKey.Replace("&", "&#38;").Replace("""", "&#34;").Replace("<", "&#60;").Replace(">", "&#62;"), vbCrLf)

      If Not tableViewsOnly Then
         ' Load column formats
         Dim formats As String
         ' The columnFormats section is written only when the workbook has the SaveToDB_Data
         ' sheet; otherwise the document holds just the table element and any views.
         If AddInGlobal.WorksheetExists(wb, "SaveToDB_Data") Then
            sb.AppendLine("<columnFormats>")
            formats = ExcelTableFormat.LoadFormatXML(wb, "SaveToDB_Data", objectSaveKey)
            sb.Append(formats)
            sb.AppendLine("</columnFormats>")
         End If
      End If

      ' Load views
      Const tableViews As String = "TableViews_Data"
      If AddInGlobal.WorksheetExists(wb, tableViews) Then
         Dim prefixes As String()
         ' A True value passed in by the caller drops the pivotquery: pass entirely.
         If Not skipPivotViews Then
            prefixes = {"query:", "pivotquery:"}
         Else
            prefixes = {"query:"}
         End If
         For Each prefix In prefixes
            Dim viewNames As New List(Of String)
            ' Views are stored per prefix, so the list name is built from the prefixed key, for
            ' example Views of [query:Sales] for key Sales.
            Dim sheetSaveKey = prefix & objectSaveKey
            Dim queryName = String.Format(CultureInfo.InvariantCulture, "Views of [{0}]", sheetSaveKey)
            ' For pivot views, when column formats are wanted and isXE is set, the views are not
            ' written into the XML; the method only reports through skipPivotViews that the
            ' workbook already holds them.
            If String.Equals(prefix, "pivotquery:", StringComparison.Ordinal) AndAlso
               Not tableViewsOnly AndAlso DbConnectedObjectInfo.isXE Then
               If WorkbookAsDB.HasData(wb, tableViews, queryName) Then
                  skipPivotViews = True
               End If
            Else
               ' Takes the view names from the first column of each row of the stored list.
               Dim rng = WorkbookAsDB.LoadRange(wb, tableViews, queryName, 2)
               If rng IsNot Nothing Then
                  Dim data = DirectCast(rng.Value, Object(,))
                  For i = 1 To data.GetUpperBound(0)
                     viewNames.Add(CStr(data(i, 1)))
                  Next
               End If
               ' An empty list adds no views or pivotviews element at all, which SaveFormatXML
               ' reads as having nothing to save for that prefix.
               If viewNames.Count > 0 Then
                  sb.AppendLine(If(prefix = "pivotquery:", "<pivotviews>", "<views>"))
                  For Each viewName In viewNames
                     ' Each view's format is stored under prefix, key, " - " and view name, for
                     ' example query:Sales - Monthly, and SaveFormatXML writes under the same key.
                     sheetSaveKey = prefix & objectSaveKey & " - " & viewName
                     sb.AppendFormat("<view name=""{0}"">{1}", viewName.Replace("&", "&#38;").Replace("""", "&#34;").Replace("<", "&#60;").Replace(">", "&#62;"), vbCrLf)
                     Dim format = ExcelTableFormat.LoadFormatXML(wb, tableViews, sheetSaveKey)
                     sb.Append(format)
                     sb.AppendLine("</view>")
                  Next
                  sb.AppendLine(If(prefix = "pivotquery:", "</pivotviews>", "</views>"))
               End If
            End If
         Next
      End If

      sb.AppendLine("</table>")
      Return sb.ToString
   End Function

   ''' <summary>Saves the format settings in the XML structure.</summary>
   ''' <param name="wb">The workbook to be used.</param>
   ''' <param name="objectSaveKey">The name of the connection that identifies the worksheet to format.</param>
   ''' <param name="xml">The structure with the format settings.</param>
   ''' <returns>Returns <c>True</c> if the insert is successful and <c>False</c> if it is not.</returns>
   Friend Shared Function SaveFormatXML(wb As Microsoft.Office.Interop.Excel.Workbook, objectSaveKey As String, xml As String) As Boolean
      ' XmlResolver is set to Nothing so loading the document does not resolve external entities
      ' or DTDs.
      Dim domDoc As New System.Xml.XmlDocument
      domDoc.XmlResolver = Nothing
      Try
         domDoc.LoadXml(xml)
      Catch ex As System.Xml.XmlException
         ' Invalid XML is only traced, and nothing is written to the workbook before returning
         ' False.
         Trace.WriteLine(LocalizationManager.GetString("The XML for {0} is not valid", objectSaveKey))
         Return False
      End Try

      Dim sheetSaveKey = objectSaveKey
      Dim prefix As String

      Dim r = domDoc.SelectSingleNode("table/columnFormats")
      ' Column formats are saved only if the workbook already has SaveToDB_Data; this method does
      ' not create that sheet.
      If r IsNot Nothing AndAlso AddInGlobal.WorksheetExists(wb, "SaveToDB_Data") Then
         ExcelTableFormat.SaveFormatXML(wb, "SaveToDB_Data", sheetSaveKey, r)
      End If

      ' Save views
      Const viewsSheetName As String = "TableViews_Data"
      ' Records whether any views section was found, so the workbook is reloaded only when view
      ' data changed.
      Dim hasNodes As Boolean = False
      For Each prefix In {"query:", "pivotquery:"}
         Dim viewsPath As String = If(prefix = "pivotquery:", "table/pivotviews", "table/views")
         Dim nodes = domDoc.SelectSingleNode(viewsPath)
         If nodes Is Nothing Then Continue For

         hasNodes = True

         WorkbookAsDB.InsertSheet(wb, viewsSheetName)
         ' Holds one row per view element, with the name in column 0; the second column stays
         ' empty.
         Dim data(nodes.ChildNodes.Count - 1, 1) As Object
         For i = 0 To nodes.ChildNodes.Count - 1
            Dim node = nodes.ChildNodes.Item(i)
            ' Each child node must have a name attribute; its value becomes both the list entry
            ' and the suffix of the per-view key.
            Dim nodeName = node.Attributes("name").Value
            data(i, 0) = nodeName
            sheetSaveKey = prefix & objectSaveKey & " - " & nodeName
            ExcelTableFormat.SaveFormatXML(wb, viewsSheetName, sheetSaveKey, node)
         Next
         sheetSaveKey = prefix & objectSaveKey
         ' Writes the view-name list under the same Views of [prefix:key] name that LoadFormatXML
         ' reads.
         WorkbookAsDB.SaveArray(wb, viewsSheetName,
                                String.Format(CultureInfo.InvariantCulture, "Views of [{0}]", sheetSaveKey),
                                data)

         ' Only the query: prefix adds the object to the Queries list; pivot views are stored but
         ' not registered there.
         If String.Equals(prefix, "pivotquery:", StringComparison.Ordinal) Then Continue For
         Dim rowCount As Integer = 0
         Dim nameExists = False
         ' The existing Queries list is read so the object is added only once, compared
         ' case-insensitively.
         Dim names = WorkbookAsDB.LoadArray(wb, viewsSheetName, "Queries", 2)
         If names IsNot Nothing Then
            ' Sized for every existing entry plus one new one; for 3 stored names the array has 5
            ' rows, rows 0 to 2 are copied and row 3 takes the key if it is new.
            ReDim data(names.GetUpperBound(0) + 1, 0)
            For i = 1 To names.GetUpperBound(0)
               data(rowCount, 0) = names(i, 1)
               rowCount += 1
               If LCase(CStr(names(i, 1))) = LCase(objectSaveKey) Then
                  nameExists = True
               End If
            Next
            If Not nameExists Then
               data(rowCount, 0) = objectSaveKey
               rowCount += 1
            End If
         Else
            ' With no Queries list yet, the list is started with this object as its only entry.
            rowCount = 1
            ReDim data(0, 0)
            data(0, 0) = objectSaveKey
         End If
         ' rowCount tells SaveArray how many rows of data are filled, so unused spare rows are not
         ' written.
         WorkbookAsDB.SaveArray(wb, viewsSheetName, "Queries", data, rowCount)
      Next

      If hasNodes Then
         ' Lets the table-views component pick up the view definitions just written.
         TableViews.DvApp.ReloadWorkbook(wb)
      End If

      Return True
   End Function

   Friend Shared Function FormatTableFromXML(lo As Microsoft.Office.Interop.Excel.ListObject, objectSaveKey As String, xml As String) As Boolean
      Dim domDoc As New System.Xml.XmlDocument
      domDoc.XmlResolver = Nothing
      Try
         domDoc.LoadXml(xml)
      Catch ex As System.Xml.XmlException
         ' Unlike SaveFormatXML, a parse failure here is shown to the user in a message box.
         MsgBox(LocalizationManager.GetString("The XML for {0} is not valid", objectSaveKey), MsgBoxStyle.Exclamation)
         Return False
      End Try

      Dim r = domDoc.SelectSingleNode("table/columnFormats")
      ' Without a columnFormats section there is nothing to apply, and the caller sees False.
      If r Is Nothing Then Return False
      Return ExcelTableFormat.LoadFormat(lo, objectSaveKey, "SaveToDB_Data", False, False, r)
   End Function

   Friend Shared Sub SaveFormat(sd As DbListObject)
      ' Whether the object can have validation is passed on so the saved format covers validation
      ' only where it applies.
      Dim canHasValidation = sd.CanHasValidation
      ExcelTableFormat.SaveFormat(sd.ListObject, sd.ObjectSaveKey, "SaveToDB_Data", False, True, canHasValidation)
   End Sub

   Friend Shared Function LoadFormat(sd As DbListObject) As Boolean
      Dim sheetSaveKey = sd.ObjectSaveKey
      ' An object with no save key cannot have a stored format.
      If String.IsNullOrEmpty(sheetSaveKey) Then Return False
      ' When there is no Excel table and no database connection string there is nothing to format
      ' and nothing to query, which counts as success.
      If sd.ListObject Is Nothing AndAlso sd.Connection.DatabaseConnectionString Is Nothing Then Return True

      ' First, find out if the source may already have data
      If sd.ListObject IsNot Nothing Then
         ' For an existing table, a format already stored in SaveToDB_Data is applied and the
         ' database is not queried.
         If AddInGlobal.AddInEnabled(sd.Workbook) AndAlso
            ExcelTableFormat.LoadFormat(sd.ListObject, sheetSaveKey, "SaveToDB_Data", False, False, Nothing) Then Return True
      Else
         ' Without a table, such as for a pivot table, the method only checks whether a format is
         ' stored in either sheet and returns True if so.
         If AddInGlobal.WorksheetExists(sd.Workbook, "TableViews_Data") AndAlso
            ExcelTableFormat.HasFormat(sd.Workbook, sheetSaveKey, "TableViews_Data") Then
            ' The format is already saved with the table views
            Return True
         ElseIf (Not AddInGlobal.WorksheetExists(sd.Workbook, "SaveToDB_Data")) OrElse
            Not ExcelTableFormat.HasFormat(sd.Workbook, sheetSaveKey, "SaveToDB_Data") Then
            ' The format must be loaded from the database
         Else
            Return True
         End If
      End If
      ' Then, query the database to find out if it has column information
      Dim xml = DbLoadFormatXML(sd.Connection, sd.QueryObject)
      If String.IsNullOrEmpty(xml) Then Return False
      ' Save the format information in the workbook
      SaveFormatXML(sd.Workbook, sheetSaveKey, xml)
      ' Format the table
      If sd.ListObject IsNot Nothing Then
         ' The same XML is applied directly to the table; a missing columnFormats section makes
         ' the whole load return False.
         If Not FormatTableFromXML(sd.ListObject, sheetSaveKey, xml) Then Return False
         ' When the table does not start in column A, column A is narrowed to a fixed width.
         If sd.ListObject.Range.Column > 1 Then DirectCast(sd.Worksheet.Columns(1), Excel.Range).ColumnWidth = 1.86
      ElseIf sd.PivotTable IsNot Nothing Then
         Dim dvLo As New TableViews.DvListObject(sd.PivotTable)
         Dim views = TableViews.DvApp.GetViews(dvLo)
         ' A pivot table with no saved views is left as is; otherwise the first view is applied.
         If views.Count = 0 Then Return True
         TableViews.DvApp.LoadView(dvLo, views(0))
      End If
      Return True
   End Function

   Friend Shared Function LoadFormulasOnly(sd As DbListObject) As Boolean
      ' Objects without an Excel table count as success because there are no formulas to restore.
      If sd.ListObject Is Nothing Then Return True
      If AddInGlobal.AddInEnabled(sd.Workbook) AndAlso
         ExcelTableFormat.LoadFormulasOnly(sd.ListObject, sd.ObjectSaveKey, "SaveToDB_Data") Then
         Return True
      End If
      Return False
   End Function

   Friend Shared Sub GetFormatColumns(connectionInfo As DbConnectedObjectInfo,
                                      columns As IList(Of String),
                                      formulaColumns As ISet(Of String))
      ' Both collections are cleared first, so callers get empty results when the add-in is
      ' disabled or no format exists.
      columns.Clear()
      formulaColumns.Clear()
      If Not AddInGlobal.AddInEnabled(connectionInfo.Workbook) Then Exit Sub

      ExcelTableFormat.GetFormatColumns(connectionInfo.Workbook, connectionInfo.ObjectSaveKey, "SaveToDB_Data", columns, formulaColumns)
      ' Columns found in the workbook are used as they are; the database is read only when the
      ' workbook has none.
      If columns IsNot Nothing AndAlso columns.Count > 0 Then Exit Sub
      Dim xml = DbLoadFormatXML(connectionInfo.Connection, connectionInfo.QueryObject)
      If String.IsNullOrEmpty(xml) Then Exit Sub
      ' The database XML is stored in the workbook first, so the second lookup reads the same
      ' source as the first.
      SaveFormatXML(connectionInfo.Workbook, connectionInfo.ObjectSaveKey, xml)
      ExcelTableFormat.GetFormatColumns(connectionInfo.Workbook, connectionInfo.ObjectSaveKey, "SaveToDB_Data", columns, formulaColumns)
   End Sub

   ''' <summary>Adds a defined validation to a range.</summary>
   ''' <param name="r">The range to be validated.</param>
   Private Shared Sub AddValidation(r As Excel.Range,
                                    validationType As Excel.XlDVType,
                                    validationOperator As Excel.XlFormatConditionOperator,
                                    formula1 As String,
                                    formula2 As String,
                                    datatype As String)
      ' An empty first formula means no rule, so any existing validation on the range is kept.
      If String.IsNullOrEmpty(formula1) Then Exit Sub
      Dim sTitle = LocalizationManager.GetString("Datatype Control")
      Dim sMsg = LocalizationManager.GetString("The column requires values of the {0} datatype.")
      With r.Validation
         ' Any existing rule is deleted first so the new one replaces it rather than adding to it.
         .Delete()
         If String.IsNullOrEmpty(formula2) Then
            .Add(validationType, Excel.XlDVAlertStyle.xlValidAlertStop, validationOperator, formula1)
         Else
            .Add(validationType, Excel.XlDVAlertStyle.xlValidAlertStop, validationOperator, formula1, formula2)
         End If
         ' The datatype text ends up in the error message, for example nvarchar(50) for a text
         ' column.
         .ErrorMessage = String.Format(CultureInfo.InvariantCulture, sMsg, datatype)
         .ErrorTitle = sTitle
      End With
   End Sub

   ''' <summary>
   ''' Reports whether a cell value has a time-of-day part; Nothing and every type other than Double
   ''' or DateTime give False.
   ''' </summary>
   Private Shared Function ValueHasTime(value As Object) As Boolean
      If value Is Nothing Then Return False
      Dim dt As DateTime

      Dim t As String = value.GetType.ToString
      Select Case t
         Case "System.Double"
            ' A Double is read as an OLE Automation date, so 45000.5 has a noon time part and
            ' returns True, while 45000 does not.
            dt = DateTime.FromOADate(CDbl(value))
            If Not dt.Equals(dt.Date) Then Return True
         Case "System.DateTime"
            Dim d = CDate(value)
            If Not d.Equals(d.Date) Then Return True
      End Select
      Return False
   End Function

   ''' <summary>
   ''' Used to choose between date-only and date-time formats for datetime columns.
   ''' </summary>
   Private Shared Function RangeHasTime(r As Excel.Range) As Boolean
      If r.Cells.Count = 1 Then
         ' A single-cell range returns a scalar Value rather than an array, so it is checked
         ' directly.
         Return ValueHasTime(r.Value)
      Else
         Dim data(,) As Object = r.Value
         ' Only the first 10 rows are sampled; a 500-row column checks rows 1 to 10 and a 4-row
         ' column checks rows 1 to 4.
         Dim max As Integer = If(data.GetUpperBound(0) > 10, 10, data.GetUpperBound(0))
         For i = 1 To max
            If ValueHasTime(data(i, 1)) Then Return True
         Next i
         Return False
      End If
   End Function

   ''' <summary>
   ''' Works only on Excel tables; objects without a ListObject are left unchanged.
   ''' </summary>
   Friend Shared Sub LoadDefaultFormat(sd As DbListObject)
      Dim lo = sd.ListObject
      If lo Is Nothing Then Exit Sub

      Dim colNo As Integer
      Dim colRange As Excel.Range
      Dim dataRange As Excel.Range
      Dim ws As Excel.Worksheet = DirectCast(lo.Parent, Excel.Worksheet)
      Dim loRange = lo.Range

      Dim app = ws.Application
      Dim vnActiveSheet As Object
      Dim selRange As Excel.Range
      Dim changedActiveSheet = False

      ' The active sheet and selection are saved here and restored at the end, because the method
      ' activates the table's sheet and changes the selection.
      vnActiveSheet = app.ActiveSheet
      selRange = If(ExcelFunctions.GetSheetType(vnActiveSheet) = Excel.XlSheetType.xlWorksheet,
                    TryCast(ws.Application.Selection, Excel.Range),
                    Nothing)
      If ws.Name <> ExcelFunctions.GetSheetName(vnActiveSheet) Then
         ' The table's sheet must be active because the data ranges are selected below, and Excel
         ' can select cells only on the active sheet.
         ws.Activate()
         changedActiveSheet = True
      End If

      ' If the column has been renamed, change the default format dictionary
      Dim columnNumbers = lo.GetColumnNumbers

      ' When a header was renamed, the new name is mapped to the column number of the original
      ' name, unless the new name is already a column of its own.
      For Each pi In sd.HeaderTranslations
         If Not columnNumbers.ContainsKey(pi.Value) Then
            If columnNumbers.TryGetValue(pi.Key, colNo) Then
               columnNumbers.Item(pi.Value) = colNo
            End If
         End If
      Next

      Dim isEditable As Boolean = sd.IsEditable
      For Each pi In sd.Fields
         ' TryGetValue resets colNo to 0 when the field has no column, so the check below skips it
         ' rather than reusing the previous field's column.
         columnNumbers.TryGetValue(pi.Name, colNo)
         If colNo > 0 Then
            colRange = DirectCast(loRange.Columns(colNo), Excel.Range)
            ' Covers the column without its header row; for a column spanning rows 5 to 20 the
            ' data range is rows 6 to 20.
            dataRange = ws.Range(ws.Cells(DirectCast(colRange.Cells(1, 1), Excel.Range).Row + 1, colRange.Column),
                                 ws.Cells(DirectCast(colRange.Cells(1, 1), Excel.Range).Row + colRange.Rows.Count - 1, colRange.Column))

            ' A COM error on one column's number format is ignored so the remaining columns are
            ' still formatted.
            Try
               Select Case pi.DataType
                  Case "date"
                     dataRange.NumberFormat = "m/d/yyyy"
                  Case "time"
                     dataRange.NumberFormat = "h:mm"
                  Case "datetime", "smalldatetime"
                     ' datetime and smalldatetime columns get a time part only if the sampled
                     ' values contain one.
                     If RangeHasTime(dataRange) Then
                        dataRange.NumberFormat = "m/d/yyyy h:mm"
                     Else
                        dataRange.NumberFormat = "m/d/yyyy"
                     End If
                  ' Select Case uses the first matching Case, so datetime and smalldatetime are
                  ' handled above; this branch formats datetime2, datetimeoffset, timestamp and
                  ' the tz types.
                  Case "datetime", "datetime2", "datetimeoffset", "smalldatetime", "timestamp",
                       "time with tz", "timestamp with tz"
                     dataRange.NumberFormat = "m/d/yyyy h:mm"
               End Select
            Catch ex As System.Runtime.InteropServices.COMException
            End Try

            ' Validation and required-value marking are added only when the table can be edited
            ' and the column is not read-only.
            If isEditable AndAlso Not pi.DataTypeProperties.IsReadOnly Then
               Try
                  ' Type names are compared in lower case, unlike the number-format choice above,
                  ' so a type in capitals still gets validation.
                  Select Case LCase(pi.DataType)
                     Case "decimal", "float", "money", "numeric", "smallmoney", "real",
                        "number", "binary_float", "binary_double", "decfloat"
                        AddValidation(dataRange, Excel.XlDVType.xlValidateDecimal, Excel.XlFormatConditionOperator.xlNotEqual, "-111222333444555666777888999000", Nothing, pi.DataType)
                     Case "datetime", "datetime2", "datetimeoffset", "smalldatetime", "timestamp",
                        "time with tz", "timestamp with tz"
                        AddValidation(dataRange, Excel.XlDVType.xlValidateDate, Excel.XlFormatConditionOperator.xlGreater, "1/1/1900", Nothing, pi.DataType)
                     Case "date"
                        AddValidation(dataRange, Excel.XlDVType.xlValidateDate, Excel.XlFormatConditionOperator.xlGreater, "1/1/1900", Nothing, pi.DataType)
                     Case "time"
                        AddValidation(dataRange, Excel.XlDVType.xlValidateTime, Excel.XlFormatConditionOperator.xlGreater, "0:00", Nothing, pi.DataType)
                     Case "bigint"
                        AddValidation(dataRange, Excel.XlDVType.xlValidateWholeNumber, Excel.XlFormatConditionOperator.xlBetween, "-9223372036854775808", "9223372036854775807", pi.DataType)
                     Case "int", "integer"
                        AddValidation(dataRange, Excel.XlDVType.xlValidateWholeNumber, Excel.XlFormatConditionOperator.xlBetween, "-2147483648", "2147483647", pi.DataType)
                     Case "smallint"
                        AddValidation(dataRange, Excel.XlDVType.xlValidateWholeNumber, Excel.XlFormatConditionOperator.xlBetween, "-32768", "32767", pi.DataType)
                     Case "tinyint"
                        AddValidation(dataRange, Excel.XlDVType.xlValidateWholeNumber, Excel.XlFormatConditionOperator.xlBetween, "0", "255", pi.DataType)
                     Case "ntext", "text"
                     Case "char", "nchar", "nvarchar", "varchar", "varchar2", "nvarchar2", "character"
                        Dim maxLen As Integer = 0
                        ' A rule is added only for a maximum length that parses as a positive
                        ' integer; other values add no rule.
                        If Integer.TryParse(pi.MaxLength, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, maxLen) AndAlso maxLen > 0 Then
                           AddValidation(dataRange, Excel.XlDVType.xlValidateTextLength, Excel.XlFormatConditionOperator.xlLessEqual, pi.MaxLength.ToString(), Nothing, String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0}({1})", pi.DataType, pi.MaxLength))
                        End If
                     Case "string"
                     Case "bit"
                     Case "uniqueidentifier"
                        ' Requires exactly 36 characters, the length of a GUID written as text
                        ' with hyphens.
                        AddValidation(dataRange, Excel.XlDVType.xlValidateTextLength, Excel.XlFormatConditionOperator.xlEqual, "36", Nothing, pi.DataType)
                     Case "binary"
                     Case "geography"
                     Case "geometry"
                     Case "hierarchyid"
                     Case "image"
                     Case "sql_variant"
                     Case "sysname"
                     Case "varbinary"
                     Case "xml"
                  End Select
               Catch ex As System.Runtime.InteropServices.COMException
               End Try

               ' Mark blank cells in non-nullable required columns
               If Not pi.IsNullable AndAlso Not pi.IsIdentity AndAlso Not pi.IsComputed Then
                  ' Selecting the range makes its first cell active, and Excel reads relative
                  ' references in a condition formula against the active cell.
                  dataRange.Select()
                  ' The relative address, such as C6, lets the ISBLANK test shift down one row for
                  ' each cell in the range.
                  Dim firstCellAddress = DirectCast(dataRange.Cells(1, 1), Excel.Range).Address(False, False)
                  Dim txt = String.Format(CultureInfo.InvariantCulture, "=ISBLANK({0})", firstCellAddress)
                  Dim blankCondition As Excel.FormatCondition
                  Try
                     blankCondition = DirectCast(dataRange.FormatConditions.Add(Excel.XlFormatConditionType.xlExpression,
                                 Formula1:=txt), Excel.FormatCondition)
                     With blankCondition.Interior
                        .Color = 65535
                     End With
                     ' StopIfTrue is off so other conditional formats on the same cells still
                     ' apply.
                     blankCondition.StopIfTrue = False
                  Catch ex As System.Runtime.InteropServices.COMException
                     ' Ignore errors due to full table
                  End Try
               End If
            End If
         End If
      Next

      ' Fits every column to its content and then caps the width at 70.71.
      For Each colRange In loRange.Columns
         colRange.EntireColumn.AutoFit()
         If CDbl(colRange.ColumnWidth) > 70.71 Then
            colRange.ColumnWidth = 70.71
         End If
      Next

      ' With row numbers the first table column is hidden, and the second is hidden too when its
      ' header is _EditLink.
      If lo.HasRowNumbers Then
         colRange = DirectCast(loRange.Columns(1), Excel.Range)
         colRange.Hidden = True
         If colRange.Column > 1 Then
            DirectCast(ws.Columns(1), Excel.Range).ColumnWidth = 1.86
         End If
         colRange = DirectCast(loRange.Columns(2), Excel.Range)
         If String.Equals(CStr(DirectCast(colRange.Cells(1, 1), Excel.Range).Value), "_EditLink", StringComparison.Ordinal) Then
            colRange.Hidden = True
         End If
      End If

      ' Rows are fitted last so heights reflect the final column widths.
      loRange.EntireRow.AutoFit()
      If changedActiveSheet Then
         ' The original sheet is reactivated only if this method changed it.
         ExcelFunctions.SheetActivate(vnActiveSheet)
      End If
      If selRange IsNot Nothing Then
         ' The saved selection is restored only if the active sheet was a worksheet when the
         ' method started.
         selRange.Select()
      End If
   End Sub

End Class
End Namespace
