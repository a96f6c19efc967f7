' Describes one spreadsheet column being published to a database table. It holds statistics
' gathered from the column's data (type, length, scale, range, empty cells, uniqueness), its cell
' formatting, and the database column settings exposed through IDbCreateTableFieldInfo. ExcelType
' and CanPrimaryKey are derived from those statistics. The Friend members reduce DbDataType to its
' base name and pass the statistics to Server to get candidate database types.
Imports System.Globalization
Imports Galtario.Data

Public Class DbPublishColumnInfo
	Implements IDbCreateTableFieldInfo
Public Property NewExcelColumnName As String
Public Property ColumnIndex As Integer
Public Property ExcelColumnName As String

Public ReadOnly Property ExcelType As String
	Get
		' Cases are tested in order, so a column flagged as both formula and row number reports
		' "formula". The data type only matters when neither flag is set.
		Select Case True
			Case IsFormula
				Return "formula"
			Case IsRowNum
				Return "row number"
			Case Else
				Select Case ExcelDataType
					Case DbExcelType.String
						' For example, a String column with ExcelMaxLength 40 yields "string
						' (40)".
						Return String.Format(CultureInfo.InvariantCulture, "{0} ({1})",
							"string", ExcelMaxLength)
					Case DbExcelType.Double
						' For example, ExcelMaxLength 10 and ExcelMaxScale 2 yield "double
						' (10,2)".
						Return String.Format(CultureInfo.InvariantCulture, "{0} ({1},{2})",
							"double", ExcelMaxLength, ExcelMaxScale)
					Case DbExcelType.Integer
						Return String.Format(CultureInfo.InvariantCulture, "{0} ({1})",
							"integer", ExcelMaxLength)
					Case DbExcelType.Date
						Return "datetime"
					Case DbExcelType.DateTimeOffset
						Return "datetime with timezone"
					Case DbExcelType.Just_Date
						Return "date"
					Case DbExcelType.Just_Time
						Return "time"
					Case DbExcelType.Boolean
						Return "boolean"
					Case DbExcelType.Guid
						Return "guid"
					Case DbExcelType.NotUsed
						Return ""
					Case Else
						' Enum values not listed above fall back to their member name.
						Return ExcelDataType.ToString()
				End Select
		End Select
	End Get
End Property

Public Property ExcelDataType As DbExcelType = DbExcelType.NotUsed
Public Property ExcelMaxLength As Integer

''' <summary>Get the largest number of digits to the right of the decimal for all the data in this column</summary>
Public Property ExcelMaxScale As Integer

Public Property ExcelMaxValue As Double
Public Property ExcelMinValue As Double
Public Property ExcelUniqueValues As Boolean = False
Public Property ExcelHasNothing As Boolean
Public Property IsFormula As Boolean
Public Property IsRowNum As Boolean
Public Property ExcelFormulaR1C1 As String
Public Property NumberFormat As String
Public Property ColumnWidth As Integer
Public Property ColumnHidden As Boolean
Public Property HorizontalAlignment As Integer
Public Property VerticalAlignment As Integer
Public Property WrapText As Boolean


Public Property FieldName As String Implements IDbCreateTableFieldInfo.FieldName
	Get
		' FieldName is stored in _DbColumnName, the same value the create-table interface reads.
		Return _DbColumnName
	End Get
	Set(value As String)
		_DbColumnName = value
	End Set
End Property
Private _DbColumnName As String
Public Property DbDataType As String Implements IDbCreateTableFieldInfo.DbDataType
Public Property IsPrimaryKey As Boolean Implements IDbCreateTableFieldInfo.IsPrimaryKey
Public Property IsIdentity As Boolean Implements IDbCreateTableFieldInfo.IsIdentity
Public Property IsRowGuidCol As Boolean Implements IDbCreateTableFieldInfo.IsRowGuidCol

Public ReadOnly Property CanPrimaryKey As Boolean
	Get
		' Formula and row-number columns never qualify, nor does any column with empty cells;
		' uniqueness is not checked here.
		If IsFormula OrElse IsRowNum Then Return False
		If ExcelHasNothing Then Return False
		Return True
	End Get
End Property

#Region "Only used by the 'Create Publish Table' methods in FilePublishDestinationDb"
    ''' <summary>
    ''' The column data type without the size and/or scale
    ''' </summary>
    ''' <remarks>This is only used by the "Create Table" SQL statement.  If you change
    ''' how this works, code to fix the create Table SQL to take into account the max size and scale.</remarks>
    Friend Property DataType As String
        Get
            ' Only a " (" separator with a leading space is recognised, so "decimal (18,2)" gives
            ' "decimal" but "varchar(50)" is returned unchanged.
            If String.IsNullOrEmpty(DbDataType) Then Return DbDataType
            If Not DbDataType.Contains(" (") Then Return DbDataType

            Return DbDataType.Substring(0, DbDataType.IndexOf(" (", StringComparison.Ordinal))
        End Get
        Set(value As String)
            ' Any assignment fails at run time, so callers may only read this property.
            Throw New NotSupportedException("Data type does not support setting.")
        End Set
    End Property

	Friend ReadOnly Property BaseDbDataType() As String
		Get
			' ReSharper disable once ComplexConditionExpression
			If DbDataType Is Nothing Then Return Nothing
			' This splits at the first "(" with or without a space and trims, so "varchar(50)"
			' becomes "varchar". A "(" at index 0 is left in place.
			If DbDataType.IndexOf("(", StringComparison.Ordinal) > 0 Then
				Return Trim(DbDataType.Substring(0, DbDataType.IndexOf("(", StringComparison.Ordinal)))
			End If
			Return DbDataType
		End Get
	End Property

	Friend Shared Function GetIdColumnDataTypes() As Object()
		Return Server.GetDesignerIdTypes
	End Function

	Friend Function GetDesignerDbDataTypes() As Object()
		' The gathered type, size, scale and value range are passed on so the offered database
		' types can fit the column's data.
		Return Server.GetDesignerTypes(ExcelDataType, ExcelMaxLength, ExcelMaxScale, ExcelMaxValue, ExcelMinValue)
	End Function
#End Region

End Class
