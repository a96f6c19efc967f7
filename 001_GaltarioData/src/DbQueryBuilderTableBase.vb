Imports System.Globalization
Imports System.Text

Namespace Galtario.Data
''' <summary>A table field bound to its column in the data to save (and in the loaded data).</summary>
Public Class DbQueryFieldBinding
    Public Property Name As String
    ''' <summary>The column name quoted by Server.ColumnNameFormat.</summary>
    Public Property ColumnName As String
    Public Property DataType As String
    Public Property DataTypeProperties As DbDataTypeProperties
    ''' <summary>
    ''' Index of the field's column in the table data. It stays -1 when the field takes its Value
    ''' from the context instead, and FieldValue reads a cell only when this index is 0 or more.
    ''' </summary>
    Public Property TableColumn As Integer = -1
    ''' <summary>
    ''' Index of the same field in the loaded data. It stays -1 when no loaded columns are given or
    ''' the field is not among them. WhereText then falls back to Value, and BuildUpdateQuery does
    ''' not compare the field.
    ''' </summary>
    Public Property LoadedColumn As Integer = -1
    ''' <summary>A value that does not come from the data (a context value), used when TableColumn is -1.</summary>
    Public Property Value As Object
    ''' <summary>
    ''' Set to True only when the field is bound to a context value rather than to a column.
    ''' </summary>
    Public Property HasValue As Boolean
    Public Property IsPrimaryKey As Boolean
    Public Property IsIdentity As Boolean
    Public Property IsNullable As Boolean
    ''' <summary>
    ''' Computed fields are never inserted, and identity fields are inserted only when identity
    ''' insert was requested.
    ''' </summary>
    Public Property IsInsertField As Boolean
    ''' <summary>
    ''' Computed and identity fields never appear in an UPDATE SET list.
    ''' </summary>
    Public Property IsUpdateField As Boolean
End Class

''' <summary>
''' Builds INSERT, UPDATE and DELETE statements of a table from rows of a two-dimensional array, with the
''' server's row formats ({0} object, {1} columns or SET list, {2} values or WHERE). Values are written as
''' the server's SQL literals (DbDataTypes.ExcelValueToSqlValue). Rows are found by the primary key
''' (else the identity, else every bound field).
''' </summary>
Public Class DbQueryBuilderTableBase

    Protected Sub New(server As DbServer)
        Me.Server = server
    End Sub

    Protected Property Server As DbServer
    Protected Property QueryObject As String
    Protected Property HasInsertIdentity As Boolean
    Protected Property BaseGroupSize As Integer
    ''' <summary>
    ''' Collects every generated statement. Derived classes append to it, and Query returns it,
    ''' wrapped when needed.
    ''' </summary>
    Protected ReadOnly Property TotalQuery As New StringBuilder
    ''' <summary>
    ''' Counts the statements appended so far. HasData and the placement of the group terminator
    ''' depend on it.
    ''' </summary>
    Protected Property CommandCount As Integer

    ''' <summary>
    ''' Call this once after each statement is appended, so the terminator lands after every
    ''' BaseGroupSize-th statement. With BaseGroupSize 100, it follows statements 100, 200 and so
    ''' on. With 0, or with a server that has no terminator, none is written.
    ''' </summary>
    Protected Sub IncrementCommandCount()
        CommandCount += 1
        If BaseGroupSize > 0 AndAlso CommandCount Mod BaseGroupSize = 0 AndAlso Not String.IsNullOrEmpty(Server.ScriptGroupTerminator) Then
            TotalQuery.Append(Server.ScriptGroupTerminator)
        End If
    End Sub

    Protected Function HasData() As Boolean
        Return CommandCount > 0
    End Function

    ''' <summary>The statements built so far, inside SET IDENTITY_INSERT ON/OFF when identity values are inserted.</summary>
    Protected Function Query() As String
        ' With no statements the result is empty, so no identity on/off pair is written around
        ' nothing.
        If Not HasData() Then Return String.Empty
        If HasInsertIdentity AndAlso Not String.IsNullOrEmpty(Server.InsertIdentityOnFormat) Then
            Return String.Format(CultureInfo.InvariantCulture, Server.InsertIdentityOnFormat, QueryObject) & TotalQuery.ToString() &
                   String.Format(CultureInfo.InvariantCulture, Server.InsertIdentityOffFormat, QueryObject)
        End If
        Return TotalQuery.ToString()
    End Function

    ''' <summary>Binds each field to its column (names compare without regard to case); fields with neither column nor value are left out.</summary>
    Protected Shared Sub InitializeFields(server As DbServer, tableFields As IEnumerable(Of IDbQueryBuilderField),
                                          fieldColumns As IDictionary(Of String, Integer), loadedFieldColumns As IDictionary(Of String, Integer),
                                          values As IDictionary(Of String, Object), insertIdentity As Boolean, fields As IList(Of DbQueryFieldBinding))
        ' The maps are copied with case-insensitive comparers, so a field Name matches a column
        ' key of any case, whatever comparer the caller's dictionaries use.
        Dim columns As New Dictionary(Of String, Integer)(fieldColumns, StringComparer.OrdinalIgnoreCase)
        Dim loaded = If(loadedFieldColumns Is Nothing, Nothing, New Dictionary(Of String, Integer)(loadedFieldColumns, StringComparer.OrdinalIgnoreCase))
        Dim contextValues = If(values Is Nothing, Nothing, New Dictionary(Of String, Object)(values, StringComparer.OrdinalIgnoreCase))
        For Each field In tableFields
            ' Fields marked DoNotSave never get a binding, so they appear in no statement and in
            ' no key.
            If field.DoNotSave Then Continue For
            Dim b As New DbQueryFieldBinding With {
                .Name = field.Name,
                .ColumnName = String.Format(CultureInfo.InvariantCulture, server.ColumnNameFormat, field.Name),
                .DataType = field.DataType,
                .DataTypeProperties = If(field.DataTypeProperties, server.DataTypes.GetDataTypeProperties(field.DataType)),
                .IsPrimaryKey = field.IsPrimaryKey, .IsIdentity = field.IsIdentity, .IsNullable = field.IsNullable}
            Dim column As Integer
            ' A data column wins over a context value of the same name. A field with neither is
            ' skipped, so every binding in the list has either a column or a value.
            If columns.TryGetValue(field.Name, column) Then
                b.TableColumn = column
            ElseIf contextValues IsNot Nothing AndAlso contextValues.ContainsKey(field.Name) Then
                b.Value = contextValues(field.Name)
                b.HasValue = True
            Else
                Continue For
            End If
            If loaded IsNot Nothing AndAlso loaded.TryGetValue(field.Name, column) Then b.LoadedColumn = column
            ' insertIdentity decides only whether identity fields join the INSERT column list.
            b.IsInsertField = Not field.IsComputed AndAlso (Not field.IsIdentity OrElse insertIdentity)
            b.IsUpdateField = Not field.IsComputed AndAlso Not field.IsIdentity
            fields.Add(b)
        Next
    End Sub

    ''' <summary>
    ''' When inverseArray is set, the array is read as data(column, row) rather than data(row,
    ''' column). DBNull and empty strings both become Nothing, so an empty cell is treated as NULL
    ''' in inserts, in keys and in change comparison.
    ''' </summary>
    Protected Shared Function GetValue(data As Object(,), row As Integer, column As Integer, inverseArray As Boolean) As Object
        Dim v = If(inverseArray, data(column, row), data(row, column))
        If TypeOf v Is DBNull Then Return Nothing
        If TypeOf v Is String AndAlso CStr(v).Length = 0 Then Return Nothing
        Return v
    End Function

    Protected Shared Function FieldValue(b As DbQueryFieldBinding, data As Object(,), row As Integer, inverseArray As Boolean) As Object
        ' A context-bound field gives the same Value for every row.
        If b.TableColumn < 0 Then Return b.Value
        Return GetValue(data, row, b.TableColumn, inverseArray)
    End Function

    Protected Shared Function SqlValue(server As DbServer, b As DbQueryFieldBinding, value As Object) As String
        ' The field's nullability is passed to the conversion; WhereText passes True instead.
        Return server.DataTypes.ExcelValueToSqlValue(value, b.DataTypeProperties, b.IsNullable)
    End Function

    Protected Shared Function KeyFields(fields As IList(Of DbQueryFieldBinding)) As IList(Of DbQueryFieldBinding)
        ' Keys are the primary key fields, else the identity fields, else every bound field. A
        ' table with no primary key but an identity Id is matched on Id alone; with neither, every
        ' bound field is compared.
        Dim keys = fields.Where(Function(f) f.IsPrimaryKey).ToList()
        If keys.Count = 0 Then keys = fields.Where(Function(f) f.IsIdentity).ToList()
        If keys.Count = 0 Then keys = fields.ToList()
        Return keys
    End Function

    ''' <summary>The WHERE condition of a row: key = value, or key IS NULL.</summary>
    Protected Shared Function WhereText(server As DbServer, fields As IList(Of DbQueryFieldBinding), data As Object(,), row As Integer,
                                      useLoaded As Boolean, inverseArray As Boolean) As String
        Dim sb As New StringBuilder
        For Each b In KeyFields(fields)
            Dim v As Object
            ' There are three sources. The loaded column is used when useLoaded is set and the key
            ' exists in the loaded data. The current row, column or context value, is used when
            ' useLoaded is off. Otherwise Value is used, which is Nothing for a column-bound key
            ' that is missing from the loaded data and so gives IS NULL.
            If useLoaded AndAlso b.LoadedColumn >= 0 Then
                v = GetValue(data, row, b.LoadedColumn, inverseArray)
            ElseIf Not useLoaded Then
                v = FieldValue(b, data, row, inverseArray)
            Else
                v = b.Value
            End If
            If sb.Length > 0 Then sb.Append(" AND ")
            ' A NULL key is written as IS NULL, because = NULL matches no row in SQL. Keys Id = 5
            ' and Code empty give the Id column = the literal for 5 AND the Code column IS NULL.
            If v Is Nothing Then
                sb.Append(b.ColumnName).Append(" IS NULL")
            Else
                sb.Append(b.ColumnName).Append(" = ").Append(server.DataTypes.ExcelValueToSqlValue(v, b.DataTypeProperties, True))
            End If
        Next
        Return sb.ToString()
    End Function

    Protected Shared Function BuildInsertQuery(tableData As Object(,), tableRow As Integer, inverseArray As Boolean, server As DbServer,
                                               queryObject As String, fields As IList(Of DbQueryFieldBinding), insertFormat As String, insertNulls As Boolean) As String
        If tableData Is Nothing Then Throw New ArgumentNullException("tableData")
        Dim names As New StringBuilder, values As New StringBuilder
        For Each b In fields
            If Not b.IsInsertField Then Continue For
            Dim v = FieldValue(b, tableData, tableRow, inverseArray)
            ' With insertNulls off, empty values are left out of both lists, so those columns are
            ' not written.
            If v Is Nothing AndAlso Not insertNulls Then Continue For
            ' The colon puts both appends under the If, which keeps the name list and the value
            ' list aligned.
            If names.Length > 0 Then names.Append(", ") : values.Append(", ")
            names.Append(b.ColumnName)
            values.Append(SqlValue(server, b, v))
        Next
        ' When no insertable value remains, Nothing is returned and no statement is added.
        If names.Length = 0 Then Return Nothing
        ' The insert format receives the object as {0}, the column list as {1} and the value list
        ' as {2}.
        Return String.Format(CultureInfo.InvariantCulture, insertFormat, queryObject, names, values)
    End Function

    ''' <summary>Updates the row found by its loaded key values (or its own, without loaded data); a row without key values is inserted.</summary>
    Protected Shared Function BuildUpdateQuery(tableData As Object(,), tableRow As Integer, loadedData As Object(,), loadedRow As Integer,
                                               inverseArray As Boolean, server As DbServer, queryObject As String, fields As IList(Of DbQueryFieldBinding),
                                               insertFormat As String, updateFormat As String, insertNulls As Boolean) As String
        Dim keys = KeyFields(fields)
        ' A row counts as new only when every key is empty in the table row and, with loaded data,
        ' also in the loaded row; keys absent from the loaded data count as empty. Such a row is
        ' inserted instead of updated.
        If keys.All(Function(k) FieldValue(k, tableData, tableRow, inverseArray) Is Nothing) AndAlso
           (loadedData Is Nothing OrElse keys.All(Function(k) k.LoadedColumn < 0 OrElse GetValue(loadedData, loadedRow, k.LoadedColumn, inverseArray) Is Nothing)) Then
            Return BuildInsertQuery(tableData, tableRow, inverseArray, server, queryObject, fields, insertFormat, insertNulls)
        End If
        Dim sets As New StringBuilder
        For Each b In fields
            ' Context-only fields carry no row data and are never SET.
            If Not b.IsUpdateField OrElse b.TableColumn < 0 Then Continue For
            Dim v = FieldValue(b, tableData, tableRow, inverseArray)
            ' Unchanged cells are skipped by comparing them with Object.Equals on the cell
            ' objects, so a Double 1 and an Integer 1 count as different and are written.
            If loadedData IsNot Nothing AndAlso b.LoadedColumn >= 0 AndAlso Object.Equals(v, GetValue(loadedData, loadedRow, b.LoadedColumn, inverseArray)) Then Continue For
            If sets.Length > 0 Then sets.Append(", ")
            sets.Append(b.ColumnName).Append(" = ").Append(SqlValue(server, b, v))
        Next
        ' When nothing changed, no statement is built, rather than an empty UPDATE.
        If sets.Length = 0 Then Return Nothing
        ' With loaded data the row is found by its old key values, so a changed key still matches
        ' the stored row; without loaded data the current values are used.
        Dim where = If(loadedData Is Nothing, WhereText(server, fields, tableData, tableRow, False, inverseArray),
                                              WhereText(server, fields, loadedData, loadedRow, True, inverseArray))
        Return String.Format(CultureInfo.InvariantCulture, updateFormat, queryObject, sets, where)
    End Function

    Protected Shared Function BuildDeleteQuery(loadedData As Object(,), loadedRow As Integer, useTableColumns As Boolean, inverseArray As Boolean,
                                               server As DbServer, queryObject As String, fields As IList(Of DbQueryFieldBinding), deleteFormat As String) As String
        ' useTableColumns selects the current row's key values instead of the loaded columns. An
        ' empty WHERE would match every row, so no statement is built in that case.
        Dim where = WhereText(server, fields, loadedData, loadedRow, Not useTableColumns, inverseArray)
        If String.IsNullOrEmpty(where) Then Return Nothing
        Return String.Format(CultureInfo.InvariantCulture, deleteFormat, queryObject, where)
    End Function

End Class
End Namespace
