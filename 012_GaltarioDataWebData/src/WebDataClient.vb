Imports System.Net
Imports System.Globalization

''' <summary>
''' Provides static methods to load web data or to parse a text which contains web data.
''' </summary>
''' <remarks></remarks>
Partial Public NotInheritable Class WebDataClient

    ''' <summary>
    ''' The private constructor stops instances from being created, because every member is
    ''' Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Provides a text message that describes the web error condition.
    ''' </summary>
    ''' <param name="statusCode">Web exception code or HTTP status code</param>
    ''' <returns>Text message with description of error, or status code as string if message description is not available</returns>
    ''' <remarks>
    ''' For debugging inside VBA, you may add a watch to DebugText property ({Galtario.Data.WebData.WebDataClient].DebugText})
    ''' </remarks>
    ''' <example><code>Dim errorMessage As String = Galtario.Data.WebData.WebDataClient.GetWebErrorMessage(statusCode)</code></example>
    Public Shared Function GetWebErrorMessage(statusCode As Integer) As String

        ' HttpStatusCode names are checked before WebExceptionStatus names. The text returned
        ' is the enum member name, so 404 gives "NotFound" rather than a sentence.
        If [Enum].IsDefined(GetType(HttpStatusCode), statusCode) Then
            Return CType(statusCode, HttpStatusCode).ToString()
        End If

        If [Enum].IsDefined(GetType(WebExceptionStatus), statusCode) Then
            Return CType(statusCode, WebExceptionStatus).ToString()
        End If

        ' A code defined in neither enum comes back as plain digits, for example 999 gives
        ' "999". The invariant culture keeps this text the same whatever culture the thread
        ' uses.
        Return statusCode.ToString(CultureInfo.InvariantCulture)

    End Function

    ''' <summary>
    ''' Debug text availble under #Debug condition
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property DebugText() As String
        Get
            Return WebDataDebug.DebugText
        End Get
    End Property

    ''' <summary>
    ''' Load content from a web URL in text format.
    ''' </summary>
    ''' <param name="url">Web address that returns the data</param>
    ''' <param name="accept"><example>application/json</example></param>
    ''' <param name="responseText"></param>
    ''' <returns>HTTP status code</returns>
    ''' <remarks>
    ''' Wrapper method for VBA. It takes care of marshalling a string object from/to VBA.
    ''' </remarks>
    ''' <example><code>Dim errorCode As Integer
    '''Dim responseText As String
    '''errorCode = Galtario.Data.WebData.WebDataClient.GetWebText("http://myweburl", accept:="application/json", responseText:=responseText)</code></example>
    Public Overloads Shared Function GetWebText(url As System.Uri, accept As String, ByRef responseText As String) As Integer
        ' WebDataLoad works on strings, so the Uri is turned back into text here.
        If url Is Nothing Then Throw New ArgumentNullException("url")
        Return WebDataLoad.GetWebText(url.ToString(), accept, responseText)
    End Function

    ''' <summary>
    ''' Load content from a web URL in text format.
    ''' </summary>
    ''' <param name="url">Web address that returns the data</param>
    ''' <param name="accept">This example tells the browser to use media type application/json (for Json format). This example tells the browser to use media type text/xml (for XML format)</param>
    ''' <param name="responseText">Content in text format</param>
    ''' <returns>HTTP status code</returns>
    ''' <remarks>
    ''' Wrapper method for VBA. It takes care of marshalling a string object from/to VBA.
    ''' </remarks>
    ''' <example><code>Dim errorCode As Integer
    '''Dim responseText As String
    '''errorCode = Galtario.Data.WebData.WebDataClient.GetWebText("http://myweburl", accept:="application/json", responseText:=responseText)</code></example>
    Public Overloads Shared Function GetWebText(url As String, accept As String, ByRef responseText As String) As Integer
        If (url Is Nothing) Then Throw New ArgumentNullException("url")
        ' The Uri constructor throws UriFormatException for a relative or malformed address,
        ' so bad input fails before any request is made. Going through Uri and back may also
        ' normalize the text of the address.
        Dim uriUrl As New System.Uri(url)
        Return GetWebText(uriUrl, accept, responseText)
    End Function

    ''' <summary>
    ''' Load and convert web data from Urls in Json or XML format to object array.
    ''' </summary>
    ''' <param name="url">Web address that returns the data</param>
    ''' <param name="dataArray">Two dimensional array to be returned to VBA</param>
    ''' <returns>HTTP status code</returns>
    ''' <remarks>
    ''' Marshaling from/to VBA is transparent (no other helper functions are required).
    ''' </remarks>
    ''' <example><code>Dim items(,)
    ''' Call Galtario.Data.WebData.WebDataClient.GetWebData("https://data.example/sampledata/releases", data)</code></example>
    Public Overloads Shared Function GetWebData(url As String, ByRef dataArray(,) As Object) As Integer
        ' The string is validated through Uri in the same way as GetWebText.
        If (url Is Nothing) Then Throw New ArgumentNullException("url")
        Dim uriUrl As New System.Uri(url)
        Return GetWebData(uriUrl, dataArray)
    End Function

    ''' <summary>
    ''' Load and convert web data to object array.
    ''' </summary>
    ''' <param name="url">Web address that returns the data</param>
    ''' <param name="dataArray">Two dimensional array</param>
    ''' <returns>HTTP status code</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function GetWebData(url As System.Uri, ByRef dataArray(,) As Object) As Integer
        If url Is Nothing Then Throw New ArgumentNullException("url")
        Return WebDataLoad.GetWebData(url.ToString(), dataArray)
    End Function

    ''' <summary>
    ''' Load and convert text data to object array.
    ''' </summary>
    ''' <param name="text">Text to be parsed in Json or XML format</param>
    ''' <param name="dataArray">Two dimensional array</param>
    ''' <returns>HTTP status code</returns>
    ''' <remarks>Wrapper method for parsing text.</remarks>
    Public Shared Function GetTextData(text As String, ByRef dataArray(,) As Object) As Integer

        ' When no parser is returned, dataArray is left as passed in and OK is still returned.
        ' Callers must inspect dataArray to tell that case apart from a parsed result.
        Dim parser As IParser = WebDataLoad.GetParser(text)
        If parser Is Nothing Then
            Return HttpStatusCode.OK
        End If

        ' The parser fills in a paging link, but it is discarded here, so parsing text never
        ' reads more than the page that was supplied.
        Dim nextUrl As String = Nothing
        'Parse text data
        parser.ParseText(text, dataArray, nextUrl)
        'Convert on array
        WebDataConverter.CleanArray(dataArray)

        Return HttpStatusCode.OK

    End Function

    ''' <summary>
    ''' Clean up values in array by column. Data type is detected according to the trend of most of the rows in that column.
    ''' </summary>
    ''' <param name="dataArray">Two dimensional array passed by reference</param>
    ''' <remarks>
    ''' Wrapper method for VBA. It handles a two dimensional array as object.
    ''' </remarks>
    Public Shared Sub CleanArray(dataArray(,) As Object)
        ' dataArray is passed ByVal, yet the caller still sees the conversions, because an
        ' array is a reference and its cells are replaced in place.
        WebDataConverter.CleanArray(dataArray)
    End Sub

End Class
