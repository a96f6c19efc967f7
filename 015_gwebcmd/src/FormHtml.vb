' Shows text in a WinForms window with an embedded WebBrowser, sizes the window to the rendered
' content, and offers save, print, copy and select-all. Setting HtmlText sorts the text into HTML,
' XML or plain text. Plain text is escaped and wrapped in a pre block. XML whose stylesheet is an
' http(s) address is rewritten to use a locally cached copy, written to a temp file, and opened by
' navigating to that file. When the document completes, the page title becomes the caption, the
' temp file is deleted and, while auto-size holds, the window is fitted to the measured content;
' on Mono the text goes to a read-only text box instead.
Imports System.IO
Imports System.Text
Imports System.Net
Imports System.Runtime.InteropServices
Imports System.Globalization
Imports System.Security.Cryptography
Namespace Global.Galtario.Core

Public Class FormHtml

    Private Sub Form_Load(sender As Object, e As EventArgs) _
        Handles MyBase.Load

        ' Loading localized resources can overwrite the caption, so the caption set before loading
        ' is saved here and put back afterwards.
        Dim caption As String = Me.Text
        LocalizationManager.Load(Me)
        Me.Text = caption

        Try
            ' This switches off navigation click sounds for the whole process; the catch lets the
            ' form still load where urlmon.dll cannot be found.
            NativeMethods.DisableWebBrowserClick()
        Catch ex As DllNotFoundException
            ' urlmon is Windows only (Mono): the sounds stay as they are.
        End Try

    End Sub

    Private Sub Form_KeyUp(sender As Object, e As KeyEventArgs) _
        Handles MyBase.KeyUp

        ' press Escape to close current window
        If e.KeyCode = Keys.Escape Then Me.Close()

    End Sub

    ''' <summary>
    ''' Returns an empty Size when there is no document or body, and the body's scroll size when the
    ''' body has no children. Otherwise it takes the furthest right and bottom edges of the body's
    ''' direct children, adds a margin, and enforces a minimum height.
    ''' </summary>
    Private Function GetBrowserPreferredSize(browser As WebBrowser) As Size

        Dim result As Size = Nothing

        If browser.Document Is Nothing Then
            Return result
        End If

        If WebBrowser1.Document.Body Is Nothing Then
            Return result
        End If

        If WebBrowser1.Document.Body.Children.Count = 0 Then
            Return WebBrowser1.Document.Body.ScrollRectangle.Size
        End If

        Dim maxTableX As Integer = 0

        For Each el As HtmlElement In WebBrowser1.Document.Body.Children

            ' Tables are tracked on their own so the width can be capped at the widest table's
            ' right edge: a table ending at 600 and a paragraph ending at 900 give 600, then 640
            ' after the margin.
            If String.Equals(el.TagName, "table", StringComparison.OrdinalIgnoreCase) Then
                If maxTableX < el.OffsetRectangle.X + el.OffsetRectangle.Width Then
                    maxTableX = el.OffsetRectangle.X + el.OffsetRectangle.Width
                End If
            End If

            If (result.Width < el.OffsetRectangle.X + el.OffsetRectangle.Width) Then
                result.Width = el.OffsetRectangle.X + el.OffsetRectangle.Width
            End If

            If (result.Height < el.OffsetRectangle.Y + el.OffsetRectangle.Height) Then
                result.Height = el.OffsetRectangle.Y + el.OffsetRectangle.Height
            End If

        Next
        If maxTableX > 0 Then
            If result.Width > maxTableX Then result.Width = maxTableX
        End If
        ' A 40-pixel margin is added to each dimension after the table cap is applied.
        result.Width += 40
        result.Height += 40

        ' A wide, flat page gets a taller height: width 500 and height 100 give 161.8 < 500, so
        ' height becomes 309.
        If (result.Height * 1.618 < result.Width) Then
            result.Height = CInt(Math.Round(result.Width / 1.618))
        End If

        Return result

    End Function

    Private Sub WebBrowser1_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) _
        Handles WebBrowser1.DocumentCompleted

        Dim documentTitle As String = Me.WebBrowser1.DocumentTitle
        If Not String.IsNullOrEmpty(documentTitle) Then
            Me.Text = documentTitle
        End If

        ' Once the document has finished loading, the temp file written by PrepareXml is deleted.
        ' Deletion errors are ignored, and the name is cleared so a later completion does not try
        ' again.
        If Not String.IsNullOrEmpty(FileName) AndAlso File.Exists(FileName) Then
            Try
                File.Delete(FileName)
            Catch ex As Exception
            End Try
            FileName = Nothing
        End If

        If IsAutoSize Then
            Dim preferredSize As Size = Me.GetBrowserPreferredSize(WebBrowser1)

            ' The preferred size is clamped to the browser's current size, so the window can only
            ' shrink. With an 800x600 browser and a preferred 500x309, the form loses 300 pixels
            ' of width and 291 of height.
            If preferredSize.Width > WebBrowser1.Size.Width Then
                preferredSize.Width = WebBrowser1.Size.Width
            End If
            If preferredSize.Height > WebBrowser1.Size.Height Then
                preferredSize.Height = WebBrowser1.Size.Height
            End If

            ' An empty size, for example when there is no document, leaves the window unchanged.
            If (preferredSize.Width > 0 And preferredSize.Height > 0) Then
                Me.Width += preferredSize.Width - WebBrowser1.Width
                Me.Height += preferredSize.Height - WebBrowser1.Height
            End If
        End If

    End Sub
    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click

        Me.Close()

    End Sub

    Private Sub SaveToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveToolStripMenuItem.Click

        ' The type is detected here whatever DetectTextFormat says, so the filter and extension
        ' follow the content. The default name is the caption with invalid file-name characters
        ' removed, and it is kept for later saves.
        Dim isHtml As Boolean = _HtmlText IsNot Nothing AndAlso _HtmlText.IndexOf("<html", StringComparison.OrdinalIgnoreCase) >= 0
        Dim isXml As Boolean = _HtmlText IsNot Nothing AndAlso Not isHtml AndAlso _HtmlText.IndexOf("<?" & "xml", StringComparison.OrdinalIgnoreCase) >= 0

        Using dialog As New SaveFileDialog

            If isHtml Then
                dialog.Filter = LocalizationManager.GetString("Web Page (*.hml;*.html)|*.htm;*.html")
                If String.IsNullOrEmpty(SaveFileName) Then SaveFileName = String.Join("", Me.Text.Split(IO.Path.GetInvalidFileNameChars())) + ".html"
            ElseIf isXml Then
                dialog.Filter = LocalizationManager.GetString("XML (*.xml)|*.xml")
                If String.IsNullOrEmpty(SaveFileName) Then SaveFileName = String.Join("", Me.Text.Split(IO.Path.GetInvalidFileNameChars())) + ".xml"
            Else
                dialog.Filter = LocalizationManager.GetString("Plain Text (*.txt)|*.txt")
                If String.IsNullOrEmpty(SaveFileName) Then SaveFileName = String.Join("", Me.Text.Split(IO.Path.GetInvalidFileNameChars())) + ".txt"
            End If
            dialog.FileName = SaveFileName

            If dialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                SaveFileName = dialog.FileName

                Try
                    ' The raw HtmlText is saved, not the escaped and wrapped form shown in the
                    ' browser; only the four caught exception types become a message box.
                    File.WriteAllText(SaveFileName, Me.HtmlText)
                Catch ex As ArgumentException
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                Catch ex As IO.IOException
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                Catch ex As Global.System.Security.SecurityException
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                Catch ex As NotSupportedException
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                End Try
            End If

        End Using

    End Sub

    Private Sub PrintToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PrintToolStripMenuItem.Click

        WebBrowser1.ShowPrintDialog()

    End Sub

    Private Sub PrintPreviewToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PrintPreviewToolStripMenuItem.Click

        WebBrowser1.ShowPrintPreviewDialog()

    End Sub

    Private Sub CopyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyToolStripMenuItem.Click

        WebBrowser1.Document.ExecCommand("Copy", False, Nothing)

    End Sub

    Private Sub SelectAllToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SelectAllToolStripMenuItem.Click

        WebBrowser1.Document.ExecCommand("SelectAll", False, Nothing)

    End Sub

    Public Property SourceCaption As String

    ''' <summary>
    ''' On the first read, the path is set to a SaveToDB folder under the system temp directory and
    ''' that folder is created; a value set from outside is returned as given, without creating it.
    ''' </summary>
    Public Shared Property TempPath() As String
        Get
            If String.IsNullOrEmpty(_TempPath) Then
                _TempPath = IO.Path.GetTempPath & "SaveToDB\"
                IO.Directory.CreateDirectory(_TempPath)
            End If
            Return _TempPath
        End Get
        Set(value As String)
            _TempPath = value
        End Set
    End Property
    Private Shared _TempPath As String

    Private FileName As String
    Private _HtmlText As String
    ''' <summary>
    ''' Starts true and turns false once XML replaces non-empty text; nothing sets it back to true.
    ''' </summary>
    Private IsAutoSize As Boolean = True
    Private SaveFileName As String

    ''' <summary>
    ''' When false, HtmlText treats every value as plain text and never prepares XML.
    ''' </summary>
    Private _DetectTextFormat As Boolean = True
    Public Property DetectTextFormat() As Boolean
        Get
            Return _DetectTextFormat
        End Get
        Set(value As Boolean)
            _DetectTextFormat = value
        End Set
    End Property

    Public Property HtmlText() As String
        Get
            Return _HtmlText
        End Get
        Set(value As String)
            ' An HTML match anywhere in the text takes priority, so a value containing both
            ' "<html" and an XML declaration counts as HTML.
            Dim isHtml As Boolean = Me.DetectTextFormat AndAlso value IsNot Nothing AndAlso value.IndexOf("<html", StringComparison.OrdinalIgnoreCase) >= 0
            Dim isXml As Boolean = Me.DetectTextFormat AndAlso value IsNot Nothing AndAlso Not isHtml AndAlso value.IndexOf("<?" & "xml", StringComparison.OrdinalIgnoreCase) >= 0
            ' This keeps the window at its current size when XML replaces content that was already
            ' shown.
            If isXml AndAlso Not String.IsNullOrEmpty(_HtmlText) Then IsAutoSize = False
            _HtmlText = value
            ' PrepareXml sets FileName only for an http(s) stylesheet and clears it otherwise, so
            ' the checks below depend on this call coming first.
            If isXml Then PrepareXml(value)
            ' Plain text, and XML with no temp file, is escaped and wrapped: "a<b" becomes
            ' "<html><body><pre>", CRLF, "a&lt;b", CRLF, "</pre></body></html>".
            If Not isXml OrElse String.IsNullOrEmpty(FileName) Then
                If (Not isHtml) AndAlso (value IsNot Nothing) Then
                    value = String.Format(CultureInfo.InvariantCulture, "<html><body><pre>{0}{1}{0}</pre></body></html>", vbCrLf, value.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;"))
                End If
            End If
            If NoHtmlEngine Then
                ' The unwrapped stored text is shown, so the escaping done above never reaches the
                ' text box.
                ShowAsText(_HtmlText)
                Return
            End If
            ' Stopping first cancels any pending navigation before new content is loaded.
            WebBrowser1.Stop()
            If isXml AndAlso Not String.IsNullOrEmpty(FileName) Then
                ' The rewritten XML is loaded from its temp file instead of as a string.
                WebBrowser1.Navigate(New Uri(FileName))
            Else
                WebBrowser1.DocumentText = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Holds the cache paths downloaded during this form's lifetime; the comparison ignores case.
    ''' </summary>
    Private LoadedFiles As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>Mono's WebBrowser has no HTML engine: there the text is shown as it is.</summary>
    Private Shared ReadOnly NoHtmlEngine As Boolean = Type.GetType("Mono.Runtime") IsNot Nothing
    Friend TextView As TextBox

    ''' <summary>Shows the text in a read-only text box in place of the browser.</summary>
    Private Sub ShowAsText(text As String)
        ' The text box is created on first use, fills the browser's parent, and hides the browser
        ' from then on.
        If TextView Is Nothing Then
            TextView = New TextBox() With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill}
            WebBrowser1.Parent.Controls.Add(TextView)
            TextView.BringToFront()
            WebBrowser1.Visible = False
        End If
        TextView.Text = text
    End Sub

    ''' <summary>
    ''' Only http(s) stylesheet references are handled. On a download error, cacheUrl becomes
    ''' Nothing and the original href stays, but the XML is still written to a temp file.
    ''' </summary>
    Private Sub PrepareXml(value As String)
        Dim stylesheetHref As String = GetStylesheetHref(value)
        If stylesheetHref IsNot Nothing AndAlso _
            (stylesheetHref.StartsWith("http://", StringComparison.Ordinal) OrElse _
            stylesheetHref.StartsWith("https://", StringComparison.Ordinal)) Then

            Dim cacheUrl As String = GetCacheUrl(stylesheetHref, FormHtml.TempPath)
            ' A stylesheet is downloaded again when this form has not yet fetched it or the cached
            ' file is gone, so each new form refreshes the cache once.
            If Not LoadedFiles.Contains(cacheUrl) OrElse Not IO.File.Exists(cacheUrl) Then
                Dim wc As WebClient = Nothing
                Try
                    wc = New WebClient
                    wc.DownloadFile(stylesheetHref, cacheUrl)
                    LoadedFiles.Add(cacheUrl)
                Catch ex As Exception
                    cacheUrl = Nothing
                Finally
                    If wc IsNot Nothing Then wc.Dispose()
                End Try
            End If
            If Not String.IsNullOrEmpty(cacheUrl) Then
                Try
                    Dim newHref As String = New Uri(cacheUrl).ToString()
                    ' Every occurrence of the href text is replaced with the file URI of the
                    ' cached copy.
                    value = value.Replace(stylesheetHref, newHref)
                Catch ex As Exception
                End Try
            End If
        Else
            FileName = Nothing
            Return
        End If

        ' Each call creates a new temp file; it is deleted in DocumentCompleted.
        FileName = IO.Path.GetTempFileName()
        File.WriteAllText(FileName, value, UTF8Encoding.UTF8)
    End Sub

    ''' <summary>
    ''' Finds the first xml-stylesheet instruction, then the first double-quoted href after it, and
    ''' returns the text up to the next quote. It returns Nothing if any of these is missing;
    ''' single-quoted hrefs are not matched.
    ''' </summary>
    Private Shared Function GetStylesheetHref(text As String) As String
        Dim index As Integer = text.IndexOf("<?" & "xml-stylesheet", StringComparison.Ordinal)
        If index < 0 Then Return Nothing
        index = text.IndexOf("href=""", index, StringComparison.Ordinal)
        If index < 0 Then Return Nothing
        index += "href=""".Length
        Dim indexEnd As Integer = text.IndexOf(""""c, index)
        If indexEnd < 0 Then Return Nothing
        Return text.Substring(index, indexEnd - index)
    End Function

    ''' <summary>
    ''' Each invalid file-name character becomes "%" plus its code in two hex digits, so ':' becomes
    ''' %3a and '/' becomes %2f. Paths of 260 characters or more are replaced by the 32-character
    ''' MD5 hex of the UTF-8 URL.
    ''' </summary>
    Private Shared Function GetCacheUrl(url As String, dir As String) As String
        Dim builder As New StringBuilder(url)
        For Each chr As Char In IO.Path.GetInvalidFileNameChars
            builder.Replace(chr, "%" & Asc(chr).ToString("x2", CultureInfo.InvariantCulture))
        Next
        Dim path As String = IO.Path.Combine(dir, builder.ToString())
        If path.Length >= 260 Then
            ' MAX_PATH or 256 or less
            Dim bytes As Byte() = UTF8Encoding.UTF8.GetBytes(url)
            Using hasher As MD5 = MD5.Create()
                Dim hashBytes() As Byte = hasher.ComputeHash(bytes)
                builder.Clear()
                For i As Integer = 0 To hashBytes.Length - 1
                    builder.Append(hashBytes(i).ToString("x2", CultureInfo.InvariantCulture))
                Next
            End Using
            path = IO.Path.Combine(dir, builder.ToString())
        End If
        Return path
    End Function

    Private NotInheritable Class NativeMethods

        Private Sub New()
            ' This class cannot be instantiated.
        End Sub

        Friend Shared Sub DisableWebBrowserClick()
            ' The setting applies to the whole process, not just this window or thread.
            CoInternetSetFeatureEnabled(FEATURE_DISABLE_NAVIGATION_SOUNDS, SET_FEATURE_ON_PROCESS, True)
        End Sub

        <DllImport("urlmon.dll", EntryPoint:="CoInternetSetFeatureEnabled", ExactSpelling:=True, CharSet:=CharSet.Auto, SetLastError:=True)> _
        Friend Shared Function CoInternetSetFeatureEnabled(ByVal FeatureEntry As Integer, _
        ByVal dwFlags As Integer, <MarshalAs(UnmanagedType.Bool)> ByVal fEnable As Boolean) As Integer
        End Function

        Private Const FEATURE_DISABLE_NAVIGATION_SOUNDS As Integer = 21
        Private Const SET_FEATURE_ON_THREAD As Integer = 1
        Private Const SET_FEATURE_ON_PROCESS As Integer = 2
        Private Const SET_FEATURE_IN_REGISTRY As Integer = 4
        Private Const SET_FEATURE_ON_THREAD_LOCALMACHINE As Integer = 8
        Private Const SET_FEATURE_ON_THREAD_INTRANET As Integer = &H10
        Private Const SET_FEATURE_ON_THREAD_TRUSTED As Integer = &H20
        Private Const SET_FEATURE_ON_THREAD_INTERNET As Integer = &H40
        Private Const SET_FEATURE_ON_THREAD_RESTRICTED As Integer = &H80
    End Class

End Class
End Namespace
