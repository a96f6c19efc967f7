Imports System.Collections.Generic

Imports Microsoft.Data.Edm
Imports Microsoft.Data.OData
Imports Galtario.Data
Imports Galtario.WebData
Imports Galtario.WebAuth
Imports System.Net

Namespace Galtario.Data
''' <summary>
''' Static class that stores a metadata model cache object 
''' for each base URI
''' and provides methods set, get and refresh the metadata model cache.
''' </summary>
Public NotInheritable Class ODataModel
    Private Shared Models As Dictionary(Of String, IEdmModel) = New Dictionary(Of String, IEdmModel)

    ''' <summary>
    ''' Private constructor: only the shared members are used.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Gets the Entity Data Model from the specified base URI.
    ''' </summary>
    ''' <param name="baseUri">The URI to access the service.
    ''' </param>
    ''' <returns>Metadata.</returns>
    Public Shared Function GetMetadata(baseUri As String) As IEdmModel
        Return GetMetadata(baseUri, False)
    End Function

    ''' <summary>
    ''' Gets the Entity Data Model from the specified base URI, 
    ''' optionally by sending a metadata query to the server.
    ''' </summary>
    ''' <param name="baseUri">The URI to access the service.</param>
    ''' <param name="ignoreCache">Whether to ignore the metadata cache.</param>
    ''' <returns>Metadata.</returns>
    Public Shared Function GetMetadata(baseUri As String, ignoreCache As Boolean) As IEdmModel
        Dim metadata As IEdmModel

        ' An empty URI is rejected before any request, and the status records why.
        If String.IsNullOrEmpty(baseUri) Then
            DbLastExecuteStatus.LastStatus = DbExecuteStatus.BadConnectionString
            DbLastExecuteStatus.LastMessage = "The base uri is empty."
            Return Nothing
        End If

        ' Reset before the cache lookup, so a cache hit also reports Ok.
        DbLastExecuteStatus.LastStatus = DbExecuteStatus.Ok
        DbLastExecuteStatus.LastMessage = "OK"

        If Not ignoreCache Then
            If Models.ContainsKey(baseUri) Then
                Return Models(baseUri)
            End If
        End If

        ' Read before the request so that, after "Access denied", it is known whether stored
        ' credentials were sent.
        Dim MayHasPermission As Boolean = Not String.IsNullOrEmpty(WebAuthClient.GetServiceAuthData(baseUri))
        Dim Uri As String = If(baseUri.EndsWith("/", StringComparison.Ordinal), baseUri, baseUri & "/") & "$metadata"
        Dim content As New HttpClientRequestMessage(Uri)

        content.SetHeader("Accept", "application/xml")
        content.SetHeader("DataServiceVersion", ODataUtils.ODataVersionToString(ODataVersion.V1))
        content.SetHeader("MaxDataServiceVersion", ODataUtils.ODataVersionToString(ODataVersion.V3))

        Try
            Using reader As New ODataMessageReader(content.GetResponse())
                metadata = reader.ReadMetadataDocument()
                ' Stored even when ignoreCache is True, so a refresh replaces the cached model.
                ODataModel.Models.Item(baseUri) = metadata
                Return metadata
            End Using

        Catch e As WebException
            If e.Response IsNot Nothing Then e.Response.Close()
            ' Default status for any WebException; the cases below refine it.
            DbLastExecuteStatus.LastStatus = DbExecuteStatus.ServerNotFound
            DbLastExecuteStatus.LastMessage = Uri & ControlChars.NewLine & ControlChars.NewLine & e.Message

            Select Case e.Status
                Case WebExceptionStatus.RequestCanceled
                    Select Case e.Message
                        Case "User canceled"
                            DbLastExecuteStatus.LastStatus = DbExecuteStatus.NoPermission
                    End Select

                Case WebExceptionStatus.UnknownError
                    Select Case e.Message
                        Case "Access denied"
                            ' Stored credentials were refused: clear them and retry. The retry
                            ' recalculates MayHasPermission, so it recurses again only while auth
                            ' data is still found.
                            If MayHasPermission Then
                                WebAuthClient.ClearServiceAuthData(baseUri)
                                Return GetMetadata(baseUri, ignoreCache)
                            Else
                                DbLastExecuteStatus.LastStatus = DbExecuteStatus.NoPermission
                            End If
                    End Select

            End Select

        Catch e As ODataException
            DbLastExecuteStatus.LastStatus = DbExecuteStatus.SqlError
            DbLastExecuteStatus.LastMessage = Uri & ControlChars.NewLine & ControlChars.NewLine & e.Message
        End Try

        ' Every failure returns Nothing; callers read DbLastExecuteStatus for the reason.
        Return Nothing
    End Function
End Class
End Namespace
