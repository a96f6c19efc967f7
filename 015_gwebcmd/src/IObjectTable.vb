' Two read-only views of a two-dimensional Object array behind IObjectTable. ObjectTable reads the
' first dimension as rows and the second as columns; ObjectTableTransposed reads them the other
' way round. Arrays built as arr(column, row), as ReadData and ParseYahooOptionChainDates build
' them, are therefore read by row through the transposed view. Both keep the caller's array
' without copying, report -1 for every bound when it is Nothing, and pass indexes straight to the
' array.
Namespace Global.Galtario.Core
Public Class ObjectTable
    Implements IObjectTable

    Private Values(,) As Object

    Public ReadOnly Property FirstColumn As Integer Implements IObjectTable.FirstColumn
        Get
            ' LBound and UBound number dimensions from 1, so dimension 2 is the array's second
            ' index, used here as the column.
            Return If(Values Is Nothing, -1, LBound(Values, 2))
        End Get
    End Property

    Public ReadOnly Property LastColumn As Integer Implements IObjectTable.LastColumn
        Get
            Return If(Values Is Nothing, -1, UBound(Values, 2))
        End Get
    End Property

    Public ReadOnly Property FirstRow As Integer Implements IObjectTable.FirstRow
        Get
            Return If(Values Is Nothing, -1, LBound(Values, 1))
        End Get
    End Property

    Public ReadOnly Property LastRow As Integer Implements IObjectTable.LastRow
        Get
            Return If(Values Is Nothing, -1, UBound(Values, 1))
        End Get
    End Property

    Public Function GetValue(row As Integer, column As Integer) As Object Implements IObjectTable.GetValue
        Return Values(row, column)
    End Function

    Public Sub New(values As Object(,))
        Me.Values = values
    End Sub

End Class

Public Class ObjectTableTransposed
    Implements IObjectTable

    Private Values(,) As Object

    Public ReadOnly Property FirstColumn As Integer Implements IObjectTable.FirstColumn
        Get
            Return If(Values Is Nothing, -1, LBound(Values, 1))
        End Get
    End Property

    Public ReadOnly Property LastColumn As Integer Implements IObjectTable.LastColumn
        Get
            Return If(Values Is Nothing, -1, UBound(Values, 1))
        End Get
    End Property

    Public ReadOnly Property FirstRow As Integer Implements IObjectTable.FirstRow
        Get
            Return If(Values Is Nothing, -1, LBound(Values, 2))
        End Get
    End Property

    Public ReadOnly Property LastRow As Integer Implements IObjectTable.LastRow
        Get
            Return If(Values Is Nothing, -1, UBound(Values, 2))
        End Get
    End Property

    Public Function GetValue(row As Integer, column As Integer) As Object Implements IObjectTable.GetValue
        ' The arguments are swapped: row picks the second index and column the first.
        Return Values(column, row)
    End Function

    Public Sub New(values As Object(,))
        Me.Values = values
    End Sub

End Class
End Namespace
