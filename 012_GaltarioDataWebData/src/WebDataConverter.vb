' Converts string cells of a parsed table in place into Double or Date values per column, leaving
' row 0 (headers) and column 0 (row numbers) alone. Each column's type is inferred from its first
' ten data rows, then every row of that column is converted. Cells that fail to convert keep their
' value, and the markers -- and N/A become Nothing. One en-US culture object is shared across
' columns, and any column can switch it to comma decimals, which then also applies to every later
' column in the same call.
Imports System.Globalization
Imports System.Linq

Friend NotInheritable Class WebDataConverter

    Private Sub New()
    End Sub


    Private Enum DataType
        Unknown = 0
        StringType = 1
        DoubleType = 2
        IntegerType = 3
        DateType = 4
    End Enum

    ''' <summary>
    ''' Use smart logic to clean and update values in array with proper type
    ''' </summary>
    ''' <param name="dataArray">Array passed by reference</param>
    ''' <remarks></remarks>
    Friend Shared Sub CleanArray(dataArray(,) As Object)
        ' Fewer than two rows means only the header row exists. maxCheckRow caps the sample: 5
        ' rows in all sample rows 1..4, and 12 rows sample rows 1..10.
        If dataArray.GetLength(1) < 2 Then Exit Sub 'No data
        Dim maxCheckRow As Integer = If(dataArray.GetLength(1) > 10, 10, dataArray.GetLength(1) - 1)
        Dim rValue As Object
        Dim dValue As Double
        Dim dType As DataType
        Dim rDateFormat As String = Nothing 'Current date format from most rows
        Dim dateValue As Date
        Dim numberStyle As NumberStyles = NumberStyles.Number
        Dim columnNumIsDate As Boolean
        Dim columnNumIsDouble As Boolean
        Dim cultInfo As New CultureInfo("en-US")
        Dim unknownValues As New HashSet(Of String) From {
            "--",
            "N/A"
                }

        For colNum As Integer = 1 To dataArray.GetLength(0) - 1
            dType = DataType.Unknown
            Dim hasValues As Boolean = False
            columnNumIsDouble = True
            columnNumIsDate = True
            ' Candidate date formats are rebuilt for each column and pruned as sampled values fail
            ' them.
            Dim dateFormats As New List(Of String) From {
                "yyyy-MM-dd",
                "M/d/yyyy",
                "d/M/yyyy",
                "d-MMM-yy",
                "MMM d, yyyy",
                "o"
            }
            For rowNum As Integer = 1 To maxCheckRow
                rValue = dataArray(colNum, rowNum)
                If rValue Is Nothing Then Continue For
                hasValues = True

                Dim sValue As String = CStr(rValue)

                ' All-digit values with a leading zero, such as 007, make the column text so the
                ' zeros survive; 0 alone and 0.5 do not count.
                If sValue.StartsWith("0", System.StringComparison.Ordinal) AndAlso Not sValue.StartsWith("0.", System.StringComparison.Ordinal) AndAlso
                   sValue.Length > 1 AndAlso sValue.All(AddressOf Char.IsDigit) Then
                    dType = DataType.StringType
                ElseIf sValue.IndexOf(","c) > 0 AndAlso
                   Double.TryParse(sValue, numberStyle, cultInfo, dValue) Then
                    dType = DataType.DoubleType
                    ' A single comma not three places from the end is not read as a thousands
                    ' separator, e.g. 3,5 (comma at 1, length 3), so the culture switches to comma
                    ' decimals and space grouping; 1,234 keeps en-US grouping.
                    If sValue.IndexOf(","c) = sValue.LastIndexOf(","c) AndAlso sValue.LastIndexOf(","c) <> sValue.Length - 4 Then
                        cultInfo.NumberFormat.CurrencyDecimalSeparator = ","
                        cultInfo.NumberFormat.NumberDecimalSeparator = ","
                        cultInfo.NumberFormat.CurrencyGroupSeparator = " "
                        cultInfo.NumberFormat.NumberGroupSeparator = " "
                    Else
                        dType = DataType.DoubleType
                    End If
                End If
                ' The first row that settles the type ends sampling for the column.
                If dType <> DataType.Unknown Then Exit For

                If unknownValues.Contains(sValue) = False Then
                    'Skip some know unknown values like --
                    If columnNumIsDouble Then
                        columnNumIsDouble = Double.TryParse(sValue, Globalization.NumberStyles.Number, CultureInfo.InvariantCulture, dValue)
                    End If
                    If columnNumIsDate Then
                        ' Iterates a copy because formats are removed from the list inside the
                        ' loop.
                        For Each df As String In dateFormats.ToArray
                            If Not (DateTime.TryParseExact(sValue, df, cultInfo, DateTimeStyles.NoCurrentDateDefault, dateValue) OrElse
                                    DateTime.TryParseExact(sValue, df, CultureInfo.InvariantCulture, DateTimeStyles.None, dateValue)) Then
                                dateFormats.Remove(df)
                            End If
                        Next
                        columnNumIsDate = dateFormats.Count > 0
                    End If

                End If

            Next

            ' Numbers win over dates, and a column whose sampled cells are all empty or unknown
            ' markers stays numeric. For dates the first surviving format is used for every row.
            If dType = DataType.Unknown Then
                If columnNumIsDouble Then
                    dType = DataType.DoubleType
                ElseIf columnNumIsDate Then
                    dType = DataType.DateType
                    rDateFormat = dateFormats(0)
                End If
            End If

            Select Case dType
                Case DataType.DoubleType
                    For rowNum As Integer = 1 To dataArray.GetLength(1) - 1
                        rValue = dataArray(colNum, rowNum)
                        If rValue Is Nothing Then Continue For
                        Dim sValue As String = CStr(rValue)
                        If unknownValues.Contains(sValue) Then
                            dataArray(colNum, rowNum) = Nothing
                        ElseIf sValue.IndexOf(","c) > 0 Then
                            ' Values that fail to parse keep their original value.
                            If Double.TryParse(sValue, numberStyle, cultInfo, dValue) Then
                                dataArray(colNum, rowNum) = dValue
                            End If
                        ElseIf Double.TryParse(sValue, Globalization.NumberStyles.Number, CultureInfo.InvariantCulture, dValue) Then
                            dataArray(colNum, rowNum) = dValue
                        End If
                    Next
                Case DataType.DateType
                    For rowNum As Integer = 1 To dataArray.GetLength(1) - 1
                        rValue = dataArray(colNum, rowNum)
                        If rValue Is Nothing Then Continue For
                        Dim sValue As String = CStr(rValue)
                        If unknownValues.Contains(sValue) Then
                            dataArray(colNum, rowNum) = Nothing
                        ElseIf DateTime.TryParseExact(sValue, rDateFormat, cultInfo, DateTimeStyles.NoCurrentDateDefault, dateValue) Then
                            dataArray(colNum, rowNum) = dateValue
                        End If
                    Next
            End Select

        Next

    End Sub

End Class
