' Provides the connection-wizard step that lists objects whose connection can be switched to the
' wizard's current connection, plus a wrapper that shows a dialog mode as one Boolean flag per
' mode. PageChange refills a grid-bound list from ConnectionData.Helper on each Reload and
' pre-ticks rows already on the connection's database. It keeps StepComplete true while any row is
' ticked. A header check box ticks or clears all rows, and ExecuteChangeConnectionString applies
' the connection to the ticked rows and reports how many. The list is filled only by Reload, so
' Reload has to run before the execute call.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports Galtario.Core
Imports System.Windows.Forms
Imports System.Windows.Forms.VisualStyles
Imports System.Drawing

''' <summary>
''' Each flag reads True only when Mode holds its value, and setting one to True switches Mode to
''' that value. Setting a flag to False is ignored, so at most one flag is True and Mode changes
''' only when another flag is set to True.
''' </summary>
Friend Class ConnectDialogModeEx

    ''' <summary>
    ''' A new instance reports IsNotInitialized as True until some other flag is set.
    ''' </summary>
    Sub New()
        Mode = ConnectDialogMode.NotInitialized
    End Sub

    Property Mode As ConnectDialogMode

    Property IsNotInitialized As Boolean
        Get
            Return Mode = ConnectDialogMode.NotInitialized
        End Get
        Set(ByVal value As Boolean)
            ' False does not revert Mode. For example, with Mode at ConnectDB, setting
            ' IsNotInitialized to False leaves ConnectDB in place.
            If value Then
                Mode = ConnectDialogMode.NotInitialized
            End If
        End Set
    End Property

    Property IsConnectDB As Boolean
        Get
            Return Mode = ConnectDialogMode.ConnectDB
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Mode = ConnectDialogMode.ConnectDB
            End If
        End Set
    End Property

    Property IsConnectPivotDB As Boolean
        Get
            Return Mode = ConnectDialogMode.ConnectPivotDB
        End Get
        Set(value As Boolean)
            If value Then
                Mode = ConnectDialogMode.ConnectPivotDB
            End If
        End Set
    End Property

    Property IsPublishWizard As Boolean
        Get
            Return Mode = ConnectDialogMode.PublishWizard
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Mode = ConnectDialogMode.PublishWizard
            End If
        End Set
    End Property

    ''' <summary>
    ''' The name differs from the enum member it maps to, ChangeConnection.
    ''' </summary>
    Property IsChangeConnectionStrings As Boolean
        Get
            Return Mode = ConnectDialogMode.ChangeConnection
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Mode = ConnectDialogMode.ChangeConnection
            End If
        End Set
    End Property

    Property IsConfigureQuery As Boolean
        Get
            Return Mode = ConnectDialogMode.ConfigureQuery
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Mode = ConnectDialogMode.ConfigureQuery
            End If
        End Set
    End Property

    Property IsConfigureQueryList As Boolean
        Get
            Return Mode = ConnectDialogMode.ConfigureQueryList
        End Get
        Set(value As Boolean)
            If value Then
                Mode = ConnectDialogMode.ConfigureQueryList
            End If
        End Set
    End Property

    Property IsConfigureHttpQuery As Boolean
        Get
            Return Mode = ConnectDialogMode.ConfigureHttpQuery
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Mode = ConnectDialogMode.ConfigureHttpQuery
            End If
        End Set
    End Property

    Property IsLogonHttpQuery As Boolean
        Get
            Return Mode = ConnectDialogMode.LogOnHttpQuery
        End Get
        Set(value As Boolean)
            If value Then
                Mode = ConnectDialogMode.LogOnHttpQuery
            End If
        End Set
    End Property

    Property IsManageFramework As Boolean
        Get
            Return Mode = ConnectDialogMode.ManageFramework
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Mode = ConnectDialogMode.ManageFramework
            End If
        End Set
    End Property

    Property IsMakeFrameworkWorkbook As Boolean
        Get
            Return Mode = ConnectDialogMode.MakeFrameworkWorkbook
        End Get
        Set(value As Boolean)
            If value Then
                Mode = ConnectDialogMode.MakeFrameworkWorkbook
            End If
        End Set
    End Property

    Property IsMergeWizard As Boolean
        Get
            Return Mode = ConnectDialogMode.MergeWizard
        End Get
        Set(value As Boolean)
            If value Then
                Mode = ConnectDialogMode.MergeWizard
            End If
        End Set
    End Property
End Class

Partial Public Class PageChange
    Inherits PageBase

    Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Friend Overrides Sub AutoResize()
        FormService.ResizeFormByDataGridView(Me.ParentForm, TableChangeConnection)
    End Sub

    ''' <summary>
    ''' The page never blocks moving on. Whether any row is selected is reported through
    ''' StepComplete instead.
    ''' </summary>
    Friend Overrides Function Confirm() As Boolean
        Return True
    End Function

    Friend Overrides Sub Reload()
        ' The grid is set up only on the first call, which also keeps the select-all handler from
        ' being attached twice. Later calls clear the header box and refill the bound list.
        If TableChangeConnection.DataSource Is Nothing Then
            ' Only the columns already defined on the grid are shown, so properties of
            ' IChangeConnectionInfo add no columns of their own.
            TableChangeConnection.AutoGenerateColumns = False
            TableChangeConnection.DataSource = ChangeObjectList
            CheckBoxSelectAll.Size = New Size(16, 16)
            ' Places the box in the grid's top-left corner, using a 3 or 4 pixel top offset
            ' depending on whether visual styles are on.
            CheckBoxSelectAll.Location = New Point(4, If(VisualStyleInformation.IsEnabledByUser,
                                                         3,
                                                         4))
            AddHandler CheckBoxSelectAll.CheckedChanged, AddressOf CheckBoxSelect_CheckChanged
            If VisualStyleInformation.IsEnabledByUser = False Then
                CheckBoxSelectAll.BackColor = SystemColors.Control
            End If
            TableChangeConnection.Controls.Add(CheckBoxSelectAll)
        Else
            ChangeObjectList.Clear()
            ' The list is empty here, so the CheckedChanged handler has no rows to write.
            CheckBoxSelectAll.Checked = False
        End If

        ' Objects are fetched again for the current connection on every Reload, so the rows follow
        ' any connection chosen in an earlier step.
        For Each objectChange In ConnectionData.Helper.GetObjectsToChangeConnection(ConnectionData.Connection)
            ChangeObjectList.Add(objectChange)
        Next

        With ChangeObjectList
            Dim appliedCount As Integer = 0
            For i As Integer = 0 To .Count - 1
                With .Item(i)
                    ' Rows whose database matches the connection's are ticked. The others keep the
                    ' Apply value the helper returned.
                    If .Database = ConnectionData.Connection.Database Then
                        .Apply = True
                        appliedCount += 1
                    End If
                End With
            Next

            ' The header box is ticked when every row was pre-ticked, for example 3 of 3. An empty
            ' list also gives 0 = 0 and ticks it, and the handler then has no rows to write.
            If .Count = appliedCount Then
                CheckBoxSelectAll.Checked = True
            End If
        End With

        UpdateStepComplete()
    End Sub

    ''' <summary>
    ''' Returns at the first ticked row. An empty list or one with no ticks leaves StepComplete
    ''' False.
    ''' </summary>
    Private Sub UpdateStepComplete()

        For Each objectChange In ChangeObjectList
            If objectChange.Apply Then
                StepComplete = True
                Return
            End If
        Next

        StepComplete = False
    End Sub

    ''' <summary>
    ''' The same instance stays bound to the grid as its DataSource. It is cleared and refilled
    ''' rather than replaced, so the binding set on the first Reload keeps working.
    ''' </summary>
    Public ReadOnly Property ChangeObjectList As BindingList(Of IChangeConnectionInfo) = New BindingList(Of IChangeConnectionInfo)

    Dim CheckBoxSelectAll As New CheckBox

    ''' <summary>
    ''' Writes the header box's state into column 0 of every grid row. EndEdit then commits any
    ''' pending cell edit before StepComplete is worked out again.
    ''' </summary>
    Private Sub CheckBoxSelect_CheckChanged(sender As Object, e As EventArgs)
        With TableChangeConnection
            For y As Integer = 0 To .RowCount - 1
                .Item(0, y).Value = CType(sender, CheckBox).Checked
            Next
            .EndEdit()
        End With

        UpdateStepComplete()
    End Sub

    ''' <summary>
    ''' Only rows with Apply set get ChangeConnection, and the count goes up after each such call
    ''' returns. A call that throws ends the loop before the message is shown.
    ''' </summary>
    Friend Sub ExecuteChangeConnectionString()
        Dim countSuccess As Integer = 0

        With ChangeObjectList
            For i As Integer = 0 To .Count - 1
                With .Item(i)
                    If .Apply Then
                        .ChangeConnection(ConnectionData.Connection)
                        countSuccess += 1
                    End If
                End With
            Next
        End With
        ' The count is put into the localized message, and the parent form's caption is used as
        ' the title.
        MsgBox(LocalizationManager.GetString("{0} tables has been changed.", countSuccess), vbInformation, Me.ParentForm.Text)
    End Sub

    Private Sub TableChangeConnection_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles TableChangeConnection.CellValueChanged
        ' Raised once the tick is written to Apply (Mono raises CellValidated before that).
        ' Header cells (RowIndex -1) and the read-only columns cannot change Apply, so they are
        ' ignored.
        If e.RowIndex >= 0 AndAlso e.ColumnIndex = ColumnChangeUpdate.Index Then
            UpdateStepComplete()
        End If
    End Sub
End Class
