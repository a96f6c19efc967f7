' Shows a vertical stack of pictures and an optional text box inside a pane. Picture boxes are
' pooled: ClearData hides them and resets the counter, and GetPictureBox hands them out again in
' order, creating one only when the pool runs out. Pictures come from bytes or URLs. A downloaded
' image is written to a temp-folder cache after loading, so later requests for the same URL read
' that file.
Namespace TableViews
Public Class TaskPane

    Private PictureBoxes As New List(Of PictureBox)
    Private PictureCount As Integer
    Private CachePath As String
    Private EditBox As TextBox

    Private Sub TaskPane_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CachePath = System.IO.Path.GetTempPath() & "TableViews\"
        ' CreateDirectory does nothing when the folder already exists, so repeated loads succeed.
        System.IO.Directory.CreateDirectory(CachePath)
    End Sub

    Public Sub ClearData()
        For i As Integer = 0 To PictureBoxes.Count - 1
            PictureBoxes(i).Visible = False
        Next
        PictureCount = 0
    End Sub

    Public Sub AddTextEdit(ByVal text As String)
        If EditBox Is Nothing Then
            EditBox = New TextBox
            EditBox.Dock = DockStyle.Fill
            EditBox.Multiline = True
            EditBox.ContextMenuStrip = ContextMenuStrip1
            Me.Controls.Add(EditBox)
        End If
        EditBox.Text = text
    End Sub

    Private Function GetPictureBox() As PictureBox
        Dim p As PictureBox = Nothing
        ' After ClearData the counter becomes 1 here, so the first call reuses PictureBoxes(0).
        PictureCount += 1
        If PictureCount > PictureBoxes.Count Then
            p = New PictureBox
            PictureBoxes.Add(p)
            p.Dock = DockStyle.Top
            p.SizeMode = PictureBoxSizeMode.Zoom
            p.ContextMenuStrip = ContextMenuStrip1
            AddHandler p.LoadCompleted, AddressOf PictureLoadCompleted
            Me.Controls.Add(p)
        Else
            p = PictureBoxes.Item(PictureCount - 1)
            ' Clearing Tag stops a reused box from saving the URL from its previous use when its
            ' next load completes.
            p.Tag = Nothing
        End If
        p.Visible = True
        Return p
    End Function

    Public Sub AddPicture(ByVal data As Byte())
        If data Is Nothing Then Exit Sub
        Dim p As PictureBox = GetPictureBox()
        Dim m As New IO.MemoryStream(data)
        p.Image = Image.FromStream(m)
        UpdatePicture(p)
    End Sub

    Public Sub AddPicture(ByVal url As String)
        If String.IsNullOrEmpty(url) Then Exit Sub
        Dim p As PictureBox = GetPictureBox()
        Dim cacheUrl As String = GetCacheUrl(url)
        If System.IO.File.Exists(cacheUrl) Then
            p.LoadAsync(cacheUrl)
        Else
            ' Tag marks a network load so PictureLoadCompleted writes the image into the cache;
            ' cache hits leave it empty.
            p.Tag = url
            p.LoadAsync(url)
        End If
    End Sub

    Private Function GetCacheUrl(ByVal url As String) As String
        ' Replace incalid path characters.
        Dim sb As New System.Text.StringBuilder(url)
        For Each c As Char In System.IO.Path.GetInvalidFileNameChars
            sb.Replace(c, "%" & Asc(c).ToString("x2", System.Globalization.CultureInfo.InvariantCulture))
        Next
        Dim cacheUrl As String = System.IO.Path.Combine(CachePath, sb.ToString)
        ' Paths of 260 characters or more switch to the 32-character hex MD5 of the UTF-8 URL, so
        ' the same URL always maps to the same file.
        If cacheUrl.Length < 260 Then Return cacheUrl
        ' if it still too long, convert to MD5 hash string.
        ' http://support.microsoft.com/kb/307020
        Dim b() As Byte = System.Text.Encoding.UTF8.GetBytes(url)
        Using md5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
            Dim hashBytes As Byte() = md5.ComputeHash(b)
            ' Convert the byte array to hexadecimal string
            Dim sb2 As New System.Text.StringBuilder()
            For i As Integer = 0 To hashBytes.Length - 1
                sb2.Append(hashBytes(i).ToString("x2"))
            Next
            cacheUrl = System.IO.Path.Combine(CachePath, sb2.ToString)
        End Using
        Return cacheUrl
    End Function

    Friend Sub PictureLoadCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        If e.Cancelled Then Exit Sub
        If e.Error IsNot Nothing Then Exit Sub
        Dim p As PictureBox = sender
        ' LoadCompleted may arrive off the UI thread, so the resize is marshalled to it when
        ' needed.
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of PictureBox)(AddressOf UpdatePicture), p)
        Else
            UpdatePicture(p)
        End If
        Dim url As String = p.Tag
        If Not String.IsNullOrEmpty(url) Then
            Dim cacheUrl As String = GetCacheUrl(url)
            Try
                ' Save failures are ignored: the picture stays shown, and the URL is downloaded
                ' again on its next request.
                p.Image.Save(cacheUrl)
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub UpdatePicture(ByVal pictureBox As PictureBox)
        Dim i As Image = pictureBox.Image
        ' Height follows the image aspect ratio with integer division: a 300-pixel-wide box
        ' showing an 800 by 600 image becomes 225 high.
        pictureBox.Height = pictureBox.Width * i.Height \ i.Width
        pictureBox.Visible = True
    End Sub

    Private Sub MenuItemReload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemReload.Click

    End Sub
End Class
End Namespace
