' Runs a database query off the UI thread and then shows its result in a window suited to its
' shape. On load the form moves off-screen, prepares an invariant-culture table and starts the
' background worker. The worker fills the table or returns the loader's message, and the
' completion handler shows a message box or the result before closing this form. The result
' windows sit in shared fields, so each new display replaces the previous reference.
Imports Galtario.Data

Namespace SaveToDB.Forms
Public Class FormAsyncQuery

    Friend Property ConnectionInfo As DbConnectedObjectInfo
    Friend Property ImageHandler As Action(Of Byte(), String)
    Private Property dt As DataTable
    Private Shared HtmlForm As Galtario.Core.FormHtml, GridForm As Galtario.Core.FormGrid

    Private Sub FormAsync_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Left = -1000 ' hide the form
        dt = New DataTable
        dt.Locale = System.Globalization.CultureInfo.InvariantCulture
        ' DoWork reads ConnectionInfo and dt from the form rather than the passed argument, so
        ' ConnectionInfo must be set before the form loads.
        BackgroundWorkerQuery.RunWorkerAsync(ConnectionInfo)
    End Sub

    ''' <summary>
    ''' Chooses by shape. No columns means a command without a result set and shows OK. A single
    ''' cell holding bytes goes to ImageHandler, other single values are shown as HTML text, and a
    ''' null cell shows nothing and returns False. Any other shape goes to a grid.
    ''' </summary>
    Friend Function ShowQueryResult(ByVal dt As DataTable) As Boolean
        If dt.Columns.Count = 0 Then
            HtmlForm = New Galtario.Core.FormHtml
            HtmlForm.Text = "SaveToDB"
            HtmlForm.HtmlText = "OK"
            HtmlForm.ShowInTaskbar = True ' necessary if workbook is hidden
            HtmlForm.Show()
        ElseIf dt.Columns.Count = 1 AndAlso dt.Rows.Count = 1 Then
            If dt.Rows(0).IsNull(0) Then
                Return False
            ElseIf TypeOf dt.Rows(0)(0) Is Byte() Then
                If ImageHandler IsNot Nothing Then ImageHandler.Invoke(CType(dt.Rows(0)(0), Byte()), Me.Text)
            Else
                HtmlForm = New Galtario.Core.FormHtml
                HtmlForm.Text = "SaveToDB"
                HtmlForm.HtmlText = CStr(dt.Rows(0)(0))
                HtmlForm.ShowInTaskbar = True ' necessary if workbook is hidden
                HtmlForm.Show()
            End If
        Else
            GridForm = New Galtario.Core.FormGrid
            GridForm.Text = Me.Text
            GridForm.StatusString = ConnectionInfo.CommandText
            GridForm.Data = dt
            GridForm.ShowInTaskbar = True ' necessary if workbook is hidden
            GridForm.Show()
        End If
        Return True
    End Function

    Private Sub BackgroundWorkerQuery_DoWork(ByVal sender As Object, ByVal e As ComponentModel.DoWorkEventArgs) Handles BackgroundWorkerQuery.DoWork
        If Not DbLoader.LoadDataToDataTable(ConnectionInfo, dt) Then
            e.Result = DbLoader.LastMessage()
        Else
            e.Result = dt
        End If
    End Sub

    Private Sub BackgroundWorkerQuery_RunWorkerCompleted(ByVal sender As Object, ByVal e As ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorkerQuery.RunWorkerCompleted
        If e.Error IsNot Nothing Then
            MsgBox(e.Error.Message, MsgBoxStyle.Exclamation)
        ElseIf TypeOf e.Result Is DataTable Then
            ShowQueryResult(CType(e.Result, DataTable))
        Else
            MsgBox(e.Result, MsgBoxStyle.Exclamation)
        End If
        Me.Close()
    End Sub

End Class
End Namespace
