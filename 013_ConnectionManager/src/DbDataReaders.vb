' Shared generic callbacks that each take an IDataReader plus a ByRef context of type T and pour
' the reader's result into one shape: a DataTable, a fixed-width text table in a StringBuilder, a
' list of first-column values, a single scalar, or a two-dimensional object array with a header
' row. Each callback casts the context through Object to the concrete type it expects, so the
' caller must pass a matching context or get an InvalidCastException. The two array builders share
' the same growth, trimming and value-normalising rules, and differ only by an extra leading
' row-number column.
Imports System.Globalization
Imports System.Text
Namespace Galtario.Data

Public NotInheritable Class DbDataReaders

#Region " Constructors "

    ''' <summary>
    ''' This class is not meant to be created
    ''' </summary>
    Private Sub New()
    End Sub

#End Region

#Region " Public Shared Functions "

    ''' <summary>
    ''' The context must be an existing DataTable. Its columns are rebuilt from the reader's field
    ''' names and types before Load fills the rows, so the table's schema follows the reader and not
    ''' any earlier layout.
    ''' </summary>
    Public Shared Sub DbDataReaderToDataTable(Of T)(ByVal reader As IDataReader, ByRef context As T)
        If reader Is Nothing Then Throw New ArgumentNullException("reader")
        If context Is Nothing Then Throw New ArgumentNullException("context")
        Dim dt As DataTable = DirectCast(DirectCast(context, Object), DataTable)
        dt.Columns.Clear()
        For i As Integer = 0 To reader.FieldCount - 1
            'Almost everything in databases is a string for interoperability
            'So, why not treat metadata data type information with kid gloves
            'Treating it as a string would then determine the data type (even primary keys) as intergers
            'Becareful, because this stuff matters when defining the schema of a DataTable
            Dim columnType As Type = reader.GetFieldType(i)
            Dim dc As DataColumn = Nothing
            Try
                ' When the provider reports no field type, the column is created with the
                ' DataColumn default type, String.
                If columnType Is Nothing Then
                    dc = New DataColumn(reader.GetName(i))
                Else
                    dc = New DataColumn(reader.GetName(i), columnType)
                End If
                'This solves a subtle bug w/ SELECT NULL as res1, NULL as res2
                'If two or more columns have the same name, make sure they are unique
                If dt.Columns.Contains(dc.ColumnName) Then
                    ' Duplicate names get the first free numeric suffix. For example, three fields
                    ' all named "a" become "a", "a1" and "a2".
                    For count As Integer = 1 To 10000
                        If Not dt.Columns.Contains(dc.ColumnName & count.ToString("D", CultureInfo.InvariantCulture)) Then
                            dc.ColumnName = dc.ColumnName & count.ToString("D", CultureInfo.InvariantCulture)
                            Exit For
                        End If
                    Next
                    ' If suffixes 1 to 10000 are all taken, the field gets no column. The Finally
                    ' block then disposes the unused column because dc is still set.
                    If dt.Columns.Contains(dc.ColumnName) Then Continue For
                End If
                dt.Columns.Add(dc)
                ' Clearing dc after Add marks the column as owned by the table, so Finally
                ' disposes only a column that was skipped or left behind by an exception.
                dc = Nothing
            Finally
                If dc IsNot Nothing Then dc.Dispose()
            End Try
        Next
        'Load will clear and set contraints to false
        dt.Load(reader, LoadOption.OverwriteChanges)
    End Sub

    ''' <summary>
    ''' When attached to a FillError event, this lets the fill go on past the failing row instead of
    ''' stopping.
    ''' </summary>
    Private Shared Sub DbDataReaderLoadHandler(ByVal sender As Object, ByVal e As FillErrorEventArgs)
        e.Continue = True
    End Sub

    ''' <summary>
    ''' The context must be an Action(Of IDataReader). The reader is handed to it untouched, so the
    ''' action decides how far to read.
    ''' </summary>
    Public Shared Sub DbDataReaderByAction(Of T)(ByVal reader As IDataReader, ByRef context As T)
        Dim action As Action(Of IDataReader) = DirectCast(DirectCast(context, Object), Action(Of IDataReader))
        action.Invoke(reader)
    End Sub

    Public Shared Sub DbDataReaderToStringBuilder(Of T)(ByVal reader As IDataReader, ByRef context As T)
        If reader Is Nothing Then Return
        ' Output is a header line of column names, a line of dashes, and then one line per row.
        ' Each cell is padded by the format specifier built for its column.
        Dim builder As StringBuilder = DirectCast(DirectCast(context, Object), StringBuilder)
        'Pull out some information
        Dim builderDashes As New StringBuilder()
        Dim dataFormatSpecifiers As New List(Of String)()
        'Yuk
        Dim maxColumnSize As Integer = 10
        Dim schemaTable As DataTable = reader.GetSchemaTable()
        If schemaTable IsNot Nothing Then
            For Each row As DataRow In schemaTable.Rows
                Dim columnSize As Integer = CInt(row("ColumnSize"))
                Dim columnName As String = CStr(row("ColumnName"))
                ' DataType may come back as a Type or as a plain string, and both forms are
                ' reduced to a full type name for the Select below.
                Dim columnType As String = If(TypeOf row("DataType") Is Type, (DirectCast(row("DataType"), Type)).FullName, CStr(row("DataType")))
                If columnName.Length > columnSize Then columnSize = columnName.Length
                ' The width is the larger of ColumnSize and the name length, capped at
                ' maxColumnSize. For example, ColumnSize 4 with name "Amount" gives 6, and
                ' ColumnSize 50 gives 10.
                If columnSize > maxColumnSize Then columnSize = maxColumnSize
                Dim dataFormatSpecifier As String
                'not sure if this covers all and everythang
                Select Case columnType
                    Case "System.String", "System.Byte[]"
                        ' A negative alignment left-justifies string and byte-array columns, e.g.
                        ' "{0,-6} ". All other types are right-justified.
                        dataFormatSpecifier = "{0,-" & columnSize.ToString(CultureInfo.InvariantCulture) & "} "
                    Case Else
                        dataFormatSpecifier = "{0," & columnSize.ToString(CultureInfo.InvariantCulture) & "} "
                End Select
                dataFormatSpecifiers.Add(dataFormatSpecifier)
                builder.Append(String.Format(CultureInfo.InvariantCulture, dataFormatSpecifier, columnName))
                builderDashes.Append("-"c, columnSize)
                builderDashes.Append(" ")
            Next
            builder.AppendLine()
            builder.AppendLine(builderDashes.ToString())
        End If
        'Write the rows
        Dim val As Object
        Dim valType As String
        Dim valByte As Byte()
        While reader.Read()
            For i As Integer = 0 To reader.FieldCount - 1
                If reader.IsDBNull(i) Then
                    ' A null is written as an empty string padded to the column width, which keeps
                    ' the columns aligned.
                    builder.AppendFormat(dataFormatSpecifiers.Item(i), "")
                    Continue For
                End If
                val = reader.GetValue(i)
                valType = val.GetType().ToString()
                Select Case valType
                    Case "System.Byte[]"
                        valByte = DirectCast(val, Byte())
                        ' Byte arrays are shown as hexadecimal with a 0x prefix and the dashes
                        ' removed. For example, bytes 1 and 171 become "0x01AB".
                        val = "0x" & BitConverter.ToString(valByte).Replace("-", "")
                    Case Else
                        'For everything, else, just trust val.ToString()
                End Select
                ' Mid keeps at most the first 10 characters, so longer values, including long hex
                ' strings, are cut to fit the widest allowed column.
                builder.AppendFormat(dataFormatSpecifiers.Item(i), Mid(val.ToString(), 1, maxColumnSize))
            Next
            builder.AppendLine()
        End While
    End Sub

    Public Shared Sub DbDataReaderToObjectList(Of T)(ByVal reader As IDataReader, ByRef context As T)
        If reader Is Nothing Then Return
        ' Only the first field of each row is collected, and null values are skipped, so the list
        ' can be shorter than the row count.
        Dim list As IList(Of Object) = DirectCast(DirectCast(context, Object), IList(Of Object))
        While reader.Read()
            If reader.IsDBNull(0) = False Then list.Add(reader.GetValue(0))
        End While
    End Sub

    Public Shared Sub DbDataReaderToStringList(Of T)(ByVal reader As IDataReader, ByRef context As T)
        If reader Is Nothing Then Return
        Dim list As IList(Of String) = DirectCast(DirectCast(context, Object), IList(Of String))
        While reader.Read()
            If reader.IsDBNull(0) = False Then list.Add(reader.GetValue(0).ToString())
        End While
    End Sub

    ''' <summary>
    ''' Only the first field of the first row is read. With no rows, the context keeps its incoming
    ''' value, and a database null sets it to Nothing.
    ''' </summary>
    Public Shared Sub DbDataReaderToObject(Of T)(ByVal reader As IDataReader, ByRef context As T)
        If reader Is Nothing Then
            context = Nothing
        Else
            If reader.Read() Then context = If(reader.IsDBNull(0), Nothing, CType(reader.GetValue(0), T))
        End If
    End Sub

    Public Shared Sub DbDataReaderToArray(Of T)(ByVal reader As IDataReader, ByRef context As T)
        If reader Is Nothing Then Return
        'Rowcount & array setup stuff
        Dim rowCount As Integer = -1
        Dim fieldCount As Integer = reader.FieldCount
        Dim capacity As Integer = 1000
        ' Fields form the first dimension and rows the second, because ReDim Preserve can resize
        ' only the last dimension. Row 0 holds the column names, and data starts at row 1.
        Dim result(fieldCount - 1, capacity - 1) As Object
        rowCount += 1
        For x As Integer = 0 To fieldCount - 1
            result(x, rowCount) = reader.GetName(x)
        Next
        Dim Value As Object
        Dim dateValue As Date
        Dim timeSpan As TimeSpan
        Dim oADateBaseValue As New Date(1899, 12, 30)
        While reader.Read()
            rowCount += 1
            ' capacity
            If rowCount = capacity Then
                ' The buffer grows in steps of 1000 rows whenever the next row index reaches the
                ' current capacity.
                capacity += 1000
                ReDim Preserve result(fieldCount - 1, capacity - 1)
            End If
            For x As Integer = 0 To fieldCount - 1
                Try
                    Value = reader.GetValue(x)
                    ' A null leaves its slot as Nothing.
                    If DBNull.Value.Equals(Value) OrElse Value Is Nothing Then Continue For
                Catch ex As Exception
                    ' The exception is matched by type name, so no reference to the MySQL assembly
                    ' is needed. A value that fails conversion leaves its slot empty, and any
                    ' other exception is rethrown.
                    Select Case ex.GetType().ToString()
                        Case "MySql.Data.Types.MySqlConversionException"
                            Continue For
                        Case Else
                            Throw
                    End Select
                End Try
                Select Case Value.GetType().ToString()
                    Case "System.DateTime"
                        dateValue = CDate(Value)
                        ' A date part of 1899-12-30 marks a time-only value, which is stored as an
                        ' OLE Automation day fraction. For example, 06:00 becomes 0.25.
                        If dateValue.Date = oADateBaseValue Then
                            'This code is needed for SQL Server old datetime format w/o milliseonds
                            'And this code is needed for DATETIME fields in MySQL exclusively (no DATE fields)
                            result(x, rowCount) = dateValue.ToOADate()
                        Else
                            result(x, rowCount) = dateValue
                        End If
                    Case "System.String"
                        result(x, rowCount) = Value
                    Case "System.TimeSpan"
                        timeSpan = CType(Value, TimeSpan)
                        'This code speeds up teradata slightly
                        result(x, rowCount) = If(timeSpan.Ticks < 0, "-", "") & Math.Abs(timeSpan.Days * 24 + timeSpan.Hours).ToString("00", CultureInfo.InvariantCulture) & timeSpan.ToString("\:mm\:ss", CultureInfo.InvariantCulture)
                    Case "System.Guid"
                        result(x, rowCount) = CType(Value, Guid).ToString()
                    Case Else
                        result(x, rowCount) = Value
                End Select
            Next
        End While
        ' Trims unused capacity. For example, 3 data rows leave rowCount at 3, giving 4 rows
        ' including the header.
        ReDim Preserve result(fieldCount - 1, rowCount)
        context = CType(DirectCast(result, Object), T)
    End Sub

    ''' <summary>
    ''' Works the same as DbDataReaderToArray, but the first dimension has one extra slot: index 0
    ''' holds "_RowNum", and each reader field is shifted up by one.
    ''' </summary>
    Public Shared Sub DbDataReaderToArrayWithRowNumbers(Of T)(ByVal reader As IDataReader, ByRef context As T)
        'GridView "paging" does not exist, so the only way is to do this ourselves
        'for the moment, this code will merely return a two dimensional arrays of row
        If reader Is Nothing Then Return
        'Rowcount & array setup stuff
        Dim rowCount As Integer = -1
        Dim fieldCount As Integer = reader.FieldCount
        Dim capacity As Integer = 1000
        Dim result(fieldCount, capacity - 1) As Object
        rowCount += 1
        result(0, rowCount) = "_RowNum"
        For x As Integer = 0 To fieldCount - 1
            result(x + 1, rowCount) = reader.GetName(x)
        Next
        Dim Value As Object
        Dim dateValue As Date
        Dim timeSpan As TimeSpan
        Dim oADateBaseValue As New Date(1899, 12, 30)
        While reader.Read()
            rowCount += 1
            ' capacity
            If rowCount = capacity Then
                capacity += 1000
                ReDim Preserve result(fieldCount, capacity - 1)
            End If
            ' The row number is zero-based over data rows, so the first data row, at array row 1,
            ' gets 0.
            result(0, rowCount) = rowCount - 1
            For x As Integer = 0 To fieldCount - 1
                Try
                    Value = reader.GetValue(x)
                    If DBNull.Value.Equals(Value) OrElse Value Is Nothing Then Continue For
                Catch ex As Exception
                    Select Case ex.GetType().ToString()
                        Case "MySql.Data.Types.MySqlConversionException"
                            Continue For
                        Case Else
                            Throw
                    End Select
                End Try
                Select Case Value.GetType().ToString()
                    Case "System.DateTime"
                        dateValue = CDate(Value)
                        If dateValue.Date = oADateBaseValue Then
                            'This code is needed for SQL Server old datetime format w/o milliseonds
                            'And this code is needed for DATETIME fields in MySQL exclusively (no DATE fields)
                            result(x + 1, rowCount) = dateValue.ToOADate()
                        Else
                            result(x + 1, rowCount) = dateValue
                        End If
                    Case "System.String"
                        result(x + 1, rowCount) = Value
                    Case "System.TimeSpan"
                        timeSpan = CType(Value, TimeSpan)
                        'This code speeds up teradata slightly
                        result(x + 1, rowCount) = If(timeSpan.Ticks < 0, "-", "") & Math.Abs(timeSpan.Days * 24 + timeSpan.Hours).ToString("00", CultureInfo.InvariantCulture) & timeSpan.ToString("\:mm\:ss", CultureInfo.InvariantCulture)
                    Case "System.Guid"
                        result(x + 1, rowCount) = CType(Value, Guid).ToString()
                    Case "MySql.Data.Types.MySqlDateTime"
                        ' MySqlDateTime is reached late-bound through CallByName, which avoids a
                        ' compile-time MySQL reference. A null MySQL date leaves the slot empty,
                        ' while a non-null one is stored as its DateTime without the 1899-12-30
                        ' rule.
                        If Not CBool(CallByName(Value, "IsNull", Microsoft.VisualBasic.CallType.Get)) Then
                            result(x + 1, rowCount) = CallByName(Value, "GetDateTime", Microsoft.VisualBasic.CallType.Method)
                        End If
                    Case Else
                        result(x + 1, rowCount) = Value
                End Select
            Next
        End While
        ' Trims the buffer to the header row plus the rows actually read.
        ReDim Preserve result(fieldCount, rowCount)
        context = CType(DirectCast(result, Object), T)
    End Sub

#End Region

End Class
End Namespace
