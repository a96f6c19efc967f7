Imports System
Imports System.Collections.Generic
Imports System.Text.RegularExpressions

Namespace Galtario.Data
''' <summary>
''' Utility methods related to a text-file data source
''' </summary>
Public NotInheritable Class TextParser

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Matches a brace-wrapped placeholder whose first character is a word character, dot or
    ''' underscore, so "{}" and "{ x}" are never matched.
    ''' </summary>
    Public Const ParameterPattern As String = "({[\w._][^}]*})"

    Public Shared Sub ExtractParameters(query As String,
                    parameterNames As IList(Of String),
                    defaultValues As IDictionary(Of String, String))

        DbSqlParser.ExtractParameters(query,
                ParameterPattern,
                parameterNames,
                defaultValues)
    End Sub

    Public Shared Sub ExtractParameterValues(queryFormat As String,
                    query As String,
                    values As IDictionary(Of String, String))

        DbSqlParser.ExtractParameterValues(queryFormat,
                                            ParameterPattern,
                                            query,
                                            values)
    End Sub

    ''' <summary>
    ''' Replace placeholders with the query with values
    ''' </summary>
    ''' <param name="query">
    ''' A query template containing placeholders
    ''' </param>
    ''' <param name="values">
    ''' Values dictionary
    ''' </param>
    ''' <returns>
    ''' The original query with the placeholders replaced with the values.
    ''' Nothing if the original query is empty.
    ''' </returns>
    ''' <remarks>
    ''' If a placeholder contains the equal sign
    ''' the placeholder is split into the name and the default value.
    ''' The syntax is:<br/>
    ''' {name}<br/>
    ''' or<br/>
    ''' {name=default value}<br/>
    ''' If the name is found in the dictionary the placeholder is replaced with the corresponding value.
    ''' If the name is not found the placeholder is replaced with the default value
    ''' or with an empty string if there is no default value.
    ''' </remarks>
    Public Shared Function BuildQuery(query As String, values As IDictionary(Of String, Object)) As String
        Return TextParser.ExpandQuery(query, ParameterPattern, values)
    End Function ' BuildQuery

    ''' <summary>
    ''' Replace placeholders with the query with values
    ''' </summary>
    ''' <param name="commandText">
    ''' A query template containing placeholders
    ''' </param>
    ''' <param name="parameterPattern">
    ''' A Regex query to isolate the placeholders
    ''' </param>
    ''' <param name="values">
    ''' Values dictionary
    ''' </param>
    ''' <returns>
    ''' The original query with the placeholders replaced with the values.
    ''' Nothing if the original query is empty.
    ''' </returns>
    ''' <remarks>
    ''' If a placeholder contains the equal sign
    ''' the placeholder is split into the name and the default value.
    ''' The syntax is:<br/>
    ''' {name}<br/>
    ''' or<br/>
    ''' {name=default value}<br/>
    ''' If the name is found in the dictionary the placeholder is replaced with the corresponding value.
    ''' If the name is not found the placeholder is replaced with the default value
    ''' or with an empty string if there is no default value.
    ''' </remarks>
    Public Shared Function ExpandQuery(commandText As String,
                    parameterPattern As String,
                    values As IDictionary(Of String, Object)
                    ) As String
        If String.IsNullOrEmpty(commandText) Then
            Return Nothing
        End If

        Dim regex As New Regex(parameterPattern)
        Dim parameterNames As New List(Of String)

        For Each match As Match In regex.Matches(commandText & " ")
            parameterNames.Add(match.Groups(1).Value)
        Next

        ' With no placeholders only literal "{}" pairs are stripped, since the pattern never
        ' matches them.
        If (parameterNames.Count = 0) Then
            ' no parameters
            ' just remove empty {}
            Return commandText.Replace("{}", "")
        End If

        Dim name As String
        Dim defaultValue As String

        Dim expandedValue As Object = Nothing
        ' String.Replace swaps every occurrence, so a placeholder repeated in the text is filled
        ' on its first pass and later duplicates find nothing to replace.
        For Each parameterName As String In parameterNames

            ' find the parameter names in the commandText

            name = parameterName.Replace("{", "").Replace("}", "")
            ' find the equals sign in the name
            ' split the placeholder into the name and the default value
            Dim index As Integer = name.IndexOf("="c)
            ' No '=' or '=' as the first character: the whole text is the name and the default is
            ' empty.
            If (index < 1) Then
                defaultValue = String.Empty
            ElseIf (index = (parameterName.Length - 1)) Then
                defaultValue = String.Empty
                name = name.Substring(0, index)
            Else
                ' Example: "{id=5}" gives name "id" and default "5". Only the first '=' splits, so
                ' "{a=b=c}" defaults to "b=c".
                defaultValue = name.Substring(index + 1)
                name = name.Substring(0, index)
            End If

            ' A missing dictionary or key takes the default. A key present with Nothing becomes an
            ' empty string, never the default.
            If (values Is Nothing) Then
                expandedValue = defaultValue
            ElseIf Not values.TryGetValue(name, expandedValue) Then
                expandedValue = defaultValue
            ElseIf expandedValue Is Nothing Then
                expandedValue = String.Empty
            End If

            ' replace the placeholder with the value
            commandText = commandText.Replace(parameterName, expandedValue.ToString())
        Next

        ' remove empty {}
        Return commandText.Replace("{}", "")
    End Function

    ''' <summary>
    ''' Parses the procedure command text to get parameter names.
    ''' </summary>
    ''' <param name="commandText"></param>
    ''' <param name="name"></param>
    ''' <param name="parameters"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' The command text is expected in the form:<br/>
    ''' procedurename(param1Name param1Value, param2Name param2Value ..)
    ''' </remarks>
    Friend Shared Function ParseProcedureParameters(commandText As String,
                              ByRef name As String,
                              parameters As IList(Of String)
                              ) As Boolean

        ' Empty text returns False and leaves name and parameters untouched.
        If (String.IsNullOrEmpty(commandText)) Then
            Return False
        End If

        ' preliminary trim the command
        commandText = commandText.Trim()
        ' the offset to search in
        Dim index As Integer = 0

        ' The search for the end of the name starts at the closing quote, so characters inside the
        ' quoted prefix cannot end it.
        If commandText.StartsWith("'", StringComparison.Ordinal) Then
            ' commandText contains the code page: "'171'; procedure(..).."
            ' find the name offset
            index = commandText.IndexOf("'", 1, StringComparison.Ordinal)
            ' if not found just use the index 0
            If index < 0 Then
                index = 0
            End If
        End If

        index = commandText.IndexOfAny(New Char() {" "c, "("c}, index)

        ' No space or bracket: the whole trimmed text is the name and no parameters are added.
        If (index < 0) Then
            ' command consists of the procedure name only
            name = commandText
            Return True
        End If

        ' extract the procedure name
        name = commandText.Substring(0, index)

        ' get the command tail
        commandText = commandText.Substring(index).Trim()

        ' if the tail starts with the left bracket
        ' extract the bracket content
        If (commandText.StartsWith("(", StringComparison.Ordinal)) Then
            ' extract the parameters from brackets
            index = commandText.LastIndexOf(")"c)
            ' An opening bracket without a closing one fails, but name has already been set.
            If (index < 0) Then
                Return False
            End If
            ' LastIndexOf keeps brackets nested inside values, and anything after the last ')' is
            ' dropped. Example: "(a (1), b 2) x" yields "a (1), b 2".
            commandText = commandText.Substring(1, index - 1)
        End If

        ' there may be many parameters in the tail
        ' if there is no spaces around the equal sign
        ' "name=value, name=value, name=value .."
        Dim pieces() As String = commandText.Split(New Char() {","c})

        ' the byte array field value may be quoted and contain the spaces
        Dim stringValue As Boolean = False
        ' Running count of double quotes across the pieces of one quoted value. The value closes
        ' only when this count is even.
        Dim subtotal As Integer = 0

        ' A piece with an odd number of double quotes opens a quoted value that the comma split
        ' broke apart. The following pieces are appended to that same entry until the quotes
        ' balance.
        For Each piece As String In pieces
            ' This character would normally never by an issue with OLE Db
            ' unless the actual value contains a double quote
            ' we do not handle ' in the same way 'abc", 'abc', "abc'
            ' it is either " or nothing
            Dim subcount As Integer = GetCharCount(piece, """"c)
            subtotal += subcount

            If (stringValue) Then
                parameters(parameters.Count - 1) &= "," & piece
                ' artificial one line code
                If (piece.TrimEnd().EndsWith("""", StringComparison.Ordinal) AndAlso subtotal / 2 = subtotal \ 2) Then
                    subtotal = 0
                    stringValue = False
                End If

            Else
                parameters.Add(piece)
                ' A piece with no quotes or an even number of them is complete on its own.
                If (subcount = 0 OrElse subcount / 2 = subcount \ 2) Then
                    Continue For
                End If
                stringValue = True
            End If

        Next

        ' Entries already added stay in the list when False is returned.
        If (stringValue) Then
            ' Missing string closing quote
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Counts the occurrences of a specified character in a string.
    ''' </summary>
    ''' <param name="s"></param>
    ''' <param name="c"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetCharCount(ByVal s As String, c As Char) As Integer
        ' Example: "axbx" with 'x' gives 4 - 2 = 2.
        Return Len(s) - Len(Replace(s, c, ""))
    End Function

End Class ' TextParser
End Namespace ' Galtario.Data
