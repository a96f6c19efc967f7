' Lets the user pick a data provider from a grid bound to ProviderList and applies the choice to
' the shared ConnectionData.Connection. Reload binds the grid once, VisibleChanged preselects the
' row that matches the current provider, and Confirm passes the selected row to ChangeProvider.
' ChangeProvider keeps one connection string per server type, then LoadFromDSN fills in values
' stored in a DSN.
Imports System.ComponentModel
Imports Galtario.Core
Imports Galtario.Data
Imports Galtario.Log

Public Class PageProvider

	Private ReadOnly _ProviderList As New BindingList(Of DbProviderInfo)
	''' <summary>
	''' Holds the last non-empty ExcelConnectionString for each server type, so switching to another
	''' server and back restores what was entered before.
	''' </summary>
	Private LastConnectionStrings As New Dictionary(Of DbServerType, String)

	Friend Overrides Sub AutoResize()
		FormService.ResizeFormByDataGridView(Me.ParentForm, TableProviders)
	End Sub

	Friend Overrides Function Confirm() As Boolean
		ChangeProvider(SelectedProvider())
		Return True
	End Function

	''' <summary>
	''' The index of the selected row is used directly as the ProviderList index, because the grid
	''' is bound to that list.
	''' </summary>
	Private Function SelectedProvider() As DbProvider
		If TableProviders.Rows.Count = 0 Then
			Return DbProviders.SqlServerOleDbProvider
		End If
		If TableProviders.SelectedRows.Count = 0 Then
			Return ProviderList(0).Provider
		End If
		Return ProviderList(TableProviders.SelectedRows(0).Index).Provider
	End Function

	Friend Overrides Sub Reload()
		' Binding happens only while DataSource is still unset, so later reloads neither rebind
		' the grid nor add a second Text binding.
		If TableProviders.DataSource Is Nothing Then
			TableProviders.AutoGenerateColumns = False
			TableProviders.DataSource = ProviderList
			TextBoxProviderComment.DataBindings.Add("Text", ProviderList, "Message")
			If Not String.Equals(ConnectionData.Connection.Provider.ProviderID, ConnectionData.Connection.Provider.ProviderGenericID, StringComparison.OrdinalIgnoreCase) Then
				ConnectionData.Connection.Provider = DbProviders.GetProvider(ConnectionData.Connection.Provider.ProviderGenericID)
			End If
			Me.StepComplete = (ProviderList.Count > 0 AndAlso ConnectionData.Connection.Provider.ProviderType <> Nothing)
		End If
	End Sub

	Private Sub PageProvider_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
		' RowCount is converted to Boolean here, so any nonzero row count passes.
		If Me.Visible AndAlso TableProviders.RowCount Then

			' Find best match to ConnectionData.Connection.Provider
			Dim foundIndex As Integer = 0
			For i As Integer = 0 To ProviderList.Count - 1
				If DbProvider.Equals(ProviderList(i).Provider, ConnectionData.Connection.Provider) Then
					foundIndex = i
					Exit For
				End If
			Next
			' Index 0 also means there was no exact match, so a second pass takes the first row
			' with the same ProviderType. If neither pass matches, row 0 is selected.
			If foundIndex = 0 Then
				For i As Integer = 0 To ProviderList.Count - 1
					If ProviderList(i).Provider.ProviderType = ConnectionData.Connection.Provider.ProviderType Then
						foundIndex = i
						Exit For
					End If
				Next
			End If

			' Select that item
			TableProviders.FirstDisplayedScrollingRowIndex = foundIndex
			TableProviders.Rows(foundIndex).Selected = True
			TextBoxProviderComment.Text = ProviderList(TableProviders.SelectedRows(0).Index).Message
			Me.StepComplete = True
		End If
	End Sub

	Private Sub TableProviders_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TableProviders.SelectionChanged
	End Sub

	Friend ReadOnly Property ProviderList As BindingList(Of DbProviderInfo)
		Get
			Return _ProviderList
		End Get
	End Property

	Friend Sub ChangeProvider(ByVal provider As DbProvider)
		With ConnectionData.Connection
			If Not String.IsNullOrEmpty(.ExcelConnectionString) Then
				LastConnectionStrings(.Provider.Server.ServerType) = .ExcelConnectionString
			End If
			' For the same server, only the provider is swapped and the connection string is kept.
			' Otherwise the saved string for the new server type is restored, or a new one starts
			' from the provider ID.
			If DbServer.Equals(.Provider.Server, provider.Server) Then
				.Provider = provider
			Else
				If LastConnectionStrings.ContainsKey(provider.Server.ServerType) Then
					.ExcelConnectionString = LastConnectionStrings(provider.Server.ServerType)
				Else
					.ExcelConnectionString = provider.ProviderID
					Select Case provider.Server.ServerType
						Case DbServerType.MySQL
							.Server = "localhost"
							.UserName = "root"
					End Select
				End If
			End If
			LoadFromDSN()
		End With
	End Sub

	Private Sub LoadFromDSN()
		With ConnectionData
			If Not .Connection.Provider.IsDsn Then
				Exit Sub
			End If
			Dim dsnValue As String
			dsnValue = .Connection.Provider.DsnServer
			If Not String.IsNullOrEmpty(dsnValue) Then
				.Connection.Server = dsnValue
			End If
			If .Connection.Provider.DsnIntegratedSecurity Then
				.Connection.IntegratedSecurity = True
			Else
				dsnValue = .Connection.Provider.DsnUserName
				' A different DSN user name clears the password, so an old password is not kept
				' for a new user unless the DSN supplies one just below.
				If Not String.IsNullOrEmpty(dsnValue) AndAlso .Connection.UserName <> dsnValue Then
					.Connection.UserName = dsnValue
					.Connection.Password = Nothing
				End If

				dsnValue = .Connection.Provider.DsnPassword
				If Not String.IsNullOrEmpty(dsnValue) Then
					.Connection.Password = dsnValue
				End If
			End If
			dsnValue = .Connection.Provider.DsnDatabase
			If Not String.IsNullOrEmpty(dsnValue) Then
				.Connection.Database = dsnValue
			End If
		End With
	End Sub

End Class
