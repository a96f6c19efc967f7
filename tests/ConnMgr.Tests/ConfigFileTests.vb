''' <summary>The main window's jobs on a .config file, each through its menus, grid and file dialogs.</summary>
Public Class ConfigFileTests

    ''' <summary>
    ''' Opens a file with three enabled entries and one disabled entry. It edits, cuts, copies,
    ''' pastes and saves twice, then checks which section each row ends up in.
    ''' </summary>
    <Fact>
    Public Sub OpenEditSave_TheFileHoldsTheChanges()
        Dim file = Ui.ConfigFile("app.config", "<add name=""Main"" connectionString=""Server=a;Database=db1"" providerName=""MySql.Data.MySqlClient"" />" &
            "<add name=""Gone"" connectionString=""Host=b"" providerName=""Npgsql"" /><add name=""Keep"" connectionString=""Host=k"" providerName=""Npgsql"" />", "<add name=""Old"" connectionString=""Data Source=c.db"" providerName=""System.Data.SQLite"" />")
        ' The Ui constructor opens the file through File, Open, and its timer types the queued
        ' path into the open dialog.
        Using ui As New Ui(file)
            ' The entries of machine.config (Mono's: LocalSqlServer, LocalSqliteServer) are not the file's.
            Assert.Equal({"True|Main|MySql.Data.MySqlClient|Server=a;Database=db1", "True|Gone|Npgsql|Host=b", "True|Keep|Npgsql|Host=k", "False|Old|System.Data.SQLite|Data Source=c.db"}, ui.Rows())
            Dim f = ui.Form
            Assert.All({f.ColumnProviderName, f.ColumnConnectionString}, Sub(c) Assert.True(c.Width > 100, c.Name & " " & c.Width)) ' sized to the file's rows
            ui.Edit(0, f.ColumnName, "Main2")
            ui.Edit(3, f.ColumnConnectionString, "Data Source=d.db")
            ' Unticking Enabled on Main2 makes it a disabled entry, so after the save it lies in
            ' disabledConnectionStrings.
            ui.Edit(0, f.ColumnEnable, False)
            ' Cutting row 1 removes Gone, so Keep moves up to index 1 and Old to index 2.
            ui.SelectRows(1)
            ui.Click(f.MenuItemEditCut)
            ' Row 2 is now Old, whose connection string was changed to Data Source=d.db above, so
            ' the copy carries the new string.
            ui.SelectRows(2)
            ui.Click(f.MenuItemEditCopy)
            ' With no selection left and the current cell in the new row, the paste adds a row
            ' instead of writing over an existing one.
            ui.Grid.ClearSelection()
            ui.Grid.CurrentCell = ui.Grid(0, ui.Grid.NewRowIndex)
            ui.Click(f.MenuItemEditPaste)
            ' The pasted copy of Old gets the name Old1, with a 1 appended, and keeps Old's
            ' Enabled value, False.
            Dim expected = {"False|Main2|MySql.Data.MySqlClient|Server=a;Database=db1", "True|Keep|Npgsql|Host=k", "False|Old|System.Data.SQLite|Data Source=d.db", "False|Old1|System.Data.SQLite|Data Source=d.db"}
            Assert.Equal(expected, ui.Rows())
            ui.Click(f.MenuItemFileSave)
            ' An empty Messages list means no message box opened during the save.
            Assert.Empty(ui.Messages)
            ' Both sides are sorted, since the reload may list the rows in another order than the
            ' grid held them.
            Assert.Equal(expected.OrderBy(Function(r) r), ui.Rows().OrderBy(Function(r) r)) ' reloaded from the file
            ui.Click(f.MenuItemFileSave) ' again: no row moves into or out of a section
        End Using
        ' Entries are sorted, so connectionStrings comes first: Keep is the only ticked row left,
        ' and Gone is no longer in the file.
        Assert.Equal({"connectionStrings|Keep|Npgsql|Host=k", "disabledConnectionStrings|Main2|MySql.Data.MySqlClient|Server=a;Database=db1", "disabledConnectionStrings|Old|System.Data.SQLite|Data Source=d.db", "disabledConnectionStrings|Old1|System.Data.SQLite|Data Source=d.db"}, Ui.Entries(file))
    End Sub

    ''' <summary>
    ''' A file with both sections empty gets two rows typed into the grid's new row and keeps them
    ''' on save.
    ''' </summary>
    <Fact>
    Public Sub NewRow_TypedInAnEmptyFile_IsSaved()
        Dim file = Ui.ConfigFile("new-row.config", "", "")
        Using ui As New Ui(file)
            Dim f = ui.Form
            For Each row In {({"First", "Npgsql", "Host=a"}), ({"Second", "MySql.Data.MySqlClient", "Server=b"})}
                ' Typing a name into the new row turns it into a data row and adds a fresh new row
                ' below it, so NewRowIndex - 1 on the next lines is the row just started.
                ui.Edit(ui.Grid.NewRowIndex, f.ColumnName, row(0)) ' entered from the last row the second time
                ui.Edit(ui.Grid.NewRowIndex - 1, f.ColumnProviderName, row(1))
                ui.Edit(ui.Grid.NewRowIndex - 1, f.ColumnConnectionString, row(2))
            Next
            ' Entering the new row and leaving it with nothing typed must not add a third row.
            ui.Grid.CurrentCell = ui.Grid(1, ui.Grid.NewRowIndex) ' left again with nothing typed
            ui.Grid.CurrentCell = ui.Grid(1, 0)
            Ui.Pump()
            ' Typed rows start unticked, so both show False and are saved to
            ' disabledConnectionStrings.
            Assert.Equal({"False|First|Npgsql|Host=a", "False|Second|MySql.Data.MySqlClient|Server=b"}, ui.Rows())
            ui.Click(f.MenuItemFileSave)
            Assert.Empty(ui.Messages)
            ' Errors also records any unhandled-exception dialog, so an empty list means nothing
            ' failed visibly during the save.
            Assert.Empty(ui.Errors)
        End Using
        Assert.Equal({"disabledConnectionStrings|First|Npgsql|Host=a", "disabledConnectionStrings|Second|MySql.Data.MySqlClient|Server=b"}, Ui.Entries(file))
    End Sub

    <Fact>
    Public Sub NewFile_SavedAtTheNewPrompt_IsSavedAs()
        Dim file = Ui.ConfigFile("saved-at-prompt.config", "", "")
        ' ConfigFile makes the folder, and deleting the file leaves a path that does not exist yet
        ' for the Save As dialog to take.
        IO.File.Delete(file) ' a name the Save As dialog is given
        ' No file is opened, so the window starts with an empty, unnamed document.
        Using ui As New Ui()
            ui.Click(ui.Form.MenuItemFileNew)
            ui.Edit(ui.Grid.NewRowIndex, ui.Form.ColumnName, "First")
            ui.Edit(ui.Grid.NewRowIndex - 1, ui.Form.ColumnConnectionString, "Host=a")
            ' Moving to the new row commits the typed row before the prompt appears.
            ui.Grid.CurrentCell = ui.Grid(1, ui.Grid.NewRowIndex)
            ' The second File, New finds unsaved changes and asks Yes/No/Cancel; Yes saves first,
            ' and with no file name yet the Save As dialog takes the queued path.
            ui.YesNoCancelAnswer = Windows.Forms.DialogResult.Yes
            ui.FilePaths.Enqueue(file)
            ui.Click(ui.Form.MenuItemFileNew)
            Assert.Empty(ui.Rows())
        End Using
        ' The provider was never typed, so the providerName attribute is empty between the two
        ' bars.
        Assert.Equal({"disabledConnectionStrings|First||Host=a"}, Ui.Entries(file))
    End Sub

    <Fact>
    Public Sub NewRow_TypedWithoutAName_AndSavedAtOnce_IsSavedAsNew()
        Dim file = Ui.ConfigFile("unnamed-row.config", "<add name=""A"" connectionString=""Host=a"" providerName=""Npgsql"" />", "")
        Using ui As New Ui(file)
            ' Only a provider and a connection string are typed into the new row, and the grid
            ' fills in New as the name.
            ui.Edit(ui.Grid.NewRowIndex, ui.Form.ColumnProviderName, "Npgsql")
            ui.Edit(ui.Grid.NewRowIndex - 1, ui.Form.ColumnConnectionString, "Host=h9") ' the row is not left before the save
            Assert.Equal("New", ui.Grid(ui.Form.ColumnName.Index, ui.Grid.NewRowIndex - 1).Value)
            ' The save runs while the row is still current, so it must take the pending row.
            ui.Click(ui.Form.MenuItemFileSave)
        End Using
        Assert.Equal({"connectionStrings|A|Npgsql|Host=a", "disabledConnectionStrings|New|Npgsql|Host=h9"}, Ui.Entries(file))
    End Sub

    <Fact>
    Public Sub Cut_AfterTheNewRowsBoxIsTicked_LeavesNoNamelessRow()
        Dim file = Ui.ConfigFile("tick-cut.config", "<add name=""A"" connectionString=""Host=a"" providerName=""Npgsql"" /><add name=""B"" connectionString=""Host=b"" providerName=""Npgsql"" />", "")
        Using ui As New Ui(file)
            ' Ticking Enabled in the new row creates a row that has no name.
            ui.Edit(ui.Grid.NewRowIndex, ui.Form.ColumnEnable, True)
            ui.Grid.EndEdit() ' as a click on the box leaves it
            ui.Grid.Rows(0).Selected = True ' by its row header: the current cell stays in the ticked row
            ' The cut takes the selected row A; the ticked row keeps the current cell but is not
            ' selected.
            ui.Click(ui.Form.MenuItemEditCut)
            ui.Grid.CurrentCell = ui.Grid(1, 0)
            ui.Click(ui.Form.MenuItemFileSave)
        End Using
        ' Only B is left: A was cut, and the nameless ticked row is written to neither section.
        Assert.Equal({"connectionStrings|B|Npgsql|Host=b"}, Ui.Entries(file))
    End Sub

    <Fact>
    Public Sub Paste_IntoTheNewRowSelectedByItsHeader_AddsTheRow()
        Dim file = Ui.ConfigFile("header-paste.config", "<add name=""A"" connectionString=""Host=a"" providerName=""Npgsql"" /><add name=""B"" connectionString=""Host=b"" providerName=""Npgsql"" />", "")
        Using ui As New Ui(file)
            ui.SelectRows(1)
            ui.Click(ui.Form.MenuItemEditCopy)
            ui.Grid.ClearSelection()
            ' Selecting the new row by its header makes it the paste target even though the
            ' current cell is elsewhere.
            ui.Grid.Rows(ui.Grid.NewRowIndex).Selected = True ' by its row header: the current cell stays in row 1
            ui.Click(ui.Form.MenuItemEditPaste)
            ui.Click(ui.Form.MenuItemFileSave)
        End Using
        ' The paste copies B into a new row named B1, enabled like B.
        Assert.Equal({"connectionStrings|A|Npgsql|Host=a", "connectionStrings|B|Npgsql|Host=b", "connectionStrings|B1|Npgsql|Host=b"}, Ui.Entries(file))
    End Sub

    <Fact>
    Public Sub Paste_OfCopiedCellsWithTheEnabledColumn_AddsTheRowsWithTheirTicks()
        Dim file = Ui.ConfigFile("cells-paste.config", "<add name=""A"" connectionString=""Host=a"" providerName=""Npgsql"" /><add name=""B"" connectionString=""Host=b"" providerName=""Npgsql"" /><add name=""C"" connectionString=""Host=c"" providerName=""Npgsql"" />", "")
        Using ui As New Ui(file)
            ui.Edit(1, ui.Form.ColumnEnable, False) ' copied right after the click
            ui.Grid.ClearSelection()
            For r = 0 To 2 ' cells, not whole rows: Enabled to ConnectionString of A, B and C
                For c = 0 To 3
                    ui.Grid(c, r).Selected = True
                Next
            Next
            ' Copies twelve cells, three rows by four columns, with the Enabled column included.
            ui.Click(ui.Form.MenuItemEditCopy)
            ui.Grid.ClearSelection()
            ui.Grid.Rows(ui.Grid.NewRowIndex).Selected = True
            ' Pasting into the selected new row adds one row per copied row, A1, B1 and C1, each
            ' with its source's tick.
            ui.Click(ui.Form.MenuItemEditPaste)
            ui.Click(ui.Form.MenuItemFileSave)
            Assert.Empty(ui.Messages)
        End Using
        ' B was unticked before the copy, so B and its copy B1 are both disabled.
        Assert.Equal({"connectionStrings|A|Npgsql|Host=a", "connectionStrings|A1|Npgsql|Host=a", "connectionStrings|C|Npgsql|Host=c", "connectionStrings|C1|Npgsql|Host=c",
            "disabledConnectionStrings|B|Npgsql|Host=b", "disabledConnectionStrings|B1|Npgsql|Host=b"}, Ui.Entries(file))
    End Sub

End Class
