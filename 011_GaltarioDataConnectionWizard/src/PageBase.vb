''' <summary>
''' Base class for wizard pages. It holds the shared connection data and two flags, StepComplete and
''' HasNextStep, whose setters call the host-supplied UpdateButtons callback only when the value
''' actually changes. Derived pages override AutoResize, Confirm and Reload, whose defaults do
''' nothing or accept.
''' </summary>
Public Class PageBase

    ''' <summary>
    ''' Callbacks assigned by the host and possibly left Nothing; the property setters check
    ''' UpdateButtons before invoking it.
    ''' </summary>
    Friend UpdateButtons As Action
    Friend ExecuteScript As Action
    Friend ShowHelp As Action

    Private _StepComplete As Boolean = False
    Private _HasNextStep As Boolean = True

    Friend Property ConnectionData As DbConnectionData
    Friend Property StepComplete As Boolean
        Get
            Return _StepComplete
        End Get
        Set(value As Boolean)
            If _StepComplete <> value Then
                _StepComplete = value
                If UpdateButtons IsNot Nothing Then
                    UpdateButtons.Invoke()
                End If
            End If
        End Set
    End Property
    Friend Property HasNextStep As Boolean
        Get
            Return _HasNextStep
        End Get
        Set(value As Boolean)
            If _HasNextStep <> value Then
                _HasNextStep = value
                If UpdateButtons IsNot Nothing Then
                    UpdateButtons.Invoke()
                End If
            End If
        End Set
    End Property

    Friend Overridable Sub AutoResize()

    End Sub

    Friend Overridable Function Confirm() As Boolean
        Return True
    End Function

    Friend Overridable Sub Reload()

    End Sub

End Class
