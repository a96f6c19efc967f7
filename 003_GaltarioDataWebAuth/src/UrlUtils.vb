''' <summary>
''' Normalizes and checks the URLs that the caches and the discoverer work with.
''' </summary>
Friend NotInheritable Class UrlUtils

    Private Sub New()
    End Sub

    Friend Shared Function IsValidUrl(url As String) As Boolean
        Dim uri As Uri = Nothing
        Return Not String.IsNullOrEmpty(url) AndAlso Uri.TryCreate(url, UriKind.Absolute, uri) AndAlso
            (uri.Scheme = Uri.UriSchemeHttp OrElse uri.Scheme = Uri.UriSchemeHttps)
    End Function

    ''' <summary>Scheme, host and port, e.g. "http://host:8080".</summary>
    Friend Shared Function GetHost(uri As Uri) As String
        Return uri.GetComponents(UriComponents.SchemeAndServer, UriFormat.UriEscaped)
    End Function

    ''' <summary>Scheme, server and path ending with "/", without query and fragment; Nothing for an invalid URL.</summary>
    Friend Shared Function GetServiceUrl(url As String) As String
        Dim result As String = GetFormalServiceUrl(url)
        If String.IsNullOrEmpty(result) OrElse result.EndsWith("/", StringComparison.Ordinal) Then Return result
        Return result & "/"
    End Function

    ''' <summary>Scheme, server and path as given, without query and fragment; Nothing for an invalid URL.</summary>
    Friend Shared Function GetFormalServiceUrl(url As String) As String
        If Not IsValidUrl(url) Then Return Nothing
        Return New Uri(url).GetComponents(UriComponents.SchemeAndServer Or UriComponents.Path, UriFormat.UriEscaped)
    End Function

    ''' <summary>A URL of a WCF data service (a path segment ending with ".svc") or of its $metadata maps to the service root.</summary>
    Friend Shared Function GetKnownServiceUrl(url As String, ByRef serviceUrl As String) As Boolean
        serviceUrl = Nothing
        Dim formalUrl As String = GetFormalServiceUrl(url)
        If String.IsNullOrEmpty(formalUrl) Then Return False
        Dim i As Integer = formalUrl.IndexOf("/$metadata", StringComparison.OrdinalIgnoreCase)
        If i < 0 Then
            i = formalUrl.IndexOf(".svc", StringComparison.OrdinalIgnoreCase)
            If i < 0 OrElse (i + 4 < formalUrl.Length AndAlso formalUrl(i + 4) <> "/"c) Then Return False
            i += 4
        End If
        serviceUrl = formalUrl.Substring(0, i) & "/"
        Return True
    End Function

    Friend Shared Function GetMetadataUrl(serviceUrl As String) As String
        Return GetServiceUrl(serviceUrl) & "$metadata"
    End Function

End Class
