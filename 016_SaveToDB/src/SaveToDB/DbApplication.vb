Imports Microsoft.Office.Interop
Imports System.Collections.Concurrent
Imports Microsoft.Office.Core

Namespace SaveToDB

    ''' -----------------------------------------------------------------------------
    ''' Project	 : SaveToDB
    ''' Class	 : SaveToDB.DbApplication
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Encapsulates the DbApplication logic
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend NotInheritable Class DbApplication

        ''' <summary>
        ''' Holds only shared members and is never instantiated.
        ''' </summary>
        Private Sub New()
        End Sub


        '''Dictionary of the Document Instances
        Private Shared DbWorkbooks As New Dictionary(Of String, DbWorkbook) _
            (StringComparer.CurrentCultureIgnoreCase)

        ''' <summary>
        ''' Create a virtualized (DbWorkbook) version of the Workbook (COM Object) 
        ''' </summary>
        ''' <param name="wb">COM Workbook</param>
        ''' <returns>Virtualized Workbook for SaveToDb</returns>
        Friend Shared Function GetDbWorkbook(wb As Excel.Workbook) As DbWorkbook

            Dim app = wb.Application

            Dim wbName = wb.Name

            ' This lookup also prunes entries for closed workbooks before a new entry is made.
            Dim dbWorkbook = GetDbWorkbook(app, wbName)

            If (dbWorkbook IsNot Nothing) Then Return dbWorkbook

            dbWorkbook = New DbWorkbook(wb)
            ' The indexer replaces any entry under the same name instead of throwing.
            DbApplication.DbWorkbooks(wbName) = dbWorkbook

            Return dbWorkbook
        End Function

        ''' <summary>
        ''' Get the DbWorkbook for the COM object
        ''' </summary>
        ''' <param name="app">Excel Application Object</param>
        ''' <param name="wbName">Workbook name</param>
        ''' <returns>Virtualized Workbook for SaveToDb</returns>
        Friend Shared Function GetDbWorkbook(app As Excel.Application, wbName As String) As DbWorkbook

            Dim dbWorkbook As DbWorkbook = Nothing
            ' A hit is returned without checking that the workbook is still open. A miss always
            ' returns Nothing after pruning.
            If (DbWorkbooks.TryGetValue(wbName, dbWorkbook)) Then Return dbWorkbook

            ' Open names are matched ordinally, while the dictionary compares by current culture,
            ' both ignoring case.
            Dim foundNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each wb As Excel.Workbook In app.Workbooks
                foundNames.Add(wb.Name)
            Next
            ' The keys are copied first because WorkbookRemove changes the dictionary inside the
            ' loop.
            For Each name In DbApplication.DbWorkbooks.Keys.ToArray
                If (foundNames.Contains(name)) Then Continue For
                WorkbookRemove(name)
                'removing virtualized workbook that no longer exists
            Next

            Return Nothing
        End Function


        ''' <summary>
        ''' Add the instance of the Workbook
        ''' </summary>
        ''' <param name="wb">Workbook itself</param>
        Friend Shared Sub WorkbookAdd(wb As Excel.Workbook)

            Dim dbWorkbook As DbWorkbook = Nothing
            ' An existing entry is kept, since Add would throw on a duplicate name.
            If (DbWorkbooks.TryGetValue(wb.Name, dbWorkbook)) Then Exit Sub

            DbApplication.DbWorkbooks.Add(wb.Name, New DbWorkbook(wb))
        End Sub

        ''' <summary>
        ''' Remove the instance of the Workbook
        ''' </summary>
        ''' <param name="name">name of the Workbook</param>
        Friend Shared Sub WorkbookRemove(name As String)

            ' An unknown name is ignored.
            DbApplication.DbWorkbooks.Remove(name)

        End Sub

        ''' <summary>
        ''' Rename the instance of the Workbook
        ''' </summary>
        ''' <param name="wb">Workbook itself</param>
        ''' <param name="oldName">old name of the Workbook</param>
        Friend Shared Sub WorkbookRename(wb As Excel.Workbook, oldName As String)

            ' The tracked object moves to the new name. If the new name is already tracked, that
            ' entry wins and the moved one is dropped. An untracked old name creates a fresh
            ' entry.
            Dim dbWorkbook As DbWorkbook = Nothing
            If (DbWorkbooks.TryGetValue(oldName, dbWorkbook)) Then
                DbApplication.DbWorkbooks.Remove(oldName)
                If (Not DbApplication.DbWorkbooks.ContainsKey(wb.Name)) Then
                    DbApplication.DbWorkbooks.Add(wb.Name, dbWorkbook)
                End If
            Else
                WorkbookAdd(wb)
            End If
        End Sub

    End Class

End Namespace
