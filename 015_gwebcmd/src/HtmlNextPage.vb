' Finds the address of the next page of a paged HTML listing. Links are collected as href, rel and
' text, either from a WebBrowser document the HTML is written into, from a late-bound document
' object's anchors, or by regular expressions when the control has no document. Every path ends in
' ParseNextLink, which picks one link. A rel="next" link wins; otherwise numbered links whose href
' holds a query are read as a pager. Hrefs starting with "about:/" are rebased onto the site root
' of the current page address.
Imports System.Diagnostics 'Conditional attribute
Imports System.IO
Imports System.Text
Imports System.Windows.Forms 'WebBrowser, HtmlElement

Friend NotInheritable Class HtmlNextPage

    Private Sub New()
    End Sub

    ''' <summary> Test method for GetNextLink </summary>
    <Conditional("DEBUG")>
    Friend Shared Sub PrintNextLink(ByVal fileName As String, inputEncoding As Encoding, ByVal url As String)
        ' Calls to this method are dropped unless DEBUG is defined; the file name and the link
        ' found are written to the console.
        Dim nextLink As String = Nothing
        GetNextLink(fileName, inputEncoding, url, nextLink)
        Console.WriteLine("{0} - {1}", Path.GetFileName(fileName), nextLink)
    End Sub

    ''' <summary>
    ''' Calls to this overload are also compiled only under DEBUG, so in other builds a caller's
    ''' nextUrl is left as it was; a Nothing encoding falls back to Encoding.Default.
    ''' </summary>
    <Conditional("DEBUG")>
    Friend Shared Sub GetNextLink(ByVal fileName As String, inputEncoding As Encoding, ByVal url As String, ByRef nextUrl As String)
        GetNextLink(File.ReadAllText(fileName, If(inputEncoding, Encoding.Default)), url, nextUrl)
    End Sub

    ''' <summary> Gets location of next page from collection of links </summary>
    Friend Shared Sub GetNextLink(ByVal text As String, ByVal url As String, ByRef nextUrl As String)
        Using browser As New WebBrowser()
            browser.DocumentText = ""
            ' Suppressing script errors keeps scripts in the written page from raising dialogs
            ' while the links are read.
            browser.ScriptErrorsSuppressed = True
            If browser.Document Is Nothing Then
                ' No HTML engine behind the control (Mono): the links are read from the text itself.
                nextUrl = ParseNextLink(url, ReadLinks(text))
                Return
            End If
            ' OpenNew(True) replaces the blank document, and Write parses the given text so that
            ' its Links collection can be read.
            Dim doc As HtmlDocument = browser.Document.OpenNew(True)
            doc.Write(text)
            GetNextLink(doc, url, nextUrl)
        End Using
    End Sub

    ''' <summary>
    ''' Reads the document's Links collection into PageLink entries and hands them with the page
    ''' address to ParseNextLink.
    ''' </summary>
    Friend Shared Sub GetNextLink(ByVal doc As HtmlDocument, ByVal url As String, ByRef nextUrl As String)
        Dim links As New List(Of PageLink)
        For Each elem As HtmlElement In doc.Links
            Dim href As String = Trim(elem.GetAttribute("href")).Trim()
            Dim rel As String = Trim(elem.GetAttribute("rel")).Trim()
            Dim value As String = Trim(elem.InnerText).Trim()
            ' Links with an empty href or no visible text, such as image-only links, are not
            ' candidates.
            If Not String.IsNullOrEmpty(href) AndAlso Not String.IsNullOrEmpty(value) Then

                links.Add(New PageLink() With {.Href = href, .Rel = rel, .Value = value})
            End If
        Next
        nextUrl = ParseNextLink(url, links)
    End Sub

    ''' <summary>The &lt;a&gt; links of an HTML text with their href, rel and text, as GetNextLink reads them from a document.</summary>
    Private Shared Function ReadLinks(ByVal text As String) As List(Of PageLink)
        Dim links As New List(Of PageLink)
        ' Group 1 is the attribute text of the opening tag and group 2 the content up to the first
        ' following </a>; Singleline lets that content span lines and IgnoreCase accepts <A>.
        For Each m As RegularExpressions.Match In RegularExpressions.Regex.Matches(text, "<a\b([^>]*)>(.*?)</a>", RegularExpressions.RegexOptions.IgnoreCase Or RegularExpressions.RegexOptions.Singleline)
            Dim href As String = GetTagAttribute(m.Groups(1).Value, "href")
            ' Inner tags are stripped and entities decoded before trimming, so content such as
            ' <b>2</b> yields the text 2.
            Dim value As String = Net.WebUtility.HtmlDecode(RegularExpressions.Regex.Replace(m.Groups(2).Value, "<[^>]*>", "")).Trim()
            If Not String.IsNullOrEmpty(href) AndAlso Not String.IsNullOrEmpty(value) Then
                links.Add(New PageLink() With {.Href = Net.WebUtility.HtmlDecode(href), .Rel = GetTagAttribute(m.Groups(1).Value, "rel"), .Value = value})
            End If
        Next
        Return links
    End Function

    Private Shared Function GetTagAttribute(ByVal attributes As String, ByVal name As String) As String
        ' Only one of the three alternatives (double-quoted, single-quoted, unquoted) can match,
        ' so joining the groups gives that value; e.g. href='x?p=2' gives x?p=2, and a missing
        ' attribute gives an empty string.
        Dim m = RegularExpressions.Regex.Match(attributes, "\b" & name & "\s*=\s*(?:""([^""]*)""|'([^']*)'|([^\s>]+))", RegularExpressions.RegexOptions.IgnoreCase)
        Return If(m.Success, (m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value).Trim(), "")
    End Function

    ''' <summary>
    ''' Gives the same result as the HtmlDocument overload, but from any object exposing anchors,
    ''' innerText and getAttribute through late binding; Rel is never set here, so the rel="next"
    ''' check cannot match on this path.
    ''' </summary>
    Friend Shared Sub GetIeNextLink(ByVal doc As Object, ByVal url As String, ByRef nextUrl As String)
        Dim links As New List(Of PageLink)

        For Each elem As Object In DirectCast(CallByName(doc, "anchors", CallType.Get), System.Collections.IEnumerable)
            Dim href As String = GetAttributeText(elem, "href")
            Dim value As String = Trim(CStr(CallByName(elem, "innerText", CallType.Get)))
            If Not String.IsNullOrEmpty(href) AndAlso Not String.IsNullOrEmpty(value) Then
                links.Add(New PageLink() With {.Href = href, .Value = value})
            End If
        Next
        nextUrl = ParseNextLink(url, links)

    End Sub

    Private Shared Function GetAttributeText(ByVal element As Object, ByVal name As String) As String
        Dim attr As Object = CallByName(element, "getAttribute", CallType.Get, name)
        Debug.WriteLine(attr)
        ' A non-string attribute result, including Nothing, becomes Nothing and so drops the link.
        Return If(TypeOf attr Is String, CStr(attr).Trim(), Nothing)
    End Function

    Private Shared Function ParseNextLink(ByVal url As String, links As List(Of PageLink)) As String
        ' Returns the chosen href or Nothing. rootUrl keeps only the scheme, host and port of url
        ' plus "/"; an empty or unparsable url leaves it as "/".
        Dim rootUrl As String = "/"
        If Not String.IsNullOrEmpty(url) Then
            Try
                Dim parsedUri As New Uri(url)
                rootUrl = parsedUri.GetLeftPart(UriPartial.Authority) & "/"
            Catch ex As Exception
            End Try
        End If

        'first look for rel="next"
        For Each l As PageLink In links
            ' The first link whose rel is "next", in any letter case, wins outright.
            If String.Equals(l.Rel, "next", StringComparison.OrdinalIgnoreCase) Then
                Return l.Href.Replace("about:/", rootUrl)
            End If
        Next

        Dim last As PageLink = Nothing
        Dim firstIndex As PageLink = Nothing
        Dim firstIndexValue As Integer = -1
        Dim lastIndexValue As Integer = -1
        Dim prevIndexValue As Integer = -1
        Dim firstNonIndexCount As Integer = 0
        Dim lastNonIndexCount As Integer = 0

        ' Only links whose href holds a query and whose text is a whole number count as page
        ' numbers. The first gap in the numbering ends the search: numbers 1, 2, 3, 5 return the
        ' link of 5.
        For Each l As PageLink In links
            If l.Href.Contains("?") Then
                Dim index As Integer
                If Integer.TryParse(l.Value, index) Then
                    lastIndexValue = index
                    last = l
                    If firstIndexValue = -1 Then
                        firstIndexValue = lastIndexValue
                        firstIndex = l
                    Else
                        If prevIndexValue <> lastIndexValue - 1 Then
                            Return l.Href.Replace("about:/", rootUrl)
                        End If
                    End If
                    prevIndexValue = lastIndexValue
                End If
            End If
        Next

        If last Is Nothing Then
            Return Nothing
        End If

        ' With no gap, numbers ending at 1 or starting at 1 give no next page, while a single link
        ' numbered 2 is returned.
        If lastIndexValue = 1 Then
            Return Nothing
        End If

        If firstIndexValue = lastIndexValue AndAlso lastIndexValue = 2 Then
            Return firstIndex.Href.Replace("about:/", rootUrl)
        End If

        If firstIndexValue = 1 Then
            Return Nothing
        End If

        ' Counts non-numeric links sharing the href of the first and of the last numbered link.
        ' Across the branches below, the result is the first numbered link only when its number is
        ' 2 and no non-numeric link shares the last one's href; e.g. numbers 2, 3, 4 with no such
        ' links return the link of 2.
        For Each l As PageLink In links
            Dim index As Integer
            If String.Equals(l.Href, firstIndex.Href, StringComparison.Ordinal) AndAlso Not Integer.TryParse(l.Value, index) Then
                firstNonIndexCount += 1
            End If
            If String.Equals(l.Href, last.Href, StringComparison.Ordinal) AndAlso Not Integer.TryParse(l.Value, index) Then
                lastNonIndexCount += 1
            End If
        Next
        If firstNonIndexCount > 0 AndAlso lastNonIndexCount > 0 Then
            Return Nothing
        End If
        If firstNonIndexCount = 0 AndAlso lastNonIndexCount > 0 Then
            Return Nothing
        End If
        If firstNonIndexCount > 0 AndAlso lastNonIndexCount = 0 Then
            If firstIndexValue = 2 Then
                Return firstIndex.Href.Replace("about:/", rootUrl)
            End If
            Return Nothing
        Else
            If firstIndexValue = 2 Then
                Return firstIndex.Href.Replace("about:/", rootUrl)
            End If
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' One candidate link; the debugger shows it as Href=Value.
    ''' </summary>
    <DebuggerDisplay("{Href}={Value}")>
    Private Class PageLink
        Public Property Href As String
        Public Property Value As String
        Public Property Rel As String
    End Class

End Class
