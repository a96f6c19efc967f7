Namespace SaveToDB
Public Class TaskPartBase
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Friend Property Info As TaskPartInfo

    ''' <summary>
    ''' Does nothing here; derived task parts may override it.
    ''' </summary>
    Public Overridable Sub Clear()

    End Sub
End Class
End Namespace
