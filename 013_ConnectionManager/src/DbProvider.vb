' Describes one database provider: its name and ID, a class type and a provider type, the server
' object it targets, and flags that decide where it is offered. The Friend constructor sets the
' identity once and works out the wizard and query-table flags from the class type, the provider
' type and the server; after that, reads only return stored values. ExecuteFormat and the Dsn
' properties pass their work to the server object and to OdbcTools, keyed by the provider ID.
Imports System.Data.Odbc
Imports System.Globalization

<System.Diagnostics.DebuggerDisplay("ProviderName: {ProviderName}")>
Public Class DbProvider

	Private _ProviderName As String

	Private _ProviderID As String

	Private _ProviderClassType As DbProviderClassType

	Private _ProviderType As DbProviderType

	Private _Server As DbServer

	Private _ShowInPublishWizard As Boolean = True

	Private _IsQueryTableSupported As Boolean = True

	Public Function DebugName() As String
		Return String.Format(CultureInfo.InvariantCulture, "DbProvider({0}, {1}, {2}, {3}, {4})", _ProviderName, _ProviderID, _ProviderClassType, _ProviderType, _Server.ServerType)
	End Function

	''' <summary>
	''' Two providers match when both name and ID are equal ignoring case, so 'SQLOLEDB' and
	''' 'sqloledb' match; class type, provider type and server are not compared. Two Nothing values
	''' count as equal, and a single Nothing as unequal.
	''' </summary>
	Public Shared Function Equals(ByVal objA As DbProvider, ByVal objB As DbProvider) As Boolean
		If objA Is Nothing AndAlso objB Is Nothing Then
			Return True
		End If
		If objA Is Nothing OrElse objB Is Nothing Then
			Return False
		End If

		Return [String].Equals(objA.ProviderName, objB.ProviderName, StringComparison.OrdinalIgnoreCase) AndAlso [String].Equals(objA.ProviderID, objB.ProviderID, StringComparison.OrdinalIgnoreCase)
	End Function

	Private Sub New()
		Me.ShowInConnectionWizard = True
		Me.Installed = False
	End Sub

	Friend Sub New(ByVal providerName As String, ByVal providerID As String, ByVal providerClassType As DbProviderClassType, ByVal providerType As DbProviderType, ByVal serverType As DbServerType)
		Me.ShowInConnectionWizard = True
		Me.Installed = False
		_ProviderName = providerName

		_ProviderID = providerID

		_ProviderClassType = providerClassType

		_ProviderType = providerType

		' The server object comes from DbServerFactory for the given server type, and
		' ExecuteFormat and DebugName reuse it.
		_Server = DbServerFactory.GetServer(serverType)

		' The generic ID starts equal to the provider ID; it is a writable property, so callers
		' may change it later.
		Me.ProviderGenericID = providerID

		' A .NET provider whose server is SqlServer is hidden from the connection wizard; every
		' other combination keeps the True set above.
		If providerClassType = DbProviderClassType.Net AndAlso _Server.ServerType = DbServerType.SqlServer Then
			Me.ShowInConnectionWizard = False
		End If

		' These three provider types are kept out of the publish wizard; the field keeps its
		' default of True for all the rest.
		Select Case providerType
			Case DbProviderType.GaltarioWeb, DbProviderType.GaltarioText, DbProviderType.DB2OleDbMS
				_ShowInPublishWizard = False
		End Select

		' Query tables are unsupported for every .NET provider and for SqlServerCeOleDb,
		' GaltarioWeb and GaltarioText. All others keep the default of True.
		If Not (_ProviderClassType <> DbProviderClassType.Net AndAlso _ProviderType <> DbProviderType.SqlServerCeOleDb AndAlso _ProviderType <> DbProviderType.GaltarioWeb) OrElse _ProviderType = DbProviderType.GaltarioText Then
			_IsQueryTableSupported = False
		End If

		If DbServerFactory.TraceProvider.Enabled Then
		End If
	End Sub

	Public ReadOnly Property ProviderName() As String
		Get
			Return _ProviderName
		End Get
	End Property

	Public ReadOnly Property ProviderID() As String
		Get
			Return _ProviderID
		End Get
	End Property

	Public Property ProviderGenericID() As String

	Public ReadOnly Property ProviderClassType() As DbProviderClassType
		Get
			Return _ProviderClassType
		End Get
	End Property

	Public ReadOnly Property ProviderType() As DbProviderType
		Get
			Return _ProviderType
		End Get
	End Property

	Public ReadOnly Property Server() As DbServer
		Get
			Return _Server
		End Get
	End Property

	Public Function ExecuteFormat(ByVal objectType As String) As String
		Select Case _ProviderClassType
			Case DbProviderClassType.Net
				' For .NET providers the server is asked for a format keyed by the object type
				' plus '_NET', so 'Table' is looked up as 'Table_NET'; other class types pass the
				' key unchanged.
				Return Server.ExecuteFormat(objectType + "_NET")
			Case Else
				Return Server.ExecuteFormat(objectType)
		End Select
	End Function

	Public Property ShowInConnectionWizard() As Boolean

	Public ReadOnly Property ShowInPublishWizard() As Boolean
		Get
			Return _ShowInPublishWizard
		End Get
	End Property

	Public Property Description() As String

	Public Property Installed() As Boolean

	Public ReadOnly Property IsQueryTableSupported() As Boolean
		Get
			Return _IsQueryTableSupported
		End Get
	End Property

	Public ReadOnly Property IsDsn() As Boolean
		Get
			Return ProviderClassType = DbProviderClassType.Dsn
		End Get
	End Property

	Public ReadOnly Property DsnServer() As String
		Get
			' Each Dsn property treats the provider ID as the DSN name and calls OdbcTools again
			' on every read; nothing is cached in this class.
			Return OdbcTools.DsnServer(_ProviderID)
		End Get
	End Property

	Public ReadOnly Property DsnDatabase() As String
		Get
			Return OdbcTools.DsnDatabase(_ProviderID)
		End Get
	End Property

	Public ReadOnly Property DsnIntegratedSecurity() As Boolean
		Get
			Return OdbcTools.DsnIntegratedSecurity(_ProviderID)
		End Get
	End Property

	Public ReadOnly Property DsnUserName() As String
		Get
			Return OdbcTools.DsnUserName(_ProviderID)
		End Get
	End Property

	Public ReadOnly Property DsnPassword() As String
		Get
			Return OdbcTools.DsnPassword(_ProviderID)
		End Get
	End Property
End Class
