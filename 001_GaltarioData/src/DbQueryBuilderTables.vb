Imports System.Globalization
Imports System.Text

Namespace Galtario.Data

''' <summary>The values of one data row by name: the row's columns first, then the context values.</summary>
Friend Module DbQueryBuilderRowValues
    ''' <summary>
    ''' Context values are written first and row cells overwrite them, so a column wins over a
    ''' context value of the same name. DBNull becomes Nothing, but empty strings stay as they are.
    ''' With context Company=1 and column company at index 3, Company is taken from cell 3 of the
    ''' row.
    ''' </summary>
    Friend Function RowValues(data As Object(,), row As Integer, inverseArray As Boolean, fieldColumns As IDictionary(Of String, Integer),
                              contextValues As IDictionary(Of String, Object)) As IDictionary(Of String, Object)
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        If contextValues IsNot Nothing Then
            For Each kv In contextValues
                values(kv.Key) = kv.Value
            Next
        End If
        If fieldColumns IsNot Nothing Then
            For Each kv In fieldColumns
                Dim v = If(inverseArray, data(kv.Value, row), data(row, kv.Value))
                values(kv.Key) = If(TypeOf v Is DBNull, Nothing, v)
            Next
        End If
        Return values
    End Function
End Module

''' <summary>Calls a stored procedure for a data row: each parameter takes the column (or context value) of its name without @ or :.</summary>
Public Class DbQueryBuilderTableProcedure
    Implements IDbQueryBuilderTableProcedure

    Private ReadOnly Procedure As DbQueryBuilderProcedure
    ''' <summary>
    ''' Parameter names are kept as declared, prefixes included; they are used to look up row values
    ''' and as keys for the procedure call.
    ''' </summary>
    Private ReadOnly ParameterNames As New List(Of String)
    Private ReadOnly FieldColumns As IDictionary(Of String, Integer)
    Private ReadOnly ContextValues As IDictionary(Of String, Object)

    Public Sub New(server As DbServer, executeFormat As String, procedureName As String, procedureType As String,
                   parameters As IEnumerable(Of IDbQueryBuilderField), fieldColumns As IDictionary(Of String, Integer),
                   contextValues As IDictionary(Of String, Object))
        ' The procedure object owns the statement format; this class only supplies the values for
        ' each row.
        Procedure = New DbQueryBuilderProcedure(server, executeFormat, procedureName, procedureType, parameters)
        For Each p In parameters
            ParameterNames.Add(p.Name)
        Next
        Me.FieldColumns = fieldColumns
        Me.ContextValues = contextValues
    End Sub

    ''' <summary>
    ''' DbQueryBuilderProcedures sets this before each Query, so the array orientation follows the
    ''' caller's.
    ''' </summary>
    Public Property InverseArray As Boolean Implements IDbQueryBuilderTableProcedure.InverseArray

    Public Function Query(data As Object(,), row As Integer) As String Implements IDbQueryBuilderTableProcedure.Query
        Dim byName = RowValues(data, row, InverseArray, FieldColumns, ContextValues)
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Dim value As Object = Nothing
        For Each name In ParameterNames
            ' Leading @ and : characters are stripped for the lookup, but the value is stored
            ' under the original parameter name. A parameter with no matching column or context
            ' value is left out of the dictionary passed to the procedure.
            If byName.TryGetValue(name.TrimStart("@"c, ":"c), value) Then values(name) = value
        Next
        Return Procedure.Query(values)
    End Function
End Class

''' <summary>Runs SQL code for a data row, its @parameters taking the row's columns (or context values).</summary>
Public Class DbQueryBuilderTableSqlCode
    Implements IDbQueryBuilderTableProcedure

    Private ReadOnly Code As DbQueryBuilderSqlCode
    Private ReadOnly FieldColumns As IDictionary(Of String, Integer)
    Private ReadOnly ContextValues As IDictionary(Of String, Object)

    Public Sub New(server As DbServer, commandText As String, fieldColumns As IDictionary(Of String, Integer), contextValues As IDictionary(Of String, Object))
        Code = New DbQueryBuilderSqlCode(server, commandText)
        Me.FieldColumns = fieldColumns
        Me.ContextValues = contextValues
    End Sub

    Public Property InverseArray As Boolean Implements IDbQueryBuilderTableProcedure.InverseArray

    Public Function Query(data As Object(,), row As Integer) As String Implements IDbQueryBuilderTableProcedure.Query
        ' Row values are built on every call, so each row sees its own cells, with context values
        ' filling the gaps.
        Return Code.Query(RowValues(data, row, InverseArray, FieldColumns, ContextValues))
    End Function
End Class

''' <summary>Saves rows through insert, update and delete procedures (or SQL code); a missing one leaves those rows unsaved.</summary>
Public Class DbQueryBuilderProcedures
    Inherits DbQueryBuilderTableBase
    Implements IDbQueryBuilder

    ''' <summary>
    ''' Any of the three builders may be Nothing, and Add then skips the rows of that kind.
    ''' </summary>
    Private ReadOnly InsertBuilder, UpdateBuilder, DeleteBuilder As IDbQueryBuilderTableProcedure

    Public Sub New(server As DbServer, insertBuilder As IDbQueryBuilderTableProcedure, updateBuilder As IDbQueryBuilderTableProcedure, deleteBuilder As IDbQueryBuilderTableProcedure)
        MyBase.New(server)
        Me.InsertBuilder = insertBuilder
        Me.UpdateBuilder = updateBuilder
        Me.DeleteBuilder = deleteBuilder
    End Sub

    Private Sub Add(builder As IDbQueryBuilderTableProcedure, data As Object(,), row As Integer)
        If builder Is Nothing Then Return
        ' The orientation is copied on every call because InverseArray can change between rows.
        builder.InverseArray = InverseArray
        Dim q = builder.Query(data, row)
        ' An empty statement is not counted, so HasData stays False when nothing is produced.
        If String.IsNullOrEmpty(q) Then Return
        ' Trailing whitespace is dropped and a ";" is added only when missing, so each statement
        ' ends with exactly one terminator and a line break. For example, "EXEC p 1 " becomes
        ' "EXEC p 1;".
        TotalQuery.Append(q.TrimEnd()).Append(If(q.TrimEnd().EndsWith(";", StringComparison.Ordinal), "", ";")).AppendLine()
        ' The count is raised after the append, so a group terminator follows the statement that
        ' completes a group.
        IncrementCommandCount()
    End Sub

    Public Sub InsertQuery(tableData As Object(,), tableRow As Integer) Implements IDbQueryBuilder.InsertQuery
        Add(InsertBuilder, tableData, tableRow)
    End Sub
    Public Sub UpdateQuery(tableData As Object(,), tableRow As Integer) Implements IDbQueryBuilder.UpdateQuery
        Add(UpdateBuilder, tableData, tableRow)
    End Sub
    Public Sub UpdateQuery(tableData As Object(,), tableRow As Integer, loadedData As Object(,), loadedRow As Integer) Implements IDbQueryBuilder.UpdateQuery
        ' The update procedure receives the current row only.
        Add(UpdateBuilder, tableData, tableRow)
    End Sub
    Public Sub DeleteQuery(loadedData As Object(,), loadedRow As Integer) Implements IDbQueryBuilder.DeleteQuery
        Add(DeleteBuilder, loadedData, loadedRow)
    End Sub

    ''' <summary>
    ''' Shadows re-exposes the protected base member through the interface.
    ''' </summary>
    Public Shadows Function HasData() As Boolean Implements IDbQueryBuilder.HasData
        Return MyBase.HasData()
    End Function
    Public Shadows Function Query() As String Implements IDbQueryBuilder.Query
        Return MyBase.Query()
    End Function
    Public ReadOnly Property BatchCommands As IList(Of DbBatchCommand) Implements IDbQueryBuilder.BatchCommands
        Get
            ' No batch commands are produced; the statements are available only as text through
            ' Query.
            Return Nothing
        End Get
    End Property
    Public Property InverseArray As Boolean Implements IDbQueryBuilder.InverseArray
    ''' <summary>
    ''' This maps onto BaseGroupSize, which IncrementCommandCount reads.
    ''' </summary>
    Public Property GroupSize As Integer Implements IDbQueryBuilder.GroupSize
        Get
            Return BaseGroupSize
        End Get
        Set(value As Integer)
            BaseGroupSize = value
        End Set
    End Property
End Class

''' <summary>
''' Merges rows into a table: each row updates the row with its key and is inserted when no such row
''' exists (a table without key only inserts). Query ends with the server's total print line, or is a
''' "-- There are no..." comment when there is nothing to write.
''' </summary>
Public Class DbQueryBuilderTableMerge
    Inherits DbQueryBuilderTableBase
    Implements IDbQueryBuilder

    Private ReadOnly Fields As New List(Of DbQueryFieldBinding)
    Private ReadOnly RowCount As Integer

    Public Sub New(server As DbServer, queryObject As String, fields As IEnumerable(Of IDbQueryBuilderField), fieldColumns As IDictionary(Of String, Integer),
                   contextValues As IDictionary(Of String, Object), nls As Boolean, singleLineSql As Boolean, rowCount As Integer, insertIdentity As Boolean)
        MyBase.New(server)
        If server Is Nothing Then Throw New ArgumentNullException("server")
        ' The server normalizes the object name before it is used as {0} in every format.
        Me.QueryObject = server.GetCanonicObject(queryObject)
        Me.RowCount = rowCount
        ' No loaded columns are passed, so LoadedColumn stays -1 for every field, and updates are
        ' keyed on the row's own values.
        InitializeFields(server, fields, fieldColumns, Nothing, contextValues, insertIdentity, Me.Fields)
    End Sub

    Public Sub New(server As DbServer, schema As String, name As String, fields As IEnumerable(Of IDbQueryBuilderField), fieldColumns As IDictionary(Of String, Integer),
                   contextValues As IDictionary(Of String, Object), nls As Boolean, singleLineSql As Boolean, rowCount As Integer, insertIdentity As Boolean)
        ' The server first joins schema and name into the object name.
        Me.New(server, server.GetQueryObject(schema, name), fields, fieldColumns, contextValues, nls, singleLineSql, rowCount, insertIdentity)
    End Sub

    Public Sub InsertQuery(tableData As Object(,), tableRow As Integer) Implements IDbQueryBuilder.InsertQuery
        ' This plain insert is built first. When no field is insertable it returns Nothing and the
        ' row is skipped. For a table without a primary key or identity it is the statement
        ' itself.
        Dim insert = BuildInsertQuery(tableData, tableRow, InverseArray, Server, QueryObject, Fields, Server.InsertRowFormat, True)
        If String.IsNullOrEmpty(insert) Then Return
        ' Only tables with a primary key or identity field get the update-then-insert pair, so the
        ' all-fields fallback of KeyFields never drives a merge.
        If Fields.Any(Function(f) f.IsPrimaryKey OrElse f.IsIdentity) Then
            ' The WHERE uses the row's current key values and feeds the NOT EXISTS guard below.
            Dim where = WhereText(Server, Fields, tableData, tableRow, False, InverseArray)
            ' TOP(1) is removed from the server's update format. When all keys are empty,
            ' BuildUpdateQuery returns an INSERT, which the StartsWith check discards. When there
            ' are no SET values, it returns Nothing and nothing is added.
            Dim update = BuildUpdateQuery(tableData, tableRow, Nothing, 0, InverseArray, Server, QueryObject, Fields, Server.InsertRowFormat, Server.UpdateRowFormat.Replace(" TOP(1)", ""), True)
            If update IsNot Nothing AndAlso update.StartsWith("UPDATE", StringComparison.OrdinalIgnoreCase) Then TotalQuery.Append(update)
            Dim columns = Fields.Where(Function(f) f.IsInsertField)
            ' Servers that need a dummy table for a SELECT without FROM get DUAL (MySQL, Oracle)
            ' or SYSIBM.SYSDUMMY1 (DB2); others take a bare SELECT.
            Dim dual = If(Server.ServerType = DbServerType.MySql OrElse Server.ServerType = DbServerType.Oracle, " FROM DUAL",
                       If(Server.ServerType = DbServerType.DB2, " FROM SYSIBM.SYSDUMMY1", ""))
            ' The guarded insert adds the row only when the key lookup finds nothing, so after the
            ' UPDATE an existing row is left alone and a missing one is inserted. For Id = 7 this
            ' gives INSERT INTO t (...) SELECT ... WHERE NOT EXISTS (SELECT 1 FROM t WHERE Id =
            ' 7).
            insert = String.Format(CultureInfo.InvariantCulture, "INSERT INTO {0} ({1}) SELECT {2}{3} WHERE NOT EXISTS (SELECT 1 FROM {0} WHERE {4});",
                                   QueryObject, String.Join(", ", columns.Select(Function(f) f.ColumnName)),
                                   String.Join(", ", columns.Select(Function(f) SqlValue(Server, f, FieldValue(f, tableData, tableRow, InverseArray)))),
                                   dual, where) & vbCrLf
        End If
        TotalQuery.Append(insert)
        ' The update and the insert of one row count as a single command.
        IncrementCommandCount()
    End Sub

    Public Sub UpdateQuery(tableData As Object(,), tableRow As Integer) Implements IDbQueryBuilder.UpdateQuery
        ' Updates go through the same merge as inserts.
        InsertQuery(tableData, tableRow)
    End Sub
    Public Sub UpdateQuery(tableData As Object(,), tableRow As Integer, loadedData As Object(,), loadedRow As Integer) Implements IDbQueryBuilder.UpdateQuery
        InsertQuery(tableData, tableRow)
    End Sub
    Public Sub DeleteQuery(loadedData As Object(,), loadedRow As Integer) Implements IDbQueryBuilder.DeleteQuery
    End Sub

    Public Shadows Function HasData() As Boolean Implements IDbQueryBuilder.HasData
        Return MyBase.HasData()
    End Function
    Public Shadows Function Query() As String Implements IDbQueryBuilder.Query
        ' An empty merge yields a SQL comment rather than an empty string.
        If Not HasData() Then Return "-- There are no data to save"
        ' PrintTotalFormat receives the number of rows merged as {0}.
        Return MyBase.Query() & String.Format(CultureInfo.InvariantCulture, Server.PrintTotalFormat, CommandCount)
    End Function
    Public ReadOnly Property BatchCommands As IList(Of DbBatchCommand) Implements IDbQueryBuilder.BatchCommands
        Get
            Return Nothing
        End Get
    End Property
    Public Property InverseArray As Boolean Implements IDbQueryBuilder.InverseArray
    Public Property GroupSize As Integer Implements IDbQueryBuilder.GroupSize
        Get
            Return BaseGroupSize
        End Get
        Set(value As Integer)
            BaseGroupSize = value
        End Set
    End Property
End Class

End Namespace
