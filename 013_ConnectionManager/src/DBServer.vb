Imports System.Globalization
Imports System.Text
Imports CustomExtensions
Namespace Galtario.Data

' Describes DB Server and its query (parameters, stored procedures, etc)
''' <summary>Describes DB Server and its query (parameters, stored procedures, etc)</summary>
Public Class DbServer

#Region "Equals, Comparer & DebugName"
	Public Function DebugName() As String
		' Invariant culture keeps the text stable across machine locales.
		Return String.Format(CultureInfo.InvariantCulture, "DbServer({0}, {1})", _ServerType, Me.GetType().ToString())
	End Function

	''' <summary>
	''' Two servers are equal when their ServerType matches, whatever their subclass or other
	''' settings. Two Nothing values are equal.
	''' </summary>
	Public Overloads Shared Function Equals(objA As DbServer, objB As DbServer) As Boolean
		If objA Is Nothing AndAlso objB Is Nothing Then
			Return True
		End If

		If objA Is Nothing OrElse objB Is Nothing Then
			Return False
		End If


		Return objA.ServerType = objB.ServerType
	End Function

	''' <summary>
	''' Nothing sorts before any server. Otherwise the order follows the numeric value of
	''' ServerType, which is consistent with Equals.
	''' </summary>
	Public Shared Function Compare(objA As DbServer, objB As DbServer) As Integer
		If objA Is Nothing AndAlso objB Is Nothing Then
			Return 0
		End If

		If objA Is Nothing Then
			Return -1
		End If

		If objB Is Nothing Then
			Return 1
		End If

		If objA.ServerType < objB.ServerType Then
			Return -1
		ElseIf objA.ServerType > objB.ServerType Then
			Return 1
		End If

		Return 0
	End Function

#End Region




	''' <summary>Creates DB Server of specified type</summary>
	Friend Sub New(serverType As DbServerType)
		' The field starts as NotInitialized and is set here before the data types are built, so
		' DbDataTypes sees the final type.
		_ServerType = serverType
		' Runs once per instance, so DataTypes is never Nothing after construction.
		CreateDataTypes()
	End Sub

	''' <summary>Server name</summary>
	Public Property Name() As String
		Get
			Dim rv As String
			' Falls back to the enum name, so Name is never empty even when no subclass sets it.
			If String.IsNullOrEmpty(_Name) Then
				rv = _ServerType.ToString()
			Else
				rv = _Name
			End If
			Return rv
		End Get
		Protected Set
			_Name = Value
		End Set
	End Property

	Private _Name As String

	''' <summary>Type of the server</summary>
	Public ReadOnly Property ServerType() As DbServerType
		Get
			Return _ServerType
		End Get
	End Property

	Private _ServerType As DbServerType = DbServerType.NotInitialized

	''' <summary>For a given server provides queries to get properties of the server(existent databases, etc)</summary>
	Friend ReadOnly Property Queries() As IDbServerQueries
		Get
			Return _Queries
		End Get
	End Property

	Friend _Queries As IDbServerQueries

    ''' <summary>Default provider</summary>
    Public Property DefaultProvider As String

    ''' <summary>String to separate server name from its port</summary>
    Public Property PortDelimiter() As String
		Get
			Return _PortDelimiter
		End Get
		Protected Set
			_PortDelimiter = Value
		End Set
	End Property

	Private _PortDelimiter As String = ":"

	''' <summary>Defines if the server supports different servers/hosts</summary>
	Public Property IsServerSupported() As Boolean
		Get
			Return _IsServerSupported
		End Get
		Protected Set
			_IsServerSupported = Value
		End Set
	End Property

	''' <summary>
	''' Servers support a host unless a subclass turns this off.
	''' </summary>
	Private _IsServerSupported As Boolean = True

	''' <summary>Has meaning only if server is supported. Specifies if empty server may be supported.</summary>
	Public Property IsServerEmptySupported() As Boolean
		Get
			Return _IsServerEmptySupported
		End Get
		Protected Set
			_IsServerEmptySupported = Value
		End Set
	End Property

	''' <summary>
	''' Only consulted when IsServerSupported is true.
	''' </summary>
	Private _IsServerEmptySupported As Boolean = False

	''' <summary>Defines if the server supports specifying of the database in the connection.
	'''  Actually Excel extension requires database to be set always regardless of this property value.</summary>
	Public Property IsDatabaseSupported() As Boolean
		Get
			Return _IsDatabaseSupported
		End Get
		Protected Set
			_IsDatabaseSupported = Value
		End Set
	End Property

	Private _IsDatabaseSupported As Boolean = True

	Public Property IsDatabaseDiscoverable() As Boolean
		Get
			Return _IsDatabaseDiscoverable
		End Get
		Protected Set
			_IsDatabaseDiscoverable = Value
		End Set
	End Property

	Private _IsDatabaseDiscoverable As Boolean = True

	''' <summary>Defines if database can be specified with a full file name (otherwise only db name is allowed)</summary>
	Public Property IsFileNameSupported() As Boolean
		Get
			Return _IsFileNameSupported
		End Get
		Protected Set
			_IsFileNameSupported = Value
		End Set
	End Property

	Private _IsFileNameSupported As Boolean

	''' <summary>Defines if integrated security is supported for the server</summary>
	Public Property IsIntegratedSecuritySupported() As Boolean
		Get
			Return _IsIntegratedSecuritySupported
		End Get
		Protected Set
			_IsIntegratedSecuritySupported = Value
		End Set
	End Property

	Private _IsIntegratedSecuritySupported As Boolean = True

	''' <summary>Defines the default value of integrated security for the server</summary>
	Public Property IsIntegratedSecurityByDefault() As Boolean
		Get
			Return _IsIntegratedSecurityByDefault
		End Get
		Protected Set
			_IsIntegratedSecurityByDefault = Value
		End Set
	End Property

	Private _IsIntegratedSecurityByDefault As Boolean = True

	''' <summary>Defines if user name should be asked (or shown) to user</summary>
	Public Property IsUserNameSupported() As Boolean
		Get
			Return _IsUserNameSupported
		End Get
		Protected Set
			_IsUserNameSupported = Value
		End Set
	End Property

	Private _IsUserNameSupported As Boolean = True

	''' <summary>Defines if password should be asked (or shown) to user</summary>
	Public Property IsPasswordSupported() As Boolean
		Get
			Return _IsPasswordSupported
		End Get
		Protected Set
			_IsPasswordSupported = Value
		End Set
	End Property

	Private _IsPasswordSupported As Boolean = True


	''' <summary>Defines if password should be entered once name is specified.
	'''   Required for OData</summary>
	Public Property IsPasswordRequired() As Boolean
		Get
			Return _IsPasswordRequired
		End Get
		Protected Set
			_IsPasswordRequired = Value
		End Set
	End Property

	Private _IsPasswordRequired As Boolean = False

	''' <summary>Defines if the server supports command timeout in the connection.
	'''  Actually Excel extension requires it to be set always regardless of this property value.</summary>
	Public Property IsCommandTimeoutSupported() As Boolean
		Get
			Return _IsCommandTimeoutSupported
		End Get
		Protected Set
			_IsCommandTimeoutSupported = Value
		End Set
	End Property

	Private _IsCommandTimeoutSupported As Boolean = True

	''' <summary>Defines if the server name is case sensitive.
	'''   For example, in Oracle if the server name is typed in lowercase, it refers to local database,
	'''   in uppercase - to external one.</summary>
	Public Property IsServerNameCaseSensitive() As Boolean
		Get
			Return _IsServerNameCaseSensitive
		End Get
		Protected Set
			_IsServerNameCaseSensitive = Value
		End Set
	End Property

	Private _IsServerNameCaseSensitive As Boolean = False

	''' <summary>Defines if empty server type for save to db dialog is ever valid</summary>
	Public ReadOnly Property IsSaveToDB() As Boolean
		Get
			' Unknown and OData servers can never be the target of the save-to-db dialog.
			Return _ServerType <> DbServerType.Unknown AndAlso _ServerType <> DbServerType.OData
		End Get
	End Property

	''' <summary>Defines if the server is SQL based</summary>
	Public Property IsSqlDB() As Boolean
		Get
			Return _IsSqlDB
		End Get
		Protected Set
			_IsSqlDB = Value
		End Set
	End Property

	Private _IsSqlDB As Boolean = True

	''' <summary>Defines if OData based</summary>
	Public ReadOnly Property IsOData() As Boolean
		Get
			Return ServerType = DbServerType.OData
		End Get
	End Property

	''' <summary>Defines if text file server</summary>
	Public ReadOnly Property IsText() As Boolean
		Get
			Return ServerType = DbServerType.Text
		End Get
	End Property

	''' <summary>Defines if the server supports stored procedures</summary>
	Public Property IsStoredProcedureSupported() As Boolean
		Get
			Return _IsStoredProcedureSupported
		End Get
		Protected Set
			_IsStoredProcedureSupported = Value
		End Set
	End Property

	Private _IsStoredProcedureSupported As Boolean = True

	' Schema support
	''' <summary>Defines if schema name is requried when working with db objects</summary>
	Public Property IsSchemaRequired() As Boolean
		Get
			Return _IsSchemaRequired
		End Get
		Protected Set
			_IsSchemaRequired = Value
		End Set
	End Property

	Private _IsSchemaRequired As Boolean = True

	''' <summary>Defines if the server supports schema name when working with db objects</summary>
	Public Property IsSchemaSupported() As Boolean
		Get
			Return _IsSchemaSupported
		End Get
		Protected Set
			_IsSchemaSupported = Value
		End Set
	End Property

	Private _IsSchemaSupported As Boolean = True

	Public Property IsDatabaseObjectInUppercase() As Boolean
		Get
			Return _IsDatabaseObjectInUppercase
		End Get
		Protected Set
			_IsDatabaseObjectInUppercase = Value
		End Set
	End Property

	Private _IsDatabaseObjectInUppercase As Boolean = False

	Public Property IsDatabaseObjectInLowercase() As Boolean
		Get
			Return _IsDatabaseObjectInLowercase
		End Get
		Protected Set
			_IsDatabaseObjectInLowercase = Value
		End Set
	End Property

	Private _IsDatabaseObjectInLowercase As Boolean = False

	Public Property IsColumnNameInUppercase() As Boolean
		Get
			Return _IsColumnNameInUppercase
		End Get
		Protected Set
			_IsColumnNameInUppercase = Value
		End Set
	End Property

	Private _IsColumnNameInUppercase As Boolean = False

	Public Property IsColumnNameInLowercase() As Boolean
		Get
			Return _IsColumnNameInLowercase
		End Get
		Protected Set
			_IsColumnNameInLowercase = Value
		End Set
	End Property

	Private _IsColumnNameInLowercase As Boolean = False

	Public Property IsHandlers2Supported() As Boolean
		Get
			Return _IsHandlers2Supported
		End Get
		Protected Set
			_IsHandlers2Supported = Value
		End Set
	End Property

	Private _IsHandlers2Supported As Boolean = False

	Public ReadOnly Property ReadOnlySchemas() As ISet(Of String)
		Get
			Return _ReadOnlySchemas
		End Get
	End Property

	''' <summary>
	''' Matching ignores case, so "sys" and "Mysql" also count as read-only.
	''' </summary>
	Private ReadOnly _ReadOnlySchemas As HashSet(Of String) =
		New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) _
			From {"SYS", "SYSTEM", "INFORMATION_SCHEMA", "db_owner", "IBMSYS", "SYSCAT", "mysql"}

	''' <summary> Gets or sets the file name filter. (By default - no filter)</summary>
	Public Property FileNameFilter() As String
		Get
			Return _FileNameFilter
		End Get
		Protected Set
			_FileNameFilter = Value
		End Set
	End Property

	Private _FileNameFilter As String = "All files (*.*)|*.*"

	''' <summary>For a given schema and an object, builds a Query Name - in format usable by Excel</summary>
	Public Function GetQueryObject(schema As String, name As String) As String
		' A schema without a name is meaningless here, so this returns Nothing, unlike the
		' two-part GetCanonicObject.
		If String.IsNullOrEmpty(name) Then
			Return Nothing
		End If

		' Brackets are removed first so quoting applies to the bare name and is never doubled.
		schema = DbSqlHelper.RemoveNameBrackets(schema)
		name = DbSqlHelper.RemoveNameBrackets(name)

		' A dot inside either part would be read back as a schema separator, so such names fall
		' back to the quoted canonic form. With "[{0}]", schema "dbo" and name "a.b" give
		' "[dbo].[a.b]"; plain "dbo" and "Orders" give "dbo.Orders".
		If Not IsNameUserFriendly(name) OrElse Not IsNameUserFriendly(schema) Then
			Return GetCanonicObjectInternal(schema, name)
		End If

		If String.IsNullOrEmpty(schema) OrElse Not IsSchemaSupported Then
			Return name
		End If

		Return schema + "." + name
	End Function

	''' <summary>For a given name builds a reference name that can be used in the formulas and DB Query</summary>
	Public Function GetCanonicObject(objectName As String) As String
		If String.IsNullOrEmpty(objectName) Then
			Return Nothing
		End If

		Dim schema As String = Nothing
		Dim name As String = Nothing
		' The parsed parts go straight to formatting, with no bracket removal, unlike the two-part
		' overload.
		DbSqlHelper.ParseQueryObject(objectName, schema, name)
		Return GetCanonicObjectInternal(schema, name)
	End Function

	''' <summary>For a given schema and an object builds a name that can be used in formulas and DB query
	'''   it may or may not have canonic format bacause:
	'''   a) if object name contains special symbols (brackets, $, etc) it will be surrounded with [ and ]
	'''   b) if schema or object has spaces, it will be surrounded by [ and ]
	'''   c) it object has square brackets, it will be prefixed with the same plus a space 
	'''   For example: [Test Schema].[normal.object]</summary>
	Public Function GetCanonicObject(schema As String, name As String) As String
		' Nothing comes back only when both parts are Nothing; an empty name with a schema is
		' still formatted.
		If schema Is Nothing AndAlso name Is Nothing Then
			Return Nothing
		End If

		schema = DbSqlHelper.RemoveNameBrackets(schema)
		name = DbSqlHelper.RemoveNameBrackets(name)
		Return GetCanonicObjectInternal(schema, name)
	End Function

	''' <summary>
	''' Both parts go through ObjectNameFormat. With "[{0}]", schema "dbo" and name "Orders" give
	''' "[dbo].[Orders]". An empty schema, or a server without schema support, gives "[Orders]". If
	''' only the name is Nothing, the schema is still formatted and the name part comes out empty.
	''' </summary>
	Private Function GetCanonicObjectInternal(schema As String, name As String) As String
		Dim s As String
		If schema Is Nothing AndAlso name Is Nothing Then
			s = Nothing
		ElseIf String.IsNullOrEmpty(schema) OrElse Not IsSchemaSupported Then
			s = String.Format(CultureInfo.InvariantCulture, ObjectNameFormat, name)
		Else
			s =
				String.Format(CultureInfo.InvariantCulture, ObjectNameFormat, schema) + "." +
				String.Format(CultureInfo.InvariantCulture, ObjectNameFormat, name)
		End If
		Return s
	End Function

	Private Shared Function IsNameUserFriendly([name] As String) As Boolean
		If String.IsNullOrEmpty([name]) Then
			Return True
		End If
		' An empty name counts as friendly, so a missing schema never forces quoting on its own.
		Return [name].IndexOfAny(New Char() {"."c}) < 0
	End Function

	''' <summary>Gets or sets the object name format: like [{0}] or {{{0}}}. (By default - no formatting) Used as XML node name and to quote object name</summary>
	Public Property ObjectNameFormat() As String
		Get
			Return _ObjectNameFormat
		End Get
		Protected Set
			_ObjectNameFormat = Value
		End Set
	End Property

	''' <summary>
	''' The default "{0}" leaves names unquoted, so GetCanonicObject returns bare names.
	''' </summary>
	Private _ObjectNameFormat As String = "{0}"

	''' <summary>Gets or sets the column name format: like [{0}] or {{{0}}}. (By default - no formatting) Used to quote column name</summary>
	Public Property ColumnNameFormat() As String
		Get
			Return _ColumnNameFormat
		End Get
		Protected Set
			_ColumnNameFormat = Value
		End Set
	End Property

	''' <summary>
	''' The default "{0}" leaves column names unquoted.
	''' </summary>
	Private _ColumnNameFormat As String = "{0}"

	''' <summary>Gets or sets the parameter name format. (By default "{0} = " - where {0} is the name of the parameter)</summary>
	Public Property ParameterNameFormat() As String
		Get
			Return _ParameterNameFormat
		End Get
		Protected Set
			_ParameterNameFormat = Value
		End Set
	End Property

	''' <summary>
	''' With the default, parameter "p1" gives "p1 = ".
	''' </summary>
	Private _ParameterNameFormat As String = "{0} = "

	''' <summary>Gets or sets the code parameter format. (By default @{0}) used to form parameters to query (-p - or -p1 for undefined, -p2 for defined parameters)</summary>
	Public Property CodeParameterFormat() As String
		Get
			Return _CodeParameterFormat
		End Get
		Protected Set
			_CodeParameterFormat = Value
		End Set
	End Property

	Private _CodeParameterFormat As String = "@{0}"

	''' <summary>Gets or sets the regex pattern to find all the parameters in SQL code by these parameter. (By default - SQL parameter: "@xxx")</summary>
	Public Property SqlParameterPattern() As String
		Get
			Return _SqlParameterPattern
		End Get
		Protected Set
			_SqlParameterPattern = Value
		End Set
	End Property

	Private _SqlParameterPattern As String = "[ (,>+-/*<=](@\w+)[ ),+-/*;\r\n]"

	''' <summary>Defines the execute procedure format. (By default - like EXEC procedureName parameters)</summary>
	Public Property ExecuteProcedureFormat() As String
		Get
			Return _ExecuteProcedureFormat
		End Get
		Protected Set
			_ExecuteProcedureFormat = Value
		End Set
	End Property

	''' <summary>
	''' {0} takes the procedure name and {1} the parameter text, and the line ends with CRLF so
	''' calls can be concatenated.
	''' </summary>
	Private _ExecuteProcedureFormat As String = "EXEC {0} {1};" & vbCrLf

	''' <summary>Stores execute format map</summary>
	Protected ReadOnly Property ExecuteFormats() As Dictionary(Of String, String)
		Get
			Return _ExecuteFormats
		End Get
	End Property

	Private ReadOnly _ExecuteFormats As Dictionary(Of String, String) =
		New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

	''' <summary>Gets execute format for a given object type</summary>
	Public Function ExecuteFormat(objectType As String) As String
		Dim rv As String = Nothing
		' Lookup ignores case. objectType must not be Nothing, since Dictionary throws on a null
		' key. Unmapped types use ExecuteProcedureFormat.
		If _ExecuteFormats.TryGetValue(objectType, rv) Then
			Return rv
		End If
		Return ExecuteProcedureFormat
	End Function

	''' <summary>Gets or sets the query preamble (like set param {0} = param{1}. By default empty - no such statement required)</summary>
	Public Property QueryPreamble() As String
		Get
			Return _QueryPreamble
		End Get
		Protected Set
			_QueryPreamble = Value
		End Set
	End Property

	''' <summary>
	''' An empty preamble means no statement is needed before the query.
	''' </summary>
	Private _QueryPreamble As String = String.Empty

    Public Property MergeBySelect As Boolean

	''' <summary>Gets or sets script group terminator (by default empty string - not used)</summary>
	Public Property ScriptGroupTerminator() As String
		Get
			Return _ScriptGroupTerminator
		End Get
		Protected Set
			_ScriptGroupTerminator = Value
		End Set
	End Property

	''' <summary>
	''' An empty terminator means groups are not separated.
	''' </summary>
	Private _ScriptGroupTerminator As String = ""

	''' <summary>Gets or sets script batch terminator</summary>
	Public Property ScriptBatchTerminator() As String
		Get
			Return _ScriptBatchTerminator
		End Get
		Protected Set
			_ScriptBatchTerminator = Value
		End Set
	End Property

	Private _ScriptBatchTerminator As String = ";"

	''' <summary>Gets or sets script print command (by default single line comment)</summary>
	Public Property ScriptPrintCommand() As String
		Get
			Return _ScriptPrintCommand
		End Get
		Protected Set
			_ScriptPrintCommand = Value
		End Set
	End Property

	Private _ScriptPrintCommand As String = "-- print"

	''' <summary>Gets or sets the script print counter</summary>
	Public Property PrintTotalFormat() As String
		Get
			Return _PrintTotalFormat
		End Get
		Protected Set
			_PrintTotalFormat = Value
		End Set
	End Property

	''' <summary>
	''' 42 records give "-- print Processed 42 total records;" followed by a line break.
	''' </summary>
	Private _PrintTotalFormat As String = "-- print Processed {0} total records;" & vbCrLf

	Public Property InsertRowFormat() As String
		Get
			Return _InsertRowFormat
		End Get
		Protected Set
			_InsertRowFormat = Value
		End Set
	End Property

	''' <summary>
	''' {0} takes the target object, {1} the column list and {2} the value list.
	''' </summary>
	Private _InsertRowFormat As String =
		"INSERT INTO {0} ({1}) VALUES ({2});" & vbCrLf

	Public Property UpdateRowFormat() As String
		Get
			Return _UpdateRowFormat
		End Get
		Protected Set
			_UpdateRowFormat = Value
		End Set
	End Property

	''' <summary>
	''' {0} takes the target object, {1} the assignments and {2} the row condition.
	''' </summary>
	Private _UpdateRowFormat As String =
		"UPDATE {0} SET {1} WHERE {2};" & vbCrLf

	Public Property DeleteRowFormat() As String
		Get
			Return _DeleteRowFormat
		End Get
		Protected Set
			_DeleteRowFormat = Value
		End Set
	End Property

	''' <summary>
	''' {0} takes the target object and {1} the row condition.
	''' </summary>
	Private _DeleteRowFormat As String =
		"DELETE FROM {0} WHERE {1};" & vbCrLf

	Public Property InsertIdentityOnFormat() As String
		Get
			Return _InsertIdentityOnFormat
		End Get
		Protected Set
			_InsertIdentityOnFormat = Value
		End Set
	End Property

	''' <summary>
	''' Empty means no statement is emitted before identity inserts.
	''' </summary>
	Private _InsertIdentityOnFormat As String = String.Empty

	Public Property InsertIdentityOffFormat() As String
		Get
			Return _InsertIdentityOffFormat
		End Get
		Protected Set
			_InsertIdentityOffFormat = Value
		End Set
	End Property

	''' <summary>
	''' Empty means no statement is emitted after identity inserts.
	''' </summary>
	Private _InsertIdentityOffFormat As String = String.Empty

	Friend Function ParamListParser(schema As String, name As String, paramList As String) As String
		' With no parser assigned, callers get Nothing and must handle that.
		If _ParamListParser Is Nothing Then
			Return Nothing
		End If

		Return _ParamListParser.Invoke(schema, name, paramList)
	End Function

	Friend _ParamListParser As ParamListParserDelegate

	Friend Delegate Function ParamListParserDelegate(schema As String, name As String, paramList As String) As String


	''' <summary>Parameters of the object schema in Information Schema INFORMATION_SCHEMA.PARAMETERS table</summary>
	Public Property InformationSchemaObjectParameters() As String
		Get
			Return _InformationSchemaObjectParameters
		End Get
		Protected Set
			_InformationSchemaObjectParameters = Value
		End Set
	End Property

	Private _InformationSchemaObjectParameters As String

	''' <summary>Parameters format string that defines the parameters of the object schema in Information_Schema.Parameters</summary>
	Public Property InformationSchemaObjectParameterFormatString() As String
		Get
			Return _InformationSchemaObjectParameterFormatString
		End Get
		Protected Set
			_InformationSchemaObjectParameterFormatString = Value
		End Set
	End Property

	Private _InformationSchemaObjectParameterFormatString As String

	Friend Function GetInformationSchemaObjectParameters(schema As String, name As String,
	                                                     parameterNames As IList(Of String)) As String
		' Returns Nothing for an empty list; a list of Nothing is not allowed, because Count is
		' read first.
		If parameterNames.Count = 0 Then
			Return Nothing
		End If

		Dim rVal = New StringBuilder()
		rVal.Append("(")
		For i As Integer = 0 To parameterNames.Count - 1
			If i > 0 Then
				rVal.AppendLine()
				rVal.Append("UNION ALL ")
			End If
			rVal.Append("SELECT")
			' InformationSchemaObjectParameterFormatString has no default and must be set by then.
			' AppendFormat rejects a format of Nothing. The arguments are schema, name, a 1-based
			' ordinal, the name without "@", and "variant". Two names give "(SELECT…", a line with
			' "UNION ALL SELECT…", then ")".
			rVal.AppendFormat(CultureInfo.InvariantCulture, InformationSchemaObjectParameterFormatString, schema, name, i + 1,
				parameterNames(i).Replace("@", ""), "variant")
			rVal.AppendLine()
		Next
		rVal.Append(")")

		Return rVal.ToString()
	End Function


	Private Sub CreateDataTypes()
		_DataTypes = New DbDataTypes(Me)
	End Sub

	''' <summary>Data types storage for the DB Server</summary>
	Public ReadOnly Property DataTypes() As DbDataTypes
		Get
			Return _DataTypes
		End Get
	End Property

	Private _DataTypes As DbDataTypes

    ''' <summary>
    ''' Call this after ColumnNameFormat is set. Its value at call time is what gets stored, and
    ''' later changes to the property do not reach these types.
    ''' </summary>
    Protected Sub RegisterVariantDataType()
        DataTypes.AddDataType("variant", DbExcelType.VariantType, DbType.Object, "{0}", ColumnNameFormat, True, "{0}", Nothing)
        DataTypes.AddDataType("Edm.String", DbExcelType.StringType, DbType.String, "{0}", ColumnNameFormat, True, "{0}", Nothing)
    End Sub


	''' <summary>Drops the comma that ends the last column line of a CREATE TABLE script, for a table without a key.</summary>
	Protected Shared Sub RemoveLastColumnComma(script As StringBuilder)
		Dim comma As Integer = script.Length - Environment.NewLine.Length - 1
		If comma >= 0 AndAlso script(comma) = ","c Then script.Remove(comma, 1)
	End Sub

	''' <summary>The CREATE TABLE script of a new table (after CREATE SCHEMA when isNewSchema, after DROP TABLE when not isNewTable), quoted by ObjectNameFormat and ColumnNameFormat.</summary>
	Public Overridable Function GenerateCreateTableSql(schema As String, name As String, isNewSchema As Boolean, isNewTable As Boolean, fields As IEnumerable(Of IDbCreateTableFieldInfo), seed As Integer) As String
		If fields Is Nothing Then Throw New ArgumentNullException("fields")
		Dim sb As New StringBuilder
		Dim table = GetCanonicObject(schema, name)
		Dim tableName = GetQueryObject(schema, name)
		If isNewSchema AndAlso IsSchemaSupported AndAlso Not String.IsNullOrEmpty(schema) Then
			sb.AppendLine(String.Format(CultureInfo.InvariantCulture, "CREATE SCHEMA " & ObjectNameFormat & ";", schema))
			sb.AppendLine(String.Format(CultureInfo.InvariantCulture, "{0} Schema {1} has been created;", ScriptPrintCommand, schema)).AppendLine()
		End If
		If Not isNewTable Then
			sb.AppendLine(String.Format(CultureInfo.InvariantCulture, "DROP TABLE {0};", table))
			sb.AppendLine(String.Format(CultureInfo.InvariantCulture, "{0} Table {1} has been dropped;", ScriptPrintCommand, tableName)).AppendLine()
		End If
		Dim columns As New List(Of String), keys As New List(Of String)
		For Each field In fields
			If String.IsNullOrEmpty(field.FieldName) Then Continue For
			Dim column = String.Format(CultureInfo.InvariantCulture, ColumnNameFormat, field.FieldName)
			columns.Add("    " & column & " " & field.DataType & If(field.IsPrimaryKey OrElse field.IsIdentity OrElse field.IsRowGuidCol, " NOT NULL", ""))
			If field.IsPrimaryKey Then keys.Add(column)
		Next
		If keys.Count > 0 Then columns.Add("    PRIMARY KEY (" & String.Join(", ", keys) & ")")
		sb.AppendLine("CREATE TABLE " & table & " (").AppendLine(String.Join("," & vbCrLf, columns)).AppendLine(");")
		sb.AppendLine(String.Format(CultureInfo.InvariantCulture, "{0} Table {1} has been created;", ScriptPrintCommand, tableName)).AppendLine()
		Return sb.ToString()
	End Function

	''' <summary>The column types offered for a table key (none where the server does not say).</summary>
	Public Overridable Function GetDesignerIdTypes() As Object()
		Return New Object() {}
	End Function

	''' <summary>The column types offered for a spreadsheet column of the given type and extent (none where the server does not say).</summary>
	Public Overridable Function GetDesignerTypes(dataType As DbExcelType, dataMaxLength As Integer, dataMaxScale As Integer, dataMaxValue As Double, dataMinValue As Double) As Object()
		Return New Object() {}
	End Function

End Class
End Namespace
