' Stands in for ADO's Recordset, Fields and Field (ADODB): a disconnected recordset in memory, built field by field and row by row. Mono's CreateObject finds the class by its full name among the assemblies in the program's folder.
Namespace ADODB

    Public Class Recordset
        Friend ReadOnly Rows As New List(Of Object())
        Friend Position As Integer
        Public ReadOnly Property Fields As New Fields(Me)

        ''' <summary>Opens the recordset on the fields appended so far (no source: a disconnected recordset).</summary>
        Public Sub Open(Optional Source As Object = Nothing, Optional ActiveConnection As Object = Nothing, Optional CursorType As Integer = -1,
                        Optional LockType As Integer = -1, Optional Options As Integer = -1)
            Position = 0
        End Sub
        ''' <summary>Adds an empty record and makes it the current one.</summary>
        Public Sub AddNew(Optional FieldList As Object = Nothing, Optional Values As Object = Nothing)
            Rows.Add(New Object(Fields.List.Count - 1) {})
            Position = Rows.Count - 1
        End Sub
        Public ReadOnly Property RecordCount As Integer
            Get
                Return Rows.Count
            End Get
        End Property
        Public ReadOnly Property EOF As Boolean
            Get
                Return Position >= Rows.Count
            End Get
        End Property
        Public Sub MoveFirst()
            Position = 0
        End Sub
        Public Sub MoveNext()
            Position += 1
        End Sub
    End Class

    Public Class Fields
        Private ReadOnly _rs As Recordset
        Friend ReadOnly List As New List(Of Field)
        Friend Sub New(rs As Recordset)
            _rs = rs
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property
        Public Sub Append(Name As String, Type As Integer, Optional DefinedSize As Integer = 0, Optional Attrib As Integer = -1, Optional FieldValue As Object = Nothing)
            List.Add(New Field(_rs, List.Count, Name, Type, DefinedSize))
        End Sub
        ''' <summary>The field by position (from 0) or name; setting it sets the field's value in the current record (the field's default member).</summary>
        Default Public Property Item(Index As Object) As Object
            Get
                If TypeOf Index Is String Then Return List.Find(Function(f) String.Equals(f.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                Return List(CInt(Index))
            End Get
            Set(value As Object)
                DirectCast(Item(Index), Field).Value = value
            End Set
        End Property
    End Class

    Public Class Field
        Private ReadOnly _rs As Recordset
        Private ReadOnly _i As Integer
        Friend Sub New(rs As Recordset, i As Integer, name As String, type As Integer, size As Integer)
            _rs = rs : _i = i : Me.Name = name : Me.Type = type : DefinedSize = size
        End Sub
        Public ReadOnly Property Name As String
        Public ReadOnly Property Type As Integer
        Public ReadOnly Property DefinedSize As Integer
        ''' <summary>The field's value in the current record.</summary>
        Public Property Value As Object
            Get
                Return _rs.Rows(_rs.Position)(_i)
            End Get
            Set(value As Object)
                _rs.Rows(_rs.Position)(_i) = value
            End Set
        End Property
    End Class

End Namespace
