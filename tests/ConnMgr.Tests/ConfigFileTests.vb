Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.Linq

''' <summary>The main window's jobs on a .config file, each through its menus, grid and file dialogs.</summary>
Public Class ConfigFileTests

    Private Const SectionDeclaration As String = "<configSections><section name=""disabledConnectionStrings"" type=""System.Configuration.ConnectionStringsSection, System.Configuration, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a"" /></configSections>"

    Private Shared Function TempFile(name As String) As String
        Dim dir = Path.Combine(Path.GetTempPath(), "connmgr-tests")
        Directory.CreateDirectory(dir)
        Dim file = Path.Combine(dir, name)
        If IO.File.Exists(file) Then IO.File.Delete(file)
        Return file
    End Function

    ''' <summary>The file's entries as "section|name|providerName|connectionString".</summary>
    Private Shared Function Entries(file As String) As String()
        Return XDocument.Load(file).Root.Elements().Where(Function(s) s.Name.LocalName.EndsWith("onnectionStrings")).
            SelectMany(Function(s) s.Elements("add").Select(Function(a) String.Join("|", s.Name.LocalName, a.@name, a.@providerName, a.@connectionString))).
            OrderBy(Function(x) x).ToArray()
    End Function

    <Fact>
    Public Sub OpenEditSave_TheFileHoldsTheChanges()
        Dim file = TempFile("app.config")
        IO.File.WriteAllText(file, "<?xml version=""1.0"" encoding=""utf-8""?><configuration>" & SectionDeclaration &
            "<connectionStrings><add name=""Main"" connectionString=""Server=a;Database=db1"" providerName=""MySql.Data.MySqlClient"" />" &
            "<add name=""Gone"" connectionString=""Host=b"" providerName=""Npgsql"" /></connectionStrings>" &
            "<disabledConnectionStrings><add name=""Old"" connectionString=""Data Source=c.db"" providerName=""System.Data.SQLite"" /></disabledConnectionStrings></configuration>")
        Using ui As New Ui()
            ui.FilePaths.Enqueue(file)
            ui.Click(ui.Form.MenuItemFileOpen)
            Console.WriteLine("DBG msgs=" & String.Join(" / ", ui.Messages) & " file=" & ui.Form.FileName & " dt=" & ui.Form.ConnectionStrings.Rows.Count & " " & String.Join(";", ui.Form.ConnectionStrings.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray))))
            Assert.Equal({"True|Main|MySql.Data.MySqlClient|Server=a;Database=db1", "True|Gone|Npgsql|Host=b", "False|Old|System.Data.SQLite|Data Source=c.db"}, ui.Rows())
            Dim f = ui.Form
            ui.Edit(0, f.ColumnName, "Main2")
            ui.Edit(2, f.ColumnConnectionString, "Data Source=d.db")
            ui.Edit(0, f.ColumnEnable, False)
            ui.SelectRows(1)
            ui.Click(f.MenuItemEditCut)
            ui.SelectRows(1)
            ui.Click(f.MenuItemEditCopy)
            ui.Grid.ClearSelection()
            ui.Grid.CurrentCell = ui.Grid(0, ui.Grid.NewRowIndex)
            ui.Click(f.MenuItemEditPaste)
            Assert.Equal({"False|Main2|MySql.Data.MySqlClient|Server=a;Database=db1", "False|Old|System.Data.SQLite|Data Source=d.db", "False|Old1|System.Data.SQLite|Data Source=d.db"}, ui.Rows())
            ui.Click(f.MenuItemFileSave)
            Assert.Empty(ui.Messages)
        End Using
        Assert.Equal({"disabledConnectionStrings|Main2|MySql.Data.MySqlClient|Server=a;Database=db1", "disabledConnectionStrings|Old|System.Data.SQLite|Data Source=d.db", "disabledConnectionStrings|Old1|System.Data.SQLite|Data Source=d.db"}, Entries(file))
    End Sub

End Class
