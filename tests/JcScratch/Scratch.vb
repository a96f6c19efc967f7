Option Strict Off
Imports System.Reflection
Imports System.Collections
Imports System.Windows.Forms
Imports Galtario.ConnectionWizard
Imports Galtario.Data
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Scratch
    Friend Shared Function Fld(Of T)(o As Object, name As String) As T
        Dim fl = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
        Dim p = o.GetType().GetProperty(name, fl)
        If p IsNot Nothing Then Return DirectCast(p.GetValue(o), T)
        Return DirectCast(o.GetType().GetField(name, fl).GetValue(o), T)
    End Function
    Friend Shared Sub Btn(f As FormConnect, name As String)
        Dim b = Fld(Of Button)(f, name)
        If Not b.Enabled Then Throw New Exception(name & " disabled on " & f.SelectedPage.Name)
        b.PerformClick() : Sess.Pump()
    End Sub
    Friend Shared Sub NextP(f As FormConnect)
        Btn(f, "ButtonNext")
    End Sub
    Friend Shared Sub Typ(f As FormConnect, c As Control, text As String)
        c.Focus() : c.Text = text
        If TypeOf c Is ComboBox Then Raise(c, "OnTextUpdate")
        f.ValidateChildren() : Sess.Pump()
    End Sub
    Private Shared Sub Raise(control As Control, handler As String)
        control.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {EventArgs.Empty})
    End Sub
    Friend Shared Sub Pick(f As FormConnect, combo As ComboBox, item As String)
        combo.Focus()
        Raise(combo, "OnDropDown")
        combo.SelectedIndex = combo.FindStringExact(item)
        If combo.SelectedIndex < 0 Then Throw New Exception(item & " not in " & combo.Name)
        Raise(combo, "OnSelectionChangeCommitted")
        Raise(combo, "OnDropDownClosed")
        f.ValidateChildren() : Sess.Pump()
    End Sub
    Friend Shared Sub Connect(f As FormConnect, server As String)
        Dim pp = DirectCast(f.SelectedPage, PageProvider)
        Dim pn = If(server = "MySql", "MySql.Data.MySqlClient", "Npgsql")
        Dim i = Fld(Of IList)(pp, "ProviderList").Cast(Of Object)().ToList().FindIndex(Function(p) CStr(Fld(Of Object)(p, "Provider").ProviderName) = pn)
        Dim g = Fld(Of DataGridView)(pp, "TableProviders")
        g.ClearSelection()
        g.Rows(i).Selected = True
        NextP(f)
        Dim pc = DirectCast(f.SelectedPage, PageConnectDB)
        Typ(f, Fld(Of Control)(pc, "ComboBoxServer"), "127.0.0.1")
        Typ(f, Fld(Of Control)(pc, "TextBoxUserName"), "test")
        Typ(f, Fld(Of Control)(pc, "TextBoxPassword"), "test")
        Pick(f, Fld(Of ComboBox)(pc, "ComboBoxDatabase"), "testdb")
    End Sub

    Friend Shared Sub TypeTable(s As Sess)
        Dim ws = DirectCast(s.App.ActiveSheet, Excel.Worksheet)
        Dim vals = {{"id", "name", "price"}, {"1", "apple", "2.5"}, {"2", "pear", "3.25"}}
        For r = 0 To 2
            For c = 0 To 2
                DirectCast(ws.Cells(r + 2, c + 2), Excel.Range).Value = vals(r, c)
            Next
        Next
        ws.ListObjects.Add(Excel.XlListObjectSourceType.xlSrcRange, ws.Range("B2:D4"), , Excel.XlYesNoGuess.xlYes)
        ws.Range("C3").Select()
    End Sub

    <Theory, InlineData("MySql")>
    Public Sub Publish(server As String)
        Wiz.Query(server, "DROP TABLE IF EXISTS jc_items")
        Using s As New Sess()
            TypeTable(s)
            For Each id In {"ButtonConnectToDB", "ButtonPublishToDB", "ButtonMergeToDB", "MenuWizards", "ButtonManageFramework", "ButtonChangeConnection"}
                Console.WriteLine(id & " enabled " & s.Enabled(id))
            Next
            s.OnDialog(Of FormConnect)(Sub(f)
                Console.WriteLine("page " & f.SelectedPage.Name)
                NextP(f)
                Connect(f, server)
                NextP(f)
                Console.WriteLine("page " & f.SelectedPage.Name)
                NextP(f)
                Dim pn = DirectCast(f.SelectedPage, PageNames)
                Pick(f, Fld(Of ComboBox)(pn, "ComboBoxTableSchema"), If(server = "MySql", "testdb", "public"))
                Typ(f, Fld(Of Control)(pn, "ComboBoxTableName"), "jc_items")
                NextP(f)
                Dim ps = DirectCast(f.SelectedPage, PageSql)
                Console.WriteLine(f.ConnectionData.SQL)
                Fld(Of Button)(ps, "ButtonExecuteSQL").PerformClick() : Sess.Pump()
                Btn(f, "ButtonFinish")
            End Sub)
            s.Click("ButtonPublishToDB")
            Console.WriteLine(String.Join(vbLf, s.Messages))
            Dim ws = DirectCast(s.App.ActiveSheet, Excel.Worksheet)
            Console.WriteLine("sheet " & ws.Name & " tables " & ws.ListObjects.Count)
            Dim lo = ws.ListObjects(1)
            Console.WriteLine(lo.Range.Address & " " & String.Join(",", DirectCast(lo.HeaderRowRange.Value2, Object(,)).Cast(Of Object)) & " active " & s.App.ActiveCell.Address)
            Console.WriteLine("save enabled " & s.Enabled("ButtonDbSave"))
            ws.Range("C4").Select() : Sess.Pump()
            Console.WriteLine("save enabled " & s.Enabled("ButtonDbSave"))
            ws.Range("C4").Value = "plum" : Sess.Pump()
            Console.WriteLine("save enabled " & s.Enabled("ButtonDbSave"))
        End Using
        Console.WriteLine(Wiz.Query(server, "SELECT count(*) FROM jc_items").Rows(0)(0))
    End Sub
End Class

Friend Module Wiz
    Friend Function Query(server As String, sql As String) As DataTable
        Dim factory = System.Data.Common.DbProviderFactories.GetFactory(If(server = "MySql", "MySql.Data.MySqlClient", "Npgsql"))
        Using cn = factory.CreateConnection()
            cn.ConnectionString = If(server = "MySql", "Server=127.0.0.1;Port=3306;Database=testdb;User ID=test;Password=test", "Host=127.0.0.1;Port=5432;Database=testdb;Username=test;Password=test")
            cn.Open()
            Dim table As New DataTable()
            For Each statement In sql.Split(";"c).Where(Function(x) x.Trim().Length > 0)
                Using cmd = cn.CreateCommand()
                    cmd.CommandText = statement
                    table = New DataTable()
                    table.Load(cmd.ExecuteReader())
                End Using
            Next
            Return table
        End Using
    End Function
End Module
