' Fetches tabular data from a URL by HTTP GET and turns it into an object array, following page
' links. GetWebData drives the loop: it carries the service's authentication data from page to
' page and calls GetWebText for each page's body. A parser chosen from the first page's content
' then fills the array and reports the next URL. Only a 200 status lets the loop go on.
Imports System.Net
Imports System.IO

Public NotInheritable Class WebDataLoad

    Private Sub New()
    End Sub

    Friend Shared Function GetParser(ByVal text As String) As IParser
        ' Formats are tested in this order, so text that passes several tests goes to the earliest
        ' parser; Nothing means no format was recognized.
        If ParserJson.IsJSON(text) Then
            Return New ParserJson()
        ElseIf ParserXml.IsXML(text) Then
            Return New ParserXml()
        ElseIf ParserHtml.IsHtml(text) Then
            Return New ParserHtml()
        ElseIf ParserCsv.IsCSV(text, Nothing) Then
            Return New ParserCsv(Nothing)
        Else
            Return Nothing
        End If
    End Function

    Friend Shared Function GetWebText(ByVal url As String, ByVal accept As String, ByRef responseText As String) As Integer

        responseText = Nothing

        'test for service like sharepoint
        Dim statusCode As Integer
        Dim response As HttpWebResponse = Nothing

        ' Either authentication step failing is reported as 401 without a request being sent.
        If Not WebAuth.WebAuthClient.SetUrlAuth(url) Then Return HttpStatusCode.Unauthorized
        'get ready for a web request
        Dim request As HttpWebRequest = CType(HttpWebRequest.Create(url), HttpWebRequest)
        request.Method = "GET"
        request.Accept = accept
        request.AllowAutoRedirect = True
        If Not WebAuth.WebAuthClient.SetRequestAuth(request) Then Return HttpStatusCode.Unauthorized

        Try
            'get respone
            Try
                response = CType(request.GetResponse(), HttpWebResponse)
            Catch ex As WebException
                If ex.Status = WebExceptionStatus.ProtocolError Then
                    ' An HTTP error status still has a response, whose body and status code are
                    ' returned; other failures return the WebExceptionStatus value as an integer,
                    ' with responseText left Nothing.
                    response = CType(ex.Response, HttpWebResponse)
                Else
                    statusCode = ex.Status
                    Return statusCode
                End If
            End Try

            Using reader As New StreamReader(response.GetResponseStream)
                responseText = reader.ReadToEnd
            End Using
            statusCode = response.StatusCode
        Finally
            If response IsNot Nothing Then
                response.Close()
            End If
            response = Nothing
        End Try
        Return statusCode
    End Function

    Friend Shared Function GetWebData(ByVal url As String, ByRef arr As Object(,)) As Integer
        ' Returned unchanged when url is empty, since the loop then never runs.
        Dim status As Integer = 400
        Dim responseText As String = Nothing
        Dim accept As String = "application/json;odata=verbose,application/atom+xml,application/xml"
        Dim nextUrl As String = url
        'get auth data
        Dim serviceUrl As String = WebAuth.WebAuthClient.GetServiceUrl(nextUrl)
        Dim serviceAuthData As String = WebAuth.WebAuthClient.GetServiceAuthData(serviceUrl)
        Dim listUrl As New HashSet(Of String)
        Dim parser As IParser = Nothing

        ' listUrl ends the loop when a page points back to an address already read.
        Do While Not String.IsNullOrEmpty(nextUrl) AndAlso Not listUrl.Contains(nextUrl)
            listUrl.Add(nextUrl)
            'get auth data
            WebAuth.WebAuthClient.SetServiceAuthData(nextUrl, serviceAuthData, True)
            'get data Text
            status = GetWebText(nextUrl, accept, responseText)
            'can we go on
            If status <> 200 Then Return status

            'update auth data
            serviceAuthData = WebAuth.WebAuthClient.GetServiceAuthData(nextUrl)

            'convert Xml
            If parser Is Nothing Then
                parser = GetParser(responseText)
            End If
            ' Only the first page can leave parser Nothing, so unrecognized content returns 200
            ' with arr untouched.
            If parser Is Nothing Then Return status
            parser.ParseText(responseText, arr, nextUrl)
        Loop

        ' JSON output is left as the parser built it.
        If TypeOf parser Is ParserHtml OrElse TypeOf parser Is ParserCsv OrElse TypeOf parser Is ParserXml Then
            'set elements into string
            WebDataConverter.CleanArray(arr)
        End If

        Return status
    End Function

End Class
