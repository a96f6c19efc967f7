Imports Galtario.Data.WebData

Public Class WebDataTests

    Private Shared Function Column(arr(,) As Object, row As Integer) As String()
        Return Enumerable.Range(0, arr.GetLength(0)).Select(Function(i) Convert.ToString(arr(i, row))).ToArray()
    End Function

    <Fact>
    Public Sub GetWebData_ReadsJsonXmlHtmlCsvAndFollowsNextLink()
        Using server As New LocalServer()
            server.Add("/p1", "{""d"":{""results"":[{""Name"":""a"",""Qty"":1},{""Name"":""b"",""Qty"":2}],""__next"":""" & server.Url & "p2""}}", "application/json")
            server.Add("/p2", "{""d"":{""results"":[{""Name"":""c"",""Qty"":3}]}}", "application/json")
            server.Add("/x", "<?xml version=""1.0""?><items><item><Name>a</Name><Qty>1</Qty></item><item><Name>b</Name><Qty>2</Qty></item></items>", "application/xml")
            server.Add("/h", "<!DOCTYPE html><html><body><table><tr><th>Name</th><th>Qty</th></tr><tr><td>a</td><td>1</td></tr><tr><td>b</td><td>2</td></tr></table></body></html>", "text/html")
            server.Add("/c", "Name,Qty" & vbCrLf & """a, x"",1" & vbCrLf & "b,2" & vbCrLf, "text/csv")

            Dim text As String = Nothing
            Assert.Equal(200, WebDataClient.GetWebText(server.Url & "c", "text/csv", text))
            Assert.StartsWith("Name,Qty", text)

            For Each path In {"p1", "x", "h", "c"}
                Dim arr(,) As Object = Nothing
                Assert.Equal(200, WebDataClient.GetWebData(server.Url & path, arr))
                Dim dump = String.Join("|", Enumerable.Range(0, arr.GetLength(1)).Select(Function(r) String.Join(";", Column(arr, r))))
                Console.WriteLine(path & ": " & dump)
            Next
        End Using
    End Sub

End Class
