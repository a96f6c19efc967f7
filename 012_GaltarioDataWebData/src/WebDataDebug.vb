Imports System.Text

Friend NotInheritable Class WebDataDebug

    ''' <summary>
    ''' The switch is off by default ("0") unless configuration enables it.
    ''' </summary>
    Friend Shared DebugWebDataClient As New BooleanSwitch("DebugWebDataClient", "Debug WebDataClient", "0")

    ''' <summary>
    ''' This buffer is shared by every caller and stays Nothing until first read or printed to.
    ''' </summary>
    Private Shared _DebugStringBuilder As StringBuilder

    ''' <summary>
    ''' The private constructor blocks instances, so the class is used only through its shared
    ''' members.
    ''' </summary>
    Private Sub New()
    End Sub

    Friend Shared ReadOnly Property DebugStringBuilder As StringBuilder
        Get
            If _DebugStringBuilder Is Nothing Then
                _DebugStringBuilder = New StringBuilder
            End If
            Return _DebugStringBuilder
        End Get
    End Property

    ''' <summary>
    ''' Calls are dropped from builds without DEBUG, so DebugText stays empty there.
    ''' </summary>
    <Conditional("DEBUG")>
    Friend Shared Sub ResetDebugText()
        ' The check avoids creating a buffer only to clear it.
        If _DebugStringBuilder IsNot Nothing Then
            _DebugStringBuilder.Clear()
        End If
    End Sub

    Friend Shared ReadOnly Property DebugText As String
        Get
            ' Reading goes through DebugStringBuilder, which creates the buffer if needed, so this
            ' returns an empty string rather than Nothing.
            Return DebugStringBuilder.ToString
        End Get
    End Property

    <Conditional("DEBUG")>
    Friend Shared Sub PrintText(ByVal text As String)
        ' Even in DEBUG builds, text is collected only while the switch is enabled.
        If Not DebugWebDataClient.Enabled Then Exit Sub
        DebugStringBuilder.AppendLine(text)
    End Sub

    <Conditional("DEBUG")>
    Friend Shared Sub PrintText(ByVal format As String, ByVal ParamArray args() As Object)
        If Not DebugWebDataClient.Enabled Then Exit Sub
        DebugStringBuilder.AppendFormat(format, args)
        ' AppendFormat does not end the line, so this keeps one entry per line, as the other
        ' overload does.
        DebugStringBuilder.AppendLine()
    End Sub

End Class
