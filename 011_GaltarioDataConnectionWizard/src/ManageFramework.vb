' Finds and reads the framework's install and remove scripts and list files, kept per server type
' in a Resources folder beside the running assembly. Two loaders turn the list files into
' DbSheetConfig entries, one for the plain object list and one for the older workbook format.
' UpdateObjectInfoFromDatabase then loads the database's objects and marks each entry whose object
' name exists, taking the database's object type. When a file is absent the script loaders return
' Nothing and the list loaders leave the list unchanged.
Imports System.Globalization

Public NotInheritable Class ManageFramework
    ''' <summary>
    ''' Private constructor: the class has only shared members.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub

    Friend Shared Function GetFrameworkFileName(server As DbServer, fileName As String) As String
        Dim uri As New Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase)
        Dim s As String = _
            IO.Path.GetDirectoryName(uri.LocalPath) & "\Resources\" & _
            server.ServerType.ToString() & "\" & fileName
        ' A missing file yields Nothing rather than an exception, and each caller below treats
        ' that as nothing to load.
        If Not IO.File.Exists(s) Then
            Return Nothing
        Else
            Return s
        End If
    End Function


    Friend Shared Function LoadFrameworkInstallSQL(server As DbServer, languageCode As String) As String
        ' The language code is part of the file name, so each language needs its own script; with
        ' no file for that code the result is Nothing.
        Dim s As String = GetFrameworkFileName(server, _
                                               String.Format(CultureInfo.InvariantCulture, _
                                                             "framework-install-{0}.sql", _
                                                             languageCode))
        If String.IsNullOrEmpty(s) Then
            Return Nothing
        Else
            Return IO.File.ReadAllText(s)
        End If
    End Function

    Friend Shared Function LoadFrameworkRemoveSQL(server As DbServer, languageCode As String) As String
        Dim s As String = GetFrameworkFileName(server, _
                                               String.Format(CultureInfo.InvariantCulture, _
                                                             "framework-remove-{0}.sql", _
                                                             languageCode))
        If String.IsNullOrEmpty(s) Then
            Return Nothing
        Else
            Return IO.File.ReadAllText(s)
        End If
    End Function

    Private Shared Function GetFrameworkObjectsFileName(server As DbServer) As String
        Return GetFrameworkFileName(server, "framework-objects.txt")
    End Function

    Private Shared Function GetWorkbookSheetsFileName(server As DbServer) As String
        Return GetFrameworkFileName(server, "framework-workbook.txt")
    End Function

    Friend Shared Sub LoadFrameworkObjectsFromFile(server As DbServer, list As IList(Of DbSheetConfig))
        Dim fileName As String = GetFrameworkObjectsFileName(server)
        If String.IsNullOrEmpty(fileName) Then
            Return
        End If

        Dim lines As String() = IO.File.ReadAllLines(fileName)
        Dim sheet As DbSheetConfig

        Dim s As String
        For Each s In lines
            s = s.Trim()
            ' Each line reads "TYPE name": text before the first space becomes the object type and
            ' the rest, trimmed at its start, the object name; blank lines and lines without a
            ' space are skipped.
            If Not String.IsNullOrEmpty(s) AndAlso s.IndexOf(" "c) >= 0 Then
                sheet = New DbSheetConfig()
                sheet.QueryObject = s.Substring(s.IndexOf(" "c)).TrimStart()
                sheet.ObjectType.TypeName = s.Substring(0, s.IndexOf(" "c))
                list.Add(sheet)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Older SaveToDB.Framework version 3.1 and the previous one uses other format of workbook configuration.
    ''' </summary>
    ''' <param name="server">DbServer where it will be applied.</param>
    ''' <param name="list">Result list filled by this method.</param>
    Friend Shared Sub LoadWorkbookSheetsFromFile(server As DbServer, list As IList(Of DbSheetConfig))
        Dim fileName As String = GetWorkbookSheetsFileName(server)
        If String.IsNullOrEmpty(fileName) Then
            Return
        End If

        Dim lines As String() = IO.File.ReadAllLines(fileName)
        Dim sheet As DbSheetConfig

        Dim s As String
        Dim line As String()
        For Each s In lines
            ' Lines split on both '=' and ',' into sheet name, object, query list and locked flag;
            ' extra fields are ignored, lines with fewer than four fields are skipped, and fields
            ' are not trimmed.
            line = s.Split("="c, ","c)
            If line.Length >= 4 Then
                sheet = New DbSheetConfig()
                sheet.SheetName = line(0)
                sheet.QueryObject = line(1)
                sheet.QueryList = line(2)
                ' QueryLocked becomes True only when the fourth field is exactly "False"; any
                ' other text, including other casing, gives False.
                sheet.QueryLocked = String.Equals(line(3), "False")
                ' This format carries no object type, so every entry is taken as a table.
                sheet.ObjectType.TypeName = "TABLE"
                list.Add(sheet)
            End If
        Next

    End Sub

    Friend Shared Sub UpdateObjectInfoFromDatabase(connection As DbObjectConnection, sheetList As IList(Of DbSheetConfig))
        Dim loadedList As New List(Of DbObjectInfo)
        Cursor.Current = Cursors.WaitCursor
        Try
            ' On failure the cursor is reset before the message is shown, and processing continues
            ' with loadedList as it stands, so sheets absent from it stay not found.
            If Not DbLoader.LoadObjects(connection, "(Default)", _
                                 loadedList, "") Then
                Cursor.Current = Cursors.Default
                DbLoader.ShowLastMessage("SaveToDB Framework Installer")
            End If
        Finally
            Cursor.Current = Cursors.Default
        End Try
        ' Keys ignore case; when several sheets share an object name, the last one in the list
        ' holds the key and is the only one the next loop marks.
        Dim foundDictionary As New Dictionary(Of String, DbSheetConfig)(StringComparer.OrdinalIgnoreCase)
        Dim knownSheet As DbSheetConfig
        For Each knownSheet In sheetList
            If Not String.IsNullOrEmpty(knownSheet.QueryObject) Then
                foundDictionary(knownSheet.QueryObject) = knownSheet
            End If
        Next
        Dim foundObject As DbObjectInfo
        For Each foundObject In loadedList
            If foundDictionary.ContainsKey(foundObject.QueryObject) Then
                With foundDictionary(foundObject.QueryObject)
                    .ObjectType.TypeName = foundObject.ObjectType.TypeName
                    .Found = True
                End With
            End If
        Next
        ' Sheets that lost the key to a duplicate copy the type and found state from the entry
        ' that holds it, so duplicates report the same result. Sheets with no object were not
        ' stored and stay not found.
        For Each knownSheet In sheetList
            If Not knownSheet.Found AndAlso Not String.IsNullOrEmpty(knownSheet.QueryObject) Then
                With foundDictionary(knownSheet.QueryObject)
                    knownSheet.ObjectType.TypeName = .ObjectType.TypeName
                    knownSheet.Found = .Found
                End With
            End If
        Next
    End Sub

End Class
