Namespace Galtario.Data
''' <summary>
''' This class is meant to solve potential differences
''' </summary>
''' <remarks>
''' For example, InfoMessage events have different types of EventArgs
''' </remarks>
Public Class DbInfoMessageEventArgs
    Inherits EventArgs

#Region " Private Variables "

    Private _Message As String

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' The message of a DbInfoMesageEventArgs
    ''' </summary>
    Public ReadOnly Property Message() As String
        Get
            Return _Message
        End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New(ByVal message As String)
        _Message = message
    End Sub

    ''' <summary>
    ''' Type names are compared as strings and members are read with CallByName, so no provider
    ''' assembly needs to be referenced.
    ''' </summary>
    Public Sub New(ByVal eventArgs As EventArgs)
        ' With no event args, Message stays Nothing.
        If eventArgs Is Nothing Then Exit Sub
        ' Missing members and bad arguments are swallowed, which leaves Message as Nothing.
        Try
            Select Case eventArgs.GetType().ToString()
                Case "MySql.Data.MySqlClient.MySqlInfoMessageEventArgs"
                    ' Each MySQL error message becomes one line of the result.
                    Dim errors As Object() = CType(CallByName(eventArgs, "errors", Microsoft.VisualBasic.CallType.Get, Nothing), Object())
                    Dim builder As New System.Text.StringBuilder()
                    For Each err As Object In errors
                        builder.AppendLine(CStr(CallByName(err, "Message", Microsoft.VisualBasic.CallType.Get, Nothing)))
                    Next
                    _Message = builder.ToString()
                Case "Npgsql.NpgsqlNoticeEventArgs"
                    Dim notice As Object = CallByName(eventArgs, "Notice", Microsoft.VisualBasic.CallType.Get, Nothing)
                    ' With no notice, Message stays Nothing.
                    If notice Is Nothing Then Exit Sub
                    _Message = CStr(CallByName(notice, "Message", Microsoft.VisualBasic.CallType.Get, Nothing))
                Case Else
                    ' Any other provider's event args must expose a readable Message property.
                    _Message = CStr(CallByName(eventArgs, "Message", Microsoft.VisualBasic.CallType.Get, Nothing))
            End Select
        Catch x As ArgumentException
            'Do Nothing For The Moment
            'It appears these do get thrown sometimes when ending
        Catch x As MissingMemberException
            'Do Nothing For The Moment
            'It appears these do get thrown sometimes when ending
        End Try
    End Sub

#End Region

End Class
End Namespace
