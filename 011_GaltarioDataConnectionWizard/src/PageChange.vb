''' <summary>
''' Page that lists objects whose connection can be switched to the wizard's current connection,
''' with a select-all checkbox embedded in the grid. Reload fills the bound list from
''' ConnectionData.Helper, pre-ticks objects whose Database matches the connection's, and syncs the
''' header checkbox; ticking that checkbox sets every row's first cell. StepComplete stays true
''' while at least one object is ticked, and is recomputed after a reload, a header toggle or an
''' edit in the update column. ExecuteChangeConnectionString applies the connection to each ticked
''' object and reports the count.
''' </summary>
Public Class PageChange

    Private _ChangeObjectList As New System.ComponentModel.BindingList(Of IChangeConnectionInfo)

    Friend Overrides Sub AutoResize()
        Forms.FormService.ResizeFormByDataGridView(Me.ParentForm, TableChangeConnection)
    End Sub

    Friend Overrides Function Confirm() As Boolean
        Return True
    End Function

    Friend Overrides Sub Reload()

        ' The first call wires up the grid binding and the header checkbox once. Later calls only
        ' clear the list, so the binding and handler are reused and not added twice.
        If TableChangeConnection.DataSource Is Nothing Then
            TableChangeConnection.AutoGenerateColumns = False
            TableChangeConnection.DataSource = ChangeObjectList
            With CheckBoxSelectAll
                .Size = New Size(16, 16)
                .Location = New Point(4, If(System.Windows.Forms.VisualStyles.VisualStyleInformation.IsEnabledByUser, 3, 4))
            End With
            AddHandler CheckBoxSelectAll.CheckedChanged, AddressOf CheckBoxSelect_CheckChanged
            If Not System.Windows.Forms.VisualStyles.VisualStyleInformation.IsEnabledByUser Then
                CheckBoxSelectAll.BackColor = SystemColors.Control
            End If
            TableChangeConnection.Controls.Add(CheckBoxSelectAll)
        Else
            Me.ChangeObjectList.Clear()
        End If

        For Each QueryObject As IChangeConnectionInfo In ConnectionData.Helper.GetObjectsToChangeConnection(ConnectionData.Connection)
            Me.ChangeObjectList.Add(QueryObject)
        Next

        With Me.ChangeObjectList
            Dim AppliedObjects As Integer = 0
            For i = 0 To .Count - 1
                With .Item(i)
                    If .Database = ConnectionData.Connection.Database Then
                        .Apply = True
                        AppliedObjects += 1
                    End If
                End With
            Next
            ' For example, 3 of 3 matches ticks the header, whose handler then writes True to
            ' every row. With 2 of 3, the handler is detached so that unticking the header does
            ' not clear the pre-ticked rows.
            If .Count = AppliedObjects Then
                Me.CheckBoxSelectAll.Checked = True
            Else
                RemoveHandler CheckBoxSelectAll.CheckedChanged, AddressOf CheckBoxSelect_CheckChanged
                Me.CheckBoxSelectAll.Checked = False
                AddHandler CheckBoxSelectAll.CheckedChanged, AddressOf CheckBoxSelect_CheckChanged
            End If
        End With

        UpdateStepComplete()

    End Sub

    Private Sub UpdateStepComplete()
        For Each x In Me.ChangeObjectList
            If x.Apply Then
                Me.StepComplete = True
                Exit Sub
            End If
        Next
        Me.StepComplete = False
    End Sub

    Public ReadOnly Property ChangeObjectList As System.ComponentModel.BindingList(Of IChangeConnectionInfo)
        Get
            Return _ChangeObjectList
        End Get
    End Property

    Private CheckBoxSelectAll As New CheckBox
    Private Sub CheckBoxSelect_CheckChanged(sender As Object, e As EventArgs)
        With TableChangeConnection
            For i = 0 To .RowCount - 1
                ' Writes the sender's state into column 0 of every row. EndEdit commits pending
                ' edits before UpdateStepComplete reads the Apply flags.
                .Item(0, i).Value = CType(sender, CheckBox).Checked
            Next
            .EndEdit()
        End With
        UpdateStepComplete()
    End Sub

    Friend Sub ExecuteChangeConnectionString()

        Dim LineChanged As Integer = 0
        With ChangeObjectList
            Dim x As IChangeConnectionInfo
            For i = 0 To .Count - 1
                x = .Item(i)
                If x.Apply Then
                    x.ChangeConnection(ConnectionData.Connection)
                    LineChanged += 1
                End If
            Next
        End With

        MsgBox(Globalization.LocalizationManager.GetString("{0} tables has been changed.", LineChanged), MsgBoxStyle.Information, Me.ParentForm.Text)

    End Sub

    Private Sub TableChangeConnection_CellValidated(sender As Object, e As DataGridViewCellEventArgs) Handles TableChangeConnection.CellValidated
        ' Header cell events (row -1) are ignored; only edits in the update column can change
        ' which objects are ticked.
        If e.RowIndex < 0 Then
            Exit Sub
        End If
        If e.ColumnIndex = ColumnChangeUpdate.Index Then
            UpdateStepComplete()
        End If
    End Sub
End Class
