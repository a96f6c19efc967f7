' Lists the tables available through the wizard's database connection in a grid, and turns the
' table the user picks into a merge script built from the publish data. Reload binds the grid to
' ConnectionData.ObjectInfoList once, then refills that list only when the connection string has
' changed since the last fill. Confirm copies the selected table into ConnectionData.ObjectInfo
' before GenerateSQL, because GenerateSQL loads fields for that object. StepComplete is true only
' while exactly one row is selected.
Imports System.ComponentModel

Public Class PageTargetTable

    Private TranslationObjectName As String
    ''' <summary>
    ''' Holds the connection string of the last successful fill; it starts empty so the first Reload
    ''' always loads.
    ''' </summary>
    Private LastFillQueryListConnectionString As String = String.Empty

    Friend Overrides Sub AutoResize()
        Core.FormService.ResizeFormByDataGridView(ParentForm, TableObjects)
    End Sub

    Friend Overrides Function Confirm() As Boolean

        Try
            ' The grid is bound to ObjectInfoList, so the selected row index is also the index
            ' into that list. With no row selected, Item(0) throws, the message is shown and the
            ' page is not confirmed.
            ConnectionData.ObjectInfo.CopyFromObjectInfo(ConnectionData.ObjectInfoList(TableObjects.SelectedRows.Item(0).Index))
            ConnectionData.SQL = GenerateSQL()
            ' GenerateSQL has already shown its own message when it returns Nothing, so this
            ' returns False without a second message box.
            If ConnectionData.SQL Is Nothing Then Return False
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
        Return True
    End Function

    Friend Overrides Sub Reload()
        If TableObjects.DataSource Is Nothing Then
            ' Turning off automatic columns keeps the designer columns, which are bound to the
            ' list that FillTableObjects clears and refills.
            TableObjects.AutoGenerateColumns = False
            TableObjects.DataSource = ConnectionData.ObjectInfoList
        End If
        FillTableObjects()
        StepComplete = TableObjects.SelectedRows.Count = 1
    End Sub

    Friend Function GenerateSQL() As String
        ' One row per first-dimension entry of Data; with three rows the builder is sized for
        ' three and InsertQuery runs three times.
        Dim RowCount As Integer = ConnectionData.PublishData.Data.GetLength(0)
        Dim Builder As Data.DbQueryBuilderTableMerge
        With ConnectionData
            If Not DbLoader.LoadFields(.Connection, .ObjectInfo.ObjectSchema, .ObjectInfo.ObjectName, .ObjectInfo.ObjectCode, .ObjectInfo.ObjectType, .Fields) Then
                DbLoader.ShowLastMessage(ParentForm.Text)
                Return Nothing
            End If
            Builder = New Data.DbQueryBuilderTableMerge(.Connection.Provider.Server, .ObjectInfo.ObjectSchema, .ObjectInfo.ObjectName, .Fields, .PublishData.FieldColumns, Nothing, False, .GenerateSingleLineSQL, RowCount, False)
        End With
        With ConnectionData.PublishData
            For I As Integer = .Data.GetLowerBound(0) To .Data.GetUpperBound(0)
                Builder.InsertQuery(.Data, I)
            Next
        End With
        Dim Result As String = Builder.Query()
        ' A result beginning with this marker is used as a localization key, so the user sees
        ' translated text instead of the raw marker.
        If Result.StartsWith("-- There are no", StringComparison.Ordinal) Then
            Result = Core.LocalizationManager.GetString(Result)
        End If
        Return Result
    End Function

    Private Sub TableObjects_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TableObjects.SelectionChanged
        StepComplete = TableObjects.SelectedRows.Count = 1
    End Sub

    Private Sub FillTableObjects()
        Dim CurrentConnectionString As String = ConnectionData.Connection.DatabaseConnectionString

        ' With an unchanged connection string the list, the selection and the column layout are
        ' left as they are.
        If CurrentConnectionString <> LastFillQueryListConnectionString Then
            LastFillQueryListConnectionString = CurrentConnectionString
            Cursor = Cursors.WaitCursor
            Try
                DbLoader.GetQueryForObjectTranslation(ConnectionData.Connection, TranslationObjectName)
            Finally
                Cursor = Cursors.Default
            End Try
            Cursor = Cursors.WaitCursor
            Try
                ConnectionData.ObjectInfoList.Clear()
                Dim Objects As New BindingList(Of Data.IDbObjectInfo)
                With ConnectionData
                    If Not DbLoader.LoadObjects(.Connection, "(Default)", Objects, .DataLanguage) Then
                        Cursor = Cursors.Default
                        ' Clearing the cache key makes the next Reload retry instead of keeping an
                        ' empty list.
                        LastFillQueryListConnectionString = String.Empty
                        DbLoader.ShowLastMessage(ParentForm.Text)
                        Exit Sub
                    End If

                    For Each DbObject As Data.IDbObjectInfo In Objects
                        ' Only objects whose type is a table are kept, so the grid never offers
                        ' other object types.
                        If DbObject.ObjectType.IsDbTable Then ConnectionData.ObjectInfoList.Add(DbObject)
                    Next
                End With
            Finally
                Cursor = Cursors.Default
            End Try

            For I As Integer = 0 To ConnectionData.ObjectInfoList.Count - 1
                If Data.DbObjectInfo.EqualSchemaNameTypeCode(ConnectionData.ObjectInfo, ConnectionData.ObjectInfoList.Item(I)) Then
                    TableObjects.Rows(I).Selected = True
                    TableObjects.CurrentCell = TableObjects.Rows(I).Cells(0)
                    Exit For
                End If
            Next

            ' The translated columns are shown only when both a translation object name and a data
            ' culture exist. The description width is capped at 260.
            If String.IsNullOrEmpty(TranslationObjectName) OrElse ConnectionData.DataCultureInfo Is Nothing Then
                ColumnObjectTranslatedName.Visible = False
                ColumnObjectTranslatedDescription.Visible = False
            Else
                ColumnObjectTranslatedName.Visible = True
                ColumnObjectTranslatedDescription.Visible = True
                If ColumnObjectTranslatedDescription.Width > 260 Then
                    ColumnObjectTranslatedDescription.Width = 260
                End If
            End If

            AutoResize()
            StepComplete = TableObjects.SelectedRows.Count = 1
        End If
    End Sub
End Class
