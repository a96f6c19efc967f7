Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Windows.Forms

Namespace Core
    ''' <summary>
    ''' Translates the program's texts from the language file Path\&lt;prefix&gt;&lt;culture&gt;.txt (e.g. Languages\SaveToDB-de.txt,
    ''' then SaveToDB-de-DE.txt's two-letter form): UTF-8 lines "key&lt;Tab&gt;text". Keys are the strings given to GetString,
    ''' "Form.Control" for a form's controls and "Ribbon.id.attribute" for ribbon XML. A key with no entry, or no file,
    ''' leaves the text as it is. "\r\n" in a text stands for a line break.
    ''' </summary>
    Public NotInheritable Class LocalizationManager

        Private Shared ReadOnly Strings As New Dictionary(Of String, String)
        Private Shared ReadOnly Defaults As New Dictionary(Of String, String)
        Private Shared ReadOnly RibbonAttributes As String() = {"label", "screentip", "supertip", "keytip", "description"}
        Private Shared Prefix As String = ""
        Private Shared _CultureInfo As Globalization.CultureInfo = New Globalization.CultureInfo("en-US")

        Private Sub New()
        End Sub

        Public Shared Property Path As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Languages")

        Public Shared ReadOnly Property CultureInfo As Globalization.CultureInfo
            Get
                Return _CultureInfo
            End Get
        End Property

        Public Shared Function GetString(key As String, ParamArray args() As Object) As String
            If key Is Nothing Then Return Nothing
            Dim text As String = Nothing
            SyncLock Strings
                If Not Strings.TryGetValue(key, text) AndAlso Not Defaults.TryGetValue(key, text) Then text = key
            End SyncLock
            text = text.Replace("\r\n", vbCrLf)
            If args IsNot Nothing AndAlso args.Length > 0 Then text = String.Format(text, args)
            Return text
        End Function

        ''' <summary>Sets the text of a key that has no translation.</summary>
        Public Shared Sub AddString(key As String, text As String)
            SyncLock Strings
                Defaults(key) = text
            End SyncLock
        End Sub

        Public Shared Sub Load(prefix As String, culture As Globalization.CultureInfo)
            LocalizationManager.Prefix = prefix
            Load(culture)
        End Sub

        Public Shared Sub Load(culture As Globalization.CultureInfo)
            _CultureInfo = If(culture, New Globalization.CultureInfo("en-US"))
            SyncLock Strings
                Strings.Clear()
                For Each name As String In New String() {_CultureInfo.Name, _CultureInfo.TwoLetterISOLanguageName}
                    Dim file As String = System.IO.Path.Combine(Path, Prefix & name & ".txt")
                    If Not IO.File.Exists(file) Then Continue For
                    For Each line As String In IO.File.ReadAllLines(file, Encoding.UTF8)
                        Dim i As Integer = line.IndexOf(ControlChars.Tab)
                        If i > 0 Then Strings(line.Substring(0, i)) = line.Substring(i + 1)
                    Next
                    Exit For
                Next
            End SyncLock
        End Sub

        ''' <summary>Translates the texts of a form (or user control), its child controls, tool strip items and grid headers.</summary>
        Public Shared Sub Load(form As Control)
            WalkTexts(form, form.Name, False)
        End Sub

        ''' <summary>Keeps the current texts of a form's controls for the next Save().</summary>
        Public Shared Sub Save(form As Control)
            WalkTexts(form, form.Name, True)
        End Sub

        ''' <summary>Writes every known key with its text to the file of the current prefix and culture.</summary>
        Public Shared Sub Save()
            Dim all As New SortedDictionary(Of String, String)(StringComparer.Ordinal)
            SyncLock Strings
                For Each p In Defaults : all(p.Key) = p.Value : Next
                For Each p In Strings : all(p.Key) = p.Value : Next
            End SyncLock
            Directory.CreateDirectory(Path)
            IO.File.WriteAllLines(System.IO.Path.Combine(Path, Prefix & _CultureInfo.Name & ".txt"),
                all.Select(Function(p) p.Key & vbTab & If(p.Value, "").Replace(vbCrLf, "\r\n")), Encoding.UTF8)
        End Sub

        Private Shared Sub WalkTexts(c As Control, key As String, save As Boolean)
            Dim text As String = TranslateText(key, c.Text, save)
            If text <> c.Text Then c.Text = text
            Dim strip = TryCast(c, ToolStrip)
            If strip IsNot Nothing Then WalkItems(strip.Items, key.Split("."c)(0), save)
            Dim grid = TryCast(c, DataGridView)
            If grid IsNot Nothing Then
                For Each column As DataGridViewColumn In grid.Columns
                    column.HeaderText = TranslateText(key.Split("."c)(0) & "." & column.Name, column.HeaderText, save)
                Next
            End If
            For Each child As Control In c.Controls
                If Not String.IsNullOrEmpty(child.Name) Then WalkTexts(child, key.Split("."c)(0) & "." & child.Name, save)
            Next
        End Sub

        Private Shared Sub WalkItems(items As ToolStripItemCollection, root As String, save As Boolean)
            For Each item As ToolStripItem In items
                If String.IsNullOrEmpty(item.Name) Then Continue For
                Dim text As String = TranslateText(root & "." & item.Name, item.Text, save)
                If text <> item.Text Then item.Text = text
                Dim dropDown = TryCast(item, ToolStripDropDownItem)
                If dropDown IsNot Nothing Then WalkItems(dropDown.DropDownItems, root, save)
            Next
        End Sub

        Private Shared Function TranslateText(key As String, text As String, save As Boolean) As String
            SyncLock Strings
                If save Then
                    If Not String.IsNullOrEmpty(text) Then Defaults(key) = text
                    Return text
                End If
                Dim translated As String = Nothing
                Return If(Strings.TryGetValue(key, translated), translated.Replace("\r\n", vbCrLf), text)
            End SyncLock
        End Function

        ''' <summary>
        ''' Translates the label/screentip/supertip/keytip/description attributes of the ribbon XML; a cloned control
        ''' (idList: clone id to host id) takes the texts of its host.
        ''' </summary>
        Public Shared Function TranslateRibbonXml(ribbonName As String, xml As String, idList As IDictionary(Of String, String)) As String
            Dim doc As XDocument = XDocument.Parse(xml)
            For Each e As XElement In doc.Descendants()
                Dim id As String = CStr(e.Attribute("id"))
                If id Is Nothing Then Continue For
                Dim hostId As String = Nothing
                If idList IsNot Nothing AndAlso idList.TryGetValue(id, hostId) Then id = hostId
                For Each a As XAttribute In e.Attributes().Where(Function(x) RibbonAttributes.Contains(x.Name.LocalName))
                    Dim translated As String = Nothing
                    SyncLock Strings
                        If Strings.TryGetValue(ribbonName & "." & id & "." & a.Name.LocalName, translated) Then a.Value = translated
                    End SyncLock
                Next
            Next
            Return If(doc.Declaration Is Nothing, "", doc.Declaration.ToString()) & doc.ToString(SaveOptions.DisableFormatting)
        End Function

        ''' <summary>Writes the ribbon's texts (not those of clones) with the other keys to the language file.</summary>
        Public Shared Sub SaveRibbonXmlTranslation(ribbonName As String, xml As String, idList As IDictionary(Of String, String))
            For Each e As XElement In XDocument.Parse(xml).Descendants()
                Dim id As String = CStr(e.Attribute("id"))
                If id Is Nothing OrElse (idList IsNot Nothing AndAlso idList.ContainsKey(id)) Then Continue For
                For Each a As XAttribute In e.Attributes().Where(Function(x) RibbonAttributes.Contains(x.Name.LocalName))
                    AddString(ribbonName & "." & id & "." & a.Name.LocalName, a.Value)
                Next
            Next
            Save()
        End Sub

        ''' <summary>The culture of a name, or defaultCulture (en-US when Nothing) for an empty or unknown name.</summary>
        Public Shared Function GetCultureInfoByName(name As String, defaultCulture As Globalization.CultureInfo) As Globalization.CultureInfo
            If Not String.IsNullOrEmpty(name) Then
                Try
                    Return New Globalization.CultureInfo(name)
                Catch ex As ArgumentException
                End Try
            End If
            Return If(defaultCulture, New Globalization.CultureInfo("en-US"))
        End Function

        ''' <summary>English and the cultures of the language files in Path, whatever their prefix.</summary>
        Public Shared Function InstalledCultures() As List(Of Globalization.CultureInfo)
            Return AvailableInterfaceCultures("")
        End Function

        ''' <summary>English and the cultures of the language files of a prefix in Path, in name order.</summary>
        Public Shared Function AvailableInterfaceCultures(prefix As String) As List(Of Globalization.CultureInfo)
            Dim known As New HashSet(Of String)(Globalization.CultureInfo.GetCultures(CultureTypes.AllCultures).Select(Function(c) c.Name), StringComparer.OrdinalIgnoreCase)
            Dim names As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)
            If Directory.Exists(Path) Then
                For Each file As String In Directory.GetFiles(Path, prefix & "*.txt")
                    Dim name As String = System.IO.Path.GetFileNameWithoutExtension(file).Substring(prefix.Length)
                    ' With no prefix given, the culture is what follows the first "-" that leaves a culture name.
                    Do While Not known.Contains(name) AndAlso name.Contains("-")
                        name = name.Substring(name.IndexOf("-"c) + 1)
                    Loop
                    If known.Contains(name) AndAlso name <> "" AndAlso Not name.StartsWith("en", StringComparison.OrdinalIgnoreCase) Then names.Add(name)
                Next
            End If
            Dim result As New List(Of Globalization.CultureInfo) From {New Globalization.CultureInfo("en")}
            result.AddRange(names.Select(Function(n) New Globalization.CultureInfo(n)))
            Return result
        End Function

    End Class
End Namespace
