Namespace Core
    ''' <summary>A 2-D table of values read cell by cell (ObjectTable, ObjectTableTransposed).</summary>
    Public Interface IObjectTable
        ReadOnly Property FirstColumn As Integer
        ReadOnly Property LastColumn As Integer
        ReadOnly Property FirstRow As Integer
        ReadOnly Property LastRow As Integer
        Function GetValue(row As Integer, column As Integer) As Object
    End Interface
End Namespace
