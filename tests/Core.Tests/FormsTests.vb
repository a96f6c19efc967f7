Imports System.Drawing
Imports System.IO

''' <summary>The windows and helpers that the add-in, the wizard and the connection manager take from Galtario.Core.</summary>
Public Class FormsTests

    Private Shared Function Sample(rows As Integer) As DataTable
        Dim t As New DataTable()
        t.Columns.Add("Name", GetType(String))
        t.Columns.Add("Price", GetType(Double))
        For i As Integer = 1 To rows
            t.Rows.Add("Item " & i, i + 0.25)
        Next
        Return t
    End Function

    <Fact>
    Sub FormGridShowsTableAsItIsAndTransposed()
        Using f As New FormGrid()
            f.Data = Sample(1)
            f.Show()
            Assert.Equal({"Name", "Price"}, f.Table.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.HeaderText))
        End Using
        ' The add-in's mode names: Auto transposes one row into Field/Value rows, Auto leaves two rows as they are.
        Using f As New FormGrid() With {.TransposeMode = FormGrid.ShowDataMode.Auto}
            f.Data = Sample(1)
            f.Show()
            Assert.Equal({"Field", "Value"}, f.Data.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
            Assert.Equal({"Name", "Item 1"}, f.Data.Rows(0).ItemArray)
            f.Data = Sample(2)
            Assert.Equal(2, f.Data.Columns.Count)
            Assert.Equal("Price", f.Data.Columns(1).ColumnName)
        End Using
        Assert.Equal(FormGrid.ShowDataMode.Transpose, FormGrid.ShowDataMode.Transposed)
        Assert.Equal(FormGrid.ShowDataMode.TransposeAuto, FormGrid.ShowDataMode.TransposedAutomatic)
    End Sub

    <Fact>
    Sub FormHtmlShowsHtmlXmlAndText()
        ' Mono's WebBrowser has no HTML engine: there FormHtml shows each text as it is in a text box.
        Using f As New FormHtml()
            f.Show()
            For Each text As String In {"<html><body><b>bold</b></body></html>", "<?xml version=""1.0""?><a>1 &amp; 2</a>", "a < b"}
                f.HtmlText = text
                Assert.Equal(text, f.HtmlText)
                Assert.Equal(text, If(f.TextView Is Nothing, f.WebBrowser1.DocumentText, f.TextView.Text))
            Next
        End Using
    End Sub

    <Fact>
    Sub FormServiceSizesFormToGridAndAlignsNumbers()
        Using f As New Form() With {.Width = 120, .Height = 100}, grid As New DataGridView() With {.Dock = DockStyle.Fill}
            f.Controls.Add(grid)
            f.Show()
            grid.DataSource = Sample(3)
            FormService.ResizeFormByDataGridView(f, grid)
            ' The form grows until the grid has its preferred height, and never shrinks.
            Assert.True(grid.Height >= grid.PreferredSize.Height)
            Assert.True(f.Width >= 120)
            FormService.SetDataGridViewAlignment(grid)
            Assert.Equal(DataGridViewContentAlignment.MiddleRight, grid.Columns("Price").DefaultCellStyle.Alignment)
            Assert.Equal("f2", grid.Columns("Price").DefaultCellStyle.Format)
            Assert.NotEqual(DataGridViewContentAlignment.MiddleRight, grid.Columns("Name").DefaultCellStyle.Alignment)
        End Using
        ' With maxRows the form makes room for only that many rows.
        Using f As New Form() With {.Width = 120, .Height = 100}, grid As New DataGridView() With {.Dock = DockStyle.Fill}
            f.Controls.Add(grid)
            f.Show()
            grid.DataSource = Sample(40)
            FormService.ResizeFormByDataGridView(f, grid, 3)
            Assert.True(grid.Height < grid.PreferredSize.Height)
            Assert.True(grid.Height <= 5 * grid.Rows(0).Height + grid.ColumnHeadersHeight)
        End Using
    End Sub

    Private Class FormSettingsProbe
        Inherits Form
    End Class

    Private Class FormSplitProbe
        Inherits Form
        Public ReadOnly Split As New SplitContainer() With {.Name = "Split", .Dock = DockStyle.Fill}
        Sub New()
            Controls.Add(Split)
        End Sub
    End Class

    <Fact>
    Sub FormSettingsSavesAndLoadsFormState()
        ' As a window does it: load the state when it opens, save it when it closes.
        Using f As New FormSettingsProbe() With {.StartPosition = FormStartPosition.Manual}
            FormSettings.LoadFormState(f)
            f.Show()
            f.Bounds = New Rectangle(20, 30, 310, 220)
            FormSettings.SaveFormState(f)
        End Using
        Using f As New FormSettingsProbe() With {.StartPosition = FormStartPosition.Manual}
            FormSettings.LoadFormState(f)
            Assert.Equal(New Size(310, 220), f.Size)
            Assert.Equal(New Point(20, 30), f.Location)
        End Using
        ' A maximized window gets its splitter distance back too.
        Using f As New FormSplitProbe()
            FormSettings.LoadFormState(f)
            f.WindowState = FormWindowState.Maximized
            f.Split.SplitterDistance = 77
            FormSettings.SaveFormState(f)
        End Using
        Using f As New FormSplitProbe()
            FormSettings.LoadFormState(f)
            Assert.Equal(77, f.Split.SplitterDistance)
        End Using
    End Sub

    <Fact>
    Sub AppHelpFindsHelpFileByCulture()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "CoreTestsHelp")
        Directory.CreateDirectory(Path.Combine(dir, "help"))
        File.WriteAllText(Path.Combine(dir, "help", "Manual-de.chm"), "")
        File.WriteAllText(Path.Combine(dir, "Manual_en.chm"), "")
        Assert.Equal(dir & "\help\Manual-de.chm", AppHelp.FindHelpFile(dir, "Manual.chm", New Globalization.CultureInfo("de-DE")))
        ' No French file: English, here found only beside the program, not in help\.
        Assert.Equal(dir & "\Manual_en.chm", AppHelp.FindHelpFile(dir, "Manual", New Globalization.CultureInfo("fr")))
        Assert.Null(AppHelp.FindHelpFile(dir, "Other", Nothing))
    End Sub

End Class
