''' <summary>
''' Describes one column published from an Excel range to a database table. The Excel side holds
''' what was measured in the column (type, length, scale, value range, uniqueness, blanks, formula
''' or row number) and its display formatting. The database side holds the chosen field definition
''' and implements the table-creation field contract. ExcelType and CanPrimaryKey derive display
''' text and key eligibility from the measured values. The shared Server supplies the data types
''' offered in the designer, so it must be assigned before GetIdColumnDataTypes or
''' GetDesignerDbDataTypes is called.
''' </summary>
Public Class DbPublishColumnInfo
   Implements Galtario.Data.IDbCreateTableFieldInfo
#Region "Excel"
   <Reflection.Obfuscation(Feature:="-rename")>
   Public Property NewExcelColumnName As String
   ''' <summary>
   ''' Excel output column index (1 based). Points to output column 
   ''' </summary>
   <Reflection.Obfuscation(Feature:="-rename")>
   Public Property ColumnIndex As Integer
   ''' <summary>
   ''' Excel output column name. Not filled when the field is a formula.
   ''' </summary>
   <Reflection.Obfuscation(Feature:="-rename")>
   Public Property ExcelColumnName As String

   <Reflection.Obfuscation(Feature:="-rename")>
   Public ReadOnly Property ExcelType As String
      Get
         ' Formula and row-number columns are labelled before the data type is checked, so their
         ' measured type is never shown.
         If IsFormula Then
            Return "formula"
         ElseIf IsRowNum Then
            Return "row number"
         End If
         Select Case ExcelDataType
            Case Galtario.Data.DbExcelType.StringType
               ' Invariant culture keeps the text the same under any regional settings; StringType
               ' with ExcelMaxLength 50 gives "string (50)", and DoubleType with length 10 and
               ' scale 2 gives "double (10,2)".
               Return String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0} ({1})", "string", _ExcelMaxLength)
            Case Galtario.Data.DbExcelType.DoubleType
               Return String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0} ({1},{2})", "double", _ExcelMaxLength, _ExcelMaxScale)
            Case Galtario.Data.DbExcelType.IntegerType
               Return String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0} ({1})", "integer", _ExcelMaxLength)
            Case Galtario.Data.DbExcelType.DateTimeType
               Return "datetime"
            Case Galtario.Data.DbExcelType.DateTimeOffsetType
               Return "datetime with timezone"
            Case Galtario.Data.DbExcelType.DateType
               Return "date"
            Case Galtario.Data.DbExcelType.TimeType
               Return "time"
            Case Galtario.Data.DbExcelType.BooleanType
               Return "boolean"
            Case Galtario.Data.DbExcelType.GuidType
               Return "guid"
            ' An unmeasured column shows an empty type.
            Case Galtario.Data.DbExcelType.Unknown
               Return ""
            ' Any other enum value falls back to its enum name.
            Case Else
               Return ExcelDataType.ToString
         End Select
      End Get
   End Property
   ''' <summary>
   ''' Starts as Unknown, so ExcelType stays empty until the column's type is set.
   ''' </summary>
   <Reflection.Obfuscation(Feature:="-rename")>
   Public Property ExcelDataType As Galtario.Data.DbExcelType = Galtario.Data.DbExcelType.Unknown
   <Reflection.Obfuscation(Feature:="-rename")>
   Public Property ExcelMaxLength As Integer
   <Reflection.Obfuscation(Feature:="-rename")>
   Public Property ExcelMaxScale As Integer
   <Reflection.Obfuscation(Feature:="-rename")>
   Public Property ExcelMaxValue As Double
   <Reflection.Obfuscation(Feature:="-rename")>
   Public Property ExcelMinValue As Double
   <Reflection.Obfuscation(Feature:="-rename")>
   Public Property ExcelUniqueValues As Boolean = False
   ''' <summary>
   ''' Set when the column has empty cells; CanPrimaryKey then returns False.
   ''' </summary>
   <Reflection.Obfuscation(Feature:="-rename")>
   Public Property ExcelHasNothing As Boolean
   ''' <summary>
   ''' Field is an excel formula
   ''' </summary>
   <Reflection.Obfuscation(Feature:="-rename")>
   Public Property IsFormula As Boolean
   ''' <summary>
   ''' Marks a generated row-number column; ExcelType reports "row number" and it cannot be a
   ''' primary key.
   ''' </summary>
   Public Property IsRowNum As Boolean
   <Reflection.Obfuscation(Feature:="-rename")>
   Public Property ExcelFormulaR1C1 As String
   <Reflection.Obfuscation(Feature:="-rename")>
   Public Property NumberFormat As String
   <Reflection.Obfuscation(Feature:="-rename")>
   Public Property ColumnWidth As Integer
   <Reflection.Obfuscation(Feature:="-rename")>
   Public Property ColumnHidden As Boolean
   <Reflection.Obfuscation(Feature:="-rename")>
   Public Property HorizontalAlignment As Integer
   <Reflection.Obfuscation(Feature:="-rename")>
   Public Property VerticalAlignment As Integer
   <Reflection.Obfuscation(Feature:="-rename")>
   Public Property WrapText As Boolean
#End Region
#Region "Database"
   <Reflection.Obfuscation(Feature:="-rename")>
   Public Property FieldName As String Implements Galtario.Data.IDbCreateTableFieldInfo.FieldName
   <Reflection.Obfuscation(Feature:="-rename")>
   Public Property DbDataType As String
   Public Property [IsPrimaryKey] As Boolean Implements Galtario.Data.IDbCreateTableFieldInfo.IsPrimaryKey
   Public Property [IsIdentity] As Boolean Implements Galtario.Data.IDbCreateTableFieldInfo.IsIdentity
   Public Property [IsRowGuidCol] As Boolean Implements Galtario.Data.IDbCreateTableFieldInfo.IsRowGuidCol
   <Reflection.Obfuscation(Feature:="-rename")>
   Public ReadOnly Property CanPrimaryKey As Boolean
      Get
         ' A computed column (formula or row number) is never offered as a key.
         If IsFormula OrElse IsRowNum Then Return False
         ' A column with empty cells is not offered as a key.
         If ExcelHasNothing Then Return False
         Return True
      End Get
   End Property
   ''' <summary>
   ''' The base type without the definition of length
   ''' </summary>
   Friend Property [DataType] As String Implements Galtario.Data.IDbCreateTableFieldInfo.DataType
      Get
         ' Nothing and empty strings are returned as they are.
         If String.IsNullOrEmpty(DbDataType) Then Return DbDataType
         ' Without " (" the whole type is the base type.
         If DbDataType.IndexOf(" (", StringComparison.Ordinal) < 0 Then Return DbDataType
         ' Cuts at the first " (": "nvarchar (50)" gives "nvarchar". "nvarchar(50)", with no
         ' space, is returned unchanged here, unlike BaseDbDataType.
         Return DbDataType.Substring(0, DbDataType.IndexOf(" (", StringComparison.Ordinal))
      End Get
      Set(value As String)
         ' The value is always derived from DbDataType, so it cannot be assigned.
         Throw New NotSupportedException("Data type does not support setting.")
      End Set
   End Property
   ''' <summary>
   ''' Returns the database datatype without the length
   ''' </summary>
   <Reflection.Obfuscation(Feature:="-rename")>
   Friend ReadOnly Property BaseDbDataType As String
      Get
         If DbDataType Is Nothing Then Return Nothing
         ' Cuts at the first "(" with or without a space and trims, so "nvarchar(50)" and
         ' "nvarchar (50)" both give "nvarchar"; a "(" at position 0 leaves the text unchanged.
         If DbDataType.IndexOf("("c) > 0 Then
            Return Trim(DbDataType.Substring(0, DbDataType.IndexOf("("c)))
         Else
            Return DbDataType
         End If
      End Get
   End Property
   ''' <summary>Server of the publish data: set by DbPublishData.Server, gives the designer types</summary>
   Friend Shared Property Server As Galtario.Data.DbServer
   ''' <summary>
   ''' Reads the shared Server, so that must be assigned first.
   ''' </summary>
   Friend Shared Function GetIdColumnDataTypes() As Object()
      Return Server.GetDesignerIdTypes()
   End Function
   ''' <summary>
   ''' Returns available database data types for this server, using the max length
   ''' or scale from the excel column
   ''' </summary>
   Friend Function GetDesignerDbDataTypes() As Object()
      ' Passes the measured length, scale and value range so the server can size the types it
      ' offers for this column.
      Return Server.GetDesignerTypes(ExcelDataType, ExcelMaxLength, ExcelMaxScale, ExcelMaxValue, ExcelMinValue)
   End Function
#End Region
End Class
