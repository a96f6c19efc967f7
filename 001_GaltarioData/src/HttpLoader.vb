' Loads web data for a command URL into a two-dimensional array with an HTTP GET. LoadDataToArray
' builds request settings and a case-insensitive variables dictionary from the inherited
' Connection, strips the ;RootPath= and ;Pages= markers through HttpParser, and calls
' WebDataClient.GetWebData. It then records the result in the shared DbLastExecuteStatus, so
' callers read the message and status after each load.
Imports Galtario.WebData

Namespace Galtario.Data
Public Class HttpLoader
    Inherits DataLoader

    Friend Sub New()
    End Sub

    ''' <summary>
    ''' Sets the message for every code first, then maps the code to a status; for example 401 gives
    ''' NoPermission and 500 falls to GeneralError.
    ''' </summary>
    Private Shared Sub StatusCodeToExecuteStatus(statusCode As Integer)
        DbLastExecuteStatus.LastMessage = WebDataClient.GetWebErrorMessage(statusCode)
        Select Case statusCode
            Case 200
                DbLastExecuteStatus.LastStatus = DbExecuteStatus.Ok
            Case 404
                DbLastExecuteStatus.LastStatus = DbExecuteStatus.ServerNotFound
            Case 400, 401, 403
                DbLastExecuteStatus.LastStatus = DbExecuteStatus.NoPermission
            Case Else
                DbLastExecuteStatus.LastStatus = DbExecuteStatus.GeneralError
        End Select
    End Sub

#Region "Load"

    Public Overrides Function LoadDataToArray(commandText As String, _
                      objectType As DbObjectType, ByRef dataArray As Object(,)) As Boolean
        If String.IsNullOrEmpty(commandText) Then
            Throw New ArgumentNullException("commandText")
        End If

        Dim accept As String = Connection.Accept
        If String.IsNullOrEmpty(accept) Then
            accept = "application/json,application/json;odata=verbose,application/atom+xml,application/xml,text/html,text/plain"
        End If

        Dim variables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        If Not String.IsNullOrEmpty(Connection.RootPath) Then
            variables("RootPath") = Connection.RootPath
        End If
        If commandText.IndexOf("www.google.com/search?as_q=", StringComparison.OrdinalIgnoreCase) > 0 Then
            variables("GoogleWebSearch") = True
        End If
        variables("MaxDate") = Now.AddYears(5)
        ' The markers are stripped only after the variables are built, so the URL sent ends before
        ' the first ;RootPath= or ;Pages=.
        commandText = HttpParser.RemoveUrlParserParameters(commandText)

        Dim requestParameter As New HttpRequestParameters With {
            .Method = HttpMethod.GET,
            .Accept = accept,
            .UserAgent = Connection.UserAgent,
            .Timeout = Connection.Timeout}
        Dim statusCode As Integer = WebDataClient.GetWebData(commandText, Nothing, _
            requestParameter, Connection.Pages, variables, dataArray, Nothing, Nothing)
        StatusCodeToExecuteStatus(statusCode)
        ' Only 200 counts as success; any other code returns False with the status already
        ' recorded.
        Return statusCode = 200
    End Function

#End Region

End Class
End Namespace
