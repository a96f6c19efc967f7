' Shows HTML, XML or plain text in a WebBrowser panel and then sizes the panel to the rendered
' content. The HtmlText setter sorts the input into one of three kinds. HTML is shown as given and
' plain text is wrapped in a pre block. XML goes through PrepareXml, which caches a remote
' stylesheet locally and writes the document to a temp file that the browser then navigates to.
' When loading finishes, WebBrowser1_DocumentCompleted takes the page title, deletes that temp
' file through the shared FileName field, and shrinks the panel toward the content unless it is
' docked to fill.
Namespace SaveToDB
Public Class TaskPartHtml
    Inherits TaskPartBase

    Private Shared _TempPath As String
    ''' <summary>
    ''' The getter creates the folder only when no path is stored yet, so a path assigned through
    ''' the setter is used without being created.
    ''' </summary>
    Public Shared Property TempPath As String
        Get
            If String.IsNullOrEmpty(_TempPath) Then
                _TempPath = System.IO.Path.GetTempPath & "SaveToDB\"
                System.IO.Directory.CreateDirectory(_TempPath)
            End If
            Return _TempPath
        End Get
        Set
            _TempPath = Value
        End Set
    End Property

    Private FileName As String

    Private _HtmlText As String

    ''' <summary>
    ''' Case-insensitive set of cache files this instance has downloaded, so each stylesheet URL is
    ''' fetched at most once per instance while its file still exists.
    ''' </summary>
    Private LoadedFiles As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    Public Property HtmlText As String
        Get
            Return _HtmlText
        End Get
        Set(value As String)
            _HtmlText = value
            ' Input containing both "<html" and "<?xml" counts as HTML, because isXml requires
            ' isHtml to be false.
            Dim isHtml = value IsNot Nothing AndAlso value.IndexOf("<html", StringComparison.OrdinalIgnoreCase) >= 0
            Dim isXml = value IsNot Nothing AndAlso Not isHtml AndAlso value.IndexOf("<?xml", StringComparison.OrdinalIgnoreCase) >= 0
            If isXml Then
                PrepareXml(value)
            ElseIf Not isHtml AndAlso value IsNot Nothing Then
                ' The ampersand is escaped first so that the &lt; and &gt; added afterwards are
                ' not escaped twice. The pre element keeps line breaks and spacing.
                value = String.Format(Globalization.CultureInfo.InvariantCulture,
                                      "<html><body><pre>{0}{1}{0}</pre></body></html>",
                                      vbCrLf, value.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;"))
            End If
            WebBrowser1.Stop()
            ' If PrepareXml wrote a temp file, the browser loads that file, with its stylesheet
            ' reference now pointing to a local file; otherwise the unmodified XML text is
            ' assigned directly.
            If isXml AndAlso Not String.IsNullOrEmpty(FileName) Then
                WebBrowser1.Navigate(New System.Uri(FileName))
            Else
                ' When Clear passes Nothing, this assigns Nothing and empties the view.
                WebBrowser1.DocumentText = value
            End If
        End Set
    End Property

    Private Sub PrepareXml(ByVal value As String)
        ' Only absolute http or https stylesheet references are downloaded; relative references
        ' are left as written.
        Dim hr = GetStylesheetHref(value)
        If hr IsNot Nothing Then
            If hr.StartsWith("http://", StringComparison.Ordinal) OrElse
               hr.StartsWith("https://", StringComparison.Ordinal) Then
                Dim f = GetCacheUrl(hr, TempPath)
                If Not LoadedFiles.Contains(f) OrElse Not System.IO.File.Exists(f) Then
                    Dim wc As System.Net.WebClient = Nothing
                    Try
                        wc = New System.Net.WebClient
                        wc.DownloadFile(hr, f)
                        LoadedFiles.Add(f)
                    Catch ex As Exception
                        ' If the download fails, the href is left unchanged, but the document is
                        ' still written to the temp file.
                        f = Nothing
                    Finally
                        If wc IsNot Nothing Then
                            wc.Dispose()
                        End If
                    End Try
                End If
                If Not String.IsNullOrEmpty(f) Then
                    Try
                        Dim fileUri = New Uri(f).ToString
                        ' Replaces every occurrence of the href text in the document, not only the
                        ' one inside the stylesheet instruction.
                        value = value.Replace(hr, fileUri)
                    Catch ex As Exception
                    End Try
                End If
            End If
        End If
        ' DocumentCompleted deletes this file after the browser has loaded it.
        FileName = System.IO.Path.GetTempFileName
        System.IO.File.WriteAllText(FileName, value, System.Text.Encoding.UTF8)
    End Sub

    Private Shared Function GetStylesheetHref(ByVal text As String) As String
        Dim i = text.IndexOf("<?xml-stylesheet", StringComparison.Ordinal)
        If i < 0 Then Return Nothing
        ' Takes the first double-quoted href after the first xml-stylesheet instruction; for
        ' href="a.xsl" it skips the six characters of href=" and returns a.xsl.
        i = text.IndexOf("href=""", i, StringComparison.Ordinal)
        If i < 0 Then Return Nothing
        i += 6
        Dim e = text.IndexOf(""""c, i)
        If e < 0 Then Return Nothing
        Return text.Substring(i, e - i)
    End Function

    Private Shared Function GetCacheUrl(ByVal url As String, ByVal dir As String) As String
        Dim sb As New System.Text.StringBuilder(url)
        Dim invalidFileNameChars = System.IO.Path.GetInvalidFileNameChars()
        For Each c In invalidFileNameChars
            sb.Replace(CStr(c), "%" & Asc(c).ToString("x2", System.Globalization.CultureInfo.InvariantCulture))
        Next
        Dim f = System.IO.Path.Combine(dir, sb.ToString)
        ' If the escaped path is 260 characters or longer, the name becomes the 32-digit MD5 hex
        ' of the URL's UTF-8 bytes, with no extension.
        If f.Length < 260 Then Return f
        Dim bytes = System.Text.Encoding.UTF8.GetBytes(url)
        Using md5 = System.Security.Cryptography.MD5.Create
            Dim hex = md5.ComputeHash(bytes)
            sb.Clear()
            For i = 0 To hex.Length - 1
                sb.Append(hex(i).ToString("x2", System.Globalization.CultureInfo.InvariantCulture))
            Next
        End Using
        f = System.IO.Path.Combine(dir, sb.ToString)
        Return f
    End Function

    Private Sub TaskPaneHtml_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If (Galtario.WinAPI.NativeMethods.DisableWebBrowserClick() <> 0) Then
        End If
        ' With scroll bars off, fitting the panel to its content is handled by DocumentCompleted.
        WebBrowser1.ScrollBarsEnabled = False
    End Sub

    Private Function GetBrowserPreferredSize(ByVal webBrowser As WebBrowser) As Size
        ' Returning an empty size (0 by 0) makes the caller skip resizing.
        If webBrowser.Document Is Nothing Then Return Nothing
        If WebBrowser1.Document.Body Is Nothing Then Return Nothing
        Dim sz As Size
        If WebBrowser1.Document.Body.Children.Count = 0 Then
            Return WebBrowser1.Document.Body.ScrollRectangle.Size
        End If
        Dim w As Integer = 0
        For Each el As HtmlElement In WebBrowser1.Document.Body.Children
            ' Tracks how far the widest top-level table reaches, so that a table can cap the
            ' overall width.
            If String.Equals(el.TagName, "table", StringComparison.OrdinalIgnoreCase) AndAlso w < el.OffsetRectangle.X + el.OffsetRectangle.Width Then
                w = el.OffsetRectangle.X + el.OffsetRectangle.Width
            End If
            If sz.Width < el.OffsetRectangle.X + el.OffsetRectangle.Width Then
                sz.Width = el.OffsetRectangle.X + el.OffsetRectangle.Width
            End If
            If sz.Height < el.OffsetRectangle.Y + el.OffsetRectangle.Height Then
                sz.Height = el.OffsetRectangle.Y + el.OffsetRectangle.Height
            End If
        Next
        If w > 0 AndAlso sz.Width > w Then
            sz.Width = w
        End If
        sz.Width += 40
        sz.Height += 40
        ' A result that is much wider than it is tall gets a taller height; 500 by 100 becomes 540
        ' by 140 after the padding, and since 140*1.618 is less than 540, the height becomes
        ' round(540*1.618) = 874.
        If sz.Height * 1.618 < sz.Width Then
            sz.Height = CInt(Math.Round(sz.Width * 1.618))
        End If
        Return sz
    End Function

    Private Sub WebBrowser1_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted
        Dim title = WebBrowser1.DocumentTitle
        If Not String.IsNullOrEmpty(title) Then
            Text = title
        End If
        If Not String.IsNullOrEmpty(FileName) AndAlso System.IO.File.Exists(FileName) Then
            Try
                ' Deletion errors are ignored so that a locked file does not interrupt display.
                IO.File.Delete(FileName)
            Catch ex As IO.IOException

            Catch ex As Security.SecurityException

            End Try
            FileName = Nothing
        End If
        ' Fill-docked panels keep the size their container gives them.
        If Dock = DockStyle.Fill Then Return

        Dim sz = GetBrowserPreferredSize(WebBrowser1)

        ' The preferred size is clamped to the browser's current size, so the panel can only
        ' shrink or stay the same.
        If sz.Width > WebBrowser1.Size.Width Then
            sz.Width = WebBrowser1.Size.Width
        End If
        If sz.Height > WebBrowser1.Size.Height Then
            sz.Height = WebBrowser1.Size.Height
        End If

        If sz.Width > 0 And sz.Height > 0 Then
            ' Only the axis that the dock style leaves free is adjusted, and the change equals the
            ' difference between the content size and the browser size.
            Select Case Dock
                Case DockStyle.Top, DockStyle.Bottom
                    Height += sz.Height - WebBrowser1.Height
                Case DockStyle.Left, DockStyle.Right
                    Width += sz.Width - WebBrowser1.Width
                Case DockStyle.None
                    Height += sz.Height - WebBrowser1.Height
                    Width += sz.Width - WebBrowser1.Width
            End Select
        End If
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Overrides Sub Clear()
        ' Clearing goes through the setter, which stops any pending navigation and blanks the
        ' browser.
        HtmlText = Nothing
    End Sub

End Class
End Namespace
