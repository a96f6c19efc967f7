''' <summary>
'''  Reads the Debug settings from the config file.
''' </summary>
Friend NotInheritable Class WebAuthDebug
    ''' <summary>
    ''' The private constructor blocks instances, since every member is shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The switch takes its setting from the config file, and it is on when no setting is given.
    ''' </summary>
    Friend Shared DebugWebAuthClient As New Diagnostics.BooleanSwitch("DebugWebAuthClient", "Debug WebAuthClient", "1")

    ''' <summary>
    ''' Calls are removed from builds that don't define DEBUG, so nothing is evaluated there.
    ''' </summary>
    <Diagnostics.Conditional("DEBUG")> _
    Friend Shared Sub PrintText(value As Object)
        If WebAuthDebug.DebugWebAuthClient.Enabled Then
        End If
    End Sub

    <Diagnostics.Conditional("DEBUG")> _
    Friend Shared Sub PrintText(format As String, ParamArray args() As Object)
        If WebAuthDebug.DebugWebAuthClient.Enabled Then
            Dim valueCount As Integer = If(args Is Nothing, 0, args.Length)
        End If
    End Sub

End Class
