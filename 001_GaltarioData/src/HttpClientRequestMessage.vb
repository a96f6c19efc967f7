Imports System.IO
Imports System.Net

Namespace Galtario.Data
''' <summary>
''' An OData request sent over HttpWebRequest with the service's sign-in (WebAuthClient). A refused or
''' cancelled sign-in throws WebException "Access denied" (UnknownError), as ODataLoader expects.
''' </summary>
Friend Class HttpClientRequestMessage
    Implements Microsoft.OData.IODataRequestMessage

    ''' <summary>
    ''' Header names compare without regard to case, so Content-Type and content-type share one
    ''' entry.
    ''' </summary>
    Private ReadOnly RequestHeaders As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Holds the body that the OData writer writes through GetStream; it is copied into the HTTP
    ''' request when the request is sent.
    ''' </summary>
    Private ReadOnly RequestStream As New MemoryStream()

    Public Sub New(url As String)
        Me.Url = New Uri(url)
        Me.Method = "GET"
    End Sub

    Public Property Url As Uri Implements Microsoft.OData.IODataRequestMessage.Url
    Public Property Method As String Implements Microsoft.OData.IODataRequestMessage.Method

    Public Sub SetHeader(headerName As String, headerValue As String) Implements Microsoft.OData.IODataRequestMessage.SetHeader
        RequestHeaders(headerName) = headerValue
    End Sub

    Public Function GetHeader(headerName As String) As String Implements Microsoft.OData.IODataRequestMessage.GetHeader
        Dim value As String = Nothing
        RequestHeaders.TryGetValue(headerName, value)
        Return value
    End Function

    Public ReadOnly Property Headers As IEnumerable(Of KeyValuePair(Of String, String)) Implements Microsoft.OData.IODataRequestMessage.Headers
        Get
            Return RequestHeaders
        End Get
    End Property

    Public Function GetStream() As Stream Implements Microsoft.OData.IODataRequestMessage.GetStream
        Return RequestStream
    End Function

    ''' <summary>Sends the request (headers and the body written to GetStream) and wraps the answer.</summary>
    Public Function GetResponse() As HttpClientResponseMessage
        Dim url = Me.Url.AbsoluteUri
        ' URL authorization runs before the request is created, so a refusal stops before any
        ' connection is made. Both sign-in steps throw the same WebException.
        If Not WebAuthClient.SetUrlAuth(url) Then Throw New WebException("Access denied", WebExceptionStatus.UnknownError)
        Dim request = CType(WebRequest.Create(url), HttpWebRequest)
        request.Method = Method
        For Each h In RequestHeaders
            ' HttpWebRequest requires restricted headers to be set through its properties.
            ' Content-Length is skipped here because it is set from the body length below.
            Select Case h.Key.ToLowerInvariant()
                Case "accept" : request.Accept = h.Value
                Case "content-type" : request.ContentType = h.Value
                Case "user-agent" : request.UserAgent = h.Value
                Case "content-length"
                Case Else : request.Headers(h.Key) = h.Value
            End Select
        Next
        If Not WebAuthClient.SetRequestAuth(request) Then Throw New WebException("Access denied", WebExceptionStatus.UnknownError)
        ' Only a non-empty body is sent. WriteTo copies the whole buffer, whatever the stream
        ' position.
        If RequestStream.Length > 0 Then
            request.ContentLength = RequestStream.Length
            Using s = request.GetRequestStream()
                RequestStream.WriteTo(s)
            End Using
        End If
        ' HttpWebRequest.GetResponse raises error HTTP statuses as a WebException, so only
        ' successful answers are wrapped here.
        Return New HttpClientResponseMessage(CType(request.GetResponse(), HttpWebResponse))
    End Function

End Class
End Namespace
