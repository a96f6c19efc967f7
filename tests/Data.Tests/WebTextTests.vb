Imports System.Net
Imports Galtario.Data

Public Class WebTextTests

    ''' <summary>Serves one answer on 127.0.0.1 (a free port) for the length of a test.</summary>
    Friend NotInheritable Class LocalServer : Implements IDisposable
        ''' <summary>
        ''' Closing this listener makes the waiting GetContext throw, which ends the serving task.
        ''' </summary>
        Private ReadOnly Listener As New HttpListener
        Friend ReadOnly Url As String
        Friend Sub New(respond As Func(Of HttpListenerRequest, String), Optional contentType As Func(Of HttpListenerRequest, String) = Nothing)
            ' Port 0 lets the system pick a free port. It is released so that HttpListener can
            ' claim the same number.
            Dim l = New Sockets.TcpListener(IPAddress.Loopback, 0)
            l.Start()
            Dim port = CType(l.LocalEndpoint, IPEndPoint).Port
            l.Stop()
            Url = "http://127.0.0.1:" & port & "/"
            Listener.Prefixes.Add(Url)
            Listener.Start()
            ' Serves requests on a background task until the listener stops. An exception from
            ' GetContext, as after Dispose, ends the loop.
            Threading.Tasks.Task.Run(
                Sub()
                    While Listener.IsListening
                        Dim ctx As HttpListenerContext
                        Try
                            ctx = Listener.GetContext()
                        Catch
                            Return
                        End Try
                        ' The body comes from the test's callback and is UTF-8 encoded.
                        ' ContentLength64 is set before writing, so the client knows where the
                        ' body ends.
                        Dim bytes = Text.Encoding.UTF8.GetBytes(respond(ctx.Request))
                        ' Content type defaults to "application/json" unless the caller supplies a
                        ' function.
                        ctx.Response.ContentType = If(contentType Is Nothing, "application/json", contentType(ctx.Request))
                        ctx.Response.Headers("OData-Version") = "4.0"
                        ctx.Response.ContentLength64 = bytes.Length
                        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
                        ctx.Response.Close()
                    End While
                End Sub)
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Listener.Close()
        End Sub
    End Class

    Private Shared Function Cells(data As Object(,)) As IEnumerable(Of String)
        ' Flattens every cell to an invariant-culture string. The checks then hold whatever the
        ' array's orientation or the machine's culture. Empty cells become "".
        Return data.Cast(Of Object).Select(Function(v) Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))
    End Function

    <Fact>
    Public Sub TextLoaderReadsLocalCsvFile()
        Dim dir = IO.Path.Combine(IO.Path.GetTempPath(), "galtario-text")
        IO.Directory.CreateDirectory(dir)
        Dim file = IO.Path.Combine(dir, "items.csv")
        IO.File.WriteAllText(file, "id,name" & vbCrLf & "1,apple" & vbCrLf & "2,pear" & vbCrLf)
        ' The connection string names the CSV file as its data source.
        Dim c = Connect("Galtario.Data.Text", "Galtario.Data.Text;Data Source=" & file)
        ' Set to the file's folder; the loads below name the file only relatively.
        c.CurrentDirectory = dir
        Dim l = Loader(c)
        Assert.IsType(Of TextLoader)(l)
        Assert.Equal(DbExecuteStatus.Ok, l.TestConnection(True, 5))
        Dim data As Object(,) = New Object(,) {}
        Assert.True(l.LoadDataToArray("items.csv", New DbObjectType With {.TypeName = "TEXT"}, data), DbLastExecuteStatus.LastMessage)
        ' Passes when each expected value appears among the cells. Other cells, such as row
        ' numbers, may also be present.
        Assert.Subset(New HashSet(Of String)(Cells(data)), New HashSet(Of String) From {"id", "name", "apple", "pear"})

        Assert.False(l.LoadDataToArray("missing.csv", New DbObjectType With {.TypeName = "TEXT"}, data))
        ' A missing file is reported through the shared last-status value.
        Assert.Equal(DbExecuteStatus.DatabaseNotFound, DbLastExecuteStatus.LastStatus)
    End Sub

    <Fact>
    Public Sub HttpLoaderLoadsJsonFromLocalServer()
        ' Written by the server's task when a request arrives, then read after the load returns.
        Dim accept As String = Nothing
        Using server As New LocalServer(Function(r)
                                            accept = r.Headers("Accept")
                                            ' Any path other than /items gets an empty JSON
                                            ' object.
                                            If r.Url.AbsolutePath <> "/items" Then Return "{}"
                                            Return "[{""id"":1,""name"":""apple""},{""id"":2,""name"":""pear""}]"
                                        End Function)
            Dim c = Connect("Galtario.Data.Web", "Galtario.Data.Web;Data Source=" & server.Url)
            Dim l = Loader(c)
            Assert.IsType(Of HttpLoader)(l)
            Dim data As Object(,) = New Object(,) {}
            Assert.True(l.LoadDataToArray(server.Url & "items", New DbObjectType With {.TypeName = "HTTP"}, data), DbLastExecuteStatus.LastMessage)
            Assert.Subset(New HashSet(Of String)(Cells(data)), New HashSet(Of String) From {"id", "name", "apple", "pear"})
            ' The loader must ask for JSON in its Accept header.
            Assert.Contains("application/json", accept)
            Dim dt As New DataTable
            Assert.True(l.LoadDataToDataTable(server.Url & "items", dt), DbLastExecuteStatus.LastMessage)
            Assert.Equal({"apple", "pear"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("name"))))
        End Using
    End Sub

End Class
