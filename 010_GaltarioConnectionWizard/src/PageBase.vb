''' <summary>
''' Base for the wizard's pages. The host hands each page three callbacks and the shared
''' ConnectionData. StepComplete and HasNextStep call UpdateButtons only when their value really
''' changes, so the host can refresh its navigation. AutoResize, Confirm and Reload are hooks with
''' empty defaults.
''' </summary>
Public Class PageBase

   ''' <summary>
   ''' Assigned by the host; the setters check it for Nothing before calling it.
   ''' </summary>
   Friend UpdateButtons As System.Action
   Friend ExecuteScript As System.Action
   Friend ShowHelp As System.Action
#Region "Properties"
   Friend Property ConnectionData As DbConnectionData
   Private _StepComplete As Boolean = False
   ''' <summary>
   ''' Set when the step is processed and the next step should be enabled
   ''' </summary>
   Friend Property StepComplete As Boolean
      Get
         Return _StepComplete
      End Get
      Set(ByVal value As Boolean)
         ' Skipping unchanged values avoids needless button refreshes.
         If _StepComplete <> value Then
            _StepComplete = value
            If Me.UpdateButtons IsNot Nothing Then Me.UpdateButtons.Invoke()
         End If
      End Set
   End Property
   ''' <summary>
   ''' Starts True, so a page offers a next step unless it turns this off.
   ''' </summary>
   Private _HasNextStep As Boolean = True
   Friend Property HasNextStep As Boolean
      Get
         Return _HasNextStep
      End Get
      Set(ByVal value As Boolean)
         If _HasNextStep <> value Then
            _HasNextStep = value
            If Me.UpdateButtons IsNot Nothing Then Me.UpdateButtons.Invoke()
         End If
      End Set
   End Property
   Friend Overridable Sub AutoResize()

   End Sub
   ''' <summary>
   ''' By default a page lets the wizard move on.
   ''' </summary>
   Friend Overridable Function Confirm() As Boolean
      Return True
   End Function
   Friend Overridable Sub Reload()

   End Sub

#End Region
End Class
