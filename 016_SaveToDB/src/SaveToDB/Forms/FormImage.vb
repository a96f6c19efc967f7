' Shows image bytes in a picture box under a given window caption.
Namespace SaveToDB.Forms
Public Class FormImage

    Public Sub LoadPicture(caption As String, data As Byte())
        Me.Text = caption
        Me.PictureBoxEx1.LoadPicture(data)
    End Sub

End Class
End Namespace
