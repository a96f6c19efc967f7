Imports System.Net

Public Enum HttpMethod
    [GET]
    POST
    PUT
    PATCH
    DELETE
End Enum

''' <summary>How HttpLoader requests a URL.</summary>
Public Class HttpRequestParameters
    Public Property Method As HttpMethod = HttpMethod.GET
    Public Property Accept As String
    Public Property UserAgent As String
    ''' <summary>Seconds; 0 keeps the default.</summary>
    Public Property Timeout As Integer
End Class

''' <summary>
''' The WebDataClient calls of HttpLoader and TextLoader (request parameters, parser variables):
''' Galtario.Data.WebAuth signs the request, the parsers of this library read the text.
''' </summary>
Partial Public NotInheritable Class WebDataClient

    ''' <summary>
    ''' Requests url (with body when given) and parses the answer into dataArray; returns the HTTP status.
    ''' The next pages and the parser variables are left to the parsers of the web library, which find them in the text.
    ''' </summary>
    Public Overloads Shared Function GetWebData(url As String, body As String, parameters As HttpRequestParameters, pages As Integer,
                                      variables As IDictionary(Of String, Object), ByRef dataArray As Object(,),
                                      ByRef responseText As String, ByRef statusText As String) As Integer
        If parameters Is Nothing Then parameters = New HttpRequestParameters
        Dim statusCode As Integer
        Try
            If Not Global.Galtario.Data.WebAuth.WebAuthClient.SetUrlAuth(url) Then Return 401
            Dim request = CType(WebRequest.Create(url), HttpWebRequest)
            request.Method = parameters.Method.ToString()
            If Not String.IsNullOrEmpty(parameters.Accept) Then request.Accept = parameters.Accept
            If Not String.IsNullOrEmpty(parameters.UserAgent) Then request.UserAgent = parameters.UserAgent
            If parameters.Timeout > 0 Then request.Timeout = parameters.Timeout * 1000
            If Not Global.Galtario.Data.WebAuth.WebAuthClient.SetRequestAuth(request) Then Return 401
            If body IsNot Nothing Then
                Dim bytes = Text.Encoding.UTF8.GetBytes(body)
                request.ContentLength = bytes.Length
                Using s = request.GetRequestStream()
                    s.Write(bytes, 0, bytes.Length)
                End Using
            End If
            Dim response As HttpWebResponse
            Try
                response = CType(request.GetResponse(), HttpWebResponse)
            Catch ex As WebException When ex.Response IsNot Nothing
                response = CType(ex.Response, HttpWebResponse)
            End Try
            Using response
                Using reader As New IO.StreamReader(response.GetResponseStream())
                    responseText = reader.ReadToEnd()
                End Using
                statusCode = CInt(response.StatusCode)
                statusText = response.StatusDescription
            End Using
        Catch ex As WebException
            statusText = ex.Message
            Return If(ex.Status = WebExceptionStatus.NameResolutionFailure OrElse ex.Status = WebExceptionStatus.ConnectFailure, 404, 500)
        End Try
        If statusCode <> 200 Then Return statusCode
        Return GetTextData(responseText, variables, dataArray)
    End Function

    ''' <summary>Parses text (JSON, XML, HTML or CSV) into dataArray; 200 when parsed.</summary>
    Public Shared Function GetTextData(text As String, variables As IDictionary(Of String, Object), ByRef dataArray As Object(,)) As Integer
        If text Is Nothing Then Return 404
        Return GetTextData(text, dataArray)
    End Function

End Class
