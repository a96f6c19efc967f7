' Describes one database column type: how its type name is written, how a column of that type is
' wrapped in a SELECT, which SQL literal and ToString formats apply, and how it maps to an Excel
' type and a DbType. Instances come from the Friend constructor, from Clone, or from
' GetNotSupported. FormatDataType and FormatSelectField fill composite format strings using the
' invariant culture, so their output does not depend on the thread culture.
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Data.Common
Imports System.Globalization
Imports System.Xml
Namespace Galtario.Data

Public Class DbDataTypeProperties
    Property DataType As String
    Property ExcelType As DbExcelType = DbExcelType.Unknown
    Property DbType As DbType = System.Data.DbType.Object
    Property DataTypeNameFormat As String
    Property SelectFieldFormat As String
    Property IsWhereSuitable As Boolean
    Property SqlValueFormat As String
    Property ToStringFormat As String
    Property MaxSelectLength As Integer

    ''' <summary>
    ''' Format for ">100" or ">2000"
    ''' </summary>
    ''' <remarks>
    ''' <para>Define format for Xml definition</para>
    ''' <para>Only for OleDb readers. So here we set for example ">255" or ">4000"</para>
    ''' <para>Applies only to types that differ in size and have in ConnectionManager.xml entries with equal datatype name differ in MaxSelectLength property definition</para>
    ''' <para>For example VARCHAR(50) and VARCHAR(2000) — in this case VARCHAR(2000) should have MaxSelectFieldFormat like ">255"</para>
    ''' <example>VARCHAR(512); it should have MaxSelectFieldFormat definition like ">255"</example>
    ''' </remarks>
    Property MaxSelectFieldFormat As String

    Public ReadOnly Property IsReadOnly As Boolean
        Get
            ' True when the Excel type is NotSupported, Unknown or ImageType, or when
            ' SqlValueFormat is null or empty; an instance from GetNotSupported is therefore
            ' read-only.
            Return (
                Not (ExcelType <> DbExcelType.NotSupported AndAlso
                ExcelType <> DbExcelType.Unknown AndAlso
                ExcelType <> DbExcelType.ImageType)
            ) OrElse String.IsNullOrEmpty(SqlValueFormat)
        End Get
    End Property

    ''' <summary>
    ''' Used only by GetNotSupported, so the property defaults (ExcelType Unknown, DbType Object)
    ''' apply before the initializer runs.
    ''' </summary>
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Values are stored exactly as given, with no validation.
    ''' </summary>
    Friend Sub New(ByVal dataType As String, ByVal excelType As DbExcelType, ByVal dbType As DbType, ByVal dataTypeNameFormat As String, ByVal selectFieldFormat As String, ByVal isWhereSuitable As Boolean, ByVal sqlValueFormat As String, ByVal toStringFormat As String, ByVal maxSelectLength As Integer, ByVal maxSelectFieldFormat As String)
        Me.DataType = dataType
        Me.ExcelType = excelType
        Me.DbType = dbType
        Me.DataTypeNameFormat = dataTypeNameFormat
        Me.SelectFieldFormat = selectFieldFormat
        Me.IsWhereSuitable = isWhereSuitable
        Me.SqlValueFormat = sqlValueFormat
        Me.ToStringFormat = toStringFormat
        Me.MaxSelectLength = maxSelectLength
        Me.MaxSelectFieldFormat = maxSelectFieldFormat
    End Sub
    Friend Function Clone() As DbDataTypeProperties
        Return New DbDataTypeProperties(DataType, ExcelType, DbType, DataTypeNameFormat, SelectFieldFormat, IsWhereSuitable, SqlValueFormat, ToStringFormat, MaxSelectLength, MaxSelectFieldFormat)
    End Function
    Friend Shared Function GetNotSupported() As DbDataTypeProperties
        ' Only ExcelType is set, and every format stays Nothing. FormatDataType then returns
        ' Nothing, and FormatSelectField returns an empty string.
        Return New DbDataTypeProperties() With {.ExcelType = DbExcelType.NotSupported}
    End Function

    Public Function FormatDataType(ByVal maxLength As String, ByVal precision As String, ByVal scale As String) As String
        If String.IsNullOrEmpty(DataType) OrElse String.IsNullOrEmpty(DataTypeNameFormat) Then Return Nothing
        ' DECFLOAT skips the format string. The comparison ignores case, and any precision other
        ' than "8" (Nothing included) gives DECFLOAT(34).
        If String.Equals(DataType, "DECFLOAT", StringComparison.OrdinalIgnoreCase) Then

            If precision = "8" Then
                Return "DECFLOAT(16)"
            Else
                Return "DECFLOAT(34)"
            End If
        End If
        ' Placeholders {0} to {3} are the type name, max length, precision and scale. For example,
        ' "{0}({2},{3})" with empty precision and scale gives "DECIMAL(,)", which becomes
        ' "DECIMAL". With "{0}({1})" and max length "-1", lowercase varbinary becomes
        ' varbinary(max). The final Replace is case-sensitive.
        Return String.Format(CultureInfo.InvariantCulture, DataTypeNameFormat, DataType, maxLength, precision, scale).Replace("(,)", "").Replace("()", "").Replace("varbinary(-1)", "varbinary(max)")
    End Function
    Public Function FormatSelectField(ByVal fieldName As String) As String
        ' The cast flag is discarded.
        Dim dummy As Boolean
        Return FormatSelectField(fieldName, dummy)
    End Function
    Public Function FormatSelectField(ByVal fieldName As String, ByRef isCasted As Boolean) As String
        If String.IsNullOrEmpty(fieldName) Then Return String.Empty
        If String.IsNullOrEmpty(SelectFieldFormat) Then Return String.Empty
        ' Any "(" counts as a cast, for example "CAST({0} AS VARCHAR(255))", while a bare "{0}"
        ' gives False. The earlier returns leave isCasted unchanged.
        isCasted = SelectFieldFormat.Contains("(")
        Return String.Format(CultureInfo.InvariantCulture, SelectFieldFormat, fieldName)
    End Function
End Class
End Namespace
