Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.Linq

''' <summary>The main window's jobs on a .config file, each through its menus, grid and file dialogs.</summary>
Public Class ConfigFileTests

    ''' <summary>The file's entries as "section|name|providerName|connectionString".</summary>
    Private Shared Function Entries(file As String) As String()
        Return XDocument.Load(file).Root.Elements().Where(Function(s) s.Name.LocalName.EndsWith("onnectionStrings")).
            SelectMany(Function(s) s.Elements("add").Select(Function(a) String.Join("|", s.Name.LocalName, a.@name, a.@providerName, a.@connectionString))).
            OrderBy(Function(x) x).ToArray()
    End Function

    <Fact>
    Public Sub OpenEditSave_TheFileHoldsTheChanges()
        Dim file = Ui.ConfigFile("app.config", "<add name=""Main"" connectionString=""Server=a;Database=db1"" providerName=""MySql.Data.MySqlClient"" />" &
            "<add name=""Gone"" connectionString=""Host=b"" providerName=""Npgsql"" />", "<add name=""Old"" connectionString=""Data Source=c.db"" providerName=""System.Data.SQLite"" />")
        Using ui As New Ui(file)
            ui.Dbg("Click ui.Form.MenuItemFileOpen")
            Assert.Equal({"True|Main|MySql.Data.MySqlClient|Server=a;Database=db1", "True|Gone|Npgsql|Host=b", "False|Old|System.Data.SQLite|Data Source=c.db"}, ui.Rows())
            Dim f = ui.Form
            ui.Edit(0, f.ColumnName, "Main2")
            ui.Dbg("Edit 0, f.ColumnName, Main2")
            ui.Edit(2, f.ColumnConnectionString, "Data Source=d.db")
            ui.Dbg("Edit 2, f.ColumnConnectionString, Data Source=d.db")
            ui.Edit(0, f.ColumnEnable, False)
            ui.Dbg("Edit 0, f.ColumnEnable, False")
            ui.SelectRows(1)
            ui.Dbg("SelectRows 1")
            ui.Click(f.MenuItemEditCut)
            ui.Dbg("Click f.MenuItemEditCut")
            ui.SelectRows(1)
            ui.Dbg("SelectRows 1")
            ui.Click(f.MenuItemEditCopy)
            ui.Dbg("Click f.MenuItemEditCopy")
            ui.SelectRows(0)
            ui.Grid.ClearSelection()
            ui.Grid.CurrentCell = ui.Grid(0, ui.Grid.NewRowIndex) ' from row 0: Mono's grid fails when entering it from the last row
            ui.Dbg("atnew " & ui.Grid.CurrentCell.RowIndex & " bound=" & (ui.Grid.Rows(ui.Grid.CurrentCell.RowIndex).DataBoundItem Is CType(ui.Grid.BindingContext(ui.Grid.DataSource), CurrencyManager).Current) & " selcells=" & ui.Grid.SelectedCells.Count & " clip=" & Clipboard.GetText())
            ui.Click(f.MenuItemEditPaste)
            ui.Dbg("Click f.MenuItemEditPaste")
            Assert.Equal({"False|Main2|MySql.Data.MySqlClient|Server=a;Database=db1", "False|Old|System.Data.SQLite|Data Source=d.db", "False|Old1|System.Data.SQLite|Data Source=d.db"}, ui.Rows())
            ui.Click(f.MenuItemFileSave)
            ui.Dbg("Click f.MenuItemFileSave")
            Assert.Empty(ui.Messages)
            Assert.Equal({"False|Main2|MySql.Data.MySqlClient|Server=a;Database=db1", "False|Old|System.Data.SQLite|Data Source=d.db", "False|Old1|System.Data.SQLite|Data Source=d.db"}, ui.Rows().OrderBy(Function(r) r))
        End Using
        Assert.Equal({"disabledConnectionStrings|Main2|MySql.Data.MySqlClient|Server=a;Database=db1", "disabledConnectionStrings|Old|System.Data.SQLite|Data Source=d.db", "disabledConnectionStrings|Old1|System.Data.SQLite|Data Source=d.db"}, Entries(file))
    End Sub

End Class
