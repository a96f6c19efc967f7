' Wizard page that lists database providers in a grid and, on confirmation, switches the shared
' connection to the chosen one. Reload fills ProviderList once, picking the source by
' ConnectionData.DialogMode, and binds it to the grid and comment box. Showing the page selects
' the row that matches the connection's current provider. Confirm passes the selection to
' ChangeProvider, which stores each server type's last connection string so switching back
' restores it. LoadFromDSN then copies DSN settings into the connection.
Imports Galtario.Forms
Imports System.ComponentModel

Public Class PageProvider
    Inherits PageBase

    ''' <summary>
    ''' The grid is bound to this list, so SelectedProvider and VisibleChanged use grid row indices
    ''' directly as indices into it.
    ''' </summary>
    Private _ProviderList As New BindingList(Of DbProviderInfo)
    ''' <summary>
    ''' Last non-empty connection string seen per server type, kept for the page's lifetime so
    ''' moving away from a server type and back restores its earlier settings.
    ''' </summary>
    Private LastConnectionStrings As New Dictionary(Of DbServerType, String)

    Friend Overrides Sub AutoResize()
        FormService.ResizeFormByDataGridView(ParentForm, TableProviders)
    End Sub

    Friend Overrides Function Confirm() As Boolean
        ChangeProvider(SelectedProvider())
        Return True
    End Function

    ''' <summary>
    ''' Falls back to the SQL Server OLE DB provider when the grid has no rows, and to the first
    ''' list entry when no row is selected.
    ''' </summary>
    Private Function SelectedProvider() As DbProvider
        If TableProviders.Rows.Count = 0 Then
            Return DbProviderFactory.SqlServerOleDbProvider
        End If
        If TableProviders.SelectedRows.Count = 0 Then
            Return ProviderList(0).Provider
        End If
        Dim index As Integer = TableProviders.SelectedRows(0).Index
        Return ProviderList(index).Provider
    End Function

    Friend Overrides Sub Reload()
        ' Loads only once; later calls reuse the list, so a DialogMode changed after the first
        ' load does not reload providers.
        If ProviderList.Count > 0 Then Return
        Cursor = Cursors.WaitCursor
        Try
            Select Case ConnectionData.DialogMode
                Case ConnectDialogMode.ConfigureQuery, ConnectDialogMode.ConfigureQueryList
                    DbProviderInfo.LoadToConfigure(ProviderList, ConnectionData.Connection)
                Case ConnectDialogMode.PublishWizard, ConnectDialogMode.ChangeConnectionStrings
                    DbProviderInfo.Load(ProviderList, True)
                Case ConnectDialogMode.MakeFrameworkWorkbook
                    DbProviderInfo.LoadForManageFramework(ProviderList, "framework-objects.txt")
                Case ConnectDialogMode.ManageFramework
                    DbProviderInfo.LoadForManageFramework(ProviderList, "framework-workbook.txt")
                Case Else
                    DbProviderInfo.Load(ProviderList, False)
            End Select
        Finally
            Cursor = Cursors.Default
        End Try
        TableProviders.AutoGenerateColumns = False
        TableProviders.DataSource = ProviderList
        ' The guard stops the Text binding from being added a second time, which DataBindings.Add
        ' would reject.
        If TextBoxProviderComment.DataBindings("Text") Is Nothing Then TextBoxProviderComment.DataBindings.Add("Text", ProviderList, "Message")
        ' Replaces the connection's provider with its generic form unless the two names match
        ' ignoring case.
        If Not String.Equals(ConnectionData.Connection.Provider.Provider, ConnectionData.Connection.Provider.ProviderGeneric, StringComparison.OrdinalIgnoreCase) Then
            ConnectionData.Connection.Provider = DbProviderFactory.GetProvider(ConnectionData.Connection.Provider.ProviderGeneric)
        End If
        ' The page can only be completed when at least one provider was loaded.
        StepComplete = (ProviderList.Count > 0)
    End Sub

    Private Sub PageProvider_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Visible Then
            If TableProviders.RowCount = 0 Then Return
            Dim activeIndex As Integer = 0
            Dim index As Integer
            For index = 0 To ProviderList.Count - 1
                If DbProvider.Equals(ProviderList(index).Provider, ConnectionData.Connection.Provider) Then
                    activeIndex = index
                    Exit For
                End If
            Next index
            ' Second pass matches by provider type when no exact match was found. An exact match
            ' at index 0 also reruns it harmlessly, since row 0 then has that type. If neither
            ' pass matches, row 0 is selected.
            If activeIndex = 0 Then
                For index = 0 To ProviderList.Count - 1
                    If ProviderList(index).Provider.ProviderType = ConnectionData.Connection.Provider.ProviderType Then
                        activeIndex = index
                        Exit For
                    End If
                Next index
            End If
            TableProviders.FirstDisplayedScrollingRowIndex = activeIndex
            TableProviders.Rows(activeIndex).Selected = True
            TextBoxProviderComment.Text = ProviderList(TableProviders.SelectedRows(0).Index).Message
        End If
    End Sub

    Friend ReadOnly Property ProviderList As BindingList(Of DbProviderInfo)
        Get
            Return _ProviderList
        End Get
    End Property

    ''' <summary>
    ''' Saves the current string under the old server type before switching. On the same server only
    ''' the provider is swapped and the string is kept. Otherwise only the connection string is
    ''' replaced, and the provider is not assigned here. Example: SQL Server to MySQL to SQL Server
    ''' restores the saved SQL Server string. A server type never seen starts from
    ''' provider.Provider.
    ''' </summary>
    Friend Sub ChangeProvider(provider As DbProvider)
        With ConnectionData.Connection
            If Not String.IsNullOrEmpty(.ConnectionString) Then
                LastConnectionStrings(.Provider.Server.ServerType) = .ConnectionString
            End If
            If DbServer.Equals(.Provider.Server, provider.Server) Then
                .Provider = provider
            ElseIf LastConnectionStrings.ContainsKey(provider.Server.ServerType) Then
                .ConnectionString = LastConnectionStrings(provider.Server.ServerType)
            Else
                .ConnectionString = provider.Provider
                Select Case provider.Server.ServerType
                    Case DbServerType.MySql
                        ' A fresh MySQL connection gets a default host and user.
                        .Server = "localhost"
                        .UserName = "root"
                End Select
            End If
            ' Runs after every branch, so DSN values override whatever was just restored.
            LoadFromDSN()
        End With
    End Sub

    ''' <summary>
    ''' Copy ConnectionString from DSN properties
    ''' </summary>
    Private Sub LoadFromDSN()
        With ConnectionData
            If Not .Connection.Provider.IsDsn Then Return
            Dim s As String = .Connection.Provider.DsnServer
            If Not String.IsNullOrEmpty(s) Then
                .Connection.Server = s
            End If
            If .Connection.Provider.DsnIntegratedSecurity Then
                .Connection.IntegratedSecurity = True
            Else
                s = .Connection.Provider.DsnUserName
                ' Changing the user clears the password so the old user's password is not kept; a
                ' DSN password, if present, is applied next.
                If Not String.IsNullOrEmpty(s) AndAlso .Connection.UserName <> s Then
                    .Connection.UserName = s
                    .Connection.Password = Nothing
                End If
                s = .Connection.Provider.DsnPassword
                If Not String.IsNullOrEmpty(s) Then
                    .Connection.Password = s
                End If
            End If
            ' The database is copied in both security modes.
            s = .Connection.Provider.DsnDatabase
            If Not String.IsNullOrEmpty(s) Then
                .Connection.Database = s
            End If
        End With
    End Sub

End Class
