' Writes a two-dimensional object array as delimited text, one line per record. The two-argument
' entry points turn a worksheet-style array, optionally narrowed to named columns, into a
' zero-based, column-first array and pass it to the single-argument ConvertArrayToCsv, which does
' all the writing. Settings are read on every call, and a failed date format clears DateTimeFormat
' for later calls too.
Imports System.Text

Public Class ArrayToCsvConverter

    Public Property Separator As String = ";"
    Public Property DateTimeFormat As String = String.Empty
    Public Property SkipRowNum As Boolean
    Public Property AddHeader As String
    Public Property AddData As String
    ''' <summary>True leaves out the header row.</summary>
    Public Property SkipHeaderOutput As Boolean

    ''' <summary>False leaves out a leading "_RowNum" column (SkipRowNum the other way round).</summary>
    Public Property AddRowNumber As Boolean
        Get
            Return Not SkipRowNum
        End Get
        Set(value As Boolean)
            SkipRowNum = Not value
        End Set
    End Property

    ''' <summary>A loaded array (first index the column, header in row 0); columns Nothing writes all columns.</summary>
    Public Function ConvertTransposedArrayToCsv(ByVal dataArray As Object(,), ByVal columns As IList(Of String)) As String
        If columns IsNot Nothing Then
            ' AndAlso binds tighter than OrElse, so column 0 is kept only when its header is
            ' "_RowNum", and any other column when its header is in columns; kept holds source
            ' indices in their original order, not in the order of columns.
            Dim kept = Enumerable.Range(0, dataArray.GetLength(0)).Where(Function(i) i = 0 AndAlso CStr(dataArray(0, 0)) = "_RowNum" OrElse columns.Contains(CStr(dataArray(i, 0)))).ToArray()
            Dim selected(kept.Length - 1, dataArray.GetLength(1) - 1) As Object
            For i = 0 To kept.Length - 1
                For j = 0 To dataArray.GetLength(1) - 1
                    selected(i, j) = dataArray(kept(i), j)
                Next
            Next
            dataArray = selected
        End If
        Return ConvertArrayToCsv(dataArray)
    End Function

    ''' <summary>A worksheet's array (1-based, first index the row, header in row 1); columns Nothing writes all columns.</summary>
    Public Function ConvertArrayToCsv(ByVal dataArray As Object(,), ByVal columns As IList(Of String)) As String
        ' Swaps the dimensions and rebases to zero: a 1-based array of 3 rows by 2 columns becomes
        ' transposed(0..1, 0..2), so transposed(j, i) holds row i of column j.
        Dim transposed(dataArray.GetLength(1) - 1, dataArray.GetLength(0) - 1) As Object
        For i = 0 To dataArray.GetLength(0) - 1
            For j = 0 To dataArray.GetLength(1) - 1
                transposed(j, i) = dataArray(dataArray.GetLowerBound(0) + i, dataArray.GetLowerBound(1) + j)
            Next
        Next
        Return ConvertTransposedArrayToCsv(transposed, columns)
    End Function

    Public Function ConvertArrayToCsv(ByVal dataArray As Object(,)) As String
        ' No rows at all, not even a header, gives Nothing rather than an empty string.
        If dataArray.GetLength(1) = 0 Then
            Return Nothing
        End If
        Dim sb As New StringBuilder
        Dim isRowNum As Boolean = dataArray(0, 0) IsNot Nothing AndAlso dataArray(0, 0).ToString = "_RowNum"
        Dim hasRowNum As Boolean = If(isRowNum AndAlso SkipRowNum = False, 1, 0)
        Dim minRow As Integer = If(isRowNum, 1, 0)
        ' Columns from minRowHeader on get a separator before them, and the first written field
        ' gets none. For example, _RowNum present but skipped with no AddHeader gives minRow 1 and
        ' minRowHeader 2.
        Dim minRowHeader As Integer = If(hasRowNum OrElse Not String.IsNullOrEmpty(AddHeader), minRow, minRow + 1)

        'decide if missing First Row (as Header)
        Dim hasFirstRow As Boolean = True
        ' Row 0 counts as a header only when every non-Nothing cell in it past the row-number
        ' column is a String; otherwise no header line is written and row 0 is written as data.
        For i = minRow To dataArray.GetLength(0) - 1
            Dim valTest = dataArray(i, 0)
            If valTest Is Nothing Then Continue For
            If valTest.GetType.ToString <> "System.String" Then
                hasFirstRow = False
                Exit For
            End If
        Next

        'write header
        If hasFirstRow AndAlso Not SkipHeaderOutput Then
            'write RowNum Header if needed
            If hasRowNum Then
                sb.Append(dataArray(0, 0))
            End If
            'write additional header
            If Not String.IsNullOrEmpty(AddHeader) Then
                If hasRowNum Then
                    sb.Append(Separator)
                End If
                sb.Append(AddHeader)
            End If
            '
            For i = minRow To dataArray.GetLength(0) - 1
                ' Header names are quoted only when they hold a quote, comma, semicolon or the
                ' Separator; a Nothing name gives an empty field.
                Dim val As String = If(dataArray(i, 0) Is Nothing, Nothing, dataArray(i, 0).ToString) 'test check
                If val Is Nothing Then
                Else
                    'Adjust text if needed
                    If val.IndexOfAny({Chr(34), Chr(44), Chr(59)}) >= 0 OrElse val.IndexOf(Separator) >= 0 Then
                        val = Chr(34) & val.Trim.Replace(Chr(34), Chr(34) & Chr(34)) & Chr(34)
                    End If
                End If
                If i >= minRowHeader Then
                    sb.Append(Separator)
                End If
                sb.Append(val)
            Next
            sb.AppendLine()
        End If

        For j = If(hasFirstRow, 1, 0) To dataArray.GetLength(1) - 1
            If hasRowNum Then
                sb.Append(dataArray(0, j))
            End If
            ' Tested on AddHeader, not AddData, so a data line gets the extra field exactly when
            ' the header line does.
            If Not String.IsNullOrEmpty(AddHeader) Then
                If hasRowNum Then
                    sb.Append(Separator)
                End If
                sb.Append(AddData)
            End If
            For i = minRow To dataArray.GetLength(0) - 1
                Dim val = dataArray(i, j)
                If val Is Nothing Then
                Else
                    Dim typeName As String = val.GetType.ToString
                    If typeName = "System.String" Then
                        ' Data strings are always quoted, trimmed and with inner quotes doubled,
                        ' unlike header names.
                        val = Chr(34) & CStr(val).Trim.Replace(Chr(34), Chr(34) & Chr(34)) & Chr(34)
                    ElseIf typeName = "System.DateTime" AndAlso Not String.IsNullOrEmpty(DateTimeFormat) Then
                        Try
                            Dim valDate As Date = val
                            val = valDate.ToString(DateTimeFormat)
                        Catch ex As FormatException
                            ' Clearing the format on the instance makes later dates, in this and
                            ' later calls, be written with their default text.
                            DateTimeFormat = Nothing
                            val = dataArray(i, j)
                        Catch ex As ArgumentOutOfRangeException
                            val = dataArray(i, j)
                        End Try
                    End If
                End If
                If i >= minRowHeader Then
                    sb.Append(Separator)
                End If
                sb.Append(val)
            Next
            sb.AppendLine()
        Next
        Return sb.ToString
    End Function

End Class
