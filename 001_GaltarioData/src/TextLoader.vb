' Reads a plain text file named in a connection or command and passes its contents on as data. A
' file name may carry a CodePage=n segment before or after the name, which ExtractFileName
' separates out. GetText resolves the path against a directory, reads the file with that encoding,
' and reports failures through DbLastExecuteStatus instead of throwing. TestConnection and
' LoadDataToArray both build on GetText.
Imports System
Imports System.IO
Imports System.Text


Imports Galtario.WebData

Namespace Galtario.Data

''' <summary>
''' <para>Issues the query on a data connection.</para>
''' </summary>
''' <remarks></remarks>
Public Class TextLoader : Inherits DataLoader

    ''' <summary>
    ''' Friend constructor, so instances are created only from within this assembly.
    ''' </summary>
    Friend Sub New()
    End Sub

#Region " Utility "

    ''' <summary>
    ''' Extracts file name and code page from a file name string.
    ''' The code page is placed before or after the file name in one of the following formats:<br/>
    ''' FileName.txt;CodePage=75<br/>
    ''' or<br/>
    ''' CodePage=75;FileName.txt<br/>
    ''' </summary>
    ''' <param name="fileName">
    ''' should be in the format <c>FileName.txt;CodePage=67</c>
    ''' or
    ''' <c>CodePage=67;FileName.txt</c>
    ''' </param>
    ''' <param name="codePage">
    ''' If no code page is found, the value is left unchanged.
    ''' If the code page cannot be parsed, the value is 0.
    ''' </param>
    Friend Shared Sub ExtractFileName(ByRef fileName As String, ByRef codePage As Integer)

        If String.IsNullOrEmpty(fileName) Then
            Return
        End If

        ' get the code page from the file name if any
        Dim index = fileName.IndexOf(";CodePage=", StringComparison.OrdinalIgnoreCase)
        Dim codePageString As String = Nothing

        ' index > 0 requires a name before the segment. Example: data.txt;CodePage=1252 gives
        ' codePageString CodePage=1252 and fileName data.txt.
        If index > 0 Then
            codePageString = fileName.Substring(index + 1)
            fileName = fileName.Substring(0, index)
        Else
            ' Leading form. Example: CodePage=1252;data.txt splits at the first semicolon into
            ' CodePage=1252 and data.txt.
            If fileName.StartsWith("CodePage=", StringComparison.OrdinalIgnoreCase) Then
                index = fileName.IndexOf(";", StringComparison.Ordinal)
                codePageString = fileName.Substring(0, index)
                fileName = fileName.Substring(index + 1)
            End If
        End If

        ' Drops any further semicolon-separated segments so only the bare file name remains.
        If fileName.Contains(";") Then
            fileName = fileName.Substring(0, fileName.IndexOf(";"c))
        End If

        If String.IsNullOrEmpty(codePageString) Then
            Return
        End If

        index = codePageString.IndexOf("="c)
        If index <= 0 Then
            Return
        End If

        codePageString = codePageString.Substring(index + 1)

        ' Cuts anything after the number; for example, CodePage=1252;x leaves 1252.
        If codePageString.Contains(";") Then
            codePageString = codePageString.Substring(0, codePageString.IndexOf(";"c))
        End If

        ' A non-numeric value such as CodePage=abc ends with codePage 0. An absent segment leaves
        ' the caller's value unchanged, which is -1 for every caller in this class.
        If Integer.TryParse(codePageString, codePage) Then
            Return
        End If
        codePage = 0
    End Sub


#End Region ' Utility

    Private Shared Function GetText(currentDirectory As String, fileName As String) As String

        ' Reset to Ok first because callers read LastStatus afterwards to learn the outcome; each
        ' catch below overwrites it, and the function then returns Nothing.
        DbLastExecuteStatus.LastStatus = DbExecuteStatus.Ok

        ' Catch order matters. ArgumentNullException derives from ArgumentException, and the
        ' path-too-long, directory and file-not-found exceptions derive from IOException, so the
        ' specific cases must come first to get their own status.
        Try
            ' -1 marks that no code page was given, so the file is read by File.ReadAllText
            ' without an explicit encoding.
            Dim codePage As Integer = -1
            ExtractFileName(fileName, codePage)

            ' get the default path from the connection folder
            If Not String.IsNullOrEmpty(currentDirectory) Then

                ' Path.Combine with a bare drive such as C: would give the drive-relative
                ' C:file.txt; adding the backslash yields C:\file.txt.
                If currentDirectory.EndsWith(":", StringComparison.Ordinal) Then
                    currentDirectory &= "\"
                End If
                fileName = Path.Combine(currentDirectory, fileName)
            End If

            If codePage >= 0 Then
                Return File.ReadAllText(fileName, Encoding.GetEncoding(codePage))
            End If
            Return File.ReadAllText(fileName)

        Catch ex As ArgumentNullException
            DbLastExecuteStatus.LastStatus = DbExecuteStatus.EmptyConnectionString
            DbLastExecuteStatus.LastMessage = ex.Message

        Catch ex As ArgumentException
            DbLastExecuteStatus.LastStatus = DbExecuteStatus.BadConnectionString
            DbLastExecuteStatus.LastMessage = ex.Message

        Catch ex As PathTooLongException
            DbLastExecuteStatus.LastStatus = DbExecuteStatus.BadConnectionString
            DbLastExecuteStatus.LastMessage = ex.Message

        Catch ex As DirectoryNotFoundException
            DbLastExecuteStatus.LastStatus = DbExecuteStatus.DatabaseNotFound
            DbLastExecuteStatus.LastMessage = ex.Message

        Catch ex As FileNotFoundException
            DbLastExecuteStatus.LastStatus = DbExecuteStatus.DatabaseNotFound
            DbLastExecuteStatus.LastMessage = ex.Message

        Catch ex As IOException
            DbLastExecuteStatus.LastStatus = DbExecuteStatus.GeneralError
            DbLastExecuteStatus.LastMessage = ex.Message

        Catch ex As UnauthorizedAccessException
            DbLastExecuteStatus.LastStatus = DbExecuteStatus.NoPermission
            DbLastExecuteStatus.LastMessage = ex.Message

        Catch ex As System.Security.SecurityException
            DbLastExecuteStatus.LastStatus = DbExecuteStatus.NoPermission
            DbLastExecuteStatus.LastMessage = ex.Message

        Catch ex As NotSupportedException
            DbLastExecuteStatus.LastStatus = DbExecuteStatus.BadConnectionString
            DbLastExecuteStatus.LastMessage = ex.Message

        End Try
        Return Nothing
    End Function

    Public Overrides Function TestConnection(force As Boolean, connectionTimeout As Integer) As DbExecuteStatus

        DbLastExecuteStatus.LastMessage = "OK"

        ' the file should exists
        Dim fileName As String = Me.Connection.FullFileName
        Dim codePage As Integer = -1
        ' The code page segment is stripped so that File.Exists checks the bare path.
        TextLoader.ExtractFileName(fileName, codePage)
        If Not File.Exists(fileName) Then
            DbLastExecuteStatus.LastMessage = "File not exists"
            Return DbExecuteStatus.DatabaseNotFound
        End If

        ' The file is read only to surface read errors through LastStatus, and the text is
        ' discarded. GetText gets the unmodified name and strips the code page itself.
        Dim sample As String = TextLoader.GetText(Nothing, Me.Connection.FullFileName)

        Return DbLastExecuteStatus.LastStatus

    End Function

    Public Overrides Function LoadDataToArray(
                               commandText As String,
                               objectType As DbObjectType,
                               ByRef dataArray As Object(,)
                               ) As Boolean

        Dim text As String = TextLoader.GetText(
            Me.Connection.CurrentDirectory,
            commandText
            )

        ' commandText is the file name, optionally with a code page, resolved against the
        ' connection's current directory. Any result from GetTextData other than 200 counts as
        ' failure.
        Dim result = WebDataClient.GetTextData(text, Nothing, dataArray)

        Return result = 200
    End Function

End Class ' TextLoader
End Namespace ' Galtario.Data
