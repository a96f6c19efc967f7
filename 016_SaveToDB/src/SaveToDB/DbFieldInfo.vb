' Extends DbFieldBaseInfo with column metadata from the database: the default text plus string
' flags for nullability, identity, computed and primary key. The flags are kept as raw strings
' behind private properties that implement IDbFieldInfo, and the Boolean overrides convert them
' with DbSqlHelper.GetBooleanValue on every read. CopyFrom copies the base state first, then these
' column values.
Imports Galtario.Data

Namespace SaveToDB
Friend Class DbFieldInfo : Inherits DbFieldBaseInfo : Implements IDbFieldInfo

#Region "Copy From"
    Friend Sub CopyFrom([field] As DbFieldInfo)
        ' The base copy runs first, so the shared state and the _IsField flag are in place before
        ' the column-specific values.
        MyBase.CopyFrom([field])
        With [field]
            Me.ColumnDefault = .ColumnDefault
            Me.DbIsNullable = .DbIsNullable
            Me.DbIsIdentity = .DbIsIdentity
            Me.DbIsComputed = .DbIsComputed
            Me.DbIsPrimaryKey = .DbIsPrimaryKey
            Me.IsFormulaColumn = .IsFormulaColumn
        End With
    End Sub
#End Region

#Region "Properties"

    Friend Property ColumnDefault() As String Implements IDbFieldInfo.ColumnDefault


    ''' <summary>
    ''' Private but implementing IDbFieldInfo.IsNullable, so loaders set the raw string through the
    ''' interface while class code sees the Boolean IsNullable override.
    ''' </summary>
    Private Property DbIsNullable As String Implements IDbFieldInfo.IsNullable
        Get
            Return _DbIsNullable
        End Get
        Set(value As String)
            _DbIsNullable = value
        End Set
    End Property
    Private _DbIsNullable As String

    Private Property DbIsIdentity As String Implements IDbFieldInfo.IsIdentity
        Get
            Return _DbIsIdentity
        End Get
        Set(value As String)
            _DbIsIdentity = value
        End Set
    End Property
    Private _DbIsIdentity As String

    Private Property DbIsComputed As String Implements IDbFieldInfo.IsComputed
        Get
            Return _DbIsComputed
        End Get
        Set(value As String)
            _DbIsComputed = value
        End Set
    End Property
    Private _DbIsComputed As String

    Private Property DbIsPrimaryKey As String Implements IDbFieldInfo.IsPrimaryKey
        Get
            Return _DbIsPrimaryKey
        End Get
        Set(value As String)
            _DbIsPrimaryKey = value
        End Set
    End Property
    Private _DbIsPrimaryKey As String

    ''' <summary>
    ''' Not exposed through IDbFieldInfo, unlike the flags above.
    ''' </summary>
    Friend Property IsFormulaColumn() As Boolean
        Get
            Return _IsFormulaColumn
        End Get
        Set(value As Boolean)
            _IsFormulaColumn = value
        End Set
    End Property
    Private _IsFormulaColumn As Boolean

#End Region

#Region "Database Property"
    Friend Overrides ReadOnly Property IsPrimaryKey() As Boolean
        Get
            Return DbSqlHelper.GetBooleanValue(Me.DbIsPrimaryKey)
        End Get
    End Property

    Friend Overrides ReadOnly Property IsIdentity() As Boolean
        Get
            Return DbSqlHelper.GetBooleanValue(Me.DbIsIdentity)
        End Get
    End Property

    Friend Overrides ReadOnly Property IsNullable() As Boolean
        Get
            ' An empty flag counts as nullable; only a non-empty value that GetBooleanValue reads
            ' as False makes the column non-nullable.
            If Not String.IsNullOrEmpty(Me.DbIsNullable) AndAlso Not DbSqlHelper.GetBooleanValue(Me.DbIsNullable) Then
                Return False
            End If

            Return True
        End Get
    End Property

    Friend Overrides ReadOnly Property IsComputed() As Boolean
        Get
            Return DbSqlHelper.GetBooleanValue(Me.DbIsComputed)
        End Get
    End Property

#End Region

End Class
End Namespace
