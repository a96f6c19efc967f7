''' <summary>
''' ParseText sets nextUrl to the following page. An empty or already loaded URL ends the loading.
''' </summary>
Friend Interface IParser

    ''' <summary>
    ''' Called for reading new Text
    ''' </summary>
    Sub ParseText(ByVal text As String, ByRef arr(,) As Object, ByRef nextUrl As String)

    ''' <summary>
    ''' Sets nextUrl, the address of the page read, to the page that follows text; Nothing when none.
    ''' </summary>
    Sub GetNextUrl(ByVal text As String, ByRef nextUrl As String)

End Interface
