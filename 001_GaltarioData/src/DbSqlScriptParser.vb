Imports System.Text

Namespace Galtario.Data
''' <summary>One command of a script: SQL to run, or (IsInternal) a print line whose text goes to the info message handler.</summary>
Public Class DbExecuteCommand
    Public Property CommandText As String
    Public Property IsInternal As Boolean
    Public Property IsNonQuery As Boolean
End Class

''' <summary>
''' Splits a script into commands at the batch terminator (";" outside quotes and comments, or a line
''' holding only a word terminator such as GO); lines starting with the print command become internal commands.
''' </summary>
Public NotInheritable Class DbSqlScriptParser

    Private Sub New()
    End Sub

    Public Shared Function ParseStandardScriptToCommands(script As String, batchTerminator As String, printCommand As String) As IList(Of DbExecuteCommand)
        Return Parse(script, batchTerminator, printCommand, False, False)
    End Function

    ''' <summary>As the standard form, and $$ / $tag$ quoted bodies are kept whole.</summary>
    Public Shared Function ParsePostgreSqlScriptToCommands(script As String, batchTerminator As String, printCommand As String) As IList(Of DbExecuteCommand)
        Return Parse(script, batchTerminator, printCommand, True, False)
    End Function

    ''' <summary>";" ends a statement, "/" on its own line ends a PL/SQL block (kept with its final ";"), "prompt" lines are printed.</summary>
    Public Shared Function ParseOracleScriptToCommands(script As String) As IList(Of DbExecuteCommand)
        Return Parse(script, ";", "prompt", False, True)
    End Function

    Private Shared ReadOnly NonQueryWords As String() = {"INSERT", "UPDATE", "DELETE", "CREATE", "DROP", "ALTER", "TRUNCATE", "GRANT", "REVOKE", "SET", "MERGE", "USE"}
    Private Shared ReadOnly BlockWords As String() = {"BEGIN", "DECLARE", "CREATE OR REPLACE", "CREATE PROCEDURE", "CREATE FUNCTION", "CREATE PACKAGE", "CREATE TRIGGER", "CREATE TYPE"}

    Private Shared Function Parse(script As String, terminator As String, printCommand As String, dollarQuotes As Boolean, oracle As Boolean) As IList(Of DbExecuteCommand)
        Dim commands As New List(Of DbExecuteCommand)
        If String.IsNullOrEmpty(script) Then Return commands
        Dim isWordTerminator = Not String.IsNullOrEmpty(terminator) AndAlso Char.IsLetter(terminator(0))
        Dim current As New StringBuilder
        Dim lines = script.Replace(vbCrLf, vbLf).Split(ControlChars.Lf)
        Dim quote As String = Nothing   ' open quote: ', ", `, */ or a $tag$
        Dim inBlock As Boolean = False
        For Each line In lines
            Dim trimmed = line.Trim()
            If quote Is Nothing AndAlso current.ToString().Trim().Length = 0 Then
                If Not String.IsNullOrEmpty(printCommand) AndAlso trimmed.StartsWith(printCommand, StringComparison.OrdinalIgnoreCase) Then
                    commands.Add(New DbExecuteCommand With {.IsInternal = True, .CommandText = trimmed.Substring(printCommand.Length).Trim().TrimEnd(";"c).Trim()})
                    Continue For
                End If
                inBlock = oracle AndAlso BlockWords.Any(Function(w) trimmed.StartsWith(w, StringComparison.OrdinalIgnoreCase))
            End If
            If quote Is Nothing AndAlso ((isWordTerminator AndAlso String.Equals(trimmed, terminator, StringComparison.OrdinalIgnoreCase)) OrElse (inBlock AndAlso trimmed = "/")) Then
                Add(commands, current.ToString())
                current.Clear()
                inBlock = False
                Continue For
            End If
            If isWordTerminator OrElse inBlock Then
                quote = Scan(line, quote, dollarQuotes, Nothing)
                current.AppendLine(line)
                Continue For
            End If
            ' ";" terminator: split inside the line.
            Dim start = 0
            Dim pos As Integer
            Do
                pos = -1
                quote = Scan(line.Substring(start), quote, dollarQuotes, pos)
                If pos < 0 Then Exit Do
                current.Append(line, start, pos)
                Add(commands, current.ToString())
                current.Clear()
                start += pos + 1
            Loop
            current.AppendLine(line.Substring(start))
        Next
        Add(commands, current.ToString())
        Return commands
    End Function

    ''' <summary>Follows quotes and comments through a line; gives the open quote at its end and, when asked (terminatorPos >= -1), the first ";" outside them.</summary>
    Private Shared Function Scan(text As String, quote As String, dollarQuotes As Boolean, ByRef terminatorPos As Integer) As String
        Dim i = 0
        Do While i < text.Length
            If quote IsNot Nothing Then
                Dim j = text.IndexOf(quote, i, StringComparison.Ordinal)
                If j < 0 Then Return quote
                i = j + quote.Length
                quote = Nothing
                Continue Do
            End If
            Dim c = text(i)
            If c = "-"c AndAlso i + 1 < text.Length AndAlso text(i + 1) = "-"c Then Return Nothing
            If c = "/"c AndAlso i + 1 < text.Length AndAlso text(i + 1) = "*"c Then
                quote = "*/" : i += 2 : Continue Do
            End If
            If c = "'"c OrElse c = """"c OrElse c = "`"c Then
                quote = c : i += 1 : Continue Do
            End If
            If dollarQuotes AndAlso c = "$"c Then
                Dim j = text.IndexOf("$"c, i + 1)
                If j > i AndAlso text.Substring(i + 1, j - i - 1).All(Function(ch) Char.IsLetterOrDigit(ch) OrElse ch = "_"c) Then
                    quote = text.Substring(i, j - i + 1) : i = j + 1 : Continue Do
                End If
            End If
            If c = ";"c AndAlso terminatorPos = -1 Then
                terminatorPos = i
                Return Nothing
            End If
            i += 1
        Loop
        Return quote
    End Function

    Private Shared Sub Add(commands As IList(Of DbExecuteCommand), text As String)
        text = text.Trim()
        If text.Length = 0 Then Return
        Dim firstWord = text.Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf, "("c}, 2)(0).ToUpperInvariant()
        commands.Add(New DbExecuteCommand With {.CommandText = text, .IsNonQuery = NonQueryWords.Contains(firstWord)})
    End Sub

End Class
End Namespace
