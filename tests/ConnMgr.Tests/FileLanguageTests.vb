Imports System.IO
Imports System.Windows.Forms
Imports ConnectionManager

''' <summary>File New and Save As, the interface language from the language files, Help and About.</summary>
Public Class FileLanguageTests

    <Fact>
    Public Sub NewAndSaveAs_LanguageMenu_HelpAndAbout()
        ' This path is not made by ConfigFile; it is the Save As target and is deleted first so
        ' the dialog creates it.
        Dim file = Path.Combine(Path.GetTempPath(), "connmgr-tests", "saved-as.config")
        If IO.File.Exists(file) Then IO.File.Delete(file)
        Using ui As New Ui(Ui.ConfigFile("source.config", "<add name=""Main"" connectionString=""Host=a"" providerName=""Npgsql"" />", ""))
            Dim f = ui.Form
            ui.Edit(0, f.ColumnConnectionString, "Host=b")
            ' The Ui timer types this path into the Save As dialog and clicks its Save button.
            ui.FilePaths.Enqueue(file)
            ui.Click(f.MenuItemFileSaveAs)
            Assert.Equal(file, f.FileName)
            ' After Save As, the title ends with the new file's name.
            Assert.EndsWith(" - saved-as.config", f.Text)
            ui.Click(f.MenuItemFileNew)
            Assert.Empty(ui.Rows())
            ' After File, New, the title drops the file name and shows only the program name and
            ' the process bitness.
            Assert.Equal("gConnectionManager " & If(Environment.Is64BitProcess, "x64", "x86"), f.Text)

            ui.Click(f.MenuItemLanguageFrench)
            Assert.Equal({"&Fichier", "Nom", "True"}, {f.MenuItemFile.Text, f.ColumnName.HeaderText, CStr(f.MenuItemLanguageFrench.Checked)})
            Dim about As String = Nothing
            ' Runs when About opens: it reads the dialog's title and product label, then closes it
            ' with OK.
            ui.Dialogs.Enqueue(Sub(d)
                                   about = d.Text & "|" & DirectCast(d, FormAbout).LabelProduct.Text
                                   DirectCast(d, FormAbout).ButtonOK.PerformClick()
                               End Sub)
            ui.Click(f.MenuItemHelpAbout)
            Assert.Equal("A propos de gConnectionManager|gConnectionManager 1.0", about)
            ui.Click(f.MenuItemLanguageEnglish)
            ' Back in English, the menus, headers and protection list read in English again, and
            ' French is unchecked.
            Assert.Equal({"&File", "Name", "False", "Unprotected"}, {f.MenuItemFile.Text, f.ColumnName.HeaderText, CStr(f.MenuItemLanguageFrench.Checked), CStr(f.ToolStripComboBoxProtection.Items(0))})
            ui.Click(f.MenuItemHelpContents) ' no .chm here: nothing opens, nothing fails
            Assert.Empty(ui.Messages)
            Assert.Empty(ui.Errors)
        End Using
        ' Save As wrote the edit made just before it, Host=b.
        Assert.Equal({"connectionStrings|Main|Npgsql|Host=b"}, Ui.Entries(file))
    End Sub

End Class
