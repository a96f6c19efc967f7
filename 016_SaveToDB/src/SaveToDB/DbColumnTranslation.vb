' Shapes how a table's header row looks: comments marking updatable and read-only columns, and
' header names replaced with translated ones. TranslateColumns records a map from translated to
' original name and saves it with the table, and RestoreTranslatedColumns uses that map to put
' original names back. TranslateAndCommentColumns adds comments first because read-only columns
' are matched by field name, which is the original header text that translation replaces. When a
' field has a translated description, its comment replaces the updatable or read-only comment on
' that cell.
Imports Microsoft.Office.Interop.Excel
Imports Galtario.Core
Imports Galtario.Data
Imports Excel = Microsoft.Office.Interop.Excel

Namespace SaveToDB
Friend NotInheritable Class DbColumnTranslation

    Private Sub New()
        ' no public constructor
    End Sub

    ''' <summary>
    ''' True when the table has any handler, or has fields and a data language; e.g. no handlers, 3
    ''' fields and no language give False.
    ''' </summary>
    Friend Shared Function RequiredScreenUpdatingOff(ByVal sd As DbListObject) As Boolean
        If sd.Handlers.Count <= 0 Then
            If sd.Fields.Count <= 0 OrElse String.IsNullOrEmpty(sd.DbWorkbook.DataLanguage) Then
                Return False
            End If
        End If

        Return True

    End Function

    Friend Shared Sub TranslateAndCommentColumns(ByVal sd As DbListObject)
        AddColumnComments(sd)
        TranslateColumns(sd)
    End Sub

    Private Shared Sub AddColumnComments(ByVal sd As DbListObject)
        ' Get DbHandlers
        Dim LockedColumns As New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)

        For Each handlerInfo As DbHandlerInfo In sd.Handlers
            With handlerInfo
                ' Only Change handlers that name a column mark that column as updatable.
                If .EventType = DbHandlerInfo.DbEventType.Change And Not String.IsNullOrEmpty(.ColumnName) Then
                    LockedColumns.Add(.ColumnName)
                End If
            End With
        Next

        Dim ReadOnlyColumns As New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)

        ' Read-only marks apply only to editable tables.
        If sd.IsEditable Then
            ' Get fields that are read-only due to .DataType of the Data Type Properties table:
            For Each field As DbFieldInfo In sd.Fields
                If Not field.DataTypeProperties Is Nothing AndAlso field.DataTypeProperties.IsReadOnly Then
                    ReadOnlyColumns.Add(field.Name)
                End If
            Next
        End If

        ' With nothing to mark, existing header comments are left untouched.
        If LockedColumns.Count = 0 AndAlso ReadOnlyColumns.Count = 0 Then Exit Sub

        Dim lo As ListObject = sd.ListObject

        Dim hdrRng As Range = lo.HeaderRowRange

        If hdrRng Is Nothing Then Exit Sub

        Dim Text As String = "SaveToDB:" + ControlChars.Lf & LocalizationManager.GetString("The column is updatable")
        Dim TextRO As String = "SaveToDB:" + ControlChars.Lf & LocalizationManager.GetString("The column is readonly")

        ' All header comments are cleared before re-adding, so marks from an earlier call do not
        ' remain.
        hdrRng.ClearComments()

        Dim Headers(,) As Object = lo.HeaderArray
        Dim ColIndex As Integer = 0
        For Each Cell As Range In hdrRng
            ColIndex += 1
            ' Header positions run from 1, matching ColIndex; a column in both sets gets only the
            ' updatable comment.
            If LockedColumns.Contains(Headers(1, ColIndex)) Then
                With Cell
                    .AddComment(Text)
                    With .Comment.Shape.TextFrame
                        .Characters.Font.Bold = False
                        ' The first 9 characters are the "SaveToDB:" prefix, which is the only
                        ' bold part.
                        .Characters(1, 9).Font.Bold = True
                    End With
                End With
            ElseIf ReadOnlyColumns.Contains(Headers(1, ColIndex)) Then
                With Cell
                    .AddComment(TextRO)
                    With .Comment.Shape.TextFrame
                        .Characters.Font.Bold = False
                        .Characters(1, 9).Font.Bold = True
                    End With
                End With
            End If
        Next

    End Sub

    Friend Shared Sub TranslateColumns(ByVal sd As DbListObject)
        ' The map is cleared and marked loaded before any early exit, so without a language an
        ' empty map results.
        sd.HeaderTranslationsLoaded = True
        sd.HeaderTranslations.Clear()

        If String.IsNullOrEmpty(sd.DbWorkbook.DataLanguage) Then
            Exit Sub
        End If

        Dim lo As ListObject = sd.ListObject

        If lo Is Nothing Then Exit Sub

        If Not lo.ShowHeaders Then
            ' Without headers nothing is renamed, and the emptied map is still saved.
            sd.SaveHeaderTranslations()
            Exit Sub
        End If

        Dim hdrRng As Range = lo.HeaderRowRange

        Dim ListColumnNumbers As IDictionary(Of String, Integer) = lo.GetColumnNumbers

        Dim app As Application = lo.Application

        app.EnableEvents = False
        Try
            Dim i As Integer
            For Each field As DbFieldInfo In sd.Fields
                With field
                    ' TryGetValue sets i to 0 when the field has no column, so fields missing from
                    ' the table are skipped.
                    ListColumnNumbers.TryGetValue(.Name, i)

                    If i > 0 Then

                        If .TranslatedName <> .Name Then
                            lo.ListColumns(i).Name = .TranslatedName
                            ' Keyed by the translated header, so RestoreTranslatedColumns can find
                            ' the original name from the current header text.
                            sd.HeaderTranslations(.TranslatedName) = .Name

                            ' Formula column names follow the header rename, so the set holds the
                            ' names now shown.
                            If sd.FormulaColumns.Contains(.Name) Then
                                sd.FormulaColumns.Add(.TranslatedName)
                                sd.FormulaColumns.Remove(.Name)
                            End If
                        End If

                        If Not String.IsNullOrEmpty(.TranslatedDescription) Then
                            With hdrRng.Cells(1, i)
                                .ClearComments()
                                .AddComment(field.TranslatedDescription)
                                .Comment.Shape.TextFrame.Characters.Font.Bold = False
                            End With
                        End If

                    End If
                End With
            Next
        Finally
            ' Events are switched back on even when an exception ends the loop.
            app.EnableEvents = True
        End Try

        sd.SaveHeaderTranslations()

    End Sub

    ''' <summary>
    ''' Renames headers found in the translation map back to their original names; the map itself is
    ''' kept.
    ''' </summary>
    Friend Shared Sub RestoreTranslatedColumns(ByVal sd As DbListObject)
        Dim lo As ListObject = sd.ListObject
        If Not lo.ShowHeaders Then Exit Sub

        If sd.HeaderTranslations.Count = 0 Then Exit Sub


        Dim ColName As String = Nothing

        Dim Headers(,) As Object = lo.HeaderArray

        Dim app As Application = lo.Application

        app.EnableEvents = False
        Try
            For i As Integer = 1 To Headers.GetUpperBound(1)
                ' Example: with the map holding "B" to "A", a column headed "B" is renamed "A",
                ' and headers not in the map stay as they are.
                If sd.HeaderTranslations.TryGetValue(Headers(1, i), ColName) Then
                    lo.ListColumns(i).Name = ColName
                End If
            Next
        Finally
            app.EnableEvents = True
        End Try
    End Sub

End Class
End Namespace
