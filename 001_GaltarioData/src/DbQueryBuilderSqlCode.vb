Imports System.Text
Imports System.Text.RegularExpressions
Namespace Galtario.Data
    ''' <summary>Query builder for database code</summary>
    Public NotInheritable Class DbQueryBuilderSqlCode
        Implements IDbQueryBuilderProcedure

        Private Server As DbServer
        Private CommandText As String

        ''' <summary>Creates a query builder for procedures or code</summary>
        ''' <param name="server">Database server</param>
        ''' <param name="commandText">Database code</param>
        ''' <exception cref="ArgumentNullException">server or commandText parameter is null</exception>
        Public Sub New(server As DbServer, commandText As String)
            If server Is Nothing Then
                Throw New ArgumentNullException("server")
            End If
            If commandText Is Nothing Then
                Throw New ArgumentNullException("commandText")
            End If
            Me.Server = server
            ' The normalized text is stored once, so every later Query call expands the same text.
            Me.CommandText = DbSqlHelper.FormatSqlLineEnd(commandText)
        End Sub

        ''' <summary>Expands the code</summary>
        ''' <param name="values">Values to insert into the query, if the query or the procedure has parameters</param>
        ''' <returns>Code with parameters</returns>
        ''' <exception cref="ArgumentNullException">values parameter is null</exception>
        Public Function Query(values As IDictionary(Of String, Object)) As String Implements IDbQueryBuilderProcedure.Query
            If values Is Nothing Then Throw New ArgumentNullException("values")
            Return ExpandDbCodeQuery(Me.Server, Me.CommandText, values)
        End Function

        ''' <summary>Expands the query or procedure with parameters</summary>
        ''' <param name="server">Database server</param>
        ''' <param name="commandText">Raw query or procedure to expand</param>
        ''' <param name="values">Values to insert into the query or procedure if it has parameters</param>
        ''' <returns>Expanded query</returns>
        ''' <exception cref="ArgumentNullException">server or values parameter is null, but commandText is not empty or null</exception>
        Public Shared Function ExpandDbCodeQuery(server As DbServer, commandText As String, values As IDictionary(Of String, Object)) As String
            ' Null or empty code is returned as it is before the server and values checks, so null
            ' arguments are accepted in that case.
            If String.IsNullOrEmpty(commandText) Then Return commandText
            If server Is Nothing Then Throw New ArgumentNullException("server")
            If values Is Nothing Then Throw New ArgumentNullException("values")
            Dim pattern As New Regex(server.SqlParameterPattern)
            ' Query variables
            Dim declaredVariables As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim queryVariables As New List(Of String)
            Dim queryName As String
            Dim variables As New HashSet(Of String)(StringComparer.Ordinal)
            ' A trailing space is appended so a parameter that ends the text is still followed by
            ' a character. Match indexes stay valid for commandText because the space only goes at
            ' the end.
            For Each match As Match In pattern.Matches(commandText & " ")
                ' Get VBA variable name
                queryName = match.Groups(1).Value
                ' Only the first occurrence of a name decides whether it is a parameter. A name
                ' first used without DECLARE in front stays a parameter even if it is declared
                ' later.
                If Not declaredVariables.Contains(queryName) AndAlso Not variables.Contains(queryName) Then
                    ' Index > 7 leaves room for the 7 letters of DECLARE; the -1 skips the
                    ' character just before the name. Example: "DECLARE @x" has the name at 8, and
                    ' Substring(0, 7) gives "DECLARE".
                    If match.Groups(1).Index > 7 AndAlso commandText.Substring(0, match.Groups(1).Index - 1).TrimEnd().EndsWith("DECLARE", StringComparison.OrdinalIgnoreCase) Then
                        declaredVariables.Add(queryName)
                    Else
                        queryVariables.Add(queryName)
                        variables.Add(queryName)
                    End If
                End If
            Next
            ' Now there should be no repeated VBA variable names
            If queryVariables.Count = 0 Then
                ' With no parameters, values are ignored and ReplaceSqlIsNull is not applied.
                Return commandText
            Else
                Dim value As Object = Nothing
                Dim replacements As New Dictionary(Of String, String)(StringComparer.Ordinal)
                ' Each name is replaced only as a whole name, so "@id" never cuts into "@id2" or
                ' into a longer declared variable.
                queryVariables.Sort()
                ' Sort the parameters so their values are worked out in order from last to first
                For q = queryVariables.Count - 1 To 0 Step -1
                    queryName = queryVariables(q)
                    ' Replace the variable with its value
                    queryName = queryName.Replace("@", "").Replace(":", "")
                    ' A missing key and a Nothing value both become the NULL literal.
                    If values.TryGetValue(queryName, value) AndAlso value IsNot Nothing Then
                        ' Every occurrence of the whole name in the text is changed below.
                        replacements(queryVariables(q)) = server.DataTypes.ExcelValueToSqlValueByType(value)
                    Else
                        replacements(queryVariables(q)) = "NULL"
                    End If
                Next
                ' A name followed by a further word character is part of a longer name and stays.
                Dim names As New Regex("(?:" & String.Join("|", replacements.Keys.Select(Function(name) Regex.Escape(name))) & ")(?!(?<=\w)\w)")
                ' Substitution can leave comparisons against the NULL literal, so the text goes
                ' through ReplaceSqlIsNull.
                Return DbSqlParser.ReplaceSqlIsNull(names.Replace(commandText, Function(m) replacements(m.Value)))
            End If
        End Function

    End Class
End Namespace
