Imports Galtario.Data

Public Class SelectSaveTests

    ''' <summary>
    ''' Finds the table among the objects loaded for "(Default)" to get its schema and object type,
    ''' then loads its fields. Single throws when no object, or more than one, has that name. Each
    ''' assertion carries the loader's last message, so a failure shows the driver's error.
    ''' </summary>
    Private Shared Function Fields(c As DbObjectConnection, table As String) As List(Of DbFieldInfo)
        Dim list As New List(Of DbFieldInfo)
        Dim objects As New List(Of IDbObjectInfo)
        Assert.True(Loader(c).LoadObjects("(Default)", objects), DbLastExecuteStatus.LastMessage)
        Dim info = objects.Single(Function(o) o.ObjectName = table)
        Assert.True(Loader(c).LoadFields(info.ObjectSchema, table, info.ObjectType, list), DbLastExecuteStatus.LastMessage)
        ' Each field is tied to the connection before the query builders receive the list.
        For Each f In list
            f.Connection = c
        Next
        Return list
    End Function

    <Theory, MemberData(NameOf(Databases), MemberType:=GetType(Common))>
    Public Sub SelectsRowsToArrayAndTableAndLoadsDistinctValues(providerName As String, connectionString As String)
        Dim c = Connect(providerName, connectionString)
        Exec(c, "DROP TABLE IF EXISTS sel_items")
        Exec(c, "CREATE TABLE sel_items (id INTEGER NOT NULL PRIMARY KEY, name VARCHAR(50), qty INTEGER)")
        Exec(c, "INSERT INTO sel_items (id, name, qty) VALUES (1, 'apple', 2); INSERT INTO sel_items (id, name, qty) VALUES (2, 'pear', 2); INSERT INTO sel_items (id, name, qty) VALUES (3, 'apple', 5)")
        Dim server = c.Provider.Server
        ' The filter dictionary asks for qty = 2, so rows 1 and 2 should match and row 3 (qty 5)
        ' should not.
        Dim sql = DbQueryBuilderSelect.SelectQuery(server, "sel_items", Fields(c, "sel_items"), New Dictionary(Of String, Object) From {{"qty", 2}})

        Dim data As Object(,) = New Object(,) {}
        Assert.True(Loader(c).LoadDataToArray(sql, data), DbLastExecuteStatus.LastMessage)
        ' The array is [column, row]. Row 0 is the header, with "_RowNum" before the table's
        ' columns in their declared order.
        Assert.Equal({"_RowNum", "id", "name", "qty"}, Enumerable.Range(0, 4).Select(Function(i) CStr(data(i, 0))))
        ' 3 is the header plus the two matching rows. The SQL text is the failure message.
        Assert.True(data.GetLength(1) = 3, sql)
        ' The query has no ORDER BY, so row order is not fixed and the names are sorted before
        ' comparing.
        Assert.Equal({"apple", "pear"}, {CStr(data(2, 1)), CStr(data(2, 2))}.OrderBy(Function(s) s))

        Dim dt As New DataTable
        ' The ORDER BY is appended to the built query, so the query must end where a clause can
        ' follow. With it, Rows(1) is id 2, "pear".
        Assert.True(Loader(c).LoadDataToDataTable(sql & " ORDER BY id", dt), DbLastExecuteStatus.LastMessage)
        Assert.Equal(2, dt.Rows.Count)
        Assert.Equal("pear", dt.Rows(1)("name"))

        Dim name = Fields(c, "sel_items").Single(Function(f) f.Name = "name")
        ' LoadFieldValues fills name.Values from the query that SelectFieldValues builds for the
        ' column. "apple" is stored twice but is expected once.
        Assert.True(Loader(c).LoadFieldValues(name, DbQueryBuilderSelect.SelectFieldValues(server, "sel_items", "name", 10)), DbLastExecuteStatus.LastMessage)
        Assert.Equal({"apple", "pear"}, name.Values.Select(Function(v) CStr(v.Value)))
    End Sub

    <Fact>
    Public Sub SqliteSelectsDateColumnWhoseNameIsAKeyword()
        Dim c = Connect("System.Data.SQLite", SqliteCs())
        Exec(c, "DROP TABLE IF EXISTS sel_dates")
        ' The column name is a keyword and is bracket-quoted here. The builder gets only the field
        ' list, so it must quote the name itself for the SELECT to run.
        Exec(c, "CREATE TABLE sel_dates (id INTEGER NOT NULL PRIMARY KEY, [order] DATE, note TEXT)")
        Exec(c, "INSERT INTO sel_dates (id, [order], note) VALUES (1, '2024-01-02', 'x')")
        Dim sql = DbQueryBuilderSelect.SelectQuery(c.Provider.Server, "sel_dates", Fields(c, "sel_dates"), New Dictionary(Of String, Object))
        Dim data As Object(,) = New Object(,) {}
        Assert.True(Loader(c).LoadDataToArray(sql, data), DbLastExecuteStatus.LastMessage)
        ' 2 is the header plus the one stored row.
        Assert.Equal(2, data.GetLength(1))
    End Sub

    <Fact>
    Public Sub ValuesQueryWithNoSelectableFieldLeftListsWholeRows()
        Dim c = Connect("System.Data.SQLite", SqliteCs())
        Exec(c, "DROP TABLE IF EXISTS sel_blobs")
        Exec(c, "CREATE TABLE sel_blobs (id INTEGER NOT NULL PRIMARY KEY, pic BLOB)")
        Exec(c, "INSERT INTO sel_blobs (id, pic) VALUES (1, x'01')")
        Dim list = Fields(c, "sel_blobs")
        ' list(1) is the BLOB column "pic". The query is still expected to return the header plus
        ' the matching row.
        Dim sql = DbQueryBuilderSelect.SelectValuesQuery(c.Provider.Server, "sel_blobs", list, New Dictionary(Of String, Object) From {{"id", 1}}, list(1))
        Dim data As Object(,) = New Object(,) {}
        Assert.True(Loader(c).LoadDataToArray(sql, data), DbLastExecuteStatus.LastMessage)
        Assert.Equal(2, data.GetLength(1))
    End Sub

    <Theory>
    <InlineData("MySql.Data.MySqlClient", MySqlCs, "SELECT CAST('25:30:00' AS TIME) AS t1, CAST('-01:15:00' AS TIME) AS t2")>
    <InlineData("Npgsql", PgCs, "SELECT INTERVAL '25:30:00' AS t1, INTERVAL '-01:15:00' AS t2")>
    Public Sub SelectsTimesOfADayOrMoreAndNegativeTimesWhole(providerName As String, connectionString As String, sql As String)
        Dim data As Object(,) = New Object(,) {}
        Assert.True(Loader(Connect(providerName, connectionString)).LoadDataToArray(sql, data), DbLastExecuteStatus.LastMessage)
        ' Both values must come back as written: 25 hours is not wrapped into a day, and the
        ' negative sign is kept. data(1, 1) and data(2, 1) are t1 and t2 of the first row.
        Assert.Equal({"25:30:00", "-01:15:00"}, {CStr(data(1, 1)), CStr(data(2, 1))})
    End Sub

    ''' <summary>Rows as the add-in holds them: [column, row], row 0 the header, column 0 the row number.</summary>
    Private Shared Function Rows(ParamArray values As Object()()) As Object(,)
        ' The first dimension is sized from the first row's length and the second from the row
        ' count. Every row must be as long as the first, or the indexing below fails. For example,
        ' Rows({"_RowNum", "code"}, {1, "a"}) gives a(0,0)="_RowNum" and a(1,1)="a".
        Dim a(values(0).Length - 1, values.Length - 1) As Object
        For r = 0 To values.Length - 1
            For col = 0 To values(r).Length - 1
                a(col, r) = values(r)(col)
            Next
        Next
        Return a
    End Function

    <Theory, MemberData(NameOf(Databases), MemberType:=GetType(Common))>
    Public Sub SavesInsertUpdateDeleteForKeyAndIdentityTables(providerName As String, connectionString As String)
        Dim c = Connect(providerName, connectionString)
        ' Auto-numbered key syntax differs per provider. SQLite's form is the fallback for any
        ' other provider name.
        Dim identity = If(providerName = "MySql.Data.MySqlClient", "INTEGER NOT NULL AUTO_INCREMENT PRIMARY KEY",
                       If(providerName = "Npgsql", "SERIAL PRIMARY KEY", "INTEGER PRIMARY KEY AUTOINCREMENT"))
        For Each t In {"save_key", "save_ident"}
            Exec(c, "DROP TABLE IF EXISTS " & t)
        Next
        Exec(c, "CREATE TABLE save_key (code VARCHAR(10) NOT NULL PRIMARY KEY, name VARCHAR(50), price DECIMAL(10,2))")
        Exec(c, "CREATE TABLE save_ident (id " & identity & ", name VARCHAR(50))")
        ' Maps each table column to its array column. Column 0 holds the row number and is left
        ' out.
        Dim columns As New Dictionary(Of String, Integer) From {{"code", 1}, {"name", 2}, {"price", 3}}
        Dim server = c.Provider.Server

        ' InverseArray is set for the [column, row] arrays that Rows builds.
        Dim b As New DbQueryBuilderTable(server, "save_key", Fields(c, "save_key"), columns, columns, Nothing, False) With {.InverseArray = True}
        ' The apostrophe in a value checks that string literals are quoted correctly in the
        ' generated script.
        Dim loaded = Rows({"_RowNum", "code", "name", "price"}, {1, "a", "O'Brien", 1.5}, {2, "b", "x", 2})
        ' Each call adds the statement for one array row. Query returns all statements gathered so
        ' far.
        b.InsertQuery(loaded, 1)
        b.InsertQuery(loaded, 2)
        Assert.True(b.HasData())
        Exec(c, b.Query())

        Dim changed = Rows({"_RowNum", "code", "name", "price"}, {1, "a", "new", 1.5}, {2, "b", "x", 2})
        b = New DbQueryBuilderTable(server, "save_key", Fields(c, "save_key"), columns, columns, Nothing, False) With {.InverseArray = True}
        ' UpdateQuery compares a row of the new array with a row of the old one. Row 1 differs
        ' only in name.
        b.UpdateQuery(changed, 1, loaded, 1)
        b.UpdateQuery(changed, 2, loaded, 2)   ' unchanged: no statement
        ' Row 2 is deleted by its key taken from the loaded values.
        b.DeleteQuery(loaded, 2)
        Exec(c, b.Query())
        Dim data As Object(,) = New Object(,) {}
        Assert.True(Loader(c).LoadDataToArray("SELECT code, name, price FROM save_key ORDER BY code", data), DbLastExecuteStatus.LastMessage)
        ' Subtracting the header row leaves 1: only code "a" remains.
        Assert.Equal(1, data.GetLength(1) - 1)
        Assert.Equal("new", data(2, 1))
        ' Converted to Double because providers return DECIMAL values as different types.
        Assert.Equal(1.5, CDbl(data(3, 1)))

        ' Identity: inserted without its value, updated and deleted by it.
        Dim identColumns As New Dictionary(Of String, Integer) From {{"id", 1}, {"name", 2}}
        b = New DbQueryBuilderTable(server, "save_ident", Fields(c, "save_ident"), identColumns, identColumns, Nothing, False) With {.InverseArray = True}
        b.InsertQuery(Rows({"_RowNum", "id", "name"}, {1, Nothing, "first"}, {2, Nothing, "second"}), 1)
        b.InsertQuery(Rows({"_RowNum", "id", "name"}, {1, Nothing, "first"}, {2, Nothing, "second"}), 2)
        ' The table name itself contains "id", so it is removed first. Any "id" left would mean
        ' the identity column was written.
        Assert.DoesNotContain("id", b.Query().Replace("save_ident", ""))
        Exec(c, b.Query())
        Assert.True(Loader(c).LoadDataToArray("SELECT id, name FROM save_ident ORDER BY id", data))
        ' The generated ids are read back: data(1, 1) for the first row and data(1, 2) for the
        ' second.
        Dim firstId = data(1, 1)
        Dim ids = Rows({"_RowNum", "id", "name"}, {1, firstId, "first"}, {2, data(1, 2), "second"})
        b = New DbQueryBuilderTable(server, "save_ident", Fields(c, "save_ident"), identColumns, identColumns, Nothing, False) With {.InverseArray = True}
        b.UpdateQuery(Rows({"_RowNum", "id", "name"}, {1, firstId, "renamed"}, {2, data(1, 2), "second"}), 1, ids, 1)
        b.DeleteQuery(ids, 2)
        Exec(c, b.Query())
        Assert.True(Loader(c).LoadDataToArray("SELECT id, name FROM save_ident ORDER BY id", data))
        Assert.Equal(1, data.GetLength(1) - 1)
        Assert.Equal("renamed", data(2, 1))
    End Sub

    <Theory, MemberData(NameOf(Databases), MemberType:=GetType(Common))>
    Public Sub MergeUpdatesExistingRowsAndInsertsNewOnes(providerName As String, connectionString As String)
        Dim c = Connect(providerName, connectionString)
        Exec(c, "DROP TABLE IF EXISTS merge_items")
        Exec(c, "CREATE TABLE merge_items (code VARCHAR(10) NOT NULL PRIMARY KEY, name VARCHAR(50))")
        Exec(c, "INSERT INTO merge_items (code, name) VALUES ('a', 'old')")
        ' Published data: [row, column], no header.
        Dim data = New Object(,) {{"a", "new"}, {"b", "added"}}
        ' The dictionary indexes the [row, column] array: code from column 0, name from column 1.
        Dim b As New DbQueryBuilderTableMerge(c.Provider.Server, Nothing, "merge_items", Fields(c, "merge_items"),
                                              New Dictionary(Of String, Integer) From {{"code", 0}, {"name", 1}}, Nothing, False, True, 2, False)
        ' Before any row is added, Query returns a SQL comment in place of statements.
        Assert.StartsWith("-- There are no", b.Query())
        b.InsertQuery(data, 0)
        b.InsertQuery(data, 1)
        ' "a" exists and is updated to "new"; "b" is new and is inserted.
        Exec(c, b.Query())
        Dim result As Object(,) = New Object(,) {}
        Assert.True(Loader(c).LoadDataToArray("SELECT code, name FROM merge_items ORDER BY code", result))
        Assert.Equal({"new", "added"}, {result(2, 1), result(2, 2)})
    End Sub

    <Fact>
    Public Sub SqlCodeReplacesEveryUseOfAParameterAsAWholeName()
        Dim server = Connect("System.Data.SQLite", SqliteCs()).Provider.Server
        ' @idx starts with "@id" but must stay as it is. Only the whole name @id is replaced,
        ' including both uses inside IN (...).
        Dim sql = DbQueryBuilderSqlCode.ExpandDbCodeQuery(server, "DECLARE @idx INT; SET @idx = @id + 1; SELECT @idx FROM t WHERE id IN (@id,@id)",
                                                          New Dictionary(Of String, Object) From {{"id", 5}})
        Assert.Equal("DECLARE @idx INT; SET @idx = 5 + 1; SELECT @idx FROM t WHERE id IN (5,5)", sql)
    End Sub

    <Fact>
    Public Sub ProceduresCallTheRoutineWithRowValuesByParameterName()
        Dim c = Connect("MySql.Data.MySqlClient", MySqlCs)
        Exec(c, "DROP TABLE IF EXISTS proc_items")
        Exec(c, "CREATE TABLE proc_items (id INT NOT NULL PRIMARY KEY, name VARCHAR(50))")
        Exec(c, "DROP PROCEDURE IF EXISTS proc_items_insert")
        ' The procedure's parameter names match the table's column names.
        Exec(c, "CREATE PROCEDURE proc_items_insert(IN id INT, IN name VARCHAR(50)) INSERT INTO proc_items (id, name) VALUES (id, name)")
        Dim objects As New List(Of IDbObjectInfo)
        Assert.True(Loader(c).LoadObjects("(Default)", objects))
        Dim routine = objects.Single(Function(o) o.ObjectName = "proc_items_insert")
        Dim parameters As New List(Of DbParameterInfo)
        ' Fills the list with the routine's parameters, found by schema and name.
        Assert.True(Loader(c).LoadParameters(routine.ObjectSchema, routine.ObjectName, parameters), DbLastExecuteStatus.LastMessage)
        parameters.ForEach(Sub(p) p.Connection = c)
        Dim server = c.Provider.Server
        ' Parameter "name" takes array column 1. "id" takes the fixed value 7 from the second
        ' dictionary, not a value from the row.
        Dim insert As New DbQueryBuilderTableProcedure(server, server.ExecuteFormat("PROCEDURE"), "proc_items_insert", "PROCEDURE", parameters,
                                                        New Dictionary(Of String, Integer) From {{"name", 1}}, New Dictionary(Of String, Object) From {{"id", 7}})
        ' Only an insert procedure is given; the other two are Nothing.
        Dim b As New DbQueryBuilderProcedures(server, insert, Nothing, Nothing)
        ' One row: column 0 is Nothing, column 1 is a name with an apostrophe that must survive
        ' quoting.
        b.InsertQuery(New Object(,) {{Nothing, "O'Hara"}}, 0)
        b.DeleteQuery(New Object(,) {{Nothing, "x"}}, 0)   ' no delete procedure: nothing
        Exec(c, b.Query())
        Dim result As Object(,) = New Object(,) {}
        Assert.True(Loader(c).LoadDataToArray("SELECT id, name FROM proc_items", result))
        Assert.Equal({7, "O'Hara"}, {CInt(result(1, 1)), result(2, 1)})
    End Sub

    <Theory>
    <InlineData("MySql.Data.MySqlClient", MySqlCs)>
    <InlineData("Npgsql", PgCs)>
    Public Sub FailingScriptIsRolledBackAndReportedAlsoAfterACommit(providerName As String, connectionString As String)
        Dim c = Connect(providerName, connectionString)
        Exec(c, "DROP TABLE IF EXISTS tx_items")
        Exec(c, "CREATE TABLE tx_items (id INTEGER NOT NULL PRIMARY KEY)")
        Exec(c, "COMMIT") ' one command ending in COMMIT: run without a transaction
        ' The second insert repeats key 1 and fails, so the whole call returns False.
        Assert.False(Loader(c).ExecuteNonQuery("INSERT INTO tx_items (id) VALUES (1); INSERT INTO tx_items (id) VALUES (1)", Nothing))
        Dim result As Object(,) = New Object(,) {}
        Assert.True(Loader(c).LoadDataToArray("SELECT id FROM tx_items", result), DbLastExecuteStatus.LastMessage)
        Assert.Equal(1, result.GetLength(1)) ' the header row only: the first insert was rolled back
    End Sub

End Class
