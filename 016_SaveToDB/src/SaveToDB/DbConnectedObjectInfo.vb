' Binds a database, web, text, command or macro object to an Excel workbook and keeps its
' connection, field, parameter and handler lists, the current command values, and the command text
' built from them. Command text and command values are two views of one state. Changing a value
' clears the cached text so it is rebuilt on the next read. Assigning text marks the values stale
' so they are parsed back from that text on the next read of CommandValues. Fields, Parameters and
' Handlers load lazily through the shared storage delegates or DbSaver when AutoLoad is set, and
' the Loaded flags guard each load. Insert, update, delete and merge targets are new instances on
' the same workbook, marked AutoLoad. StorageLoadFields and StorageLoadParameters must be assigned
' before an AutoLoad instance reads Fields or Parameters, because the getters call the stored
' delegates directly.
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text
Imports Microsoft.Office.Interop.Excel
Imports Excel = Microsoft.Office.Interop.Excel
Imports Galtario.Core
Imports Galtario.Data
Imports Galtario.WebAuth
Imports Galtario.WebData

Namespace SaveToDB
   ''' <summary>
   ''' Each instance is built for one DbWorkbook and owns its connection, its lists and its
   ''' command-value dictionary; CopyFromConnectedObject makes copies of list items rather than
   ''' sharing them.
   ''' </summary>
   Friend Class DbConnectedObjectInfo
      Inherits DbObjectInfo


      ''' <summary>
      ''' A diagnostics BooleanSwitch, so it can be switched on by its name in the application
      ''' configuration without rebuilding.
      ''' </summary>
      Friend Shared Property DebugEvents As New BooleanSwitch("DebugDbConnectedObjectInfo", "Debug DbConnectionInfo")

      Friend Function DebugName() As String
         ' Invariant culture keeps the text independent of the user's locale; QueryObject is read
         ' through Connection.Provider.Server, so a connection with a provider must already exist.
         Return String.Format(CultureInfo.InvariantCulture, "DbConnectedObjectInfo({0}, {1})", _Workbook.Name, QueryObject)
      End Function

      ' Database query
      Protected _Workbook As Workbook
      Protected _DbWorkbook As DbWorkbook
      ''' <summary>
      ''' Starts as the literal "(Default)" and is carried over by CopyFromConnectedObject.
      ''' </summary>
      Private _QueryList As String = "(Default)"
      Private _QueryLocked As Boolean = False

      ' Workbook table
      Friend Enum ExcelTableType
         Table
         PivotTable
      End Enum

      ''' <summary>
      ''' TableType and _IsPivotTable are kept in step by the TableType setter, so IsPivotTable is a
      ''' plain field read.
      ''' </summary>
      Private _TableType As ExcelTableType = ExcelTableType.Table
      Private _IsPivotTable As Boolean
      Private _NotUseQueryTable As Boolean

      ''' <summary>
      ''' The command-value dictionary ignores case, so "Id" and "ID" share one entry; the
      ''' connection is created from the workbook's folder path.
      ''' </summary>
      Friend Sub New(ByVal dbWorkbook As DbWorkbook)
         _DbWorkbook = dbWorkbook
         _Workbook = dbWorkbook.Workbook
         _CommandValues = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
         Connection = New DbObjectConnection(_Workbook.Path)
      End Sub

      Public ReadOnly Property Workbook() As Workbook
         Get
            Return _Workbook
         End Get
      End Property

      Public ReadOnly Property DbWorkbook As DbWorkbook
         Get
            Return _DbWorkbook
         End Get
      End Property

      ''' <summary>
      ''' Not stored here: each read asks the provider's server to combine ObjectSchema and
      ''' ObjectName, so the format of the result depends on the provider.
      ''' </summary>
      Public Property QueryObject As String
         Get
            Return Connection.Provider.Server.GetQueryObject(ObjectSchema, ObjectName)
         End Get
         Set(value As String)
            SetQueryObject(value)
         End Set
      End Property

      Public Property QueryList As String
         Get
            Return _QueryList
         End Get
         Set(value As String)
            _QueryList = value
         End Set
      End Property

      Public Property QueryLocked As Boolean
         Get
            Return _QueryLocked
         End Get
         Set(value As Boolean)
            _QueryLocked = value
         End Set
      End Property


      Friend ReadOnly Property Application As Excel.Application
         Get
            Return _Workbook.Application
         End Get
      End Property

      Friend Property TableType As ExcelTableType
         Get
            Return _TableType
         End Get
         Set(value As ExcelTableType)
            _TableType = value
            ' Compares the just-stored value, so IsPivotTable is true for PivotTable and false for
            ' Table.
            _IsPivotTable = TableType = ExcelTableType.PivotTable
         End Set
      End Property

      Friend ReadOnly Property IsPivotTable As Boolean
         Get
            Return _IsPivotTable
         End Get
      End Property


      ''' <summary>
      ''' True when the flag was set, or when either the provider or the object type lacks
      ''' query-table support; setting False therefore cannot force query-table use on an
      ''' unsupported source.
      ''' </summary>
      Friend Property NotUseQueryTable As Boolean
         Get
            If _NotUseQueryTable Then Return True
            If Not Connection.Provider.IsQueryTableSupported Then Return True
            Return Not ObjectType.IsQueryTableSupported
         End Get
         Set(value As Boolean)
            _NotUseQueryTable = value
         End Set
      End Property

      Friend Property Connection As DbObjectConnection
      ''' <summary>
      ''' Three routes: non-web objects keep the value on the connection; non-OData web objects
      ''' store it in WebAuthClient under CommandText, so a read may build the command text; OData
      ''' stores it under the service URL, and a stored non-empty value replaces the connection's
      ''' copy on read.
      ''' </summary>
      Public Property AuthData As String
         Get
            If Not ObjectType.IsWeb Then Return Connection.AuthData
            If Not Connection.Provider.Server.IsOData Then Return WebAuthClient.GetServiceAuthData(CommandText)
            Dim serviceAuthData As String = WebAuthClient.GetServiceAuthData(Connection.ServiceUrl)
            If Not String.IsNullOrEmpty(serviceAuthData) Then Connection.AuthData = serviceAuthData
            Return Connection.AuthData
         End Get
         Set(value As String)
            If Not ObjectType.IsWeb Then
               Connection.AuthData = value
            ElseIf Not Connection.Provider.Server.IsOData Then
               WebAuthClient.SetServiceAuthData(CommandText, value, False)
            Else
               WebAuthClient.SetServiceAuthData(Connection.ServiceUrl, value, False)
               Connection.AuthData = value
            End If
         End Set
      End Property

      ''' <summary>
      ''' Set from outside this class and copied by CopyFromConnectedObject in non-cross copies;
      ''' MetaDataRequired returns False as soon as it is True.
      ''' </summary>
      Friend Property HasLoadedMetaData As Boolean = False
      ''' <summary>
      ''' Checks run in order: a table or view with no fields needs metadata even when the add-in is
      ''' enabled, while other database objects need it just when the add-in is not enabled. Reading
      ''' Fields may trigger the AutoLoad storage load.
      ''' </summary>
      Friend ReadOnly Property MetaDataRequired As Boolean
         Get
            If _HasLoadedMetaData Then Return False
            If String.IsNullOrEmpty(QueryObject) Then Return False
            If Not ObjectType.IsDbObject Then Return False
            If Fields.Count = 0 AndAlso ObjectType.IsDbTableOrView Then Return True
            If AddInGlobal.AddInEnabled(Workbook) Then Return False
            Return True
         End Get
      End Property

      Friend Property AutoLoad As Boolean = False
      Friend Property AutoSaveValues As Boolean = True
      ''' <summary>
      ''' Persists this object's current values through DbValues.Save.
      ''' </summary>
      Friend Sub SaveValues()
         DbValues.Save(Me)
      End Sub

      ''' <summary>
      ''' Reset by ClearObjectData and copied only in non-cross copies.
      ''' </summary>
      Friend Property ProcedureFieldsFixed As Boolean = False

      ''' <summary>
      ''' Clearing the lists together with their Loaded flags makes the next read of Fields,
      ''' Parameters or Handlers reload them when AutoLoad is set; the HandlersLoaded setter also
      ''' forces the handler flags to be recalculated.
      ''' </summary>
      Friend Sub ClearObjectData()
         _Fields.Clear()
         _Parameters.Clear()
         _Handlers.Clear()
         FieldsLoaded = False
         ParametersLoaded = False
         HandlersLoaded = False
         ProcedureFieldsFixed = False
      End Sub

      ''' <summary>
      ''' With isCrossCopy the metadata is dropped so it is reloaded for this connection; otherwise
      ''' fields, parameters and handlers are deep-copied and each copy's ConnectionInfo is pointed
      ''' at this instance, so items never refer back to the source.
      ''' </summary>
      Friend Sub CopyFromConnectedObject(ByVal connectionInfo As DbConnectedObjectInfo, ByVal isCrossCopy As Boolean)
         With connectionInfo
            Me.QueryList = .QueryList
            Me.QueryLocked = .QueryLocked
            Me.Connection.AuthData = .Connection.AuthData
            Me.Connection.ExcelConnectionString = .Connection.ExcelConnectionString
            Me.CopyFromObjectInfo(connectionInfo)
            ' Reading the source's CommandText builds and caches it there if needed. The setter
            ' here may parse the text and change ObjectType, which the next line then overwrites
            ' with the source's type name.
            Me.CommandText = .CommandText
            Me.ObjectType.TypeName = .ObjectType.TypeName
            Me.MergeConnectionString = .MergeConnectionString
            Me.MergeObjectTypeName = .MergeObjectTypeName
            Me.MergeObjectSchema = .MergeObjectSchema
            Me.MergeObjectName = .MergeObjectName
            Me.InsertProcedureType.TypeName = .InsertProcedureType.TypeName
            Me.UpdateProcedureType.TypeName = .UpdateProcedureType.TypeName
            Me.DeleteProcedureType.TypeName = .DeleteProcedureType.TypeName
            If isCrossCopy Then
               Me.ClearObjectData()
            Else
               Me.HasLoadedMetaData = .HasLoadedMetaData
               ' The private lists are used instead of Fields, Parameters and Handlers so that
               ' clearing and filling them does not trigger an AutoLoad from storage.
               Me._Fields.Clear()
               For i As Integer = 0 To ._Fields.Count - 1
                  Dim field As New DbFieldInfo
                  field.CopyFrom(._Fields(i))
                  field.ConnectionInfo = Me
                  Me._Fields.Add(field)
               Next
               Me._Parameters.Clear()
               For i As Integer = 0 To ._Parameters.Count - 1
                  Dim parameter As New DbParameterInfo
                  parameter.CopyFrom(._Parameters(i))
                  parameter.ConnectionInfo = Me
                  Me._Parameters.Add(parameter)
               Next
               Me._Handlers.Clear()
               For i As Integer = 0 To ._Handlers.Count - 1
                  Dim handler As New DbHandlerInfo
                  handler.CopyFrom(._Handlers(i))
                  handler.ConnectionInfo = Me
                  Me._Handlers.Add(handler)
               Next
               ' The flags are copied after the lists are filled; the HandlersLoaded setter resets
               ' the handler flags so they are recomputed from the copied list.
               Me.FieldsLoaded = .FieldsLoaded
               Me.ProcedureFieldsFixed = .ProcedureFieldsFixed
               Me.ParametersLoaded = .ParametersLoaded
               Me.HandlersLoaded = .HandlersLoaded
               Me.HasContextValueQueries = .HasContextValueQueries
            End If
         End With
         ' Marks which copied fields are outside the SELECT list of the command text.
         If ObjectType.IsDbTableOrView Then ExtractSelectFields()
      End Sub

      ''' <summary>
      ''' Save keys begin with "." when no schema applies. For example, a ServerDatabaseKey of
      ''' "srv.db" and an object "Orders" without a schema give "srv.db..Orders".
      ''' </summary>
      Friend ReadOnly Property DatabaseObjectKey() As String
         Get
            Return Connection.ServerDatabaseKey & "." & ObjectSaveKey
         End Get
      End Property

      Public Overridable ReadOnly Property ObjectSaveKey() As String
         Get
            Return GetObjectSaveKey(Me, Connection)
         End Get
      End Property

      ''' <summary>
      ''' Cases in order: OData HTTP objects and text servers get "." plus a derived key; no schema
      ''' and no name give "."; no schema, or a server without schema support, gives ".Name";
      ''' otherwise "dbo" and "Orders" give "dbo.Orders", and a schema containing a dot, such as
      ''' "a.b", is quoted as "\"a.b\".Orders".
      ''' </summary>
      Shared Function GetObjectSaveKey(objectInfo As DbObjectInfo, connection As DbObjectConnection) As String
         If connection.Provider.Server.IsOData AndAlso objectInfo.ObjectType.IsHttp Then Return "." & GetHttpSaveKey(objectInfo.ObjectCode)
         If connection.Provider.Server.IsText Then Return "." & GetTextSaveKey(connection.FileName)
         If String.IsNullOrEmpty(objectInfo.ObjectSchema) AndAlso String.IsNullOrEmpty(objectInfo.ObjectName) Then Return "."
         If String.IsNullOrEmpty(objectInfo.ObjectSchema) Then Return "." & objectInfo.ObjectName
         If Not connection.Provider.Server.IsSchemaSupported Then Return "." & objectInfo.ObjectName
         If Not objectInfo.ObjectSchema.Contains(".") Then Return objectInfo.ObjectSchema & "." & objectInfo.ObjectName
         Return """" & objectInfo.ObjectSchema & """." & objectInfo.ObjectName
      End Function

      ''' <summary>
      ''' The MD5 of the UTF-8 bytes, Base64-encoded: the 16 hash bytes always give a 24-character
      ''' string. Here it keeps truncated keys distinct.
      ''' </summary>
      Friend Shared Function GetStringHash(value As String) As String
         Using md5Provider As MD5 = MD5.Create()
            Dim hashBytes() As Byte = md5Provider.ComputeHash(Encoding.UTF8.GetBytes(value))
            GetStringHash = Convert.ToBase64String(hashBytes)
         End Using
      End Function

      ''' <summary>
      ''' Complex selects show a localized label, servers without schemas show the bare object name,
      ''' and everything else shows the full query object.
      ''' </summary>
      Public Overridable ReadOnly Property DisplayQueryObject As String
         Get
            If ObjectType.IsDbComplexSelect Then Return LocalizationManager.GetString("Complex Select")
            If Not Connection.Provider.Server.IsSchemaSupported Then Return ObjectName
            Return QueryObject
         End Get
      End Property

      ''' <summary>
      ''' A YQL object found in the URL is used as the key. Otherwise the query string is cut at the
      ''' first "?" (a "?" at position 0 is ignored). Anything over 100 characters is cut to 100,
      ''' then a space and the hash of the uncut string are appended; for example, a 150-character
      ''' URL gives 100 + 1 + 24 = 125 characters.
      ''' </summary>
      Private Shared Function GetHttpSaveKey(url As String) As String
         If String.IsNullOrEmpty(url) Then Return Nothing
         Dim yqlObject As String = HttpParser.GetYqlObject(url)
         If Not String.IsNullOrEmpty(yqlObject) Then Return yqlObject
         Dim hash As String
         hash = url
         If hash.IndexOf("?"c) > 0 Then hash = hash.Substring(0, hash.IndexOf("?"c))
         If hash.Length > 100 Then hash = hash.Substring(0, 100) & " " & GetStringHash(hash)
         ' The original URL is searched, since this option can sit after the "?" that was cut off;
         ' it gives the Dates variant of a URL its own key.
         If url.IndexOf(";RootPath=Dates", StringComparison.OrdinalIgnoreCase) > 0 Then hash = hash & ";Dates"
         Return hash
      End Function

      ''' <summary>
      ''' Options after the first semicolon are dropped (BuildCommandText appends ";CodePage=..."),
      ''' and the folder part is dropped too. For example, "C:\data\prices.csv;CodePage=65001"
      ''' becomes "prices.csv". Names over 100 characters get the same truncate-and-hash treatment
      ''' as HTTP keys.
      ''' </summary>
      Private Shared Function GetTextSaveKey(fileName As String) As String
         If String.IsNullOrEmpty(fileName) Then Return fileName
         Try
            If fileName.IndexOf(";"c) > 0 Then fileName = fileName.Substring(0, fileName.IndexOf(";"c))
            fileName = System.IO.Path.GetFileName(fileName)
            If fileName.Length > 100 Then fileName = fileName.Substring(0, 100) & " " & GetStringHash(fileName)
            Return fileName
         Catch ex As ArgumentException
            Return fileName
         End Try
      End Function

      ''' <summary>
      ''' Each procedure type is its own DbObjectType instance, and copies transfer only its
      ''' TypeName.
      ''' </summary>
      Public ReadOnly Property InsertProcedureType As New DbObjectType
      Public ReadOnly Property UpdateProcedureType As New DbObjectType
      Public ReadOnly Property DeleteProcedureType As New DbObjectType

      ''' <summary>
      ''' True when an insert procedure is set and either both update and delete procedures are
      ''' empty, or the object is HTTP or text. For example, a database table with "p_ins" and
      ''' "p_upd" set gives False.
      ''' </summary>
      Public ReadOnly Property IsSavedByMerge As Boolean
         Get
            If Not String.IsNullOrEmpty(InsertProcedure) Then
               If String.IsNullOrEmpty(UpdateProcedure) AndAlso String.IsNullOrEmpty(DeleteProcedure) Then Return True
               If Not ObjectType.IsHttp Then
                  If Not ObjectType.IsText Then Return False
               End If
               Return True
            End If
            Return False
         End Get
      End Property

      Friend Function GetInsertObject() As DbConnectedObjectInfo
         Return GetSaveChangeObject(InsertProcedure, InsertProcedureType)
      End Function

      Friend Function GetUpdateObject() As DbConnectedObjectInfo
         Return GetSaveChangeObject(UpdateProcedure, UpdateProcedureType)
      End Function

      Friend Function GetDeleteObject() As DbConnectedObjectInfo
         Return GetSaveChangeObject(DeleteProcedure, DeleteProcedureType)
      End Function

      ''' <summary>
      ''' Returns Nothing for an empty name. The type is set before the branch because IsDbCode
      ''' decides whether the text is stored as code or parsed as a query object; AutoLoad lets the
      ''' new object fetch its own fields and parameters on first access.
      ''' </summary>
      Private Function GetSaveChangeObject(ByVal queryObject As String, ByVal objectType As DbObjectType) As DbConnectedObjectInfo
         If String.IsNullOrEmpty(queryObject) Then Return Nothing
         Dim connectionInfo As New DbConnectedObjectInfo(Me.DbWorkbook)
         With connectionInfo
            .Connection.ExcelConnectionString = Connection.ExcelConnectionString
            .ObjectType.TypeName = objectType.TypeName
            If .ObjectType.IsDbCode Then
               .ObjectCode = queryObject
            Else
               .QueryObject = queryObject
            End If
            .AutoLoad = True
         End With
         Return connectionInfo
      End Function

      Friend Property MergeConnectionString As String
      Friend Property MergeObjectSchema As String
      Friend Property MergeObjectName As String
      Friend Property MergeObjectTypeName As String
      Friend Property SaveAsFileName As String

      ''' <summary>
      ''' Order matters: a table with no insert procedure saves into itself, an insert procedure
      ''' wins over merge settings, and merge settings need both a connection string and an object
      ''' name, otherwise Nothing is returned.
      ''' </summary>
      Friend Function GetMergeObject() As DbConnectedObjectInfo
         If String.IsNullOrEmpty(InsertProcedure) AndAlso ObjectType.IsDbTable Then Return Me
         If Not String.IsNullOrEmpty(InsertProcedure) Then Return GetInsertObject()
         If String.IsNullOrEmpty(MergeConnectionString) OrElse String.IsNullOrEmpty(MergeObjectName) Then Return Nothing
         Dim connectionInfo As New DbConnectedObjectInfo(Me.DbWorkbook)
         With connectionInfo
            .Connection.ExcelConnectionString = MergeConnectionString
            .ObjectType.TypeName = MergeObjectTypeName
            .ObjectSchema = MergeObjectSchema
            .ObjectName = MergeObjectName
            .AutoLoad = True
         End With
         Return connectionInfo
      End Function

      ''' <summary>
      ''' Fills only values that are missing or Nothing. For parameters the first non-null source
      ''' wins: the parameter's DefaultValue, then the first entry of its Values list. For fields, a
      ''' DefaultValue is used only when the field HasValues. The check reads _CommandValues
      ''' directly and so does not re-parse the text, while the CommandValue setter does.
      ''' </summary>
      Friend Sub LoadLastParameters()
         If ObjectType.IsParametersSupported Then
            For Each parameter As DbParameterInfo In Parameters
               Dim value As Object = Nothing
               If _CommandValues.TryGetValue(parameter.Name, value) Then
                  If value IsNot Nothing Then Continue For
               End If
               value = parameter.DefaultValue
               If value IsNot Nothing Then
                  Me.CommandValue(parameter.Name) = value
                  Continue For
               End If
               If parameter.Values.Count > 0 Then
                  Dim pair As KeyValuePair(Of String, Object) = parameter.Values(0)
                  If pair.Value IsNot Nothing Then
                     Me.CommandValue(parameter.Name) = parameter.Values(0).Value
                     Continue For
                  End If
               End If
            Next
         Else
            For Each field As DbFieldInfo In Fields
               Dim value As Object = Nothing
               If _CommandValues.TryGetValue(field.Name, value) Then
                  If value IsNot Nothing Then Continue For
               End If
               If field.HasValues Then
                  value = field.DefaultValue
                  If value IsNot Nothing Then Me.CommandValue(field.Name) = value
               End If
            Next
         End If
      End Sub

      ''' <summary>
      ''' Returns True without showing a form when there are no fields or parameters, for OData
      ''' entity sets, or when no input parameter is counted (context parameters are skipped); it
      ''' returns False only when the dialog closes without OK.
      ''' </summary>
      Friend Function EditParameters(ByVal disableEsc As Boolean) As Boolean
         If Parameters.Count = 0 AndAlso Fields.Count = 0 Then Return True
         If ObjectType.IsODataEntitySet Then Return True
         Dim cnt As Integer
         For Each field As DbFieldBaseInfo In CommandFields
            If field.IsField OrElse Not field.IsContextParameter Then
               If field.IsInputParameter Then cnt += 1
            End If
         Next
         If cnt = 0 Then Return True
         Using fp As New Forms.FormParameters
            fp.BaseConnectionInfo = Me
            fp.DisableEsc = disableEsc
            If fp.ShowDialog() <> DialogResult.OK Then Return False
         End Using
         Return True
      End Function

      ''' <summary>
      ''' A copy of the values is taken first because SetCommandValues clears _CommandValues, which
      ''' would otherwise empty its own source. Reapplying the copy keeps only the names that are
      ''' still input fields of the new object.
      ''' </summary>
      Protected Overrides Sub QueryObjectChanged()
         Dim oldValues As New Dictionary(Of String, Object)(CommandValues, StringComparer.OrdinalIgnoreCase)
         ClearObjectData()
         ResetCommandText()
         ExtractParameters()
         SetCommandValues(oldValues)
      End Sub

      ''' <summary>
      ''' Fills the caller's collections for code, HTTP and text objects; other types leave them
      ''' untouched.
      ''' </summary>
      Friend Sub ExtractParametersAndDefaultValues(ByVal parameterNames As IList(Of String), ByVal defaultValues As IDictionary(Of String, String))
         If ObjectType.IsDbCode Then
            DbSqlParser.ExtractParameters(ObjectCode, Connection.Provider.Server.SqlParameterPattern, parameterNames, defaultValues)
         ElseIf ObjectType.IsHttp Then
            HttpParser.ExtractParameters(ObjectCode, parameterNames, defaultValues)
         ElseIf ObjectType.IsText Then
            TextParser.ExtractParameters(ObjectCode, parameterNames, defaultValues)
         End If
      End Sub

      ''' <summary>
      ''' Rebuilds the parameter list from ObjectCode. Existing DbParameterInfo objects are reused
      ''' by case-insensitive name, so their defaults and settings survive an edit of the code.
      ''' Reading Parameters below may trigger the AutoLoad storage load first.
      ''' </summary>
      Private Sub ExtractParameters()
         If String.IsNullOrEmpty(ObjectCode) Then Exit Sub
         Dim parameterNames As New List(Of String)
         Dim defaultValues As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
         Dim parameterType As String = "variant"
         If ObjectType.IsDbCode Then
            DbSqlParser.ExtractParameters(ObjectCode, Connection.Provider.Server.SqlParameterPattern, parameterNames, defaultValues)
         ElseIf ObjectType.IsHttp Then
            ' HTTP and OData parameters are typed as "Edm.String"; SQL, text, command and macro
            ' parameters keep "variant".
            parameterType = "Edm.String"
            HttpParser.ExtractParameters(ObjectCode, parameterNames, defaultValues)
         ElseIf ObjectType.IsOData Then
            If String.IsNullOrEmpty(ObjectCode) Then Exit Sub
            parameterType = "Edm.String"
            HttpParser.ExtractParameters(ObjectCode, parameterNames, defaultValues)
         ElseIf ObjectType.IsText Then
            TextParser.ExtractParameters(ObjectCode, parameterNames, defaultValues)
         ElseIf ObjectType.IsRunCmd Then
            TextParser.ExtractParameters(ObjectCode, parameterNames, defaultValues)
         ElseIf ObjectType.IsRunMacro Then
            TextParser.ExtractParameters(ObjectCode, parameterNames, defaultValues)
         Else
            Exit Sub
         End If
         Dim oldParameters As New Dictionary(Of String, DbParameterInfo)(StringComparer.OrdinalIgnoreCase)
         For Each parameter As DbParameterInfo In Me.Parameters
            oldParameters(parameter.Name) = parameter
         Next
         _Parameters.Clear()
         Dim defaultValue As String = Nothing
         For Each parameterName As String In parameterNames
            Dim parameter As DbParameterInfo = Nothing
            If Not oldParameters.TryGetValue(parameterName, parameter) Then
               parameter = New DbParameterInfo
            End If
            With parameter
               .ConnectionInfo = Me
               ' Positions here start at zero, so the third parameter gets "2", unlike
               ' ExtractParametersFromCommandText, which starts at "1".
               .OrdinalPosition = _Parameters.Count.ToString("G", CultureInfo.InvariantCulture)
               .DataType = parameterType
               .Name = parameterName
               ' A default parsed from the code applies only when the parameter has none and the
               ' parsed text is not empty, so user-chosen defaults survive.
               If .DefaultValue Is Nothing Then
                  If defaultValues.TryGetValue(parameterName, defaultValue) AndAlso Not String.IsNullOrEmpty(defaultValue) Then .DefaultValue = defaultValue
               End If
            End With
            _Parameters.Add(parameter)
         Next
         ParametersLoaded = True
      End Sub

      ''' <summary>
      ''' The set of items that carry command values: parameters for object types that support them,
      ''' fields otherwise.
      ''' </summary>
      Friend ReadOnly Property CommandFields As IEnumerable(Of DbFieldBaseInfo)
         Get
            If ObjectType.IsParametersSupported Then Return Parameters
            Return Fields
         End Get
      End Property

      ''' <summary>
      ''' An unknown name gives False. Fields that allow nulls accept the ribbon words "Null" and
      ''' "Not Null" directly, and other strings must convert and pass CheckValue. A failed
      ''' conversion gives False, while other exceptions propagate.
      ''' </summary>
      Friend Function CheckCommandRibbonValue(ByVal name As String, ByVal ribbonValue As String) As Boolean
         Dim field As DbFieldBaseInfo = FindCommandField(name)
         If field Is Nothing Then Return False
         If field.IsAddNulls Then If ribbonValue = "Null" OrElse ribbonValue = "Not Null" Then Return True
         Try
            Dim value As Object = field.RibbonStringToExcelValue(ribbonValue)
            Return field.CheckValue(value)
         Catch ex As InvalidCastException
            Return False
         End Try
      End Function

      Friend Function GetCommandValueDataType(ByVal name As String) As String
         Dim field As DbFieldBaseInfo = FindCommandField(name)
         If field Is Nothing Then Return Nothing
         Return field.DataType
      End Function

      Friend Function FindCommandField(ByVal name As String) As DbFieldBaseInfo
         If ObjectType.IsParametersSupported Then Return GetParameterByName(name)
         Return GetFieldByName(name)
      End Function

      ''' <summary>
      ''' Marks the values stale so the next read of CommandValues parses them back from the command
      ''' text.
      ''' </summary>
      Friend Sub ResetCommandValues()
         _CommandValues.Clear()
         _IsCommandValuesActual = False
      End Sub

      Private _CommandValues As Dictionary(Of String, Object)
      ''' <summary>
      ''' Starts True because a new object has no command text, so its empty dictionary is already
      ''' current.
      ''' </summary>
      Private _IsCommandValuesActual As Boolean = True
      ''' <summary>
      ''' Lazy: a stale dictionary is rebuilt from the cached command text before it is returned.
      ''' </summary>
      Friend ReadOnly Property CommandValues As IDictionary(Of String, Object)
         Get
            If Not _IsCommandValuesActual Then ExtractCommandValues()
            Return _CommandValues
         End Get
      End Property

      ''' <summary>
      ''' Replaces rather than merges: clearing and marking the dictionary current first stops
      ''' MergeCommandValues from re-parsing the old text. Types without command-value support
      ''' ignore the call.
      ''' </summary>
      Friend Sub SetCommandValues(ByVal values As IDictionary(Of String, Object))
         If Not ObjectType.IsCommandValuesSupported Then Exit Sub
         _CommandValues.Clear()
         _IsCommandValuesActual = True
         MergeCommandValues(values)
      End Sub
      ''' <summary>
      ''' Only named input fields are taken from values, and empty strings become Nothing. Once one
      ''' value differs, the rest are written without comparison. The text cache is reset only if
      ''' something changed; for example, with {Id: 5}, merging {Id: 5, Name: ""} adds Name as
      ''' Nothing and resets the text.
      ''' </summary>
      Friend Sub MergeCommandValues(ByVal values As IDictionary(Of String, Object))
         If Not ObjectType.IsCommandValuesSupported Then Exit Sub
         If Not _IsCommandValuesActual Then ExtractCommandValues()
         If values.Count = 0 Then Exit Sub
         Dim oldValue As Object = Nothing
         Dim valueIsChanged As Boolean = False
         For Each field As DbFieldBaseInfo In CommandFields
            If String.IsNullOrEmpty(field.Name) Then Continue For
            If Not field.IsInputParameter Then Continue For
            If Not values.ContainsKey(field.Name) Then Continue For
            Dim value As Object = values(field.Name)
            If value IsNot Nothing Then If TypeOf value Is String Then If String.IsNullOrEmpty(CStr(value)) Then value = Nothing
            If valueIsChanged Then
               _CommandValues(field.Name) = value
            Else
               If Not _CommandValues.TryGetValue(field.Name, oldValue) Then
                  _CommandValues(field.Name) = value
                  valueIsChanged = True
               ElseIf Not Object.Equals(oldValue, value) Then
                  _CommandValues(field.Name) = value
                  valueIsChanged = True
               End If
            End If
         Next
         If Not valueIsChanged Then Exit Sub
         ResetCommandText()
      End Sub

      ''' <summary>
      ''' Parses the cached command text back into values with the parser for the object type;
      ''' tables and views fall through to ExtractQueryValues. Complex selects yield no values.
      ''' </summary>
      Private Sub ExtractCommandValues()
         _CommandValues.Clear()
         _IsCommandValuesActual = True
         Dim parameterValues As New Dictionary(Of String, String)
         ' VB's = treats Nothing and "" as equal, so empty text also takes this branch and leaves
         ' parameterValues empty; every input parameter still gets an entry below.
         If _CommandText = Nothing Then
         ElseIf ObjectType.IsDbComplexSelect Then
            Exit Sub
         ElseIf ObjectType.IsText Then
            TextParser.ExtractParameterValues(ObjectCode, _CommandText, parameterValues)
         ElseIf ObjectType.IsHttp Then
            HttpParser.ExtractParameterValues(ObjectCode, _CommandText, parameterValues)
         ElseIf ObjectType.IsOData Then
            If String.IsNullOrEmpty(ObjectCode) Then
               HttpParser.ExtractParameterValues(_CommandText, _CommandText, parameterValues)
            Else
               HttpParser.ExtractParameterValues(ObjectCode, _CommandText, parameterValues)
            End If
         ElseIf ObjectType.IsDbCode Then
            DbSqlParser.ExtractParameterValues(ObjectCode, Connection.Provider.Server.SqlParameterPattern, _CommandText, parameterValues)
         ElseIf ObjectType.IsRunCmd Then
            TextParser.ExtractParameterValues(ObjectCode, _CommandText, parameterValues)
         ElseIf ObjectType.IsRunMacro Then
            TextParser.ExtractParameterValues(ObjectCode, _CommandText, parameterValues)
         Else
            DbSqlParser.ExtractQueryValues(_CommandText, parameterValues)
         End If
         Dim value As String = Nothing
         If ObjectType.IsParametersSupported Then
            For Each parameter As DbParameterInfo In Parameters
               If Not parameter.IsInputParameter Then
               ElseIf parameter.DataTypeProperties Is Nothing Then
                  _CommandValues.Add(parameter.Name, Nothing)
               ElseIf parameterValues.TryGetValue(parameter.Name, value) OrElse parameterValues.TryGetValue(parameter.OrdinalPosition.ToString, value) Then
                  _CommandValues(parameter.Name) = DbSqlHelper.SqlValueToExcelValue(value, parameter.DataTypeProperties.ExcelType)
               Else
                  _CommandValues.Add(parameter.Name, Nothing)
               End If
            Next
            ' Value-query contexts depend on the values just rebuilt, so they are refreshed here
            ' from _CommandValues.
            UpdateParameterValueQueryContext()
         Else
            For Each field As DbFieldInfo In Fields
               If Not parameterValues.TryGetValue(field.Name, value) Then
                  If field.HasValues Then
                     _CommandValues.Add(field.Name, Nothing)
                     field.IsOnRibbon = True
                  End If
               ElseIf String.Equals(value, "NULL", StringComparison.OrdinalIgnoreCase) Then
                  _CommandValues(field.Name) = "Null"
                  field.IsOnRibbon = True
               ElseIf String.Equals(value, "NOT NULL", StringComparison.OrdinalIgnoreCase) Then
                  _CommandValues(field.Name) = "Not Null"
                  field.IsOnRibbon = True
               Else
                  _CommandValues(field.Name) = DbSqlHelper.SqlValueToExcelValue(value, field.DataTypeProperties.ExcelType)
                  field.IsOnRibbon = True
               End If
            Next
         End If
      End Sub

      ''' <summary>
      ''' An empty name or a missing key gives Nothing.
      ''' </summary>
      Default Friend Property CommandValue(ByVal name As String) As Object
         Get
            If String.IsNullOrEmpty(name) Then Return Nothing
            Dim value As Object = Nothing
            CommandValues.TryGetValue(name, value)
            Return value
         End Get
         Set(value As Object)
            Dim oldValue As Object = Nothing
            ' An empty string is stored as Nothing, so "" and Nothing count as the same value.
            If TypeOf value Is String Then If CStr(value) = "" Then value = Nothing
            ' Reading CommandValues here parses the old text while it is still cached.
            ' ResetCommandText runs only after that, otherwise the other values would be lost.
            ' Equal values leave the cached text in place.
            If Not CommandValues.TryGetValue(name, oldValue) OrElse Not Object.Equals(oldValue, value) Then
               ResetCommandText()
               CommandValues(name) = value
            End If
         End Set
      End Property

      ''' <summary>
      ''' The getter formats through the matching field, or through a generic helper for unknown
      ''' names; Nothing becomes an empty string.
      ''' </summary>
      Friend Property CommandRibbonValue(ByVal name As String) As String
         Get
            Dim value As Object = Me.CommandValue(name)
            If value Is Nothing Then Return String.Empty
            Dim field As DbFieldBaseInfo = FindCommandField(name)
            If field Is Nothing Then Return DbSqlHelper.ExcelValueToRibbonValue(value)
            Return field.ExcelValueToRibbonString(value)
         End Get
         Set(value As String)
            Dim field As DbFieldBaseInfo = FindCommandField(name)
            If field Is Nothing Then
               Me.CommandValue(name) = value
            Else
               Dim excelValue As Object = field.RibbonStringToExcelValue(value)
               Me.CommandValue(name) = excelValue
               ' The converted value also becomes the field's default, which LoadLastParameters
               ' later uses to restore it.
               field.DefaultValue = excelValue
            End If
         End Set
      End Property

      ''' <summary>
      ''' Fields with fixed value lists are left unchanged; otherwise the ribbon text is converted
      ''' and removed from the field's value list.
      ''' </summary>
      Friend Sub RemoveRibbonValue(ByVal name As String, ByVal value As String)
         Dim field As DbFieldBaseInfo = FindCommandField(name)
         If field Is Nothing Then Exit Sub
         If field.IsFixedValues Then Exit Sub
         Dim excelValue As Object = field.RibbonStringToExcelValue(value)
         field.RemoveValue(excelValue)
      End Sub

      ''' <summary>
      ''' The next read of CommandText rebuilds it from the current values. CommandTextChanged is
      ''' set here and cleared only through its protected setter.
      ''' </summary>
      Friend Sub ResetCommandText()
         _CommandText = Nothing
         _CommandTextChanged = True
      End Sub

      Private _CommandText As String
      Private _CommandTextChanged As Boolean
      Protected Friend Property CommandTextChanged() As Boolean
         Get
            Return _CommandTextChanged
         End Get
         Protected Set(ByVal value As Boolean)
            _CommandTextChanged = value
         End Set
      End Property

      ''' <summary>
      ''' The getter builds and caches the text. A build that returns Nothing, such as for menu
      ''' separators, is retried on each read.
      ''' </summary>
      Friend Property CommandText() As String
         Get
            If _CommandText Is Nothing Then _CommandText = BuildCommandText()
            Return _CommandText
         End Get
         Set(value As String)
            ' Assigning Nothing while no text is cached and the values are already stale changes
            ' nothing, so the setter exits.
            If value Is Nothing AndAlso _CommandText Is Nothing AndAlso Not _IsCommandValuesActual Then
               Exit Property
            ElseIf String.IsNullOrEmpty(value) Then
            ElseIf value.StartsWith("http://", StringComparison.OrdinalIgnoreCase) Then
            ElseIf value.StartsWith("https://", StringComparison.OrdinalIgnoreCase) Then
            ElseIf ObjectType.IsDbCode OrElse ObjectType.IsOData OrElse ObjectType.IsText Then
            Else
               ' Applies to plain database text, not URLs or code, OData or text objects. The type
               ' named in the text's code comment replaces the current type unless they match, the
               ' current type is a table and the text says "VIEW", or the current type name starts
               ' with the parsed one.
               Dim typeNameFormCodeComment As String = DbSqlParser.GetObjectTypeFromCommandText(value)
               If Not ObjectType.IsEmpty Then
                  If String.Equals(ObjectType.TypeName, typeNameFormCodeComment, StringComparison.OrdinalIgnoreCase) Then
                  ElseIf ObjectType.IsDbTable AndAlso typeNameFormCodeComment = "VIEW" Then
                  ElseIf ObjectType.TypeName.StartsWith(typeNameFormCodeComment, StringComparison.OrdinalIgnoreCase) Then
                  Else
                     ObjectType.TypeName = typeNameFormCodeComment
                  End If
               Else
                  ObjectType.TypeName = typeNameFormCodeComment
               End If
               QueryObject = DbSqlParser.GetQueryObjectFromCommandText(value)
               ' Text without a recognisable query object is kept as ad-hoc code of type "QUERY".
               If String.IsNullOrEmpty(QueryObject) Then
                  ObjectCode = value
                  ObjectType.TypeName = "QUERY"
               End If
            End If
            ' The cache is cleared and the values are marked stale before the new text is stored,
            ' so values are parsed from this text on the next read. Types without command-value
            ' support are marked current instead, and nothing is parsed.
            ResetCommandText()
            ResetCommandValues()
            _CommandText = value
            If Not ObjectType.IsCommandValuesSupported Then _IsCommandValuesActual = True
            If ObjectType.IsDbTableOrView Then ExtractSelectFields()
         End Set
      End Property

      ''' <summary>
      ''' Branch order matters: complex selects return their code as is, code is expanded with the
      ''' values, and HTTP, text, OData, routine, command and macro types each use their own
      ''' builder. Everything left becomes a SELECT on QueryObject.
      ''' </summary>
      Private Function BuildCommandText() As String
         If ObjectType.IsDbComplexSelect Then Return ObjectCode
         If ObjectType.IsDbCode Then Return DbSqlHelper.FormatExcelSqlCommandEnd(DbQueryBuilderSqlCode.ExpandDbCodeQuery(Connection.Provider.Server, ObjectCode, CommandValues))
         If ObjectType.IsHttp Then
            Dim term As String
            Dim value As Object = Nothing

            ' Building an HTTP query also updates the connection: RootPath comes from the code's
            ' "RootPath=" term.
            term = GetTerm(ObjectCode, "RootPath=")
            If Not String.IsNullOrEmpty(term) Then
               Me.Connection.RootPath = term
            Else
               Me.Connection.RootPath = Nothing
            End If

            ' With a "Pages=" term present, a numeric "Pages" command value wins over the term's
            ' number, and when isXE is set the result is capped at 2. For example, term "5" with
            ' value "3" gives 3, or 2 with isXE. Without the term, pages stays 1.
            Dim pages As Integer = 1
            term = GetTerm(ObjectCode, "Pages=")
            If String.IsNullOrEmpty(term) Then
            ElseIf CommandValues.TryGetValue("Pages", value) AndAlso value IsNot Nothing AndAlso Integer.TryParse(CStr(value), pages) Then
               If pages > 2 AndAlso isXE Then pages = 2
            ElseIf Integer.TryParse(term, pages) AndAlso pages > 2 AndAlso isXE Then
               pages = 2
            End If
            Me.Connection.Pages = pages

            Return HttpParser.BuildQuery(ObjectCode, CommandValues)
         End If
         If Connection.Provider.Server.IsText Then
            ' Text servers use the file name plus an optional ";CodePage=" suffix, which
            ' GetTextSaveKey later strips.
            Return Connection.FileName & (If(String.IsNullOrEmpty(Connection.CodePage), "", ";CodePage=" & Connection.CodePage))
         End If
         If ObjectType.IsText Then Return TextParser.BuildQuery(ObjectCode, CommandValues)
         If ObjectType.IsOData Then
            If String.IsNullOrEmpty(ObjectCode) Then Return ODataQueryBuilder.BuildQuery(Connection, ObjectSchema, ObjectName, ObjectType, Parameters, CommandValues)
            Return HttpParser.BuildQuery(ObjectCode, CommandValues)
         End If
         If ObjectType.IsDbRoutine Then
            Dim sqlQueryProcedure As New DbQueryBuilderProcedure(Connection.Provider.Server, Connection.Provider.ExecuteFormat(ObjectType.TypeName), QueryObject, ObjectType.TypeName, Parameters)
            Return DbSqlHelper.FormatExcelSqlCommandEnd(sqlQueryProcedure.Query(CommandValues))
         End If
         ' Separators and refresh items have no command text.
         If ObjectType.IsMenuSeparator OrElse ObjectType.IsRunRefresh Then Return Nothing
         If ObjectType.IsRunCmd Then Return TextParser.BuildQuery(ObjectCode, CommandValues)
         If ObjectType.IsRunMacro Then Return TextParser.BuildQuery(ObjectCode, CommandValues)
         If QueryObject Is Nothing Then Return ObjectCode
         ' Without a ValueQueryField this is the object's own filtered SELECT. With one, it is a
         ' value-list query for that field: the plain form passes 1000 to SelectFieldValues, and
         ' the named form also applies the filter values.
         If ValueQueryField Is Nothing Then Return DbQueryBuilderSelect.SelectQuery(Connection.Provider.Server, QueryObject, Fields, CommandValues)
         If String.IsNullOrEmpty(ValueQueryField.ValueQueryName) Then Return DbQueryBuilderSelect.SelectFieldValues(Connection.Provider.Server, QueryObject, ValueQueryField.Name, 1000)
         Return DbQueryBuilderSelect.SelectValuesQuery(Connection.Provider.Server, QueryObject, Fields, CommandValues, ValueQueryField)
      End Function

      ''' <summary>
      ''' Sets SkipSelect on each field from the SELECT list of CommandText, which may be built
      ''' here. An empty parsed list is treated as SELECT *, and no field is skipped. A field also
      ''' matches by its formatted select name, so quoted names count.
      ''' </summary>
      Private Sub ExtractSelectFields()
         If Fields.Count = 0 Then Exit Sub
         Dim selectFieldNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
         DbSqlParser.ParseSelectFields(CommandText, selectFieldNames)
         Dim isStarInSelect As Boolean = selectFieldNames.Count = 0
         For Each field As DbFieldInfo In Fields
            With field
               If isStarInSelect Then
               ElseIf selectFieldNames.Contains(.Name) Then
               ElseIf selectFieldNames.Contains(.DataTypeProperties.FormatSelectField(.Name)) Then
               Else
                  field.SkipSelect = True
                  Continue For
               End If
               field.SkipSelect = False
            End With
         Next
      End Sub

      <DebuggerStepThrough()>
      Private Shared Function GetTerm(ByVal s As String, ByVal name As String) As String
         If String.IsNullOrEmpty(s) Then Return Nothing
         Dim pos As Integer = s.IndexOf(name, StringComparison.OrdinalIgnoreCase)
         If pos < 0 Then Return String.Empty
         s = s.Substring(pos + name.Length).Trim()
         If String.IsNullOrEmpty(s) Then Return String.Empty
         If s.Substring(0, 1) = """" Then
            If s.Length = 1 OrElse s.IndexOf(""""c, 1) < 0 Then Return String.Empty
            s = s.Substring(1, s.IndexOf(""""c, 1) - 1).Trim()
         ElseIf s.Substring(0, 1) = "{" Then
            If s.Length = 1 OrElse s.IndexOf("}"c, 1) < 0 Then Return String.Empty
            s = s.Substring(1, s.IndexOf("}"c, 1) - 1).Trim()
         ElseIf s.IndexOf(";"c) >= 0 Then
            s = s.Substring(0, s.IndexOf(";"c)).Trim
         End If
         ' A trailing quote left by unquoted input is removed.
         If s.EndsWith("""", StringComparison.Ordinal) Then s = s.Substring(0, s.Length - 1).Trim()

         Return s
      End Function

      ''' <summary>
      ''' Starts True so the first update scans; it stays True only if some field's value query
      ''' takes parameters, and once False later updates return at once.
      ''' </summary>
      Friend Property HasContextValueQueries As Boolean = True
      ''' <summary>
      ''' Stores in each command field with a parameterised value-query object the context built
      ''' from the current values. It reads _CommandValues directly because it is called from
      ''' ExtractCommandValues.
      ''' </summary>
      Friend Sub UpdateParameterValueQueryContext()
         If Not HasContextValueQueries Then Exit Sub
         HasContextValueQueries = False
         For Each fieldInfo As DbFieldBaseInfo In CommandFields
            Dim connectionInfo As DbConnectedObjectInfo = fieldInfo.ValueQueryConnectedObject
            If connectionInfo Is Nothing Then Continue For
            If Not connectionInfo.HasValueQueryParameters Then Continue For
            HasContextValueQueries = True
            Dim valueQueryContext As String = connectionInfo.GetValueQueryContext(_CommandValues)
            fieldInfo.ValueQueryContext = valueQueryContext
         Next
      End Sub

      ''' <summary>
      ''' Set when this instance serves as the value-list query for a field; BuildCommandText and
      ''' GetHasValueQueryParameters branch on it.
      ''' </summary>
      Friend Property ValueQueryField As DbFieldBaseInfo

      ''' <summary>
      ''' Computed on the first read and cached for the life of the instance.
      ''' </summary>
      Friend ReadOnly Property HasValueQueryParameters As Boolean
         Get
            If Not HasValueQueryParametersCalculated Then
               _HasValueQueryParameters = GetHasValueQueryParameters()
               HasValueQueryParametersCalculated = True
            End If
            Return _HasValueQueryParameters
         End Get
      End Property
      Private HasValueQueryParametersCalculated As Boolean = False
      Private _HasValueQueryParameters As Boolean = False

      ''' <summary>
      ''' Objects with parameters need context when any non-context input parameter exists, and
      ''' plain objects when any field has a command-value entry. A value-list query with a name and
      ''' more than one field needs context when another non-value-context field has a value in the
      ''' owning object's command values.
      ''' </summary>
      Friend Function GetHasValueQueryParameters() As Boolean
         If ObjectType.IsParametersSupported Then
            For Each parameter As DbParameterInfo In Parameters
               If Not parameter.IsContextParameter Then If parameter.IsInputParameter Then Return True
            Next
         ElseIf ValueQueryField Is Nothing Then
            For Each field As DbFieldInfo In Fields
               If CommandValues.ContainsKey(field.Name) Then Return True
            Next
         Else
            If String.IsNullOrEmpty(ValueQueryField.ValueQueryName) Then Return False
            If Fields.Count = 1 Then Return False
            Dim commandValues As IDictionary(Of String, Object) = ValueQueryField.ConnectionInfo.CommandValues
            For Each field As DbFieldInfo In Fields
               If Not String.Equals(field.Name, ValueQueryField.Name, StringComparison.OrdinalIgnoreCase) Then
                  If Not field.IsValueContextParameter Then
                     If commandValues.ContainsKey(field.Name) Then Return True
                  End If
               End If
            Next
         End If
         Return False
      End Function

      ''' <summary>
      ''' Builds "Name = value" pairs joined by ", " in CommandFields order. Context, value-context
      ''' and non-input fields are skipped, as are Nothing and empty values, and each value is
      ''' converted to SQL form by the server's data types. Nothing is returned when no pair
      ''' qualifies.
      ''' </summary>
      Friend Function GetValueQueryContext(values As IDictionary(Of String, Object)) As String
         Dim sb As New StringBuilder
         Dim value As Object = Nothing
         For Each field As DbFieldBaseInfo In CommandFields
            With field
               If Not values.TryGetValue(.Name, value) Then Continue For
               If field.IsContextParameter Then Continue For
               If field.IsValueContextParameter Then Continue For
               If Not .IsInputParameter Then Continue For
               If value Is Nothing Then Continue For
               If TypeOf value Is String AndAlso String.IsNullOrEmpty(CStr(value)) Then Continue For
               value = Connection.Provider.Server.DataTypes.ExcelValueToSqlValue(value, .DataTypeProperties, field.IsNullable)
               If sb.Length > 0 Then sb.Append(", ")
               sb.AppendFormat("{0} = ", .Name)
               sb.Append(value)
            End With
         Next
         If sb.Length > 0 Then Return sb.ToString()
         Return Nothing
      End Function

      ''' <summary>
      ''' Signature of the shared storage loader that fills the given list for one owner and object
      ''' name; a single loader serves all instances.
      ''' </summary>
      Friend Delegate Sub StorageLoadFieldsDelegate(workbook As Excel.Workbook, connection As DbObjectConnection, ownerName As String, objectName As String, fieldsCollection As IList(Of DbFieldInfo))
      Private Shared _StorageLoadFields As StorageLoadFieldsDelegate
      ''' <summary>
      ''' Write-only hook that the Fields getter calls directly, so it must be assigned before any
      ''' AutoLoad instance reads Fields.
      ''' </summary>
      Friend Shared WriteOnly Property StorageLoadFields As StorageLoadFieldsDelegate
         Set(value As StorageLoadFieldsDelegate)
            WebAuthSecurity.Salt.AppendChar("X"c)
            WebAuthSecurity.IV.AppendChar("X"c)
            WebAuthSecurity.Password.AppendChar("X"c)
            _StorageLoadFields = value
         End Set
      End Property

      Friend Property FieldsLoaded As Boolean = False
      Protected _Fields As New List(Of DbFieldInfo)
      ''' <summary>
      ''' FieldsLoaded is set before the loader runs, so reads of Fields during the load return the
      ''' list being filled instead of loading again. When storage returns nothing and the add-in is
      ''' not enabled, fields are taken from the cached command text.
      ''' </summary>
      Friend ReadOnly Property Fields As IList(Of DbFieldInfo)
         Get
            If Not FieldsLoaded AndAlso AutoLoad Then
               _Fields.Clear()
               FieldsLoaded = True
               _StorageLoadFields(Workbook, Connection, Me.ObjectSchema, Me.ObjectName, _Fields)
               If _Fields.Count = 0 AndAlso Not AddInGlobal.AddInEnabled(Workbook) Then
                  ExtractFieldsFromCommandText()
               End If
               For Each field As DbFieldInfo In _Fields
                  field.ConnectionInfo = Me
               Next
               If ObjectType.IsDbTableOrView Then
                  If Not String.IsNullOrEmpty(_CommandText) Then ExtractSelectFields()
               End If
            End If
            Return _Fields
         End Get
      End Property

      ''' <summary>
      ''' A case-insensitive linear search; reading Fields may trigger the AutoLoad storage load.
      ''' </summary>
      Friend Function GetFieldByName(ByVal name As String) As DbFieldInfo
         For Each field As DbFieldInfo In Me.Fields
            If String.Equals(field.Name, name, StringComparison.OrdinalIgnoreCase) Then Return field
         Next
         Return Nothing
      End Function

      ''' <summary>
      ''' Builds variant-typed fields for tables and views from the SELECT list of the cached text.
      ''' When the list is empty, as with SELECT *, it uses the names returned by
      ''' ExtractQueryValues. Ordinal positions start at "1".
      ''' </summary>
      Private Sub ExtractFieldsFromCommandText()
         If String.IsNullOrEmpty(_CommandText) Then Exit Sub
         If Not ObjectType.IsDbTableOrView Then Exit Sub
         Dim selectedFieldNames As New List(Of String)
         DbSqlParser.ParseSelectFields(_CommandText, selectedFieldNames)
         If selectedFieldNames.Count = 0 Then
            Dim parameters As New Dictionary(Of String, String)
            DbSqlParser.ExtractQueryValues(_CommandText, parameters)
            selectedFieldNames.AddRange(parameters.Keys)
         End If
         Dim field As DbFieldInfo
         For Each name As String In selectedFieldNames
            field = New DbFieldInfo
            field.Name = name
            field.OrdinalPosition = (_Fields.Count + 1).ToString("G", CultureInfo.InvariantCulture)
            field.DataType = "variant"
            _Fields.Add(field)
         Next
      End Sub

      ''' <summary>
      ''' Same storage hook pattern as the fields loader, for parameter lists.
      ''' </summary>
      Friend Delegate Sub StorageLoadParametersDelegate(workbook As Excel.Workbook, connection As DbObjectConnection, ownerName As String, objectName As String, parametersCollection As IList(Of DbParameterInfo))
      Private Shared _StorageLoadParameters As StorageLoadParametersDelegate
      Friend Shared WriteOnly Property StorageLoadParameters As StorageLoadParametersDelegate
         Set(value As StorageLoadParametersDelegate)
            WebAuthSecurity.Salt.AppendChar("X"c)
            WebAuthSecurity.IV.AppendChar("X"c)
            WebAuthSecurity.Password.AppendChar("X"c)
            _StorageLoadParameters = value
         End Set
      End Property

      Friend Property ParametersLoaded As Boolean = False
      Protected _Parameters As New List(Of DbParameterInfo)
      ''' <summary>
      ''' Besides the flag and AutoLoad, the list must be empty, so a list already filled without
      ''' setting ParametersLoaded is kept.
      ''' </summary>
      Friend ReadOnly Property Parameters As IList(Of DbParameterInfo)
         Get
            If Not ParametersLoaded AndAlso _Parameters.Count = 0 AndAlso AutoLoad Then
               _Parameters.Clear()
               ParametersLoaded = True
               _StorageLoadParameters(Workbook, Connection, Me.ObjectSchema, Me.ObjectName, _Parameters)
               If _Parameters.Count = 0 AndAlso Not AddInGlobal.AddInEnabled(Workbook) Then
                  ExtractParametersFromCommandText()
               End If
               For Each parameterInfo As DbParameterInfo In _Parameters
                  parameterInfo.ConnectionInfo = Me
               Next
            End If
            Return _Parameters
         End Get
      End Property

      Friend Function GetParameterByName(ByVal name As String) As DbParameterInfo
         For Each parameter As DbParameterInfo In Me.Parameters
            If String.Equals(parameter.Name, name, StringComparison.OrdinalIgnoreCase) Then Return parameter
         Next
         Return Nothing
      End Function

      ''' <summary>
      ''' Only routines are handled here: parameter names are matched in the cached text with the
      ''' server's parameter pattern, typed "variant" and numbered from "1".
      ''' </summary>
      Private Sub ExtractParametersFromCommandText()
         If String.IsNullOrEmpty(_CommandText) Then Exit Sub
         If Not ObjectType.IsDbRoutine Then Exit Sub
         Dim parameterNames As New List(Of String)
         DbSqlParser.ExtractParameterNames(_CommandText, Connection.Provider.Server.SqlParameterPattern, parameterNames)
         Dim parameter As DbParameterInfo
         For Each name As String In parameterNames
            parameter = New DbParameterInfo
            parameter.Name = name
            parameter.OrdinalPosition = (_Parameters.Count + 1).ToString("G", CultureInfo.InvariantCulture)
            parameter.DataType = "variant"
            _Parameters.Add(parameter)
         Next
      End Sub

      Private _HandlersLoaded As Boolean = False
      Protected _Handlers As New List(Of DbHandlerInfo)
      ''' <summary>
      ''' Changing the loaded state makes the handler flags stale, so the next HasHandlersOf... read
      ''' recomputes them.
      ''' </summary>
      Friend Property HandlersLoaded As Boolean
         Set(value As Boolean)
            _HandlersLoaded = value
            HandlersCalculated = False
         End Set
         Get
            Return _HandlersLoaded
         End Get
      End Property
      ''' <summary>
      ''' Setting HandlersLoaded before the load stops the nested Handlers read in CalculateHandlers
      ''' from loading again; the flags are computed right after the load.
      ''' </summary>
      Friend ReadOnly Property Handlers As IList(Of DbHandlerInfo)
         Get
            If Not HandlersLoaded AndAlso AutoLoad Then
               _Handlers.Clear()
               HandlersLoaded = True
               DbSaver.LoadHandlers(Me)
               CalculateHandlers()
            End If
            Return _Handlers
         End Get
      End Property

      ''' <summary>
      ''' After the save, the flags are forced stale and recomputed from the current list.
      ''' </summary>
      Friend Sub SaveHandlers()
         DbSaver.SaveHandlers(Me)
         HandlersCalculated = False
         CalculateHandlers()

      End Sub

      Private HandlersCalculated As Boolean = False
      ''' <summary>
      ''' Resets all five flags, then sets each one whose event name appears among the handlers,
      ''' matched case-insensitively; other names are ignored. For example, handlers for
      ''' "DoubleClick" and "change" set only the double-click and sheet-change flags.
      ''' </summary>
      Private Sub CalculateHandlers()
         If HandlersCalculated Then Exit Sub
         HandlersCalculated = True
         _HasHandlersOfActionsMenu = False
         _HasHandlersOfContextMenu = False
         _HasHandlersOfDoubleClick = False
         _HasHandlersOfSelectionChange = False
         _HasHandlersOfSheetChange = False
         For Each handlerInfo As DbHandlerInfo In Handlers
            Select Case UCase(handlerInfo.EventName)
               Case "ACTIONS"
                  _HasHandlersOfActionsMenu = True
               Case "CONTEXTMENU"
                  _HasHandlersOfContextMenu = True
               Case "DOUBLECLICK"
                  _HasHandlersOfDoubleClick = True
               Case "SELECTIONCHANGE"
                  _HasHandlersOfSelectionChange = True
               Case "CHANGE"
                  _HasHandlersOfSheetChange = True
            End Select
         Next
      End Sub

      Private _HasHandlersOfActionsMenu As Boolean
      ''' <summary>
      ''' Each HasHandlersOf... getter recomputes the flags when they are stale before it returns
      ''' its own flag.
      ''' </summary>
      Friend ReadOnly Property HasHandlersOfActionsMenu As Boolean
         Get
            CalculateHandlers()
            Return _HasHandlersOfActionsMenu
         End Get
      End Property
      Private _HasHandlersOfContextMenu As Boolean
      Friend ReadOnly Property HasHandlersOfContextMenu As Boolean
         Get
            CalculateHandlers()
            Return _HasHandlersOfContextMenu
         End Get
      End Property
      Private _HasHandlersOfDoubleClick As Boolean
      Friend ReadOnly Property HasHandlersOfDoubleClick As Boolean
         Get
            CalculateHandlers()
            Return _HasHandlersOfDoubleClick
         End Get
      End Property
      Private _HasHandlersOfSelectionChange As Boolean
      Friend ReadOnly Property HasHandlersOfSelectionChange As Boolean
         Get
            CalculateHandlers()
            Return _HasHandlersOfSelectionChange
         End Get
      End Property
      Private _HasHandlersOfSheetChange As Boolean
      Friend ReadOnly Property HasHandlersOfSheetChange As Boolean
         Get
            CalculateHandlers()
            Return _HasHandlersOfSheetChange
         End Get
      End Property


      ''' <summary>
      ''' When True, BuildCommandText caps the HTTP page count at 2.
      ''' </summary>
      Friend Shared isXE As Boolean = False
      Friend Shared isPE As Boolean = False

   End Class

End Namespace
