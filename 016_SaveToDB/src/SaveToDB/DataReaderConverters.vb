Imports System.Text

Namespace SaveToDB
''' <summary>
''' Writes the rows of a data reader as CSV text with a header row; values that hold the
''' separator, a quote or a line break are quoted.
''' </summary>
Friend Class DataReaderToCsvConverter
    Friend Property Separator As String = ";"
    Friend Property Result As String

    Friend Sub ConvertDataReader(ByVal reader As IDataReader)
        Dim sb As New StringBuilder()
        Dim names(reader.FieldCount - 1) As String
        For i As Integer = 0 To reader.FieldCount - 1
            names(i) = Quote(reader.GetName(i))
        Next
        sb.AppendLine(String.Join(Separator, names))
        While reader.Read()
            For i As Integer = 0 To reader.FieldCount - 1
                If i > 0 Then sb.Append(Separator)
                If Not reader.IsDBNull(i) Then sb.Append(Quote(Convert.ToString(reader.GetValue(i), Globalization.CultureInfo.InvariantCulture)))
            Next
            sb.AppendLine()
        End While
        Result = sb.ToString()
    End Sub

    Private Function Quote(ByVal value As String) As String
        If value.IndexOfAny({""""c, ControlChars.Cr, ControlChars.Lf}) < 0 AndAlso value.IndexOf(Separator, StringComparison.Ordinal) < 0 Then Return value
        Return """" & value.Replace("""", """""") & """"
    End Function
End Class

''' <summary>
''' Fills an HTML page template: {title}, {description} and {table} are replaced by the given
''' texts, title and description HTML-encoded.
''' </summary>
Friend NotInheritable Class DataReaderToXmlConverter
    Private Sub New()
    End Sub

    Friend Shared Function MakeHtml(ByVal template As String, ByVal title As String, ByVal description As String, ByVal tableHtml As String) As String
        Return template.Replace("{title}", Net.WebUtility.HtmlEncode(title)) _
            .Replace("{description}", Net.WebUtility.HtmlEncode(description)) _
            .Replace("{table}", tableHtml)
    End Function
End Class
End Namespace
