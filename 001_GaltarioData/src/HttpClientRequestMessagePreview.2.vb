Imports Microsoft.Data.OData

Namespace Galtario.Data
''' <summary>
''' Request message that keeps the written payload in memory instead of sending it, so the batch
''' text can be shown as a preview; it implements IODataRequestMessage so an ODataMessageWriter can
''' write into it.
''' </summary>
Friend Class HttpClientRequestMessagePreview
    Implements IODataRequestMessage, IDisposable

#Region "Public Methods"
    ''' <summary>
    ''' Creates new instance of a disposable HttpClinetRequestMessage 
    ''' with the specified URL.
    ''' </summary>
    ''' <param name="uri">The resource URL and parameters, if any.</param>
    Public Sub New(uri As String)
        RequestUri = New Uri(uri)
        ' Header names are compared case-insensitively, so "Content-Type" and "content-type" are
        ' one entry.
        RequestHeaders = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        ' GetStream always hands out this same stream, so everything written to the message
        ' accumulates here.
        RequestStream = New System.IO.MemoryStream()
    End Sub

    ''' <summary>
    ''' Contains the Uri to request data from.
    ''' </summary>
    ''' <value>The resource Uri.</value>
    Friend Property Url As Uri Implements IODataRequestMessage.Url
        Get
            Return RequestUri
        End Get
        Set(value As Uri)
            ' The Uri is fixed at construction; setting it always throws.
            Throw New ArgumentException("Request Uri cannot be changed")
        End Set
    End Property

    ''' <summary>
    ''' Property that returns or sets the HTTP method.
    ''' </summary>
    ''' <value>HTTP method GET, PUT, POST or DELETE </value>
    Friend Property Method As String Implements IODataRequestMessage.Method
        Get
            Return RequestMethod
        End Get
        Set(value As String)
            Me.RequestMethod = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the header value with the specified
    ''' name. If a header with the given name is already present in the message, 
    ''' the header value is replaced with the new value
    ''' </summary>
    ''' <param name="headerName">Name of the request header.</param>
    ''' <param name="headerValue">Value of the request header.</param>
    Friend Sub SetHeader(headerName As String, headerValue As String) Implements IODataRequestMessage.SetHeader
        ' Indexer assignment adds or replaces, so a header name never appears twice.
        RequestHeaders(headerName) = headerValue
    End Sub

    ''' <summary>
    ''' Retunrs the value for the specified header name in the request message.
    ''' </summary>
    ''' <param name="headerName">The name of the header whose value should be returned.</param>
    ''' <returns>The value for the specified header or Nothing if no 
    ''' header with this name is present in the message.</returns>
    Friend Function GetHeader(headerName As String) As String Implements IODataRequestMessage.GetHeader
        Dim ret As String = Nothing

        ' When the header is missing, TryGetValue leaves ret as Nothing.
        RequestHeaders.TryGetValue(headerName, ret)
        Return ret
    End Function

    ''' <summary>
    ''' Read-only property containing the collection of request headers as name/value pairs.
    ''' </summary>
    ''' <value>httpRequestMessage.Headers</value>
    Friend ReadOnly Property Headers As IEnumerable(Of KeyValuePair(Of String, String)) Implements IODataRequestMessage.Headers
        Get
            ' Returns the dictionary itself, so headers set later are visible through this
            ' enumeration.
            Return RequestHeaders
        End Get
    End Property

    ''' <summary>
    ''' Gets a stream that will be used to write the request payload (body).
    ''' </summary>
    ''' <returns>Request body stream.</returns>
    Friend Function GetStream() As System.IO.Stream Implements IODataRequestMessage.GetStream
        Return RequestStream
    End Function

    ''' <summary>
    ''' Gets the request data from the message as string.
    ''' </summary>
    Friend Function GetQuery() As String
        Dim encoding As New System.Text.UTF8Encoding()
        ' The buffer covers the whole stream; an empty stream gives a zero-length array and an
        ' empty string.
        Dim Buffer() As Byte = New Byte(CInt(RequestStream.Length) - 1) {}

        ' The writer leaves the position at the end; without rewinding, Read would copy no bytes.
        RequestStream.Seek(0, IO.SeekOrigin.Begin)
        RequestStream.Read(Buffer, 0, RequestStream.Length)

        ' The stream is closed here, so GetQuery works only once; a second call fails when it
        ' reads Length.
        RequestStream.Close()
        ' UTF-8 decoding keeps non-ASCII characters written by the writer.
        Return encoding.GetString(Buffer)
    End Function

    ''' <summary>
    ''' Close the stream and release the instance of this class
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If RequestStream IsNot Nothing Then
                    RequestStream.Close()
                End If
            End If
            RequestStream = Nothing
        End If
        ' Marking disposed on every path makes repeated Dispose calls do nothing.
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' Used to clean up any resources held.
    ''' </summary>
    ''' <filterpriority>2</filterpriority>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Private Members"
    Private RequestUri As System.Uri
    Private RequestMethod As String
    Private RequestHeaders As Dictionary(Of String, String)
    Private RequestStream As System.IO.MemoryStream
    Private disposedValue As Boolean
#End Region

End Class
End Namespace
