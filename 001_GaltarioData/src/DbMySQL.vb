' Turns the text of a MySQL routine declaration into parameter metadata, then into SQL that
' returns that metadata as rows. GetParameterSectionFromDeclaration cuts out the text between a
' declaration's outer parentheses. ParseParamList splits that text at top-level commas and passes
' each piece to ParseDeclaration, which fills a ParameterData with mode, name, type and size.
' ParamListParser runs the resulting list through AppendParameter, writing one SELECT per
' parameter joined by UNION inside a parenthesised derived table. No state is kept between calls.
Imports System.Text

Namespace Galtario.Data
Friend NotInheritable Class DbMySQL

    Private Sub New()

    End Sub

    ''' <summary>
    ''' Matches parentheses by depth, starting at 1 for the first '(' and stepping to whichever of
    ''' the next '(' or ')' comes first. Example: for "p(a INT, b DECIMAL(10,2))" the inner '('
    ''' raises the depth to 2, the two ')' bring it back to 0, and parameterSection becomes "a INT,
    ''' b DECIMAL(10,2)".
    ''' </summary>
    Friend Shared Function GetParameterSectionFromDeclaration(ByVal s As String, ByRef parameterSection As String) As Boolean
        'Return True if the parameter is followed by method parameters.
        parameterSection = Nothing
        Dim startParameterListPosition As Integer = s.IndexOf("("c)
        Dim endParameterListPosition As Integer = s.IndexOf(")"c)
        If startParameterListPosition < 0 OrElse endParameterListPosition < 0 OrElse endParameterListPosition < startParameterListPosition Then
            Return False
        End If
        Dim initialPosition As Integer = startParameterListPosition
        Dim endParameterSection As Integer = -1 'When positive value has been found, endParameterSection will point to the next character after the end of the parameter.
        Dim parameterCount As Integer = 1
        startParameterListPosition = s.IndexOf("("c, startParameterListPosition + 1)
        Do While parameterCount > 0 AndAlso endParameterListPosition >= 0
            If startParameterListPosition < 0 AndAlso endParameterListPosition < 0 Then
                Exit Do
            End If
            If startParameterListPosition < 0 Then 'endParameterListPosition >= 0
                parameterCount -= 1
                endParameterSection = endParameterListPosition
                endParameterListPosition = s.IndexOf(")"c, endParameterListPosition + 1)
                Continue Do
            ElseIf endParameterListPosition < 0 Then ' startParameterListPosition >= 0
                Exit Do
            ElseIf endParameterListPosition < startParameterListPosition Then
                parameterCount -= 1
                endParameterSection = endParameterListPosition
                endParameterListPosition = s.IndexOf(")"c, endParameterListPosition + 1)
                Continue Do
            Else
                parameterCount += 1
                startParameterListPosition = s.IndexOf("("c, startParameterListPosition + 1)
            End If
        Loop
        If endParameterSection < 0 Then
            Return False
        End If
        ' The section is stored before the depth check, so unbalanced text still yields the part
        ' up to the last ')' seen while the function returns False.
        parameterSection = s.Substring(initialPosition + 1, endParameterSection - initialPosition - 1)
        If parameterCount > 0 Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Expects one declaration shaped as [mode] name type[(size)]; text with no space at all makes
    ''' Substring(0, -1) throw. Example: "OUT `total` DECIMAL(10,2)" gives precision 10, scale 2,
    ''' type DECIMAL, mode OUT and name total.
    ''' </summary>
    Private Shared Function ParseDeclaration(ByVal s As String, ByVal ordinalPosition As Integer) As ParameterData
        Dim paramData As New ParameterData
        paramData.ORDINAL_POSITION = ordinalPosition
        Dim i As Integer = s.IndexOf("("c)
        If i > 0 Then
            paramData.CHARACTER_MAXIMUM_LENGTH = s.Substring(i + 1, s.IndexOf(")"c) - i - 1)
            s = s.Substring(0, i).Trim
            ' A comma means precision and scale, as in (10,2); the length is then cleared so only
            ' one kind of size reaches the SQL.
            If paramData.CHARACTER_MAXIMUM_LENGTH.IndexOf(","c) > 0 Then
                paramData.NUMERIC_SCALE = paramData.CHARACTER_MAXIMUM_LENGTH.Substring(paramData.CHARACTER_MAXIMUM_LENGTH.IndexOf(","c) + 1)
                paramData.NUMERIC_PRECISION = paramData.CHARACTER_MAXIMUM_LENGTH.Substring(0, paramData.CHARACTER_MAXIMUM_LENGTH.IndexOf(","c))
                paramData.CHARACTER_MAXIMUM_LENGTH = Nothing
            End If
        End If
        i = s.LastIndexOf(" "c)
        paramData.DATA_TYPE = s.Substring(i + 1)
        s = s.Substring(0, i).Trim
        i = s.IndexOf(" "c)
        If i >= 0 Then
            paramData.PARAMETER_NAME = s.Substring(i + 1).Trim
            paramData.PARAMETER_MODE = s.Substring(0, i)
        Else
            paramData.PARAMETER_NAME = s
            paramData.PARAMETER_MODE = "IN"
        End If
        paramData.PARAMETER_NAME = paramData.PARAMETER_NAME.Replace("`", "")
        Return paramData
    End Function

    ''' <summary>
    ''' Doubling single quotes keeps the value inside a '...' literal; Nothing passes through, and
    ''' String.Format writes it as empty, giving ''.
    ''' </summary>
    Private Shared Function EscapeLiteral(ByVal value As String) As String
        If value Is Nothing Then
            Return Nothing
        End If
        Return value.Replace("'", "''")
    End Function

    Private Shared Sub AppendParameter(ByVal sb As StringBuilder, ByVal schema As String, ByVal name As String, ByVal parameter As ParameterData)
        ' Ordinal 1 opens the derived table and later parameters join it with UNION, so the list
        ' must be numbered from 1, as ParseParamList numbers it.
        If parameter.ORDINAL_POSITION = 1 Then
            sb.Append("(SELECT" & vbCrLf)
        Else
            sb.Append("UNION SELECT")
        End If
        sb.AppendFormat(" '{0}' AS SPECIFIC_SCHEMA", EscapeLiteral(schema))
        sb.AppendFormat(", '{0}' AS SPECIFIC_NAME", EscapeLiteral(name))
        sb.AppendFormat(", {0} AS ORDINAL_POSITION", parameter.ORDINAL_POSITION)
        sb.AppendFormat(", '{0}' AS PARAMETER_MODE", EscapeLiteral(parameter.PARAMETER_MODE))
        sb.AppendFormat(", '{0}' AS PARAMETER_NAME", EscapeLiteral(parameter.PARAMETER_NAME))
        sb.AppendFormat(", '{0}' AS DATA_TYPE", EscapeLiteral(parameter.DATA_TYPE))
        sb.AppendFormat(", {0} AS CHARACTER_MAXIMUM_LENGTH", If(String.IsNullOrEmpty(parameter.CHARACTER_MAXIMUM_LENGTH), "NULL", parameter.CHARACTER_MAXIMUM_LENGTH))
        sb.AppendFormat(", {0} AS NUMERIC_PRECISION", If(String.IsNullOrEmpty(parameter.NUMERIC_PRECISION), "NULL", parameter.NUMERIC_PRECISION))
        sb.AppendFormat(", {0} AS NUMERIC_SCALE", If(String.IsNullOrEmpty(parameter.NUMERIC_SCALE), "NULL", parameter.NUMERIC_SCALE))
        sb.AppendLine()
    End Sub

    Friend Shared Function ParamListParser(ByVal schema As String, ByVal name As String, ByVal paramList As String) As String
        'Return a sql string to parse MySQL procedure parameters.
        Dim parameterList As IList(Of ParameterData) = DbMySQL.ParseParamList(paramList)
        Dim sb As New StringBuilder
        For Each Parameter As ParameterData In parameterList
            AppendParameter(sb, schema, name, Parameter)
        Next
        ' The closing ')' is added only when a parameter was written, so an empty or blank list
        ' returns an empty string.
        If sb.Length > 0 Then
            sb.Append(")")
        End If
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Splits at commas outside a type's parentheses and numbers the pieces from 1. Example: "a
    ''' DECIMAL(10,2), b INT" skips the comma inside (10,2) and yields two entries.
    ''' </summary>
    Friend Shared Function ParseParamList(ByVal paramList As String) As IList(Of ParameterData)
        Dim result As New List(Of ParameterData)
        Dim s As String = paramList.Trim.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ").Replace(vbTab, " ")
        Dim i As Integer = 0
        Dim startParenthesisPosition As Integer = s.IndexOf("("c)
        Dim endParenthesisPosition As Integer = s.IndexOf(")"c)
        Dim commaPosition As Integer = s.IndexOf(","c)
        Do While commaPosition > 0
            If commaPosition > startParenthesisPosition AndAlso commaPosition > endParenthesisPosition Then
                result.Add(ParseDeclaration(s.Substring(i, commaPosition - i).Trim, result.Count + 1))
                i = commaPosition + 1
                commaPosition = s.IndexOf(","c, commaPosition + 1)
                startParenthesisPosition = s.IndexOf("("c, i)
                endParenthesisPosition = s.IndexOf(")"c, i)
            ElseIf commaPosition > startParenthesisPosition AndAlso commaPosition < endParenthesisPosition Then
                ' The comma lies inside parentheses, so the search jumps to the first comma after
                ' the ')'; the parenthesis positions refresh once that comma is accepted.
                commaPosition = s.IndexOf(","c, endParenthesisPosition + 1)
            Else
                result.Add(ParseDeclaration(s.Substring(i, commaPosition - i).Trim, result.Count + 1))
                i = commaPosition + 1
                commaPosition = s.IndexOf(","c, commaPosition + 1)
            End If
        Loop
        ' Adds the text after the last separator; a trailing comma leaves i at the end of the
        ' string, so no empty entry is added.
        If i < s.Length Then
            result.Add(ParseDeclaration(s.Substring(i).Trim, result.Count + 1))
        End If
        Return result
    End Function

    ''' <summary>
    ''' Field names match the column aliases AppendParameter writes; sizes stay strings so they
    ''' reach the SQL as written.
    ''' </summary>
    Friend Structure ParameterData
        Friend PARAMETER_NAME As String
        Friend ORDINAL_POSITION As Integer
        Friend PARAMETER_MODE As String
        Friend DATA_TYPE As String
        Friend CHARACTER_MAXIMUM_LENGTH As String
        Friend NUMERIC_PRECISION As String
        Friend NUMERIC_SCALE As String
    End Structure

End Class
End Namespace
