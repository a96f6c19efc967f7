''' <summary>
''' Holds per-page state that a host shares with each page: a DbConnectionData, three callbacks the
''' host can assign, and two flags. The flag setters call UpdateButtons only when the value actually
''' changes. The overridable hooks do nothing by default, and Confirm returns True.
''' </summary>
Public Class PageBase

#Region " Shared Fields "

    Friend Property ConnectionData As DbConnectionData
    ''' <summary>
    ''' Called after StepComplete or HasNextStep changes. It may be Nothing, and then those changes
    ''' raise no callback.
    ''' </summary>
    Friend UpdateButtons As Action
    Friend ExecuteScript As Action
    Friend ShowHelp As Action

#End Region 'Shared Fields

#Region " Fields "

    Private _StepComplete As Boolean = False
    ''' <summary>
    ''' Starts True, unlike _StepComplete, which starts False.
    ''' </summary>
    Private _HasNextStep As Boolean = True

#End Region 'Fields

#Region " Properties "

    Friend Property StepComplete() As Boolean
        Get
            Return _StepComplete
        End Get
        Set(ByVal value As Boolean)
            ' The value is compared first, so setting the same value again skips the callback and
            ' avoids redundant button refreshes.
            If _StepComplete <> value Then
                _StepComplete = value
                If Not UpdateButtons Is Nothing Then UpdateButtons.Invoke()
            End If
        End Set
    End Property

    Friend Property HasNextStep() As Boolean
        Get
            Return _HasNextStep
        End Get
        Set(ByVal value As Boolean)
            If _HasNextStep <> value Then
                _HasNextStep = value
                If Not UpdateButtons Is Nothing Then UpdateButtons.Invoke()
            End If
        End Set
    End Property

#End Region 'Properties

#Region " Methods "

    Friend Overridable Sub AutoResize()
        ' override in inherited classes
    End Sub

    ''' <summary>
    ''' The default of True lets pages without their own check pass.
    ''' </summary>
    Friend Overridable Function Confirm() As Boolean
        ' override in inherited classes
        Return True
    End Function

    Friend Overridable Sub Reload()
        ' override in inherited classes
    End Sub

#End Region 'Methods

End Class
