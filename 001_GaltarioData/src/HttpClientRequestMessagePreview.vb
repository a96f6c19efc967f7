Imports System.Collections.Generic
Imports System.IO
Imports System.Text

Namespace Galtario.Data

Partial Friend Class HttpClientRequestMessagePreview
    Implements Microsoft.OData.IODataRequestMessage,
               IDisposable

    ''' <summary>
    ''' Implements the request message of both OData libraries so either writer can serialize into
    ''' it, and the payload stays in memory for GetQuery. New Uri throws when the string is not a
    ''' valid absolute URI.
    ''' </summary>
    Public Sub New(uri As String)
        Me.RequestUri = New Uri(uri)
        ' Keys are case-insensitive, as HTTP header names are, so setting "content-type" replaces
        ' "Content-Type".
        Me.RequestHeaders = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Me.RequestStream = New MemoryStream()
    End Sub

    ''' <summary>
    '''   The request URI.
    ''' </summary>
    Friend Property Url As Uri Implements Microsoft.OData.IODataRequestMessage.Url
        Get
            Return Me.RequestUri
        End Get
        Set(value As Uri)
            ' The URI is fixed at construction, and any assignment throws.
            Throw New ArgumentException("Request Uri cannot be changed")
        End Set
    End Property

    ''' <summary>
    '''   The request method, for example GET, POST, PUT.
    ''' </summary>
    Friend Property Method As String Implements Microsoft.OData.IODataRequestMessage.Method
        Get
            Return Me.RequestMethod
        End Get
        Set(value As String)
            Me.RequestMethod = value
        End Set
    End Property

    ''' <summary>
    '''   Sets a request header with the specified name to the specified value
    ''' </summary>
    ''' <param name="headerName">
    '''   The header to set.
    ''' </param>
    ''' <param name="headerValue">
    '''   The value to set the header to.
    ''' </param>
    Friend Sub SetHeader(headerName As String, headerValue As String) Implements Microsoft.OData.IODataRequestMessage.SetHeader
        ' Setting an existing header replaces its value instead of adding a second one.
        Me.RequestHeaders(headerName) = headerValue
    End Sub

    ''' <summary>
    '''   Gets a request header with the specified name.
    ''' </summary>
    ''' <param name="headerName">
    '''   The name of the header to get.
    ''' </param>
    ''' <returns>
    '''   The header value, or null if the header hasn't been set on the request message.
    ''' </returns>
    Friend Function GetHeader(headerName As String) As String Implements Microsoft.OData.IODataRequestMessage.GetHeader
        Dim headerValue As String = Nothing
        ' A header that was never set yields Nothing.
        Me.RequestHeaders.TryGetValue(headerName, headerValue)
        Return headerValue
    End Function

    ''' <summary>
    '''   Enumerates all headers stored on the request message.
    ''' </summary>
    ''' <returns>
    '''   An enumeration of all headers stored on this message.
    ''' </returns>
    Friend ReadOnly Property Headers As IEnumerable(Of KeyValuePair(Of String, String)) Implements Microsoft.OData.IODataRequestMessage.Headers
        Get
            ' Returns the live dictionary, so later SetHeader calls show through.
            Return Me.RequestHeaders
        End Get
    End Property

    ''' <summary>
    ''' Gets a stream to write the raw request message payload.
    ''' </summary>
    ''' <returns>Stream to write request message payload.</returns>
    Friend Function GetStream() As Stream Implements Microsoft.OData.IODataRequestMessage.GetStream
        Return Me.RequestStream
    End Function

    ''' <summary>
    '''   Preview the query configured on this request message.
    ''' </summary>
    ''' <returns>The query string preview</returns>
    Friend Function GetQuery() As String

        ' UTF-8 decoding keeps the non-ASCII characters the writer wrote.
        Dim utf8 As New UTF8Encoding()

        ' The length is cast to Integer, so a payload over Integer.MaxValue bytes overflows.
        Dim buffer As Byte() = New Byte(CInt(RequestStream.Length) - 1) {}

        ' The writer leaves the position at the end, so rewind before reading.
        RequestStream.Seek(0, SeekOrigin.Begin)
        RequestStream.Read(buffer, 0, CInt(RequestStream.Length))
        ' Closing the stream makes GetQuery usable once. Later calls, or writes through GetStream,
        ' fail on the closed stream.
        RequestStream.Close()
        Return utf8.GetString(buffer)
    End Function

    ''' <summary>
    '''   Disposes this instance.
    ''' </summary>
    ''' <param name="disposing">true if the instance should be disposed; otherwise false.</param>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing AndAlso RequestStream IsNot Nothing Then
                RequestStream.Close()
            End If

            ' After disposal GetStream returns Nothing.
            RequestStream = Nothing
        End If

        ' Repeated Dispose calls do nothing.
        Me.disposedValue = True
    End Sub

    ''' <summary>
    '''   Disposes this instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private RequestUri As System.Uri
    Private RequestMethod As String
    Private RequestHeaders As Dictionary(Of String, String)
    Private RequestStream As System.IO.MemoryStream
    Private disposedValue As Boolean

End Class
End Namespace
