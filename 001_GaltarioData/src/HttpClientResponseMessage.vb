' Wraps an HttpWebResponse so the OData library can read a received response through its
' response-message interface. Headers, status code and body stream all come straight from the
' wrapped response. Header reads pass through GetHeader, which strips a charset parameter from
' Content-Type. Once GetStreamAsync has handed out the body, SetHeader refuses further changes.
Imports System.Collections.Generic
Imports System.Net
Imports System.Threading.Tasks

Namespace Galtario.Data
  ''' <summary>
  ''' Adapts an HttpWebResponse to the response-message interface of the OData library.
  ''' </summary>
  Public Class HttpClientResponseMessage
    Implements Microsoft.OData.IODataResponseMessageAsync
    Private HttpResponse As HttpWebResponse
    ''' <summary>
    ''' Set by GetStreamAsync; while True, SetHeader throws ODataException instead of writing to the
    ''' response headers.
    ''' </summary>
    Private LockedHeaders As Boolean = False

    Sub New(response As HttpWebResponse)
      Me.HttpResponse = response
    End Sub

    Public Sub SetHeader(ByVal headerName As String, ByVal headerValue As String) Implements Microsoft.OData.IODataResponseMessage.SetHeader
      If LockedHeaders Then
        Throw New Microsoft.OData.ODataException("Cannot set headers they have already been written to the stream")
      End If
      Me.HttpResponse.Headers(headerName) = headerValue
    End Sub

    Public Function GetHeader(ByVal headerName As String) As String Implements Microsoft.OData.IODataResponseMessage.GetHeader
      ' Returns Nothing when the header is absent. For Content-Type, everything from "charset="
      ' onward is dropped, along with a trailing semicolon. For example, "application/json;
      ' charset=utf-8" trims to "application/json;" and then becomes "application/json". A value
      ' that begins with "charset=" stays unchanged, because the test needs an index above zero.
      Dim headerValue = Me.HttpResponse.Headers.Item(headerName)
      ' Need to filter out "charset=..." which gets appended to content-type by the HTTP provider
      If String.Equals(headerName, "Content-Type", StringComparison.OrdinalIgnoreCase) _
      AndAlso Not String.IsNullOrEmpty(headerValue) AndAlso headerValue.IndexOf("charset=", StringComparison.OrdinalIgnoreCase) > 0 Then
        headerValue = headerValue.Substring(0, headerValue.IndexOf("charset=", StringComparison.OrdinalIgnoreCase)).Trim()
        If headerValue.EndsWith(";", StringComparison.Ordinal) Then
          headerValue = headerValue.Substring(0, headerValue.Length - 1)
        End If
      End If
      Return headerValue
    End Function

    Public ReadOnly Property Headers As IEnumerable(Of KeyValuePair(Of String, String)) Implements Microsoft.OData.IODataResponseMessage.Headers
      Get
        ' Builds a fresh list on every read and routes each value through GetHeader, so the
        ' enumerated Content-Type matches what GetHeader returns.
        Dim list As New List(Of KeyValuePair(Of String, String))
        Dim names = Me.HttpResponse.Headers.Keys()
        For Each key As String In names
          list.Add(New KeyValuePair(Of String, String)(key, Me.GetHeader(key)))
        Next

        Return list
      End Get
    End Property

    Public Function GetStream() As System.IO.Stream Implements Microsoft.OData.IODataResponseMessage.GetStream
      Return Me.HttpResponse.GetResponseStream()
    End Function

    Public Function GetStreamAsync() As Task(Of IO.Stream) Implements Microsoft.OData.IODataResponseMessageAsync.GetStreamAsync
      ' Since we can give it to them synchronously, just wrap that.
      LockedHeaders = True
      ' Returns an already-completed task that wraps the synchronous response stream, so awaiting
      ' it never waits on I/O.
      Dim task = New TaskCompletionSource(Of IO.Stream)()
      task.SetResult(Me.HttpResponse.GetResponseStream())
      Return task.Task
    End Function

    Public Property StatusCode As Integer Implements Microsoft.OData.IODataResponseMessage.StatusCode
      Get
        Return Me.HttpResponse.StatusCode
      End Get
      Set(value As Integer)
      End Set
    End Property

    Public ReadOnly Property StatusDescription As String
      Get
        Return Me.HttpResponse.StatusDescription
      End Get
    End Property

    Public Sub Close()
      If Me.HttpResponse IsNot Nothing Then Me.HttpResponse.Close()
    End Sub


  End Class
End Namespace
