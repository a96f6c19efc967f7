Imports Galtario.Data

Public Class ConnectionTests

    <Theory, MemberData(NameOf(Databases), MemberType:=GetType(Common))>
    Public Sub ConnectionStringFindsProviderAndConnects(providerName As String, connectionString As String)
        Dim c = Connect(providerName, connectionString)
        Assert.Equal(providerName, c.DatabaseProvider.ProviderName)
        Assert.NotNull(System.Data.Common.DbProviderFactories.GetFactory(c.DatabaseProvider.ProviderName))
        Dim st = Loader(c).TestConnection(True, 5)
        Assert.True(st = DbExecuteStatus.Ok, st.ToString() & ": " & DbLastExecuteStatus.LastMessage & " / " & c.DatabaseConnectionString)
    End Sub

    <Theory>
    <InlineData("MySql.Data.MySqlClient", MySqlCs)>
    <InlineData("Npgsql", PgCs)>
    Public Sub WrongPasswordGivesLoginNotFound(providerName As String, connectionString As String)
        Dim c = Connect(providerName, connectionString.Replace("Password=test", "Password=wrong"))
        Assert.Equal(DbExecuteStatus.LoginNotFound, Loader(c).TestConnection(True, 5))
    End Sub

End Class
