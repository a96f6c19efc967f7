Imports System.IO
Imports System.Net
Imports System.Text

Namespace Core
    ''' <summary>
    ''' Holds only shared members; the private constructor prevents creating instances.
    ''' </summary>
    Public NotInheritable Class NetHelper

        Private Sub New()
        End Sub

        ''' <summary>The User-Agent header of every request; none when Nothing.</summary>
        Public Shared Property UserAgent As String

        ''' <summary>
        ''' Posts postData (form-encoded) to uri, or gets uri when postData is Nothing, and gives the response body.
        ''' Returns the HTTP status, or 0 when no server answered.
        ''' </summary>
        Public Shared Function Download(uri As Uri, postData As String, ByRef response As String) As HttpStatusCode
            Try
                Dim request As HttpWebRequest = CType(WebRequest.Create(uri), HttpWebRequest)
                If UserAgent IsNot Nothing Then request.UserAgent = UserAgent
                ' With postData present, the request becomes a form POST whose body is the UTF-8
                ' bytes of postData, written as given without further encoding.
                If postData IsNot Nothing Then
                    Dim bytes As Byte() = Encoding.UTF8.GetBytes(postData)
                    request.Method = "POST"
                    request.ContentType = "application/x-www-form-urlencoded"
                    Using stream As Stream = request.GetRequestStream()
                        stream.Write(bytes, 0, bytes.Length)
                    End Using
                End If
                ' GetResponse throws a WebException for error statuses such as 404 or 500.
                Using r As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
                    Return ReadResponse(r, response)
                End Using
            Catch ex As WebException
                ' An error status still carries a response, so its status and body are returned
                ' like a success. Without one (name resolution failure, timeout), the result is 0
                ' and response is left unchanged.
                Dim r As HttpWebResponse = TryCast(ex.Response, HttpWebResponse)
                If r Is Nothing Then Return 0
                Using r
                    Return ReadResponse(r, response)
                End Using
            End Try
        End Function

        Private Shared Function ReadResponse(r As HttpWebResponse, ByRef response As String) As HttpStatusCode
            ' StreamReader decodes as UTF-8 unless a byte order mark says otherwise; the
            ' response's charset header is not consulted.
            Using reader As New StreamReader(r.GetResponseStream())
                response = reader.ReadToEnd()
            End Using
            Return r.StatusCode
        End Function

    End Class
End Namespace
