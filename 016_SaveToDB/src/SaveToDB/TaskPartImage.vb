Imports System.ComponentModel

Namespace SaveToDB
Public Class TaskPartImage
    Inherits TaskPartBase

    Public Sub LoadPicture(ByVal data As Byte())
        PictureBoxEx1.LoadPicture(data)
    End Sub
    Public Sub LoadPicture(ByVal url As String)
        PictureBoxEx1.LoadPicture(url)
    End Sub

    ''' <summary>
    ''' The picture box follows the panel's dock, which overrides the Top dock set in the designer.
    ''' </summary>
    Private Sub TaskPanePartImage_DockChanged(sender As Object, e As EventArgs) Handles Me.DockChanged
        PictureBoxEx1.Dock = Dock
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public Overrides Sub Clear()

    End Sub
End Class
End Namespace
