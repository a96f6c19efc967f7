Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Text
Imports System.Text.RegularExpressions
Imports Galtario.Core
Imports Galtario.Data

''' <summary>
''' Manages info and extra info for columns to publish.
''' </summary>
''' <remarks></remarks>
Public Class DbPublishData

#Region "Instance data"
    Private _Data As Object(,)
    Private _FieldColumns As IDictionary(Of String, Integer)
    Private _Server As DbServer
#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets or sets the dataset containing data to publish.
    ''' </summary>
    ''' <value>A two dimensional array.</value>
    ''' <returns>A two dimensional array.</returns>
    ''' <remarks></remarks>
    Friend Property Data() As Object(,)
        Get
            Return _Data
        End Get
        Set(ByVal value As Object(,))
            _Data = value
        End Set
    End Property
    ''' <summary>
    ''' Gets a dictionary containing the correlation between field names (as keys) and column indexes in Data (as values).
    ''' </summary>
    ''' <value>A dictionary containing the correlation between field names and column indexes.</value>
    ''' <returns>A dictionary containing the correlation between field names and column indexes.</returns>
    ''' <remarks></remarks>
    Friend Property FieldColumns As IDictionary(Of String, Integer)
        Get
            Return _FieldColumns
        End Get
        Set(ByVal value As IDictionary(Of String, Integer))
            _FieldColumns = value
        End Set
    End Property
    ''' <summary>
    ''' A list that manages database info and data for each column to publish.
    ''' </summary>
    ''' <value>A DbPublishColumnInfo collection instance.</value>
    ''' <returns>A DbPublishColumnInfo collection instance.</returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property ColumnInfoList() As New BindingList(Of DbPublishColumnInfo)
    ''' <summary>
    ''' Gets the current DbServer instance.
    ''' </summary>
    ''' <value>The DbServer containing database information.</value>
    ''' <returns>A DbServer instance referring to the current database.</returns>
    ''' <remarks></remarks>
    Friend Property Server() As DbServer
        Get
            Return _Server
        End Get
        Set(ByVal value As DbServer)
            ' Nothing runs when the same server is assigned again, so existing column names and
            ' types are left as they are.
            If Not DbServer.Equals(_Server, value) Then
                _Server = value
                ' DbPublishColumnInfo.Server is shared, so it changes for every column info
                ' object, not just the ones in this list.
                DbPublishColumnInfo.Server = value
                With ColumnInfoList
                    If .Count > 0 Then
                        ' The first column is treated as the ID column and always gets the first
                        ' ID data type of the current server, replacing any earlier choice.
                        .Item(0).DbDataType = CStr(DbPublishColumnInfo.GetIdColumnDataTypes()(0))
                    End If
                    ' The loop starts at 1 so the ID column is not re-cased or re-typed by the
                    ' rules below. Columns without a field name are skipped.
                    For i As Integer = 1 To .Count - 1
                        If Not String.IsNullOrEmpty(.Item(i).FieldName) Then
                            If _Server.IsColumnNameInUppercase Then
                                .Item(i).FieldName = .Item(i).FieldName.ToUpperInvariant()
                            ElseIf _Server.IsColumnNameInLowercase Then
                                .Item(i).FieldName = .Item(i).FieldName.ToLowerInvariant()
                            Else
                                'Do nothing
                            End If
                            Dim dt() As Object = .Item(i).GetDesignerDbDataTypes()
                            If dt IsNot Nothing AndAlso dt.Length <> 0 Then
                                Dim found As Boolean = False
                                If Not String.IsNullOrEmpty(.Item(i).DbDataType) Then
                                    Dim baseDataType As String = .Item(i).BaseDbDataType
                                    For j As Integer = 0 To dt.Length - 1
                                        ' A prefix match on the base type keeps the chosen type
                                        ' when the new server offers it. For example, base
                                        ' "varchar" matches "varchar(255)".
                                        If CStr(dt(j)).StartsWith(baseDataType, StringComparison.OrdinalIgnoreCase) Then
                                            found = True
                                            Exit For
                                        End If
                                    Next
                                End If
                                If Not found Then
                                    ' When the current type is empty or unknown to the new server,
                                    ' the column falls back to that server's first designer type.
                                    .Item(i).DbDataType = CStr(dt(0))
                                End If
                            End If
                        End If
                    Next
                End With
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Returns the name of a new column of the table to create.
    ''' </summary>
    ''' <param name="name">Requested name.</param>
    ''' <param name="index">Column previous index.</param>
    ''' <returns>The new name.</returns>
    ''' <remarks></remarks>
    Friend Function GetStrongName(ByVal name As String, ByVal index As Integer) As String
        ' "\W" removes everything except letters, digits and underscores. For example, "Order
        ' Date!" becomes "OrderDate".
        If Not String.IsNullOrEmpty(name) Then
            name = Regex.Replace(name, "\W", String.Empty)
        End If
        If String.IsNullOrEmpty(name) Then
            ' A name left empty after cleaning becomes "Field".
            name = "Field"
        End If
        If ColumnNameExists(name, index) Then
            ' Numbering starts at 2, so the duplicates of "Field" become "Field2", then "Field3",
            ' and so on.
            Dim i As Integer = 2
            While ColumnNameExists(name & i, index)
                i += 1
            End While
            name &= i
        End If
        ' Upper or lower casing is applied after the uniqueness check. Because that check ignores
        ' case, changing the case cannot create a clash.
        If Server Is Nothing Then
            Return name
        ElseIf Server.IsColumnNameInUppercase Then
            Return name.ToUpperInvariant()
        ElseIf Server.IsColumnNameInLowercase Then
            Return name.ToLowerInvariant()
        Else
            Return name
        End If
    End Function
    Private Function ColumnNameExists(ByVal name As String, ByVal index As Integer) As Boolean
        With ColumnInfoList
            For i As Integer = 0 To .Count - 1
                ' The column at the given index is skipped, so a column keeping its own name does
                ' not count as a duplicate.
                If name.Equals(.Item(i).FieldName, StringComparison.OrdinalIgnoreCase) AndAlso i <> index Then
                    Return True
                End If
            Next
        End With
        Return False
    End Function
#Region "Create Table SQL"
    ''' <summary>
    ''' Generates the SQL to create the table.
    ''' </summary>
    ''' <param name="objectSchema">Schema name.</param>
    ''' <param name="objectName">Object name.</param>
    ''' <param name="isNewSchema">True if a schema creation is required.</param>
    ''' <param name="isNewTable">True if a table creation is required.</param>
    ''' <returns>A String containing the SQL to create the table.</returns>
    ''' <remarks></remarks>
    Friend Function GenerateSQL(ByVal objectSchema As String, ByVal objectName As String, ByVal isNewSchema As Boolean, ByVal isNewTable As Boolean) As String
        Dim hasPK As Boolean = False
        With ColumnInfoList
            For i As Integer = 0 To .Count - 1
                If .Item(i).IsPrimaryKey Then
                    hasPK = True
                    Exit For
                End If
            Next
        End With
        If Not hasPK Then
            ' Without a primary key a user message is returned in place of SQL, so the result may
            ' be text rather than a script.
            Return LocalizationManager.GetString("The table does not contain primary keys.\r\nBack to Design step and define PK.")
        End If
        Dim identityStart As Integer = 1
        With ColumnInfoList
            For i As Integer = 0 To .Count - 1
                Dim ci As DbPublishColumnInfo = .Item(i)
                If Not String.IsNullOrEmpty(ci.FieldName) AndAlso Not String.IsNullOrEmpty(ci.ExcelColumnName) Then
                    Try
                        If ci.IsIdentity Then
                            ' The identity seed is the largest spreadsheet value plus one. For
                            ' example, a maximum of 41 starts the identity at 42. If several
                            ' columns are identity, the last one wins.
                            identityStart = CInt(ci.ExcelMaxValue) + 1
                        End If
                    Catch ex As OverflowException
                        ' A maximum beyond the Int32 range cannot seed the identity, so a message
                        ' naming the column is returned in place of SQL.
                        Return LocalizationManager.GetString("The {0} column cannot be an identity column.\r\nChange the column type or select another column for identity.", ci.FieldName)
                    End Try
                End If
            Next
        End With
        ' The seed is raised to at least 1. For example, a maximum of -5 gives -4, which becomes
        ' 1.
        If identityStart < 1 Then identityStart = 1
        Dim sql As String = Server.GenerateCreateTableSql(objectSchema, objectName, isNewSchema, isNewTable, ColumnInfoList, identityStart)
        Dim dataSql As String = GenerateDataInsert(objectSchema, objectName)
        ' The insert script follows the create script. It is empty when there is no data.
        Return sql & dataSql
    End Function
#End Region
#Region "Insert SQL"
    ''' <summary>
    ''' Generates the insert instruction for the data.
    ''' </summary>
    ''' <returns>A string containing the insert SQL of data.</returns>
    ''' <remarks></remarks>
    Public Function GenerateDataInsert(ByVal objectSchema As String, ByVal objectName As String) As String
        ' No data means no inserts, so GenerateSQL returns only the create statements.
        If Data Is Nothing Then Return String.Empty
        Dim insTableName As String = Server.GetCanonicObject(objectSchema, objectName)
        Dim insColumns As New StringBuilder()
        Dim colCount As Integer = 0
        ' Both arrays are used 1-based, from 1 to colCount, and entry 0 is never read.
        Dim colList(Data.GetLength(1)) As Integer, colDataType(Data.GetLength(1)) As DbDataTypeProperties
        Dim identityIndex As Integer = 0
        With ColumnInfoList
            For i As Integer = 0 To .Count - 1
                Dim ci As DbPublishColumnInfo = .Item(i)
                If Not String.IsNullOrEmpty(ci.FieldName) AndAlso Not String.IsNullOrEmpty(ci.ExcelColumnName) Then
                    If colCount > 0 Then
                        insColumns.Append(", ")
                    End If
                    insColumns.AppendFormat(Server.ColumnNameFormat, ci.FieldName)
                    colCount += 1
                    ' ColumnIndex is used directly as the second index into Data, so it must lie
                    ' within Data's column bounds.
                    colList(colCount) = ci.ColumnIndex
                    colDataType(colCount) = Server.DataTypes.GetDataTypeProperties(ci.DataType)
                    If ci.IsIdentity Then
                        identityIndex = colCount
                    End If
                End If
            Next
        End With
        Dim insFormat As String = Server.InsertRowFormat
        Dim sql As New StringBuilder()
        sql.Append(Server.QueryPreamble)
        ' Identity values come from the spreadsheet, so explicit identity inserts are switched on
        ' before the rows and off after them.
        If identityIndex > 0 Then
            sql.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, Server.InsertIdentityOnFormat, insTableName)
        End If
        Dim count As Integer = 0
        Dim total As Integer = 0
        Dim values As New StringBuilder()
        ' Rows follow Data's own bounds, so both 0-based and 1-based arrays are read completely.
        For row As Integer = Data.GetLowerBound(0) To Data.GetUpperBound(0)
            values.Clear()
            count += 1
            For col As Integer = 1 To colCount
                Dim obj As Object = Data(row, colList(col))
                If obj IsNot Nothing AndAlso TypeOf obj Is String Then
                    ' String cells are trimmed before conversion. Leading and trailing spaces
                    ' never reach the database.
                    obj = CType(obj, String).Trim()
                End If
                If col > 1 Then
                    values.Append(", ")
                End If
                values.Append(Server.DataTypes.ExcelValueToSqlValue(obj, colDataType(col), True))
            Next
            ' One insert per row, with the same column list every time.
            sql.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, insFormat, insTableName, insColumns.ToString(), values.ToString())
            ' A running total is printed every 1000 rows. For example, 2500 rows print 1000, 2000
            ' and then 2500 at the end.
            If count = 1000 Then
                total += count
                count = 0
                sql.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, Server.PrintTotalFormat, total)
            End If
        Next
        If identityIndex > 0 Then
            ' Identity inserts are switched off before the final partial total is printed.
            sql.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, Server.InsertIdentityOffFormat, insTableName)
        End If
        ' The final total is printed only for leftover rows. An exact multiple of 1000 was already
        ' reported inside the loop.
        If count > 0 Then
            total += count
            sql.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, Server.PrintTotalFormat, total)
        End If
        Return sql.ToString()
    End Function
#End Region

End Class
