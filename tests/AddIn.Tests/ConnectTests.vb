Imports System.Windows.Forms
Imports Galtario.ConnectionWizard
Imports SaveToDB.Forms

''' <summary>Connect (tables, views, procedures) and the query list with its parameters, from the ribbon of the add-in in the Excel stand-in.</summary>
Public Class ConnectTests

    Private Shared Sub CreateObjects(server As String)
        Dim drop = If(server = "PostgreSQL", " CASCADE", "")
        Query(server, $"DROP VIEW IF EXISTS ja_orders_v|DROP TABLE IF EXISTS ja_orders{drop}|DROP TABLE IF EXISTS ja_items|DROP TABLE IF EXISTS ja_new|" &
              "CREATE TABLE ja_orders (id int PRIMARY KEY, name varchar(20))|INSERT INTO ja_orders VALUES (1,'apple'),(2,'pear'),(3,'apple')|" &
              "CREATE VIEW ja_orders_v AS SELECT id, name FROM ja_orders WHERE id > 1|" &
              "CREATE TABLE ja_items (id int PRIMARY KEY, item varchar(20))|INSERT INTO ja_items VALUES (7,'plum')")
        If server = "MySql" Then Query(server, "DROP PROCEDURE IF EXISTS ja_orders_by_name|CREATE PROCEDURE ja_orders_by_name(IN p_name varchar(20)) SELECT id, name FROM ja_orders WHERE name = p_name")
        If server = "PostgreSQL" Then Query(server, "CREATE OR REPLACE FUNCTION ja_orders_by_name(p_name varchar) RETURNS TABLE (id int, name varchar) AS $$ SELECT id, name FROM ja_orders WHERE name = p_name $$ LANGUAGE sql")
    End Sub

    ''' <summary>A table, a view and a procedure with a parameter, each inserted at the cell given; the parameter
    ''' combo box on the ribbon shows the value and a new value reloads the rows.</summary>
    <Theory, InlineData("MySql"), InlineData("PostgreSQL")>
    Public Sub ConnectToDB_InsertsTableViewAndProcedureRows(server As String)
        CreateObjects(server)
        Using s As New AddInSession()
            Assert.Equal({"1 apple", "2 pear", "3 apple"}, AddInSession.Rows(s.Connect(server, "ja_orders")))
            s.App.ActiveWorkbook.Worksheets.Add()
            Assert.Equal({"2 pear", "3 apple"}, AddInSession.Rows(s.Connect(server, "ja_orders_v", "$D$5")))
            s.App.ActiveWorkbook.Worksheets.Add()
            Dim lo = s.Connect(server, "ja_orders_by_name", values:={"p_name", "apple"})
            Assert.Equal({"1 apple", "3 apple"}, AddInSession.Rows(lo))
            Assert.Equal("apple", s.Item("ComboBoxParameter1").Text)
            s.Select("ComboBoxParameter1", "pear")
            Assert.Equal({"2 pear"}, AddInSession.Rows(lo))
            Assert.Empty(s.Messages)
        End Using
    End Sub

    ''' <summary>On PostgreSQL the wizard signs in with the user name and password typed after "Use the following
    ''' user name and password": a wrong password gets the driver's message, the right one the rows.</summary>
    <Fact>
    Public Sub ConnectToDB_PostgreSqlSignsInWithTheTypedUserNameAndPassword()
        CreateObjects("PostgreSQL")
        Using s As New AddInSession()
            s.OnDialog(Of FormConnect)(Sub(f)
                                           AddInSession.PickRow(AddInSession.Ctl(Of DataGridView)(f, "TableProviders"), Function(r) CType(AddInSession.Prop(r.DataBoundItem, "Provider"), Galtario.Data.DbProvider).ProviderName, "Npgsql")
                                           AddInSession.PressButton(f, "ButtonNext")
                                           AddInSession.SignIn(f, "wrong")
                                           AddInSession.PressButton(f, "ButtonTestConnection")
                                           Assert.Contains("password authentication failed for user ""test""", s.Messages.Single())
                                           AddInSession.ConnectWizard(f, "PostgreSQL", "ja_orders")
                                       End Sub)
            s.OnDialog(Of FormParameters)(Sub(f) AddInSession.PressButton(f, "ButtonOK"))
            s.OnInputBox("=$B$3")
            s.Click("ButtonConnectToDB")
            Assert.Equal({"1 apple", "2 pear", "3 apple"}, AddInSession.Rows(s.Sheet.Range("B3").ListObject))
        End Using
    End Sub

    ''' <summary>Cancel in the parameter dialog or in the cell prompt after the wizard inserts nothing and says nothing.</summary>
    <Fact>
    Public Sub ConnectToDB_CancelledAfterTheWizard_InsertsNothing()
        CreateObjects("MySql")
        Using s As New AddInSession()
            For Each cancelCell In {False, True}
                s.OnDialog(Of FormConnect)(Sub(f) AddInSession.ConnectWizard(f, "MySql", "ja_orders"))
                s.OnDialog(Of FormParameters)(Sub(f) AddInSession.PressButton(f, If(cancelCell, "ButtonOK", "ButtonCancel")))
                If cancelCell Then s.OnInputBox(Nothing)
                s.Click("ButtonConnectToDB")
                Assert.Equal(0, s.Sheet.ListObjects.Count)
            Next
            Assert.Empty(s.Messages)
        End Using
    End Sub

    ''' <summary>A value typed into the parameter dialog's Value cell is the one the procedure loads with (on Mono a
    ''' click on OK ends the grid's edit before the box validates).</summary>
    <Fact>
    Public Sub ParameterDialog_TypedValueReloadsTheRows()
        CreateObjects("PostgreSQL")
        Using s As New AddInSession()
            Dim lo = s.Connect("PostgreSQL", "ja_orders_by_name", values:={"p_name", "apple"})
            s.OnDialog(Of FormParameters)(Sub(f)
                                              Dim grid = AddInSession.Ctl(Of DataGridView)(f, "TableParameters")
                                              ' A click on the cell, typing, a click on OK.
                                              grid.CurrentCell = grid.Rows(0).Cells("ColumnValue")
                                              grid.BeginEdit(True)
                                              grid.EditingControl.Focus() : grid.EditingControl.Text = "pear"
                                              AddInSession.Ctl(Of Button)(f, "ButtonOK").Select()
                                              AddInSession.PressButton(f, "ButtonOK")
                                          End Sub)
            s.Click("ButtonParameterDialog")
            Assert.Equal({"2 pear"}, AddInSession.Rows(lo))
        End Using
    End Sub

    ''' <summary>The MySQL test objects and a procedure with two int parameters over ja_orders.</summary>
    Private Shared Sub CreateOrdersByIds()
        CreateObjects("MySql")
        Query("MySql", "DROP PROCEDURE IF EXISTS ja_orders_by_ids|CREATE PROCEDURE ja_orders_by_ids(IN p_from int, IN p_to int) SELECT id, name FROM ja_orders WHERE id BETWEEN p_from AND p_to")
    End Sub

    ''' <summary>A value typed into one parameter's Value cell stays in its row when another parameter's Value cell
    ''' is clicked (on Mono the box validates then, before the grid ends its edit), and the procedure loads with it.</summary>
    <Fact>
    Public Sub ParameterDialog_TypedValueStaysWhenAnotherValueCellIsClicked()
        CreateOrdersByIds()
        Using s As New AddInSession()
            Dim lo = s.Connect("MySql", "ja_orders_by_ids", values:={"p_from", "1"})
            s.OnDialog(Of FormParameters)(Sub(f)
                                              Dim grid = AddInSession.Ctl(Of DataGridView)(f, "TableParameters")
                                              grid.CurrentCell = grid.Rows(0).Cells("ColumnValue")
                                              grid.BeginEdit(True)
                                              grid.EditingControl.Focus() : grid.EditingControl.Text = "2"
                                              AddInSession.ClickCell(grid, "ColumnValue", 1)
                                              Assert.Equal("2", grid.Rows(0).Cells("ColumnValue").Value)
                                              grid.EditingControl.Text = "3"
                                              AddInSession.Ctl(Of Button)(f, "ButtonOK").Select()
                                              AddInSession.PressButton(f, "ButtonOK")
                                          End Sub)
            s.Click("ButtonParameterDialog")
            Assert.Equal({"2 pear", "3 apple"}, AddInSession.Rows(lo))
        End Using
    End Sub

    ''' <summary>A wrong value typed into a Value cell (the edit begun by a click, so the grid keeps the focus) and left
    ''' with OK shows the dialog's message and stays out of the cell; the dialog stays open and loads with the next value.</summary>
    <Fact>
    Public Sub ParameterDialog_WrongTypedValueShowsTheMessage()
        CreateOrdersByIds()
        Using s As New AddInSession()
            Dim lo = s.Connect("MySql", "ja_orders_by_ids", values:={"p_from", "2", "p_to", "2"})
            s.OnDialog(Of FormParameters)(Sub(f)
                                              Dim grid = AddInSession.Ctl(Of DataGridView)(f, "TableParameters")
                                              AddInSession.ClickCell(grid, "ColumnValue", 1)
                                              grid.EditingControl.Text = "abc"
                                              AddInSession.Ctl(Of Button)(f, "ButtonOK").Select()
                                              Assert.Equal({"Enter a valid int value"}, s.Messages)
                                              Assert.Equal({"2", "2"}, grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells("ColumnValue").Value))
                                              AddInSession.ClickCell(grid, "ColumnValue", 1)
                                              grid.EditingControl.Text = "3"
                                              AddInSession.Ctl(Of Button)(f, "ButtonOK").Select()
                                              AddInSession.PressButton(f, "ButtonOK")
                                          End Sub)
            s.Click("ButtonParameterDialog")
            Assert.Equal({"2 pear", "3 apple"}, AddInSession.Rows(lo))
            Assert.Equal({"Enter a valid int value"}, s.Messages)
        End Using
    End Sub

    ''' <summary>A value typed into a Value cell (the edit begun by a click) and left by a click on a cell of another column
    ''' is the one the cell's box shows again, and the procedure loads with it (0: a value no other test has given the
    ''' parameter, so that it is not in the box's list of last values).</summary>
    <Fact>
    Public Sub ParameterDialog_TypedValueShowsAgainInTheBox()
        CreateOrdersByIds()
        Using s As New AddInSession()
            Dim lo = s.Connect("MySql", "ja_orders_by_ids", values:={"p_from", "3", "p_to", "3"})
            s.OnDialog(Of FormParameters)(Sub(f)
                                              Dim grid = AddInSession.Ctl(Of DataGridView)(f, "TableParameters")
                                              AddInSession.ClickCell(grid, "ColumnValue", 0)
                                              grid.EditingControl.Text = "0"
                                              AddInSession.ClickCell(grid, "ColumnParameter", 1)
                                              AddInSession.ClickCell(grid, "ColumnValue", 0)
                                              Assert.Equal("0", grid.EditingControl.Text)
                                              AddInSession.Ctl(Of Button)(f, "ButtonOK").Select()
                                              AddInSession.PressButton(f, "ButtonOK")
                                          End Sub)
            s.Click("ButtonParameterDialog")
            Assert.Equal({"1 apple", "2 pear", "3 apple"}, AddInSession.Rows(lo))
        End Using
    End Sub

    ''' <summary>The query list enabled in the wizard's configure mode switches the table's query and reloads from
    ''' the database; a column placed on the ribbon by the parameter dialog filters the rows and lists its values.</summary>
    <Theory, InlineData("MySql"), InlineData("PostgreSQL")>
    Public Sub QueryListAndParameters_SwitchReloadAndFilterTheTable(server As String)
        CreateObjects(server)
        Using s As New AddInSession()
            Dim rows = Function() AddInSession.Rows(s.Sheet.Range("B3").ListObject)
            s.Connect(server, "ja_orders")
            s.SelectCell("C4")
            Assert.True(s.Enabled("DropDownQueryList"))
            ' Configure Query List opens on the object page: the list enabled and another object chosen.
            s.OnDialog(Of FormConnect)(Sub(f) AddInSession.ConnectWizard(f, server, "ja_items", queryList:=True))
            s.OnDialog(Of FormParameters)(Sub(f) AddInSession.PressButton(f, "ButtonOK"))
            s.Click("ButtonConfigureQueryList")
            Assert.Equal({"7 plum"}, rows())
            ' The list shows each object by its translated name, which is its name when untranslated.
            s.Select("DropDownQueryList", "ja_orders_v")
            Assert.Equal({"2 pear", "3 apple"}, rows())
            Query(server, "CREATE TABLE ja_new (id int PRIMARY KEY)")
            Assert.DoesNotContain("ja_new", s.Items("DropDownQueryList"))
            s.Click("ButtonReloadQueryList")
            Assert.Contains("ja_new", s.Items("DropDownQueryList"))
            s.Select("DropDownQueryList", "ja_orders")
            Assert.Equal({"1 apple", "2 pear", "3 apple"}, rows())

            s.OnDialog(Of FormParameters)(Sub(f)
                                              AddInSession.Ctl(Of DataGridView)(f, "TableParameters").Rows(1).Cells("ColumnWhere").Value = True
                                              AddInSession.SetParameterValue(f, "name", "apple")
                                              AddInSession.PressButton(f, "ButtonOK")
                                          End Sub)
            s.Click("ButtonConfigureParameters")
            Assert.Equal({"1 apple", "3 apple"}, rows())
            Assert.Equal({"apple", "pear"}, s.Items("DropDownParameter1"))
            s.Select("DropDownParameter1", "pear")
            Assert.Equal({"2 pear"}, rows())
            s.OnDialog(Of FormParameters)(Sub(f)
                                              AddInSession.SetParameterValue(f, "name", "")
                                              AddInSession.PressButton(f, "ButtonOK")
                                          End Sub)
            s.Click("ButtonParameterDialog")
            Assert.Equal({"1 apple", "2 pear", "3 apple"}, rows())

            ' Configure Query: the wizard opens on the table's connection and object; Finish reloads the rows.
            Query(server, "INSERT INTO ja_orders VALUES (4,'fig')")
            s.OnDialog(Of FormConnect)(Sub(f)
                                           Assert.IsType(Of PageConnectDB)(f.SelectedPage)
                                           AddInSession.ConnectWizard(f, server, "ja_orders")
                                       End Sub)
            s.Click("ButtonConfigureQuery")
            Assert.Equal({"1 apple", "2 pear", "3 apple", "4 fig"}, rows())
            Assert.Empty(s.Messages)
        End Using
        Query(server, "DROP TABLE IF EXISTS ja_new")
    End Sub

    ''' <summary>A table the wizard inserts from Web Data (a JSON file on a local server) reloads with Load after the
    ''' file changes.</summary>
    <Fact>
    Public Sub WebDataTable_ReloadsWithLoad()
        Using server As New LocalServer(), s As New AddInSession()
            server.Add("/data.json", "[{""id"":1,""name"":""apple""}]", "application/json")
            s.OnDialog(Of FormConnect)(Sub(f)
                                           AddInSession.PickRow(AddInSession.Ctl(Of DataGridView)(f, "TableProviders"), Function(r) CType(AddInSession.Prop(r.DataBoundItem, "Provider"), Galtario.Data.DbProvider).ProviderName, "Galtario.Data.Web")
                                           AddInSession.PressButton(f, "ButtonNext")
                                           AddInSession.TypeInto(AddInSession.Ctl(Of ComboBox)(f, "ComboBoxUrl"), server.Url & "data.json")
                                           Dim limit = Now.AddSeconds(30)
                                           Do Until AddInSession.Ctl(Of Button)(f, "ButtonFinish").Enabled OrElse Now > limit
                                               Threading.Thread.Sleep(20) : AddInSession.PumpEvents()
                                           Loop
                                           AddInSession.PressButton(f, "ButtonFinish")
                                       End Sub)
            s.OnInputBox("=$B$3")
            s.Click("ButtonConnectToDB")
            Dim lo = s.Sheet.Range("B3").ListObject
            Assert.Equal({"1 apple"}, AddInSession.Rows(lo))
            server.Add("/data.json", "[{""id"":1,""name"":""apple""},{""id"":2,""name"":""pear""}]", "application/json")
            s.SelectCell("D4")
            s.Click("ButtonDbLoad")
            Assert.Equal({"1 apple", "2 pear"}, AddInSession.Rows(lo))
            Assert.Empty(s.Messages)
            ' Change Connection lists database tables only, not a Web Data table alone or beside a MySQL table.
            s.Click("ButtonChangeConnection")
            Assert.Equal({"There are no tables in the active workbook to change connection strings."}, s.Messages)
            CreateObjects("MySql")
            s.App.ActiveWorkbook.Worksheets.Add()
            s.Connect("MySql", "ja_orders")
            s.OnDialog(Of FormConnect)(Sub(f)
                                           AddInSession.SignIn(f, "test")
                                           AddInSession.Pick(AddInSession.Ctl(Of ComboBox)(f, "ComboBoxDatabase"), "testdb")
                                           AddInSession.PressButton(f, "ButtonNext")
                                           Assert.Equal(1, AddInSession.Ctl(Of DataGridView)(f, "TableChangeConnection").Rows.Count)
                                           AddInSession.PressButton(f, "ButtonFinish")
                                       End Sub)
            s.Click("ButtonChangeConnection")
            s.App.Workbooks(1).Sheets("Sheet1").Activate() : s.Pump()
            s.SelectCell("D4")
            s.Click("ButtonDbLoad")
            Assert.Equal({"There are no tables in the active workbook to change connection strings.", "1 tables has been changed."}, s.Messages)
        End Using
    End Sub

End Class
