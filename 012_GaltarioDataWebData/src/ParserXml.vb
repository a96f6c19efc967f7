' Turns XML text, such as an Atom or OData feed, into a two-dimensional object array whose row 0
' holds column headers and whose column 0 holds row numbers. ParseText drives the work. ReadData
' walks the XML once to build a path-keyed ColumnData dictionary of counts, and CalculateOutput
' picks the repeating row element and numbers the output columns. ReadData then walks the same
' text again to write values into the array. The metadata lives on the instance, so later calls
' with further pages reuse the same columns and append rows after StartRow. Links with rel="next",
' or a configured column, supply the URL of the next page.
Imports System.Linq
Imports System.Diagnostics
Imports System.Xml
Imports System.IO
Imports System.Globalization

''' <summary>
''' One instance carries column metadata and StartRow across all pages of one result; a fresh
''' instance starts from empty metadata.
''' </summary>
Friend Class ParserXml
    Implements IParser

    ''' <summary>
    ''' Text counts as XML only if it starts with an XML declaration or a feed element, ignoring
    ''' leading whitespace and letter case; null or empty text returns False.
    ''' </summary>
    Friend Shared Function IsXML(text As String) As Boolean

        If String.IsNullOrEmpty(text) Then
            Return False
        ElseIf Not (text.TrimStart.StartsWith("<?xml", StringComparison.OrdinalIgnoreCase) OrElse
               text.TrimStart.StartsWith("<feed", StringComparison.OrdinalIgnoreCase)) Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Type fixed for an output column from its first value; Unknown means no value has been seen
    ''' yet.
    ''' </summary>
    Private Enum ColumnDataType
        Unknown = 0
        StringType = 1
        DateTimeType = 2
    End Enum

    ''' <summary>
    ''' Statistics for one element or attribute path, keyed by ColumnName, which joins qualified
    ''' names with dots starting from the empty root, e.g. .feed.entry.title. ValueCount accumulates
    ''' over every pass, while RowCount is reset at the start of each ReadData and counts how often
    ''' the first child element opened.
    ''' </summary>
    Private Class ColumnData
        Friend ColumnName As String 'Full path
        Friend PropertyName As String
        Friend ParentName As String
        Friend ValueCount As Integer
        Friend LastValue As Object

        Friend FirstChildName As String
        Friend LastChildName As String
        Friend Prefix As String = String.Empty
        Friend IsAttribute As Boolean
        ''' <summary>
        ''' Depth below the root entry (root 0, .feed 1, .feed.entry 2); ArrayLevel takes the
        ''' ObjectLevel once the first child repeats.
        ''' </summary>
        Friend ObjectLevel As Integer
        Friend ArrayLevel As Integer
        Friend RowCount As Integer

        ''' <summary>
        ''' OutputColumnIndex 0 means the path is not written to the array; 1 and up are array
        ''' column indexes.
        ''' </summary>
        Friend OutputColumnName As String
        Friend OutputColumnIndex As Integer

        Friend DataType As ColumnDataType = ColumnDataType.Unknown
    End Class

    ''' <summary>
    ''' State shared across ParseText calls: RowCount is the row count of the current page and
    ''' StartRow the number of data rows already written.
    ''' </summary>
    Private Class ParserMetadata
        Friend Metadata As New Dictionary(Of String, ColumnData)
        Friend RootColumn As String
        Friend RowCountColumn As String
        Friend NextUrlColumn As String

        Friend ColumnCount As Integer
        Friend RowCount As Integer
        Friend StartRow As Integer
    End Class

    Private ParserData As New ParserMetadata


    ''' <summary>
    ''' Calls are compiled only in DEBUG builds, and the method does nothing unless the debug client
    ''' is enabled.
    ''' </summary>
    <Conditional("DEBUG")> _
    Private Shared Sub PrintNextUrl(nextLinks As List(Of String), nextUrlColumn As String, metadata As Dictionary(Of String, ColumnData))
        If WebDataDebug.DebugWebDataClient.Enabled = False Then Exit Sub

        If Not String.IsNullOrEmpty(nextUrlColumn) Then
            WebDataDebug.DebugStringBuilder.AppendLine(CStr(metadata(nextUrlColumn).LastValue))
        End If
        For i As Integer = 0 To nextLinks.Count - 1
            WebDataDebug.DebugStringBuilder.AppendLine(nextLinks(i))
        Next

    End Sub
    <Conditional("DEBUG")> _
    Private Shared Sub PrintMetaData(metadata As Dictionary(Of String, ColumnData))

        If WebDataDebug.DebugWebDataClient.Enabled = False Then Exit Sub

        ' Fixed field widths keep the header line and each metadata line aligned.
        Const format As String = "{0,-2} {1,-2} {2,3} {3,3} {4,2} {5,-35} {6}"
        WebDataDebug.DebugStringBuilder.AppendFormat(CultureInfo.InvariantCulture, format, "OL", "AL", "RC", "VC", "#", "ColumnName", "LastValue")
        WebDataDebug.DebugStringBuilder.AppendLine()
        For Each cData As ColumnData In metadata.Values
            With cData
                WebDataDebug.DebugStringBuilder.AppendFormat(CultureInfo.InvariantCulture, format, .ObjectLevel, .ArrayLevel, .RowCount, .ValueCount, .OutputColumnIndex, .ColumnName, .LastValue)
            End With
            WebDataDebug.DebugStringBuilder.AppendLine()
        Next

    End Sub

    ''' <summary>
    ''' On the first call the text is read twice: once without an array to collect metadata, and
    ''' once to fill rows. Later calls repeat the metadata pass only to get the new page's row
    ''' count, then grow the array and fill it. nextUrl is assigned only after the fill pass, so an
    ''' exit for zero rows or zero columns leaves it as the caller passed it.
    ''' </summary>
    Friend Sub ParseText(text As String, ByRef arr(,) As Object, ByRef nextUrl As String) Implements IParser.ParseText

        If String.IsNullOrEmpty(text) Then
            nextUrl = Nothing
            Exit Sub
        End If

        Dim nextLinks As New List(Of String)

        With ParserData
            If .Metadata.Count = 0 Then
                'First time load metadata. Leave arr to Nothing
                ReadData(text, .Metadata, Nothing, 0, nextLinks)
                'Calculate output columns
                CalculateOutput(ParserData)
                'Get root column RowCount
                If .RowCount = 0 Then
                    'Either No item was found in the text, or parse data is not supported yet
                    Exit Sub
                End If
                'Resize output array
                If .ColumnCount = 0 Then Exit Sub 'No data
                ' Bounds are upper bounds, so the array has ColumnCount+1 columns and RowCount+1
                ' rows; the extra column holds row numbers and the extra row holds headers.
                ReDim arr(.ColumnCount, .RowCount)
                arr(0, 0) = "_RowNum"
                'Copy column headers
                For Each cData As ColumnData In .Metadata.Values
                    With cData
                        If .OutputColumnIndex > 0 Then
                            arr(.OutputColumnIndex, 0) = .OutputColumnName
                        End If
                    End With
                Next

            Else
                'Load metadata before reading data
                ReadData(text, .Metadata, Nothing, 0, nextLinks)
                ' The page's row count is read from the root column because ReadData reset every
                ' RowCount before counting. Example: 10 rows on the first page give an upper bound
                ' of 10; a second page of 5 rows grows it to 11+5-1 = 15.
                ParserData.RowCount = ParserData.Metadata(ParserData.RootColumn).RowCount
                'Resize output array and add more rows for next page
                ReDim Preserve arr(.ColumnCount, arr.GetLength(1) + .RowCount - 1)
            End If
            ' rowNum inside ReadData starts at StartRow and is raised before each row, so the
            ' first page fills rows 1..RowCount and the next page continues after them.
            ReadData(text, .Metadata, arr, .StartRow, nextLinks)
            .StartRow = .StartRow + .RowCount
            nextUrl = GetNextUrl(nextLinks, .NextUrlColumn, .Metadata)
        End With

    End Sub

    ''' <summary>
    ''' Chooses the element whose children form rows, then numbers the included descendant paths as
    ''' output columns in dictionary enumeration order. When nothing qualifies, RowCount and
    ''' ColumnCount stay 0 and ParseText stops.
    ''' </summary>
    Private Shared Sub CalculateOutput(parserData As ParserMetadata)

        Dim colData As ColumnData = Nothing

        'Find root from common paths
        For Each cName As String In New String() {".feed.entry"}
            Dim cData As ColumnData
            If parserData.Metadata.ContainsKey(cName) Then
                cData = parserData.Metadata(cName)
                With cData
                    ' A feed entry qualifies only if it repeats its first child, carries no text
                    ' of its own and has a parent.
                    If .RowCount > 0 AndAlso .ValueCount = 0 AndAlso .ParentName IsNot Nothing Then
                        colData = cData
                        Exit For
                    End If
                End With
            End If
        Next
        'Otherwise find the ONLY big one
        If colData Is Nothing Then
            ' Otherwise, a value-bearing path whose ValueCount equals its parent's RowCount marks
            ' the parent as a row element, and a later match with a larger count replaces it.
            ' Example: 20 title values under an element that opened its first child 20 times make
            ' that element the root with 20 rows.
            Dim maxRows As Integer = 0
            For Each cData As ColumnData In parserData.Metadata.Values
                With cData
                    If .ValueCount > maxRows Then
                        Dim pData As ColumnData = parserData.Metadata(.ParentName)
                        If pData.RowCount = .ValueCount Then
                            colData = pData
                            maxRows = colData.RowCount
                            If maxRows > 1 AndAlso colData.ArrayLevel >= 2 Then
                                '"[d].[results]": [
                                Exit For
                            End If
                        End If
                    End If
                End With
            Next
        End If

        If colData Is Nothing Then Exit Sub 'No data

        With parserData
            ' The trailing dot keeps a sibling such as .feed.entryX from matching the .feed.entry
            ' prefix, and the prefix is stripped from output names.
            Dim pathPrefix As String = colData.ColumnName + "."
            .RootColumn = colData.ColumnName
            .RowCountColumn = colData.ColumnName
            .RowCount = colData.RowCount
            .ColumnCount = 0
            Dim rowCountFromElement As Integer = 0
            Dim firstElementInRoot As ColumnData = Nothing
            For Each cData As ColumnData In .Metadata.Values

                ' Drops paths without values, paths outside the root, and type and relation
                ' markers. Also dropped are OData type and null attributes (attribute names keep
                ' their prefix, element names are local), schema URIs, link titles, relative hrefs
                ' and the category term.
                If cData.ValueCount = 0 OrElse
                   Not cData.ColumnName.StartsWith(pathPrefix, StringComparison.OrdinalIgnoreCase) OrElse
                   cData.PropertyName = "type" OrElse
                   cData.PropertyName = "rel" OrElse
                   cData.PropertyName = "m:type" OrElse
                   cData.PropertyName = "m:null" OrElse
                   cData.LastValue.ToString().StartsWith("http://schemas.", StringComparison.OrdinalIgnoreCase) OrElse
                   cData.ColumnName.EndsWith(".link.title", StringComparison.OrdinalIgnoreCase) OrElse
                   (cData.ColumnName.EndsWith(".link.href", StringComparison.OrdinalIgnoreCase) _
                        AndAlso Not cData.LastValue.ToString().StartsWith("http", StringComparison.OrdinalIgnoreCase)) OrElse
                   cData.ColumnName = ".feed.entry.category.term" Then

                    'Exclude these columns
                    Continue For
                End If

                If firstElementInRoot Is Nothing Then
                    'The first element in root will hold the real row count of the array
                    'This is a valid element even if the value is null for the first row
                    firstElementInRoot = cData
                End If

                If rowCountFromElement < cData.ValueCount Then
                    rowCountFromElement = cData.ValueCount
                End If

                ' The first included path gets index 1, which ReadData treats as the start of a
                ' new row.
                .ColumnCount = .ColumnCount + 1
                cData.OutputColumnIndex = .ColumnCount
                ' Example: with root .feed.entry and element prefix d,
                ' .feed.entry.content.m:properties.d:Name becomes content.m:properties.Name.
                cData.OutputColumnName = cData.ColumnName.Replace(pathPrefix, "")
                ' Attributes never set Prefix, so only element names lose their namespace prefix
                ' here.
                If Not String.IsNullOrEmpty(cData.Prefix) Then
                    cData.OutputColumnName = cData.OutputColumnName.Replace(cData.Prefix + ":", "")
                End If
            Next
            ' If the root counted more rows than any included column has values, e.g. root
            ' RowCount 12 while the first column holds 10 values and none holds more, the row
            ' count falls back to 10 and to the first column.
            If (rowCountFromElement < .RowCount) AndAlso (firstElementInRoot IsNot Nothing) AndAlso firstElementInRoot.ValueCount = rowCountFromElement Then
                .RowCountColumn = firstElementInRoot.ColumnName
                .RowCount = rowCountFromElement
            End If
        End With

    End Sub

    ''' <summary>
    ''' A configured column's last value wins over links; next comes the first rel=next link found
    ''' in this text; otherwise the result is Nothing.
    ''' </summary>
    Private Shared Function GetNextUrl(nextLinks As List(Of String), nextUrlColumn As String, metadata As Dictionary(Of String, ColumnData)) As String

        If String.IsNullOrEmpty(nextUrlColumn) = False Then
            'Tabular.Json provided custom column in parse panel
            Return CStr(metadata(nextUrlColumn).LastValue)
        ElseIf nextLinks.Count > 0 Then
            'OData protocol
            Return nextLinks(0)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Decides once per column from its first value: DateTimeType if XmlConvert reads it as an XML
    ''' Schema date-time, otherwise StringType.
    ''' </summary>
    Private Shared Sub DetectColumnDataType(columnData As ColumnData, value As String)

        If columnData.DataType <> ColumnDataType.Unknown Then Exit Sub

        Dim dt As DateTime
        Try
            dt = XmlConvert.ToDateTime(value, XmlDateTimeSerializationMode.RoundtripKind)
            columnData.DataType = ColumnDataType.DateTimeType
            Exit Sub
        Catch ex As System.FormatException
        End Try
        columnData.DataType = ColumnDataType.StringType

    End Sub

    ''' <summary>
    ''' Walks the XML as a stack of paths: cData is the current element's entry and moves to the
    ''' parent entry on each end tag. With arr Nothing only counts are gathered; with an array,
    ''' values of paths that have an output index are written at rowNum.
    ''' </summary>
    Private Shared Sub ReadData(text As String, metadata As Dictionary(Of String, ColumnData), ByRef arr(,) As Object, startRow As Integer, nextLinks As IList(Of String))

        Dim cData As ColumnData
        Dim rowNum As Integer
        ' The empty-string entry is the root of every path and is created on the first pass; later
        ' passes look it up and reset every RowCount so counts reflect only this text.
        If metadata.Count = 0 Then
            cData = New ColumnData
            With cData
                .ColumnName = String.Empty
                .PropertyName = String.Empty
            End With
            metadata.Add(cData.ColumnName, cData)
        Else
            For Each cData In metadata.Values
                cData.RowCount = 0
            Next
            cData = metadata(String.Empty)
        End If
        rowNum = startRow
        ' Links are collected again on each pass, so only the links from the last pass remain.
        nextLinks.Clear()

        Dim strReader As StringReader = Nothing
        Dim reader As XmlTextReader = Nothing
        Dim propValue As String
        Dim parentData As ColumnData = Nothing
        Dim propName As String
        Dim propData As ColumnData
        Dim attrName As String

        Try
            'Load Xml data from text into a string reader
            strReader = New StringReader(text)
            reader = New XmlTextReader(strReader)
            ' With no resolver, external DTDs or entities referenced by the text are not fetched.
            reader.XmlResolver = Nothing

            While reader.Read()
                Select Case reader.NodeType
                    Case XmlNodeType.Element 'Read open Element

                        parentData = cData
                        ' Qualified names form the key, so the same local name under different
                        ' prefixes gives separate columns.
                        propName = parentData.ColumnName + "." + reader.Name
                        If Not metadata.TryGetValue(propName, cData) Then
                            cData = New ColumnData
                            With cData
                                .ColumnName = propName
                                .PropertyName = reader.LocalName
                                .Prefix = reader.Prefix
                                .ParentName = parentData.ColumnName
                                .ObjectLevel = parentData.ObjectLevel + 1
                            End With
                            metadata.Add(propName, cData)
                            ' The first child ever seen under a parent becomes the marker, and
                            ' each opening of that marker counts one row of the parent.
                            If parentData.FirstChildName Is Nothing Then
                                parentData.FirstChildName = cData.PropertyName
                            End If
                        End If
                        If Not String.Equals(parentData.LastChildName, cData.PropertyName, StringComparison.Ordinal) Then
                            parentData.LastChildName = cData.PropertyName
                        End If
                        If String.Equals(parentData.FirstChildName, cData.PropertyName, StringComparison.Ordinal) Then
                            parentData.RowCount = parentData.RowCount + 1
                            If parentData.RowCount > 1 Then
                                parentData.ArrayLevel = parentData.ObjectLevel
                            End If
                        End If
                        'empty elements are convenient for XML attributes
                        Dim isEmptyElement As Boolean = reader.IsEmptyElement
                        ' A link element with rel=next and a non-empty href is a next-page link;
                        ' its attributes are still recorded as columns below.
                        If String.Equals(reader.LocalName, "link", StringComparison.Ordinal) AndAlso
                           String.Equals(reader.GetAttribute("rel"), "next", StringComparison.Ordinal) Then
                            Dim nextHref As String = reader.GetAttribute("href")
                            If Not String.IsNullOrEmpty(nextHref) Then nextLinks.Add(nextHref)
                        End If
                        propData = Nothing
                        ' Each attribute becomes a child path of its element; cData stays on the
                        ' element, so the attribute's entry is held in propData.
                        For i As Integer = 0 To reader.AttributeCount - 1
                            reader.MoveToAttribute(i)
                            attrName = cData.ColumnName + "." + reader.Name
                            If Not metadata.TryGetValue(attrName, propData) Then
                                propData = New ColumnData
                                With propData
                                    .ColumnName = attrName
                                    .PropertyName = reader.Name
                                    .ParentName = cData.ColumnName
                                    .ObjectLevel = cData.ObjectLevel + 1
                                    .IsAttribute = True
                                End With
                                metadata.Add(attrName, propData)
                            End If
                            propValue = reader.Value
                            If propValue IsNot Nothing Then
                                'Copy the value
                                propData.ValueCount = propData.ValueCount + 1
                                propData.LastValue = propValue
                                If arr IsNot Nothing AndAlso propData.OutputColumnIndex > 0 Then
                                    'Convert on array
                                    'Don't forget to update rowNum when the first child has arrived!!!
                                    If propData.OutputColumnIndex = 1 Then
                                        ' Example: with startRow 10, a value for column 1 opens
                                        ' row 11, and values of later columns land in row 11 until
                                        ' column 1 appears again.
                                        rowNum = rowNum + 1
                                        arr(0, rowNum) = rowNum
                                    End If
                                    If propData.DataType = ColumnDataType.Unknown Then DetectColumnDataType(propData, propValue)
                                    Select Case propData.DataType
                                        Case ColumnDataType.StringType
                                            arr(propData.OutputColumnIndex, rowNum) = propValue
                                        Case ColumnDataType.DateTimeType
                                            Try
                                                ' A later value that does not read as a date-time is
                                                ' kept as the original string.
                                                arr(propData.OutputColumnIndex, rowNum) = XmlConvert.ToDateTime(propValue, XmlDateTimeSerializationMode.RoundtripKind)
                                            Catch ex As System.FormatException
                                                arr(propData.OutputColumnIndex, rowNum) = propValue
                                            End Try
                                    End Select
                                End If
                            End If
                        Next
                        ' Empty elements produce no EndElement node, so the parent is restored
                        ' here; the flag was captured before MoveToAttribute because
                        ' IsEmptyElement is False on attribute nodes.
                        If isEmptyElement Then
                            'Move to parent node on empty element
                            cData = metadata(cData.ParentName)
                        End If

                    Case XmlNodeType.EndElement
                        ' The document element's end tag maps back to the empty-string root entry.
                        cData = metadata(cData.ParentName)
                    ' Only Text nodes give element values; CDATA and whitespace nodes fall through
                    ' this Select.
                    Case XmlNodeType.Text
                        propValue = reader.Value
                        If propValue IsNot Nothing Then
                            cData.ValueCount = cData.ValueCount + 1
                            cData.LastValue = propValue
                            If arr IsNot Nothing AndAlso cData.OutputColumnIndex > 0 Then
                                If cData.OutputColumnIndex = 1 Then
                                    rowNum = rowNum + 1
                                    arr(0, rowNum) = rowNum
                                End If
                                If cData.DataType = ColumnDataType.Unknown Then DetectColumnDataType(cData, propValue)
                                Select Case cData.DataType
                                    Case ColumnDataType.StringType
                                        arr(cData.OutputColumnIndex, rowNum) = propValue
                                    Case ColumnDataType.DateTimeType
                                        Try
                                            arr(cData.OutputColumnIndex, rowNum) = XmlConvert.ToDateTime(propValue, XmlDateTimeSerializationMode.RoundtripKind)
                                        Catch ex As System.FormatException
                                            arr(cData.OutputColumnIndex, rowNum) = propValue
                                        End Try
                                End Select
                            End If
                        End If
                End Select
            End While
        Finally
            ' When the XmlTextReader exists only it is closed; the StringReader is closed directly
            ' only if the XmlTextReader was never created.
            If reader IsNot Nothing Then
                reader.Close()
                reader = Nothing
            ElseIf strReader IsNot Nothing Then
                strReader.Close()
                strReader = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Uses a new instance so this instance's metadata and StartRow stay untouched; the temporary
    ''' array it fills is discarded.
    ''' </summary>
    Private Sub IParser_GetNextUrl(text As String, ByRef nextUrl As String) Implements IParser.GetNextUrl
        Call New ParserXml().ParseText(text, Nothing, nextUrl)
    End Sub

End Class
