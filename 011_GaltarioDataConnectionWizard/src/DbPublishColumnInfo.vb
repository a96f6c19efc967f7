''' <summary>
''' Holds what profiling found in one Excel column (type, length, scale, value range, uniqueness,
''' blanks, formulas, row numbers, formatting) next to the database column chosen for it, which is
''' exposed through IDbCreateTableFieldInfo. ExcelType turns the profiled type into a display label.
''' CanPrimaryKey decides whether the column may be a key. DataType and BaseDbDataType cut suffixes
''' off the database type text. The lists of designer type choices come from Server, which is given
''' the profiled Excel values.
''' </summary>
Public Class DbPublishColumnInfo


    Implements IDbCreateTableFieldInfo

    ''' <summary>
    ''' Backing store for FieldName, the database column name.
    ''' </summary>
    Private _DbColumnName As String

    Public Sub New()
        ' A column that is never profiled gets an empty type label and is not treated as unique.
        Me.ExcelDataType = DbExcelType.None
        Me.ExcelUniqueValues = False
    End Sub

    Public Property NewExcelColumnName As String

    Public Property ColumnIndex As Integer

    Public Property ExcelColumnName As String

    Public ReadOnly Property ExcelType As String
        Get
            ' The formula and row-number flags override the data type. For example, String with
            ' ExcelMaxLength 50 gives "string (50)", and Real with length 10 and scale 2 gives
            ' "double (10,2)".
            If Me.IsFormula Then Return "formula"
            If Me.IsRowNum Then Return "row number"
            Select Case Me.ExcelDataType
                ' Invariant culture keeps the number formatting the same whatever the user's
                ' locale.
                Case DbExcelType.String : Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0} ({1})", "string", Me.ExcelMaxLength)
                Case DbExcelType.Real : Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0} ({1},{2})", "double", Me.ExcelMaxLength, Me.ExcelMaxScale)
                Case DbExcelType.Integer : Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0} ({1})", "integer", Me.ExcelMaxLength)
                Case DbExcelType.DateTime : Return "datetime"
                Case DbExcelType.DateTimeWithTimeZone : Return "datetime with timezone"
                Case DbExcelType.Date : Return "date"
                Case DbExcelType.Time : Return "time"
                Case DbExcelType.Boolean : Return "boolean"
                Case DbExcelType.Guid : Return "guid"
                Case DbExcelType.None : Return ""
                Case Else
                    ' Enum values not listed above fall back to their member name.
                    Return Me.ExcelDataType.ToString
            End Select
        End Get
    End Property

    Public Property ExcelDataType As DbExcelType

    Public Property ExcelMaxLength As Integer


    Public Property ExcelMaxScale As Integer

    Public Property ExcelMaxValue As Double

    Public Property ExcelMinValue As Double

    Public Property ExcelUniqueValues As Boolean

    Public Property ExcelHasNothing As Boolean
    ''' <summary>
    ''' The column contains formula as opposed to static values.
    ''' </summary>
    Public Property IsFormula As Boolean

    ''' <summary>
    ''' The column type is row number.
    ''' </summary>
    Public Property IsRowNum As Boolean

    Public Property ExcelFormulaR1C1 As String

    Public Property NumberFormat As String

    Public Property ColumnWidth As Integer

    Public Property ColumnHidden As Boolean

    Public Property HorizontalAlignment As Integer

    Public Property VerticalAlignment As Integer

    Public Property WrapText As Boolean





    ''' <summary>
    ''' Db column name.
    ''' </summary>
    Public Property FieldName As String Implements IDbCreateTableFieldInfo.FieldName
        Get
            Return _DbColumnName
        End Get
        Set(ByVal value As String)
            _DbColumnName = value
        End Set
    End Property

    ''' <summary>
    ''' Column type in db.
    ''' </summary>
    Public Property DbDataType As String Implements IDbCreateTableFieldInfo.DbDataType

    ''' <summary>
    ''' Column is primary key.
    ''' </summary>
    Public Property IsPrimaryKey As Boolean Implements IDbCreateTableFieldInfo.IsPrimaryKey

    Public Property IsIdentity As Boolean Implements IDbCreateTableFieldInfo.IsIdentity

    Public Property IsRowGuidCol As Boolean Implements IDbCreateTableFieldInfo.IsRowGuidCol

    ''' <summary>
    ''' Computed columns and columns with empty cells (ExcelHasNothing) cannot be key columns. Every
    ''' other column can.
    ''' </summary>
    Public ReadOnly Property CanPrimaryKey As Boolean
        Get
            If Me.IsFormula Then Return False
            If Me.IsRowNum Then Return False
            If Me.ExcelHasNothing Then Return False
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Returns the text before the first space, so "int IDENTITY" gives "int". Null or empty text
    ''' is returned unchanged. The setter throws, so treat this as read-only.
    ''' </summary>
    Friend Property DataType As String
        Get
            If String.IsNullOrEmpty(Me.DbDataType) Then Return Me.DbDataType
            If Me.DbDataType.IndexOf(" "c) < 0 Then Return Me.DbDataType
            Return Me.DbDataType.Substring(0, Me.DbDataType.IndexOf(" "c))
        End Get
        Set(ByVal value As String)
            Throw New NotSupportedException("Data type does not support setting.")
        End Set
    End Property

    ''' <summary>
    ''' Cuts at the first parenthesis and trims, so "nvarchar (50)" gives "nvarchar". Because the
    ''' test is index &gt; 0, text that starts with "(" is returned whole.
    ''' </summary>
    Friend ReadOnly Property BaseDbDataType As String
        Get
            If Me.DbDataType Is Nothing Then Return Nothing
            If Me.DbDataType.IndexOf("("c) > 0 Then
                Return Trim(Me.DbDataType.Substring(0, Me.DbDataType.IndexOf("("c)))
            Else
                Return Me.DbDataType
            End If
        End Get
    End Property

    Friend Shared Function GetIdColumnDataTypes() As Object()
        Return Server.GetDesignerIdTypes()
    End Function


    Friend Function GetDesignerDbDataTypes() As Object()
        ' Passes the profiled type, size and value range so the designer can offer database types
        ' that fit the data.
        Return Server.GetDesignerTypes(Me.ExcelDataType, Me.ExcelMaxLength, Me.ExcelMaxScale, Me.ExcelMaxValue, Me.ExcelMinValue)
    End Function

End Class
