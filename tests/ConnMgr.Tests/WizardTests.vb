Imports System.Reflection
Imports System.Windows.Forms
Imports ConnectionManager

''' <summary>The "..." button of a row: the connection wizard against the local MariaDB, PostgreSQL and a SQLite file.</summary>
Public Class WizardTests

    ''' <summary>Clicks the "..." cell of the new row as the grid raises it for a mouse click.</summary>
    Private Shared Sub ClickChange(ui As Ui)
        Dim g = ui.Grid()
        Dim e As New DataGridViewCellEventArgs(ui.Form.ColumnChange.Index, g.NewRowIndex) ' the cell under the mouse, taken before it is entered
        ' The cell is entered first, as a mouse click would do.
        g.CurrentCell = g(e.ColumnIndex, e.RowIndex)
        ' OnCellClick is protected, so it is invoked by reflection with the event arguments built
        ' before the cell was entered.
        GetType(DataGridView).GetMethod("OnCellClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(g, {e})
        Ui.Pump()
    End Sub

    ''' <summary>
    ''' Runs once for each provider, against the local servers and a SQLite file.
    ''' </summary>
    <Theory, InlineData("MySql.Data.MySqlClient"), InlineData("Npgsql"), InlineData("System.Data.SQLite")>
    Public Sub Wizard_TestsTheConnection_TheRowHoldsTheNewConnectionString(providerName As String)
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "connmgr-tests", "wizard.sqlite")
        ' Collects the message boxes that the Test Connection button raises.
        Dim tested As New List(Of String)
        Using ui As New Ui(Ui.ConfigFile("wizard.config", "<add name=""Main"" connectionString=""Host=a"" providerName=""Npgsql"" /><add name=""Other"" connectionString=""Host=b"" providerName=""Npgsql"" />", ""))
            ' Runs on the Ui timer once the wizard opens; whatever it throws goes into ui.Errors,
            ' and the wizard is then closed.
            ui.Dialogs.Enqueue(
                Sub(f)
                    Dim w = DirectCast(f, FormConnect)
                    Dim pp = DirectCast(w.SelectedPage, Galtario.ConnectionWizard.PageProvider)
                    ' The provider's position in the page's list is used as its row index in
                    ' TableProviders.
                    Dim i = pp.ProviderList.ToList().FindIndex(Function(p) p.Provider.ProviderName = providerName)
                    Assert.True(i >= 0, providerName & " is not listed")
                    pp.TableProviders.ClearSelection()
                    pp.TableProviders.Rows(i).Selected = True
                    Ui.Pump()
                    w.ButtonNext.PerformClick()
                    Ui.Pump()
                    Dim pc = DirectCast(w.SelectedPage, PageConnectDB)
                    If providerName = "System.Data.SQLite" Then
                        Ui.Type(pc.TextBoxFileName, file)
                    Else
                        ' The server providers are tested first with a wrong password, then with
                        ' the right one.
                        Ui.Type(pc.ComboBoxServer, "127.0.0.1")
                        Ui.Type(pc.TextBoxUserName, "test")
                        Ui.Type(pc.TextBoxPassword, "wrong")
                        pc.ButtonTestConnection.PerformClick()
                        Ui.Pump()
                        tested.AddRange(ui.Messages) : ui.Messages.Clear()
                        Ui.Type(pc.TextBoxPassword, "test")
                    End If
                    pc.ButtonTestConnection.PerformClick()
                    Ui.Pump()
                    tested.AddRange(ui.Messages) : ui.Messages.Clear()
                    ' The database list is opened and testdb is picked, as a user would do it.
                    If providerName <> "System.Data.SQLite" Then Ui.Pick(pc.ComboBoxDatabase, "testdb")
                    w.ButtonFinish.PerformClick()
                End Sub)
            ClickChange(ui)
            ' Assertion failures inside the dialog action surface only here, through Errors.
            If ui.Errors.Count > 0 Then Throw New AggregateException(ui.Errors)
            ' An empty Dialogs queue shows that the wizard opened and took the action.
            Assert.Empty(ui.Dialogs)
            Dim row = ui.Rows().Last()
            ' The wizard fills the new row: ticked, named New, with the chosen provider.
            Assert.StartsWith("True|New|" & providerName & "|", row)
            Assert.Contains(If(providerName = "System.Data.SQLite", file, "testdb"), row)
            If providerName <> "System.Data.SQLite" Then Assert.Contains("Password=test", row)
        End Using
        Assert.Equal("Test connection succeeded.", tested.Last())
        ' The server providers raise two messages, and the failure message differs from the
        ' success message.
        If providerName <> "System.Data.SQLite" Then Assert.Equal(2, tested.Count) : Assert.NotEqual(tested(1), tested(0)) ' the wrong password fails
    End Sub

End Class
