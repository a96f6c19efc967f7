' Parses and builds HTTP URL commands in two styles: templates with {name} placeholders matched by
' ParameterPattern, and plain query strings of name=value pairs. IsUserParameters picks the style,
' and each public entry point routes templates to the DbSqlParser or TextParser helpers and plain
' queries to the code here. Both RemoveUrlParserParameters overloads cut off the trailing
' ;RootPath= and ;Pages= markers before a query is parsed or sent. The ByRef overload also returns
' the Pages value, so BuildHttpQuery can append it again.
Namespace Galtario.Data
''' <summary>
''' Provides the parsing for HTTP URL strings.
''' </summary>
Public NotInheritable Class HttpParser

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The parameter pattern for web parameter parsing.
    ''' </summary>
    Public Const ParameterPattern As String = "({[\w._][^}]*})"

    ''' <summary>
    ''' True when a '{' is followed later by a '}'; for example 'a?q={term}' is a template, while
    ''' 'a?q=1' and '}{' are not.
    ''' </summary>
    Private Shared Function IsUserParameters(url As String) As Boolean
        Dim index As Integer = url.IndexOf("{"c)
        Return index >= 0 AndAlso url.IndexOf("}"c, index + 1) > 0
    End Function

    ''' <summary>
    ''' Extracts the web parameters from the specified URL expression. 
    ''' This parameters could be formatted as "{param}" or "?param=".
    ''' </summary>
    ''' <param name="url">The URL expression to search for parameter names.</param>
    ''' <param name="parameterNames">A list to store the extracted parameters, in the original order.</param>
    ''' <param name="defaultValues">A dictionary to store the extracted parameters and their
    ''' associated default values if specified.</param>
    Public Shared Sub ExtractParameters(url As String, parameterNames As IList(Of String), _
                                        defaultValues As IDictionary(Of String, String))
        If IsUserParameters(url) Then
            DbSqlParser.ExtractParameters(url, ParameterPattern, parameterNames, defaultValues)
        Else
            ExtractHttpParameters(url, parameterNames, defaultValues)
        End If
    End Sub

    ''' <summary>
    ''' For templates, urlFormat is matched against url and each non-empty result is unescaped. For
    ''' plain query strings, urlFormat is not used and the pairs are read from url itself, which
    ''' also unescapes them.
    ''' </summary>
    Public Shared Sub ExtractParameterValues(urlFormat As String, url As String, _
                                             values As IDictionary(Of String, String))
        If values Is Nothing Then
            Throw New ArgumentNullException("values")
        End If
        If IsUserParameters(urlFormat) Then
            DbSqlParser.ExtractParameterValues(urlFormat, ParameterPattern, url, values)
            ' Keys are copied to an array first because assigning values(key) while enumerating
            ' the live key collection may invalidate the enumerator.
            For Each key As String In values.Keys.ToArray()
                If Not String.IsNullOrEmpty(values(key)) Then
                    values(key) = Uri.UnescapeDataString(values(key))
                End If
            Next
        Else
            Dim parameterNames As New List(Of String)
            ExtractHttpParameters(url, parameterNames, values)
        End If
    End Sub

    ''' <summary>
    ''' Extracts the web parameters from the specified URL expression. 
    ''' This parameters are formatted as "?param=".
    ''' </summary>
    ''' <param name="url">The URL expression to search for parameter names.</param>
    ''' <param name="parameterNames">A list to store the extracted parameters, in the original order.</param>
    ''' <param name="defaultValues">A dictionary to store the extracted parameters and their
    ''' associated default values if specified.</param>
    Public Shared Sub ExtractHttpParameters(url As String, parameterNames As IList(Of String), _
                                            defaultValues As IDictionary(Of String, String))
        ' A pair with no '=' is skipped, a pair ending in '=' adds only its name, and any other
        ' pair also stores its unescaped value as a default; for 'a?q=1&t=&x' the names are q and
        ' t, and the only default is q=1.
        If String.IsNullOrEmpty(url) OrElse parameterNames Is Nothing Then
            Exit Sub
        End If
        Dim i As Integer = url.IndexOf("?", StringComparison.Ordinal)
        If i < 0 Then
            Exit Sub
        End If
        Dim pages As String = Nothing
        ' Cutting at the first marker leaves only query pairs to split; for 'a?q=1;Pages=3' the
        ' split sees 'q=1' and pages becomes '3'.
        url = RemoveUrlParserParameters(url, pages)
        Dim s As String
        For Each item As String In url.Substring(i + 1).Split("&"c)
            i = item.IndexOf("=", StringComparison.Ordinal)
            If i >= 0 Then
                If i = item.Length - 1 Then
                    s = item.Substring(0, i)
                Else
                    s = item.Substring(0, i)
                    If Not defaultValues Is Nothing Then
                        defaultValues(s) = Uri.UnescapeDataString(item.Substring(i + 1))
                    End If
                End If
                parameterNames.Add(s)
            End If
        Next
        ' pages is Nothing when there is no marker but an empty string for a trailing ';Pages=',
        ' so even an empty marker adds the Pages name.
        If Not pages Is Nothing Then
            parameterNames.Add("Pages")
            If Not defaultValues Is Nothing Then
                defaultValues("Pages") = pages
            End If
        End If
    End Sub

    ''' <summary>
    ''' Build the URL query command by replace the user specified parameters.
    ''' </summary>
    ''' <param name="url">The URL string.</param>
    ''' <param name="values">The values for the query substitution.</param>
    Public Shared Function BuildQuery(url As String, values As IDictionary(Of String, Object)) As String
        If String.IsNullOrEmpty(url) Then
            Return Nothing
        End If
        ' Uses the same template test as ExtractParameters to choose between expansion and
        ' rebuilding.
        If IsUserParameters(url) Then
            Return ExpandHttpQuery(url, values)
        Else
            Return BuildHttpQuery(url, values)
        End If
    End Function

    ''' <summary>
    ''' Build the URL query command by replace the user specified parameters.
    ''' </summary>
    ''' <param name="url">The URL string.</param>
    ''' <param name="values">The values for the query substitution.</param>
    Public Shared Function BuildHttpQuery(url As String, values As IDictionary(Of String, Object)) As String
        If String.IsNullOrEmpty(url) Then
            Return Nothing
        End If
        If values Is Nothing Then
            Return url
        End If
        If values.Count = 0 Then
            Return url
        End If

        Dim parameters As New List(Of String)
        Dim defaults As New Dictionary(Of String, String)
        Dim pages As String = Nothing
        ' The Pages marker is written back only when values contains a Pages key, whatever that
        ' key's value is.
        url = RemoveUrlParserParameters(url, pages)
        ExtractHttpParameters(url, parameters, defaults)
        If parameters.Count = 0 Then
            If Not String.IsNullOrEmpty(pages) AndAlso values.ContainsKey("Pages") Then
                url &= ";Pages=" & pages
            End If
            Return url
        End If

        Dim sb As New System.Text.StringBuilder
        Dim index As Integer = url.IndexOf("?"c)
        Dim ampersand As Integer = url.IndexOf("&"c)
        ' The rebuilt url keeps everything up to and including the '?', or up to the first '&'
        ' when that '&' comes before the first '='.
        If ampersand > 0 AndAlso ampersand < url.IndexOf("="c) Then
            index = ampersand
        End If
        sb.Append(url.Substring(0, index + 1))
        Dim value As Object = Nothing
        Dim def As String = Nothing
        ' Pairs are written in their original order. A Nothing value drops its pair, a name
        ' missing from values falls back to its default, and a name with neither is dropped. For
        ' 'a?q=1&n=' with values {q: 'a b'} the result is 'a?q=a%20b'.
        For Each name As String In parameters
            If values.TryGetValue(name, value) Then
                If Not value Is Nothing Then
                    sb.Append(name)
                    sb.Append("=")
                    If TypeOf value Is String Then
                        If value.ToString.StartsWith("http://", StringComparison.Ordinal) OrElse _
                            value.ToString.StartsWith("https://", StringComparison.Ordinal) Then
                            sb.Append(CStr(value).TrimEnd())
                            GoTo AddLink
                        End If
                    End If
                    sb.Append(Uri.EscapeDataString(value.ToString().TrimEnd()))
AddLink:
                    sb.Append("&")
                End If
            ElseIf defaults.TryGetValue(name, def) Then
                sb.Append(name)
                sb.Append("=")
                sb.Append(Uri.EscapeDataString(def))
                sb.Append("&")
            End If
        Next
        ' Drops the final character, which is the trailing '&' whenever at least one pair was
        ' written.
        sb.Remove(sb.Length - 1, 1)
        If Not String.IsNullOrEmpty(pages) AndAlso values.ContainsKey("Pages") Then
            sb.Append(";Pages=" & pages)
        End If
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Same as ExpandHttpQuery, but the markers are cut off first, so no Pages value is kept.
    ''' </summary>
    Public Shared Function ExpandHttpQuery2(url As String, values As IDictionary(Of String, Object)) As String
        url = RemoveUrlParserParameters(url)
        Return ExpandHttpQuery(url, values)
    End Function

    Public Shared Function ExpandHttpQuery(url As String, values As IDictionary(Of String, Object)) As String
        If String.IsNullOrEmpty(url) Then
            Return Nothing
        End If
        If Not values Is Nothing Then
            Dim value As Object
            For Each key As String In values.Keys.ToArray
                value = values(key)
                If Not value Is Nothing Then
                    If TypeOf value Is String Then
                        If value.ToString.StartsWith("http://", StringComparison.Ordinal) OrElse _
                            value.ToString.StartsWith("https://", StringComparison.Ordinal) Then
                            values(key) = CStr(value).TrimEnd()
                            Continue For
                        End If
                    End If
                    ' EscapeDataString also escapes characters such as "/", "?", "&" and "=",
                    ' as in BuildHttpQuery.
                    values(key) = Uri.EscapeDataString(value.ToString.TrimEnd())
                End If
            Next
        End If
        Return TextParser.ExpandQuery(url, ParameterPattern, values)
    End Function

    ''' <summary>
    ''' Returns the first word after ' from ' in the YQL query; for example 'select * from
    ''' weather.forecast where woeid=1' gives 'weather.forecast'.
    ''' </summary>
    Public Shared Function GetYqlObject(url As String) As String
        url = GetYqlQuery(url)
        If String.IsNullOrEmpty(url) Then
            Return Nothing
        End If
        Dim index As Integer = url.IndexOf(" from ", StringComparison.OrdinalIgnoreCase)
        If index < 0 Then
            Return Nothing
        End If
        url = url.Substring(index + " from ".Length).Trim()
        index = url.IndexOf(" "c)
        If index > 0 Then
            url = url.Substring(0, index)
        End If
        Return url
    End Function

    ''' <summary>
    ''' Returns Nothing unless the URL contains the YQL endpoint and a 'q='. The value starts at the
    ''' first case-insensitive 'q=' and ends at the next '&amp;'.
    ''' </summary>
    Public Shared Function GetYqlQuery(url As String) As String
        If String.IsNullOrEmpty(url) Then
            Return Nothing
        End If
        If url.IndexOf("//query.yahooapis.com/v1/public/yql", StringComparison.OrdinalIgnoreCase) < 0 Then
            Return Nothing
        End If
        Dim index As Integer = url.IndexOf("q=", StringComparison.OrdinalIgnoreCase)
        If index < 0 Then
            Return Nothing
        End If
        url = url.Substring(index + "q=".Length)
        index = url.IndexOf("&"c)
        If index > 0 Then
            url = url.Substring(0, index)
        End If
        Return Uri.UnescapeDataString(url)
    End Function

    ''' <summary>
    ''' Truncates at whichever marker comes first, matched case-insensitively;
    ''' 'a?q=1;RootPath=r;Pages=2' gives 'a?q=1'. A marker at position 0 is ignored, and a url
    ''' without markers is returned unchanged.
    ''' </summary>
    Friend Shared Function RemoveUrlParserParameters(url As String) As String
        If String.IsNullOrEmpty(url) Then
            Return url
        End If
        Dim first As Integer = 0
        Dim index As Integer
        For Each item As String In {";RootPath=", ";Pages="}
            index = url.IndexOf(item, StringComparison.OrdinalIgnoreCase)
            If index > 0 Then
                If first = 0 OrElse index < first Then
                    first = index
                End If
            End If
        Next
        If first > 0 Then
            url = url.Substring(0, first)
        End If
        Return url
    End Function

    ''' <summary>
    ''' Also returns through pages the text after ;Pages= up to the next ';', or an empty string
    ''' when the marker ends the url; 'a?q=1;Pages=2;RootPath=r' gives pages '2'. With no ;Pages=
    ''' marker, pages is left as the caller set it.
    ''' </summary>
    Friend Shared Function RemoveUrlParserParameters(url As String, ByRef pages As String) As String
        If String.IsNullOrEmpty(url) Then
            Return url
        End If
        Dim first As Integer = 0
        Dim index As Integer
        For Each item As String In {";Pages=", ";RootPath="}
            index = url.IndexOf(item, StringComparison.OrdinalIgnoreCase)
            If index > 0 Then
                If first = 0 OrElse index < first Then
                    first = index
                End If
                If String.Equals(item, ";Pages=", StringComparison.OrdinalIgnoreCase) Then
                    If index + item.Length < url.Length Then
                        pages = url.Substring(index + item.Length)
                        If pages.IndexOf(";"c) > 0 Then
                            pages = pages.Substring(0, pages.IndexOf(";"c))
                        End If
                    Else
                        pages = ""
                    End If
                End If
            End If
        Next
        If first > 0 Then
            url = url.Substring(0, first)
        End If
        Return url
    End Function

End Class
End Namespace
