Imports System.Collections.Generic

''' <summary>
''' Maps a raw URL to its service URL, with case-sensitive keys. Only hits are stored, so misses
''' are looked up again each time, and stored answers do not follow later changes in
''' ServiceUrlCache.
''' </summary>
Friend NotInheritable Class UrlCache
  Private Shared _ServiceUrlsByUrl As New Dictionary(Of String, String)

  Private Sub New()
    MyBase.New()
  End Sub

  Friend Shared Function GetServiceUrl(url As String) As String
    Dim result As String = Nothing

    ' null or empty url cannot have a service url
    If String.IsNullOrEmpty(url) Then
      Return Nothing
    End If

    ' check if baseurl already cached
    result = UrlUtils.GetServiceUrl(url)
    ' Normalizing here only checks validity; the result is replaced below.
    If String.IsNullOrEmpty(result) Then
      Return Nothing
    End If

    ' check if url already cached
    If _ServiceUrlsByUrl.TryGetValue(url, result) Then
      Return result
    End If

    ' find service url for url
    If ServiceUrlCache.FindServiceUrl(url, result) Then
      _ServiceUrlsByUrl.Add(url, result) '. cache if found
      Return result
    End If

    ' no service url, so return none
    Return Nothing
  End Function

End Class
