''' <summary>
''' ParseText sets nextUrl to the following page. An empty or already loaded URL ends the loading.
''' </summary>
Friend Interface IParser

    ''' <summary>
    ''' Called for reading new Text
    ''' </summary>
    Sub ParseText(ByVal text As String, ByRef arr(,) As Object, ByRef nextUrl As String)

End Interface
