' Sends generated SQL commands either to a database or, when the workbook's SaveToDB_SQLDebug
' sheet has "On" in B1, into that sheet as logged rows, and can later replay those rows against
' the database. ExecuteNonQuery is the entry point: it checks CacheUsed, then either appends the
' commands to the debug sheet or runs them through DbLoader. SaveToDb reads rows of sheet, server,
' database and command, gets a connection through FindConnection from the list objects of the
' named sheet, and records each outcome in the fifth column. Excel events are switched off around
' each sheet write and switched back on afterwards.
Imports System.Globalization
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Text.RegularExpressions
Imports Galtario.Data
Imports Galtario.Core

Namespace SaveToDB

    Friend NotInheritable Class DbCache

        Private Sub New()
        End Sub

        ''' <summary>
        ''' True only when the debug sheet exists and B1 holds exactly "On"; any other value,
        ''' including an empty cell, gives False.
        ''' </summary>
        Friend Shared Function CacheUsed(ByVal wb As Excel.Workbook) As Boolean
            If AddInGlobal.WorksheetExists(wb, "SaveToDB_SQLDebug") = False Then
                Return False
            End If

            If CStr((CType(wb.Worksheets("SaveToDB_SQLDebug"), Excel.Worksheet).Range("B1").Value)) = "On" Then
                Return True
            End If

            Return False
        End Function

        Friend Shared Function ExecuteNonQuery(ByVal ws As Excel.Worksheet, ByVal connection As DbObjectConnection, ByVal query As String, ByVal infoMessageHandler As EventHandler(Of DbInfoMessageEventArgs)) As Boolean

            ' In logging mode nothing reaches the database and the call reports success.
            If CacheUsed(CType(ws.Parent, Excel.Workbook)) Then
                Return ExecuteNonQueryToCache(ws, connection, query)
            End If

            If DbLoader.ExecuteNonQuery(connection, query, infoMessageHandler) = False Then
                ' On SQL Server, a failure whose message mentions 'TOP' after its first character
                ' is retried once with every " TOP(1)" removed. For example, a message such as
                ' "Incorrect syntax near 'TOP'" triggers the retry, and the retry's result is
                ' returned as is.
                If connection.Provider.Server.ServerType = DbServerType.SqlServer AndAlso DbLoader.LastMessage().IndexOf("'TOP'", StringComparison.OrdinalIgnoreCase) > 0 Then
                    query = query.Replace(" TOP(1)", "")
                    Return DbLoader.ExecuteNonQuery(connection, query, infoMessageHandler)
                Else
                    Return False
                End If
            End If

            Return True

        End Function

        ''' <summary>
        ''' Appends one row for each non-empty command to the debug sheet, with columns for sheet
        ''' name, server, database and command, and always returns True.
        ''' </summary>
        Private Shared Function ExecuteNonQueryToCache(ByVal ws As Excel.Worksheet, ByVal connection As DbObjectConnection, ByVal query As String) As Boolean
            Dim app As Excel.Application = ws.Application
            Dim values As Object(,)

            Dim commands() As String
            Dim index As Integer
            Dim command As String
            Dim database As String
            Dim server As String
            Dim debugSheet As Excel.Worksheet = CType(CType(ws.Parent, Excel.Workbook).Worksheets("SaveToDB_SQLDebug"), Excel.Worksheet)

            ' The first new row is one below the used range's row count; for example, a used range
            ' of 5 rows puts the first command in row 6.
            Dim firstRow As Integer = 3
            If debugSheet.UsedRange IsNot Nothing Then
                firstRow = debugSheet.UsedRange.Rows.Count + 1
            End If

            Dim sheet As String = ws.Name

            server = connection.Server
            database = connection.Database
            ' Splitting on a semicolon followed by CRLF drops that semicolon, so it is added back
            ' when each command is stored; for example, "A;\r\nB" yields "A;" and "B;".
            commands = Regex.Split(query, ";\r\n", RegexOptions.IgnoreCase)

            ' The array has a row for every piece, empty ones included, but index counts only the
            ' filled rows, and the target range spans just that many rows.
            ReDim values(commands.Length - 1, 3)
            index = 0

            For Each command In commands
                If String.IsNullOrEmpty(command) = False Then
                    values(index, 0) = sheet      ' Sheet name
                    values(index, 1) = server     ' Database server name
                    values(index, 2) = database   ' Database name
                    values(index, 3) = command & ";"   ' Command
                    index += 1
                End If
            Next

            ' Events are off while writing so that sheet-change handlers do not react to the log
            ' rows; Finally restores them even if the write fails.
            app.EnableEvents = False
            Try
                With debugSheet.Range(debugSheet.Cells(firstRow, 1), debugSheet.Cells(firstRow + index - 1, 4))
                    .Value = values
                    .Rows.VerticalAlignment = Excel.XlVAlign.xlVAlignTop
                    .Columns(4).WrapText = True
                End With

                debugSheet.Columns(1).AutoFit()
                debugSheet.Columns(2).AutoFit()
                debugSheet.Columns(3).AutoFit()

            Finally
                app.EnableEvents = True
            End Try

            Return True
        End Function

        ''' <summary>
        ''' Replays logged commands that have no status yet, writing "Yes", the database error text
        ''' or a not-found message into column 5 of the same row.
        ''' </summary>
        Friend Shared Sub SaveToDb(ByVal ws As Excel.Worksheet)
            Dim wb As Excel.Workbook = CType(ws.Parent, Excel.Workbook)
            Dim app As Excel.Application
            Dim db As DbObjectConnection = Nothing

            app = ws.Application

            ' The block around B1 must begin in row 1 so that array row i matches sheet row i when
            ' status cells are written.
            Dim rngData As Excel.Range = ws.Range("B1").CurrentRegion
            If rngData.Row <> 1 Then
                MsgBox(Galtario.Core.LocalizationManager.GetString("Bad worksheet data structure"), MsgBoxStyle.Exclamation)
                Return
            End If

            ' A block narrower than five columns gets a header row written at A2:E2, and then the
            ' block is read again from A2.
            If rngData.Columns.Count < 5 Then
                app.EnableEvents = False
                ws.Range("A2:E2").Value = New String() {"Sheet", "Server", "Database", "Command", "Executed"}
                app.EnableEvents = True
                rngData = ws.Range("A2").CurrentRegion
            End If

            Dim v(rngData.Rows.Count, rngData.Columns.Count) As Object
            v = CType(rngData.Value, Object(,))
            Dim sheet As String
            Dim server As String
            Dim database As String
            Dim command As String
            Dim hash As String = String.Empty
            Dim ws_checked As Excel.Worksheet

            ' Range.Value arrays are 1-based; rows 1 and 2 hold the switch and the header, so data
            ' starts at 3.
            For i As Integer = 3 To v.GetLength(0)
                ' A filled Executed cell marks the row as done, so running this again skips it.
                If v(i, 5) Is Nothing Then

                    ' Columns: 1 = Sheet 2 = Server 3 = Database 4 = Command

                    sheet = CStr(v(i, 1))
                    server = CStr(v(i, 2))
                    database = CStr(v(i, 3))
                    command = CStr(v(i, 4))
                    Dim rowHash As String = String.Format(CultureInfo.InvariantCulture, "{0} {1} {2}", sheet, server, database)

                    ' The connection is looked up only when sheet, server or database differ from
                    ' the previous pending row; for example, three rows for Sheet1 with the same
                    ' server and database share one lookup. A missing sheet leaves db as Nothing
                    ' for that whole run of rows.
                    If hash <> rowHash Then
                        hash = rowHash
                        db = Nothing
                        If AddInGlobal.WorksheetExists(wb, sheet) Then
                            ws_checked = CType(wb.Sheets(sheet), Excel.Worksheet)
                            db = FindConnection(ws_checked, server, database)
                        End If
                    End If

                    app.EnableEvents = False

                    ' Connections whose server does not allow SaveToDB are reported the same way
                    ' as missing ones.
                    If db Is Nothing OrElse db.Provider.Server.IsSaveToDB = False Then
                        ws.Cells(i, 5).Value = "Connection string not found"
                    Else
                        If DbLoader.ExecuteNonQuery(db, command, Nothing) = False Then
                            ws.Cells(i, 5).Value = DbLoader.LastMessage()
                        Else
                            ws.Cells(i, 5).Value = "Yes"
                        End If
                    End If

                    app.EnableEvents = True
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns a new connection for the first list object on the sheet whose server and
        ''' database match without regard to case, built from the workbook's folder path and that
        ''' object's Excel connection string; returns Nothing when none match.
        ''' </summary>
        Friend Shared Function FindConnection(ByVal ws As Excel.Worksheet, ByVal server As String, ByVal database As String) As DbObjectConnection
            Dim wb As Excel.Workbook = CType(ws.Parent, Excel.Workbook)
            For Each lo As DbListObject In DbListObjects.GetListObjects(ws)
                If String.Equals(server, lo.Connection.Server, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(database, lo.Connection.Database, StringComparison.OrdinalIgnoreCase) Then
                    Return New DbObjectConnection(wb.Path) With {.ExcelConnectionString = lo.Connection.ExcelConnectionString}
                End If
            Next
            Return Nothing
        End Function
    End Class

End Namespace
