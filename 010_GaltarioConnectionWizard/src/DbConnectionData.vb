Imports System.ComponentModel
Imports Galtario.Core
Imports Galtario.Core.Log
Imports Galtario.Data
Imports System.Globalization

Public Class DbConnectionData
	''' <summary>Factory of IDbObject</summary>
	Public Property Factory As IDbObjectFactory
		Get
			' Forwards to the shared DbLoader.Factory, so setting it on any instance affects all
			' loads.
			Return DbLoader.Factory
		End Get
		Set(ByVal value As IDbObjectFactory)
			DbLoader.Factory = value
		End Set
	End Property

	''' <summary>DbObjectConnection</summary>
	Public ReadOnly Property Connection As New DbObjectConnection

	''' <summary>Url of Exceclink or GoogleSpreadSheet</summary>
	Public Property Url As String
		Get
			' Precedence: an explicit URL, then the HTTP object code, then the OData service URL,
			' otherwise Nothing.
			If Not String.IsNullOrEmpty(_Url) Then
				Return _Url
			End If
			If ObjectInfo.ObjectType.IsHttp Then
				Return ObjectInfo.ObjectCode
			End If
			If ObjectInfo.ObjectType.IsOData Then
				Return Connection.ServiceUrl
			End If
			Return Nothing
		End Get
		Set(ByVal value As String)
			_Url = value
		End Set
	End Property
	Private _Url As String
	Friend Sub SetURL(ByVal value As String)
		' Any URL set here enables the add-in menu.
		EnableAddIn = True
		_Url = value
		If Connection.HasMetadata Then
			' OData connection
			ObjectInfo.ObjectType.TypeName = "EntitySet"
			' Parsing needs more than the service URL plus one separator. For example, a
			' 20-character service URL needs a value of at least 22 characters.
			If value.Length > (Connection.ServiceUrl.Length + 1) Then
				ODataLoader.ParseCommandTextToObjectName(Connection.ServiceUrl, value, ObjectInfo.ObjectSchema, ObjectInfo.ObjectName)
				' ObjectCode is only set when the value is an OData command; the schema and name
				' are parsed either way.
				If ODataLoader.IsODataCommand(Connection.ServiceUrl, value) Then
					ObjectInfo.ObjectCode = value
				End If
			End If
		Else
			' HTTP for GoogleSpreadSheet connection
			ObjectInfo.ObjectSchema = Nothing
			ObjectInfo.ObjectName = Nothing
			ObjectInfo.ObjectCode = value
			ObjectInfo.ObjectType.TypeName = "HTTP"
			QueryList = "(Default)"
			QueryLocked = True
		End If
	End Sub

	''' <summary>DbObjectInfo which will be execute</summary>
	Public ReadOnly Property ObjectInfo As IDbObjectInfo = New DbObjectInfo

	''' <summary>Field list</summary>
	Public ReadOnly Property Fields As IList(Of IDbFieldInfo2) = New List(Of IDbFieldInfo2)

	''' <summary>Current query list</summary>
	Public Property QueryList As String = "(Default)"


	''' <summary>True when the query list is locked</summary>
	Public Property QueryLocked As Boolean = False

	''' <summary>True to enable AddIn menu</summary>
	Public Property EnableAddIn As Boolean = False

	''' <summary>Connection timeout</summary>
	Public Property ConnectionTimeout As Integer = -1

	''' <summary>Helper to ConnectionWizard dialog</summary>
	Public Property Helper As IConnectionWizardHelper = New ConnectionWizardHelper

	''' <summary>Default retrieving language for display</summary>
	Public Property DataCultureInfo As CultureInfo = New CultureInfo("en-US")

	''' <summary>Language of data to be retrieved</summary>
	Public ReadOnly Property DataLanguage As String
		Get
			If DataCultureInfo IsNot Nothing Then
				' For example, en-US gives "en"; a cleared culture gives Nothing.
				Return DataCultureInfo.TwoLetterISOLanguageName
			End If
			Return Nothing
		End Get
	End Property

	''' <summary>Initial directory of DbSqlConnectData</summary>
	Public Property InitialDirectory As String
		Get
			Return _InitialDirectory
		End Get
		Set(ByVal value As String)
			_InitialDirectory = value
			' Also pushed to the connection; the getter returns only the stored value.
			Connection.CurrentDirectory = value
		End Set
	End Property
	Private _InitialDirectory As String

	''' <summary>Keep the Database entry in connection string of file server type</summary>
	Public Property KeepDatabasePath As Boolean

	''' <summary>Generate single line SQL for cell clipboard content</summary>
	Public Property GenerateSingleLineSQL As Boolean

	''' <summary>DbObjectInfo which are loaded by Command List query</summary>
	Public ReadOnly Property ObjectInfoList As New BindingList(Of IDbObjectInfo)

	''' <summary>DbSheetConfig list</summary>
	Public ReadOnly Property SheetObjectInfoList As New BindingList(Of DbSheetConfig)

	''' <summary>DbPublishColumnInfo list</summary>
	Public ReadOnly Property ColumnInfoList As BindingList(Of DbPublishColumnInfo)
		Get
			' Delegates to PublishData, so replacing PublishData changes which list is returned.
			Return PublishData.ColumnInfoList
		End Get
	End Property

	' SheetData (object)[,]
	Public Sub SetPublishData(data As Object(,))
		PublishData.Data = data
	End Sub

	' FieldColumns   IDictionary<string, int>
	Public Sub SetFieldColumns(fieldColumns As IDictionary(Of String, Integer))
		PublishData.FieldColumns = fieldColumns
	End Sub

	Friend Property DialogMode As ConnectDialogMode = ConnectDialogMode.NotInitialized
	Friend Property PublishData As New DbPublishData
	Public Property SQL As String

	Friend Property ScriptExecuteConfirmMessage As String

	Friend Property ScriptExecuted As Boolean
End Class
