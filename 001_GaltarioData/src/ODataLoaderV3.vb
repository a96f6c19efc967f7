' Turns an OData V3 service's EDM model and responses into the catalog lists and two-dimensional
' object arrays that DataLoader callers consume. The catalog methods walk the model only:
' containers become query lists, entity sets and collection-returning function imports become
' objects, and properties and parameters become fields. LoadDataToArray resolves a command to an
' entity set or function import and builds a header row of column names. It then follows next-page
' links, reading each page's feed, entry or collection into new rows. SendMessage and ParseMessage
' check write responses, batch or single, by HTTP status code. Failures are reported through the
' shared DbLastExecuteStatus rather than by exceptions.
Imports Microsoft.Data.Edm
Imports Microsoft.Data.OData
Imports System.Globalization

Namespace Galtario.Data
''' <summary>
''' Every lookup goes through the model passed to the constructor. Data requests use the inherited
''' Connection for the service URL, Accept header and data type table.
''' </summary>
Public Class ODataLoaderV3
	Inherits DataLoader

	''' <summary>
	''' Set once by the constructor and never replaced, so every method sees the same model.
	''' </summary>
	Private edmModel As IEdmModel

	''' <summary>
	''' Friend, so instances are built only inside this assembly. It fills the inherited Connection,
	''' Factory and DataLanguage, which later calls read without checking.
	''' </summary>
	Friend Sub New(ByVal model As IEdmModel, ByVal connection As DbObjectConnection, ByVal factory As IDbObjectFactory, ByVal dataLanguage As String)
		Me.edmModel = model
		Me.Connection = connection
		Me.Factory = factory
		Me.DataLanguage = dataLanguage
	End Sub

	''' <summary>
	''' Each entity container among the model's schema elements becomes one query list entry. Its
	''' namespace is the schema and its name is both the object name and the translated name. Other
	''' schema elements are ignored, and the result is True whenever the list is non-null.
	''' </summary>
	Public Overrides Function LoadQueryLists(Of T As {IDbQueryListInfo, New})(ByVal queryList As ICollection(Of T)) As Boolean
		If queryList Is Nothing Then Throw New ArgumentNullException("queryList")
		'---------------------------------------------------------
		For Each edmEnity As IEdmSchemaElement In Me.edmModel.SchemaElements
			Select Case edmEnity.SchemaElementKind
				Case EdmSchemaElementKind.EntityContainer
					Dim queryListInfo As IDbQueryListInfo = Me.Factory.CreateQueryListInfo
					queryListInfo.ObjectSchema = edmEnity.Namespace
					queryListInfo.ObjectName = edmEnity.Name
					queryListInfo.TranslatedName = edmEnity.Name
					queryList.Add(queryListInfo)
			End Select
		Next
		Return True
	End Function
	''' <summary>
	''' Runs two passes over the named container. The first gathers "Container.Set" keys for entity
	''' sets that collection-returning function imports point at. The second lists entity sets not
	''' in that set, plus collection-returning function imports. So an entity set reached through
	''' such a function shows up only as the function.
	''' </summary>
	Public Overrides Function LoadObjects(Of T As {IDbObjectInfo, New})(ByVal queryList As String, _
	 ByVal objectList As ICollection(Of T)) As Boolean
		If objectList Is Nothing Then Throw New ArgumentNullException("objectList")
		'---------------------------------------------------------
		Dim entityContainer As IEdmEntityContainer = Me.edmModel.FindDeclaredEntityContainer(queryList)
		' An unknown container name yields False and leaves objectList untouched.
		If entityContainer Is Nothing Then Return False

		Dim funcEntitySets As New HashSet(Of String)()
		For Each element As IEdmEntityContainerElement In entityContainer.Elements
			Select Case element.ContainerElementKind
				Case EdmContainerElementKind.FunctionImport
					Dim funcImport As IEdmFunctionImport = CType(element, IEdmFunctionImport)

					If funcImport.Operation().ReturnType IsNot Nothing AndAlso funcImport.Operation().ReturnType.Definition.TypeKind = EdmTypeKind.Collection Then
						If Not funcImport.EntitySet Is Nothing AndAlso funcImport.EntitySet.ExpressionKind = Microsoft.Data.Edm.Expressions.EdmExpressionKind.EntitySetReference Then
							Dim entitySet As IEdmEntitySet = DirectCast(funcImport.EntitySet, Microsoft.Data.Edm.Expressions.IEdmEntitySetReferenceExpression).ReferencedEntitySet
							' The key uses the referenced set's own container. A set from another
							' container never matches the comparison made in the second pass.
							funcEntitySets.Add(entitySet.Container.Name + "." + entitySet.Name)
						End If
					End If
			End Select
		Next

		For Each element As IEdmEntityContainerElement In entityContainer.Elements
			Select Case element.ContainerElementKind
				Case EdmContainerElementKind.EntitySet
					If Not funcEntitySets.Contains(entityContainer.Name + "." + element.Name) Then
						Dim objectInfo As IDbObjectInfo = Me.Factory.CreateObjectInfo()
						With objectInfo
							.ObjectType.TypeName = "EntitySet"
							.ObjectSchema = entityContainer.Name
							.ObjectName = element.Name
							.TranslatedName = element.Name
						End With
						objectList.Add(objectInfo)
					End If
				Case EdmContainerElementKind.FunctionImport
					Dim funcImport As IEdmFunctionImport = DirectCast(element, IEdmFunctionImport)

					If funcImport.Operation().ReturnType IsNot Nothing AndAlso funcImport.Operation().ReturnType.Definition.TypeKind = EdmTypeKind.Collection Then
						' Imports bound to an entity set through some expression other than a
						' plain reference are left out.
						If funcImport.EntitySet Is Nothing OrElse funcImport.EntitySet.ExpressionKind = Microsoft.Data.Edm.Expressions.EdmExpressionKind.EntitySetReference Then
							Dim objectInfo As IDbObjectInfo = Me.Factory.CreateObjectInfo()
							With objectInfo
								.ObjectType.TypeName = "FunctionImport"
								.ObjectSchema = entityContainer.Name
								.ObjectName = element.Name
								.TranslatedName = element.Name
							End With
							objectList.Add(objectInfo)
						End If
					End If

				Case Else

			End Select
		Next
		Return True
	End Function

	''' <summary>
	''' Clears fields, then lists the entity type's declared properties in order. An unknown
	''' container or entity set is not an error: it returns True with an empty list. All values are
	''' stored as text, e.g. ordinal "0", nullable "True", key flag "False".
	''' </summary>
	Public Overrides Function LoadFields(Of T As {IDbFieldInfo, New})(ByVal schema As String, _
	 ByVal name As String, ByVal code As String, ByVal objectType As DbObjectType, _
	 ByVal fields As ICollection(Of T)) As Boolean
		If objectType Is Nothing Then Throw New ArgumentNullException("objectType")
		If fields Is Nothing Then Throw New ArgumentNullException("fields")
		'---------------------------------------------------------
		fields.Clear()

		Dim entityContainer As IEdmEntityContainer = Me.edmModel.FindDeclaredEntityContainer(schema)
		If entityContainer Is Nothing Then Return True
		Dim entitySet As IEdmEntitySet = entityContainer.FindEntitySet(name)
		If entitySet Is Nothing Then Return True


		Dim entityType As IEdmEntityType = entitySet.EntityType()

		Dim keysSet As New HashSet(Of String)()
		' Key names are collected first so each property can be flagged with a single set lookup.
		If Not entityType.DeclaredKey Is Nothing Then
			For Each keyProp As IEdmStructuralProperty In entityType.DeclaredKey
				keysSet.Add(keyProp.Name)
			Next
		End If
		For Each prop As IEdmProperty In entityType.DeclaredProperties
			Dim tableFieldInfo As IDbFieldInfo = Me.Factory.CreateFieldInfo()
			With tableFieldInfo
				.Name = prop.Name
				' The count before the add becomes a zero-based ordinal, so the third property
				' gets "2".
				.OrdinalPosition = fields.Count.ToString("G", CultureInfo.InvariantCulture)
				.IsNullable = prop.Type.IsNullable.ToString()
				.DataType = prop.Type.Definition.ToString()
				.IsPrimaryKey = keysSet.Contains(prop.Name).ToString()
			End With
			fields.Add(tableFieldInfo)
		Next
		Return True
	End Function

	''' <summary>
	''' The code and objectType arguments play no part; the call goes to the three-argument
	''' overload.
	''' </summary>
	Public Overrides Function LoadParameters(Of T As {IDbParameterInfo, New})(ByVal schema As String, _
	 ByVal name As String, ByVal code As String, ByVal objectType As DbObjectType, _
	 ByVal parameters As ICollection(Of T)) As Boolean
		Return LoadParameters(schema, name, parameters)
	End Function
	''' <summary>
	''' Clears parameters and lists the first operation import with the given name in the container.
	''' Only primitive and enum parameters are added. A missing container or import returns True
	''' with an empty list.
	''' </summary>
	Public Overrides Function LoadParameters(Of T As {IDbParameterInfo, New})(ByVal schema As String, ByVal name As String, _
	 ByVal parameters As ICollection(Of T)) As Boolean
		'-------------------------------------------------------------
		If parameters Is Nothing Then Throw New ArgumentNullException("parameters")
		'--------------------------------------
		parameters.Clear()

		Dim entityContainer As IEdmEntityContainer = Me.edmModel.FindDeclaredEntityContainer(schema)
		If entityContainer Is Nothing Then Return True

		Dim functionImport As IEdmFunctionImport = entityContainer.FindOperationImports(name).FirstOrDefault()
		If functionImport Is Nothing Then Return True

		For Each param As IEdmFunctionParameter In functionImport.Parameters
			Select Case param.Type.Definition.TypeKind
				Case EdmTypeKind.Primitive, EdmTypeKind.Enum
					Dim paramInfo As IDbParameterInfo = Me.Factory.CreateParameterInfo()
					With paramInfo
						' The ordinal counts only added parameters. For (Int32 a, complex b,
						' String c), c gets "1", leaving no gap for b.
						.OrdinalPosition = parameters.Count.ToString("G", CultureInfo.InvariantCulture)
						.Name = param.Name
						.DataType = param.Type.Definition.ToString()
						.ParameterMode = param.Mode.ToString()
					End With
					parameters.Add(paramInfo)
				Case Else
			End Select
		Next
		Return True
	End Function

	''' <summary>
	''' Returns True and leaves format exactly as the caller passed it.
	''' </summary>
	Public Overrides Function LoadTableFormat(ByVal schema As String, ByVal name As String, _
	 ByRef format As String) As Boolean
		'---------------------------------------

		Return True
	End Function

	''' <summary>
	''' HTTP object types go to an HttpLoader sharing this connection. Everything else is read from
	''' the OData service URL with the connection's Accept value.
	''' </summary>
	Public Overrides Function LoadDataToArray(ByVal commandText As String, ByVal objectType As DbObjectType, ByRef dataArray(,) As Object) As Boolean
		If objectType Is Nothing Then Throw New ArgumentNullException("objectType")
		If dataArray Is Nothing Then Throw New ArgumentNullException("dataArray")
		'--------------------------------
		If objectType.IsHttp Then
			Return (New HttpLoader() With {.Connection = Me.Connection}).LoadDataToArray(commandText, objectType, dataArray)
		End If

		Return LoadODataTable(Me.edmModel, Me.Connection.ServiceUrl, commandText, objectType.TypeName, Me.Connection.Accept, dataArray)
	End Function
	''' <summary>
	''' Resolves commandText to a model object, builds the header row, then reads pages until a
	''' response has no next link. The returned value is the last page's result. Rows from every
	''' page accumulate in arr, because the readers resize it from its current length.
	''' </summary>
	Friend Function LoadODataTable(ByVal model As IEdmModel, _
	 ByVal baseUri As String, ByVal commandText As String, _
	 ByVal typeName As String, ByVal accept As String, ByRef arr As Object(,)) As Boolean
		'-------------------------------------------------------

		If commandText.StartsWith(baseUri, StringComparison.Ordinal) Then
			If baseUri.EndsWith("/", StringComparison.Ordinal) Then
				commandText = commandText.Substring(baseUri.Length)
			Else
				commandText = commandText.Substring(baseUri.Length + 1)
			End If
		End If

		Dim schema As String = Nothing
		Dim name As String = commandText
		' Schema stays Nothing unless the parser finds one. Name starts as the whole command text.
		ODataLoader.ParseCommandTextToObjectName(baseUri, commandText, schema, name)

		Dim entityContainer As IEdmEntityContainer = Nothing
		' Without a schema, the first container the model marks as default is used.
		If Not String.IsNullOrEmpty(schema) Then
			entityContainer = model.FindDeclaredEntityContainer(schema)
		Else
			For Each container As IEdmEntityContainer In model.EntityContainers()
				If ODataUtils.IsDefaultEntityContainer(model, container) Then
					entityContainer = container
					Exit For
				End If
			Next
		End If
		If entityContainer Is Nothing Then Return False
		If ODataUtils.IsDefaultEntityContainer(model, entityContainer) Then
			If commandText.StartsWith(schema + ".", StringComparison.OrdinalIgnoreCase) Then
			End If
		End If

		' Drops a leading "Schema." from the path when the container is the default. Otherwise the
		' loop below keeps it only if the model has exactly one entity container: the flag turns
		' True on the first container and False, ending the scan, on a second. With an empty
		' schema the test is for a leading "." and one character is removed.
		If commandText.StartsWith(schema + ".", StringComparison.OrdinalIgnoreCase) Then
			Dim schemaExist As Boolean = True
			schemaExist = ODataUtils.IsDefaultEntityContainer(model, entityContainer)
			If Not schemaExist Then
				For Each schEnity As IEdmSchemaElement In model.SchemaElements
					Select Case schEnity.SchemaElementKind
						Case EdmSchemaElementKind.EntityContainer
							If schemaExist Then
								schemaExist = False
								Exit For
							Else
								schemaExist = True
							End If
						Case Else

					End Select
				Next
			End If
			If schemaExist Then
				If String.IsNullOrEmpty(schema) Then
					commandText = commandText.Substring(1)
				Else
					commandText = commandText.Substring(schema.Length + 1)
				End If
			End If
		End If

		Dim entitySet As IEdmEntitySet = Nothing
		Dim entityType As IEdmEntityType = Nothing
		Dim complexType As IEdmComplexType = Nothing
		Dim readAsCollection As Boolean = False

		' Type names are compared case-insensitively. Any type other than EntitySet or
		' FunctionImport returns False before anything is requested.
		If String.Equals(typeName, "EntitySet", StringComparison.OrdinalIgnoreCase) Then
			entitySet = entityContainer.FindEntitySet(name)
			If entitySet Is Nothing Then Return False
			entityType = entitySet.EntityType()
		ElseIf String.Equals(typeName, "FunctionImport", StringComparison.OrdinalIgnoreCase) Then
			Dim funcImport As IEdmFunctionImport = entityContainer.FindOperationImports(name).FirstOrDefault()
			If funcImport Is Nothing Then Return False
			' Collection-returning imports may later be read with a collection reader when the
			' payload kind cannot be detected.
			readAsCollection = funcImport.Operation().ReturnType.Definition.TypeKind() = EdmTypeKind.Collection
			' An unbound import must return a collection of entities or of complex values. Entity
			' elements give an entity type with no set, and complex elements give a complex type.
			' Anything else returns False.
			If funcImport.EntitySet Is Nothing Then

				If funcImport.Operation().ReturnType.Definition.TypeKind() = EdmTypeKind.Collection Then
					Dim collectionType As IEdmCollectionType = DirectCast(funcImport.Operation().ReturnType.Definition, IEdmCollectionType)

					Select Case collectionType.ElementType.Definition.TypeKind()
						Case EdmTypeKind.Entity
							entityType = DirectCast(collectionType.ElementType.Definition, IEdmEntityType)
						Case EdmTypeKind.Complex
							complexType = DirectCast(collectionType.ElementType.Definition, IEdmComplexType)
						Case Else
							Return False
					End Select
				Else
					Return False
				End If
			ElseIf funcImport.EntitySet.ExpressionKind = Microsoft.Data.Edm.Expressions.EdmExpressionKind.EntitySetReference Then
				entitySet = DirectCast(funcImport.EntitySet, Microsoft.Data.Edm.Expressions.IEdmEntitySetReferenceExpression).ReferencedEntitySet
				entityType = entitySet.EntityType()
			Else
				Return False
			End If
		Else
			Return False
		End If

		Dim columnMappings As New Dictionary(Of String, Integer)
		' Entity results get the extra _RowNum and _EditLink columns; complex-value collections do
		' not.
		If Not entityType Is Nothing Then
			ReadProperties(entityType.DeclaredProperties, columnMappings, True, arr)
		ElseIf Not complexType Is Nothing Then
			ReadProperties(complexType.DeclaredProperties, columnMappings, False, arr)
		Else
			Return False
		End If

		Dim errors As Boolean
		Dim prevUrl As String = Nothing
		Dim nextLink As Uri
		' Joins base and path with exactly one slash unless one side already provides it.
		If baseUri.EndsWith("/", StringComparison.Ordinal) OrElse commandText.StartsWith("/", StringComparison.Ordinal) Then
			nextLink = New Uri(baseUri + commandText)
		Else
			nextLink = New Uri(baseUri + "/" + commandText)
		End If

		' ReadMessage sets nextLink only from a feed's next-page link, so the loop stops on the
		' first failure or the first page without one.
		Do
			prevUrl = nextLink.ToString()
			nextLink = Nothing
			errors = ReadMessage(baseUri, prevUrl, accept, model, entitySet, entityType, readAsCollection, _
			 columnMappings, arr, nextLink)
		Loop While errors AndAlso nextLink IsNot Nothing

		Return errors
	End Function
	''' <summary>
	''' Sends one GET and reads the response into arr, setting nextPageLink when a feed carries one.
	''' It returns True on success. Known failures return False after recording status and message
	''' in DbLastExecuteStatus. If auth data was stored for the base URI, the "Access denied" and
	''' reader InvalidOperationException cases clear it and retry. Each retry recomputes whether
	''' auth data exists.
	''' </summary>
	Private Shared Function ReadMessage(ByVal baseUri As String, ByVal url As String, ByVal accept As String, _
	 ByVal model As IEdmModel, ByVal entitySet As IEdmEntitySet, ByVal entityType As IEdmEntityType, _
	 ByVal readAsCollection As Boolean, ByVal columnMappings As IDictionary(Of String, Integer), _
	 ByRef arr As Object(,), ByRef nextPageLink As Uri) As Boolean
		'
		Dim sendSecData As Boolean = Not String.IsNullOrEmpty(Galtario.WebAuth.WebAuthClient.GetServiceAuthData(baseUri))

		Try

			Dim requestMessage As New HttpClientRequestMessage(url)
			' An empty Accept falls back to verbose JSON, Atom or XML. Requests declare version 2
			' and accept up to version 3.
			If String.IsNullOrEmpty(accept) Then accept = "application/json;odata=verbose,application/atom+xml,application/xml"
			requestMessage.SetHeader("Accept", accept)
			requestMessage.SetHeader("DataServiceVersion", ODataUtils.ODataVersionToString(ODataVersion.V2))
			requestMessage.SetHeader("MaxDataServiceVersion", ODataUtils.ODataVersionToString(ODataVersion.V3))

			Using messageReader As ODataMessageReader = _
			 New ODataMessageReader(requestMessage.GetResponse(), _
			 New ODataMessageReaderSettings(), model)

				Dim payloadDetectionResults As New List(Of Microsoft.Data.OData.ODataPayloadKindDetectionResult)()
				For Each result As Microsoft.Data.OData.ODataPayloadKindDetectionResult In messageReader.DetectPayloadKind()
					payloadDetectionResults.Add(result)
				Next

				Dim payloadKind As Microsoft.Data.OData.ODataPayloadKind = ODataPayloadKind.Unsupported
				' Only a single detected kind is trusted. With none or several, the reader falls
				' back to a collection for collection-returning imports and to a feed otherwise.
				If payloadDetectionResults.Count = 1 Then
					payloadKind = payloadDetectionResults(0).PayloadKind
				Else
					If (readAsCollection) Then
						payloadKind = ODataPayloadKind.Collection
					Else
						payloadKind = ODataPayloadKind.Feed
					End If
				End If

				Try
					Select Case payloadKind
						Case Microsoft.Data.OData.ODataPayloadKind.Feed
							Dim reader As ODataReader
							' Passing the set and type lets the reader validate entries against
							' the model. Unbound function results carry no type information here.
							If entityType IsNot Nothing Then
								reader = messageReader.CreateODataFeedReader(entitySet, entityType)
							Else
								reader = messageReader.CreateODataFeedReader()
							End If
							ReadEntryOrFeed(baseUri, reader, columnMappings, arr, nextPageLink)
						Case Microsoft.Data.OData.ODataPayloadKind.Entry
							Dim reader As ODataReader = messageReader.CreateODataEntryReader()
							ReadEntryOrFeed(baseUri, reader, columnMappings, arr, nextPageLink)
						Case Microsoft.Data.OData.ODataPayloadKind.Collection
							Dim reader As ODataCollectionReader = _
							 messageReader.CreateODataCollectionReader()
							ReadCollection(reader, columnMappings, arr)
							' Collections have no paging link, so this ends the caller's page
							' loop.
							nextPageLink = Nothing

					End Select

				Catch ex As ODataContentTypeException
					DbLastExecuteStatus.LastStatus = DbExecuteStatus.SqlError
					DbLastExecuteStatus.LastMessage = ex.Message
					Return False
				Catch ex As InvalidOperationException
					If sendSecData Then
						Galtario.WebAuth.WebAuthClient.ClearServiceAuthData(baseUri)
						Return ReadMessage(baseUri, url, accept, model, entitySet, entityType, readAsCollection, _
						 columnMappings, arr, nextPageLink)
					End If
					Throw
				End Try
			End Using
			Return True

		Catch ex As Net.ProtocolViolationException
			DbLastExecuteStatus.LastStatus = DbExecuteStatus.SqlError
			DbLastExecuteStatus.LastMessage = ex.Message
		Catch ex As Net.WebException
			' The error response is closed before the status is inspected.
			If ex.Response IsNot Nothing Then ex.Response.Close()
			DbLastExecuteStatus.LastStatus = DbExecuteStatus.SqlError
			DbLastExecuteStatus.LastMessage = ex.Message
			Select Case ex.Status
				Case Net.WebExceptionStatus.RequestCanceled
					' The message strings are matched exactly. "User canceled" marks the status
					' NoPermission while keeping the exception text.
					Select Case ex.Message
						Case "User canceled"
							DbLastExecuteStatus.LastStatus = DbExecuteStatus.NoPermission
					End Select
				Case Net.WebExceptionStatus.UnknownError
					Select Case ex.Message
						Case "Access denied"
							If sendSecData Then
								Galtario.WebAuth.WebAuthClient.ClearServiceAuthData(baseUri)
								Return ReadMessage(baseUri, url, accept, model, entitySet, entityType, readAsCollection, columnMappings, arr, nextPageLink)
							Else
								DbLastExecuteStatus.LastStatus = DbExecuteStatus.NoPermission
							End If
					End Select
				Case Else
			End Select
		Catch ex As InvalidOperationException
			DbLastExecuteStatus.LastStatus = DbExecuteStatus.SqlError
			DbLastExecuteStatus.LastMessage = ex.Message
		Catch ex As NotSupportedException
			DbLastExecuteStatus.LastStatus = DbExecuteStatus.SqlError
			DbLastExecuteStatus.LastMessage = ex.Message
		End Try
		Return False
	End Function

	''' <summary>
	''' Builds the column list and replaces arr with a single header row: arr(column, 0) holds each
	''' decoded name. columnMappings maps the raw encoded names, which are what property names in
	''' responses carry, to column indexes. Columns 0 and 1 hold _RowNum and _EditLink only when
	''' addRowNum is set.
	''' </summary>
	Private Sub ReadProperties(ByVal declaredProperties As IEnumerable(Of IEdmProperty), ByVal columnMappings As IDictionary(Of String, Integer), _
	 ByVal addRowNum As Boolean, ByRef arr As Object(,))
		'
		Dim columns As New List(Of String)
		If addRowNum Then
			columns.Add("_RowNum")
			columns.Add("_EditLink")
		End If

		ReadProperties(declaredProperties, columns, "")

		arr = New Object(columns.Count - 1, 0) {}
		For col As Integer = 0 To columns.Count - 1
			' Decoding turns XML-escaped names into display text, e.g. "A_x0020_B" becomes "A B".
			' The mapping keeps the encoded form.
			arr(col, 0) = Xml.XmlConvert.DecodeName(columns(col))
			' A duplicate column name would make Add throw, so each flattened name must be unique.
			columnMappings.Add(columns(col), col)
		Next
	End Sub

	''' <summary>
	''' Flattens properties into column names depth-first, prefixing nested names with the parent
	''' and a dot. For example, complex Address with City gives "Address.City". Navigation and
	''' collection-typed properties produce no column.
	''' </summary>
	Private Sub ReadProperties(ByVal declaredProperties As IEnumerable(Of Microsoft.Data.Edm.IEdmProperty), _
	 ByVal columns As List(Of String), ByVal prefix As String)

		' Primitive properties become columns only when the server's type table has an "Edm."
		' entry for their kind, e.g. "Edm.Int32".
		Dim dataTypes As DbDataTypes = Me.Connection.Provider.Server.DataTypes

		For Each prop As IEdmProperty In declaredProperties
			If TypeOf (prop) Is IEdmNavigationProperty Then
			Else
				Dim propTypeKind As EdmTypeKind = prop.Type.Definition.TypeKind()
				Select Case propTypeKind
					Case EdmTypeKind.Collection

					Case EdmTypeKind.Primitive

						If TypeOf (prop.Type.Definition) Is IEdmPrimitiveType Then
							Dim primitiveKind As EdmPrimitiveTypeKind = _
							 CType(prop.Type.Definition, IEdmPrimitiveType).PrimitiveKind
							Dim dtProperty As DbDataTypeProperties = Nothing
							If dataTypes.DataTypeDictionary.TryGetValue("Edm." + primitiveKind.ToString(), dtProperty) Then
								' Binary properties are skipped even when the type table knows
								' them.
								If primitiveKind = EdmPrimitiveTypeKind.Binary Then
									Continue For
								End If
							Else
								Continue For
							End If
							columns.Add(prefix + prop.Name)
						Else
							columns.Add(prefix + prop.Name)
						End If

					Case EdmTypeKind.Complex
						If TypeOf (prop.Type.Definition) Is IEdmComplexType Then
							Dim complexType As IEdmComplexType = DirectCast(prop.Type.Definition, IEdmComplexType)
							' Only the immediate base type's properties are added before the
							' complex type's own. Deeper ancestors are not walked.
							If complexType.BaseType IsNot Nothing Then
								ReadProperties(complexType.BaseType.DeclaredProperties, columns, _
								 prefix + prop.Name + ".")
							End If
							ReadProperties(complexType.DeclaredProperties, columns, prefix + prop.Name + ".")
						Else
							columns.Add(prefix + prop.Name)
						End If

					Case EdmTypeKind.Entity
						If TypeOf (prop.Type.Definition) Is IEdmEntityType Then
							Dim entityTyeInProperty As IEdmEntityType = DirectCast(prop.Type.Definition, IEdmEntityType)
							ReadProperties(entityTyeInProperty.DeclaredProperties, columns, prefix + prop.Name + ".")
						Else
							columns.Add(prefix + prop.Name)
						End If
					Case EdmTypeKind.EntityReference
						columns.Add(prefix + prop.Name)
					Case EdmTypeKind.Enum
						If TypeOf (prop.Type.Definition) Is IEdmEnumType Then
							Dim enumType As IEdmEnumType = DirectCast(prop.Type.Definition, IEdmEnumType)
							columns.Add(prefix + prop.Name)
						Else
							columns.Add(prefix + prop.Name)
						End If
					Case Else
						columns.Add(prefix + prop.Name)
				End Select
			End If
		Next
	End Sub

	''' <summary>
	''' Appends one row per complex value in the collection response, starting after the rows
	''' already in arr. Capacity grows 1000 rows at a time. For 2500 values it grows when rownum
	''' hits 1000 and 2000, then is trimmed to rows 0..2500. Null and non-complex items add no row.
	''' </summary>
	Private Shared Sub ReadCollection(ByVal reader As ODataCollectionReader, _
	 ByVal columnMappings As IDictionary(Of String, Integer), ByRef arr As Object(,))

		Dim rownum As Integer = arr.GetLength(1) - 1
		Dim destSize As Integer = rownum + 1000
		ReDim Preserve arr(arr.GetLength(0) - 1, destSize - 1)

		While (reader.Read())
			Select Case reader.State
				Case ODataCollectionReaderState.Value
					Dim item As Object = reader.Item
					If item IsNot Nothing Then
						If TypeOf item Is ODataComplexValue Then
							rownum += 1
							If rownum = destSize Then
								destSize += 1000
								ReDim Preserve arr(0 To arr.GetLength(0) - 1, 0 To destSize - 1)
							End If
							ReadValues(DirectCast(item, ODataComplexValue).Properties, columnMappings, arr, rownum, "")
						End If
					End If
			End Select
		End While
		ReDim Preserve arr(0 To arr.GetLength(0) - 1, 0 To rownum)
	End Sub

	''' <summary>
	''' Appends one row for each top-level entry, after any rows from earlier pages. It also reports
	''' the feed's next-page link through nextPageLink. Entries nested inside an entry, such as
	''' expanded ones, end while entryDepth is above zero and add no row.
	''' </summary>
	Private Shared Sub ReadEntryOrFeed(ByVal baseUri As String, ByVal reader As ODataReader, _
	 ByVal columnMappings As IDictionary(Of String, Integer), ByRef arr As Object(,), _
	 ByRef nextPageLink As Uri)
		nextPageLink = Nothing
		Dim serviceUri As New Uri(baseUri)
		' Row-number and edit-link columns are filled only when the header built by ReadProperties
		' starts with _RowNum.
		Dim withRownum As Boolean = (CStr(arr(0, 0))) = "_RowNum"
		Dim entryDepth As Integer = 0
		Dim rownum As Integer = arr.GetLength(1) - 1
		Dim destSize As Integer = rownum + 1000
		ReDim Preserve arr(0 To arr.GetLength(0) - 1, 0 To destSize - 1)

		While (reader.Read())
			Select Case reader.State
				Case ODataReaderState.FeedEnd
					Dim currentFeed As ODataFeed = DirectCast(reader.Item, ODataFeed)
					' The outermost feed ends last, so its link is the one left in nextPageLink.
					nextPageLink = currentFeed.NextPageLink
				Case ODataReaderState.EntryStart
					entryDepth += 1
				Case ODataReaderState.EntryEnd
					entryDepth -= 1
					If entryDepth > 0 Then Continue While
					Dim entry As ODataEntry = DirectCast(reader.Item, ODataEntry)
					rownum += 1
					If rownum = destSize Then
						destSize += 1000
						ReDim Preserve arr(0 To arr.GetLength(0) - 1, 0 To destSize - 1)
					End If
					If withRownum Then
						' Numbers rows from zero: the first data row, at index 1, gets 0.
						arr(0, rownum) = rownum - 1
						If Not entry.EditLink Is Nothing Then
							' Edit links are stored relative to the service URI, so a link under
							' the base keeps only its trailing path.
							arr(1, rownum) = serviceUri.MakeRelativeUri(entry.EditLink).ToString
						End If
					End If
					ReadValues(entry.Properties, columnMappings, arr, rownum, "")
			End Select
		End While
		ReDim Preserve arr(0 To arr.GetLength(0) - 1, 0 To rownum)
	End Sub

	''' <summary>
	''' Writes one entry's property values into the given row, using columnMappings to find each
	''' column. Null values leave the cell empty. Complex values and entries recurse with "Name."
	''' prefixed, so their parts reach columns like "Address.City". Properties with no column are
	''' skipped, except complex values, which are still searched for mapped nested names.
	''' </summary>
	Private Shared Sub ReadValues(ByVal properties As IEnumerable(Of ODataProperty), _
	 ByVal columnMappings As IDictionary(Of String, Integer), ByRef arr As Object(,), _
	 ByVal row As Integer, ByVal prefix As String)
		'

		For Each prop As Microsoft.Data.OData.ODataProperty In properties

			If prop.Value Is Nothing Then
			Else
				Dim column As Integer
				If columnMappings.TryGetValue(prefix + prop.Name, column) Then
					If TypeOf prop.Value Is Microsoft.Data.OData.ODataComplexValue Then
						ReadValues(DirectCast(prop.Value, Microsoft.Data.OData.ODataComplexValue).Properties, _
						 columnMappings, arr, row, prefix + prop.Name + ".")
					ElseIf TypeOf prop.Value Is Microsoft.Data.OData.ODataEntry Then
						ReadValues(DirectCast(prop.Value, Microsoft.Data.OData.ODataEntry).Properties, _
						 columnMappings, arr, row, prefix + prop.Name + ".")
					Else
						Select Case prop.Value.GetType().ToString()
							Case "System.DateTime"
								' Dates and offsets become OLE Automation doubles. An offset keeps
								' its clock time and drops the offset.
								arr(column, row) = CDate(prop.Value).ToOADate()
							Case "System.DateTimeOffset"
								arr(column, row) = CType(prop.Value, DateTimeOffset).DateTime.ToOADate()
							Case "System.Int64"
								' Long values are kept as text when their digits, sign included,
								' exceed 15, the digits a double holds exactly. -123456789012345
								' has 16 characters and becomes a string.
								If prop.Value.ToString().Length > 15 Then
									arr(column, row) = prop.Value.ToString()
								Else
									arr(column, row) = prop.Value
								End If
							Case Else
								arr(column, row) = prop.Value
						End Select
					End If
				Else
					If TypeOf prop.Value Is Microsoft.Data.OData.ODataComplexValue Then
						ReadValues(DirectCast(prop.Value, Microsoft.Data.OData.ODataComplexValue).Properties, _
						 columnMappings, arr, row, prefix + prop.Name + ".")
					End If
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Sends a write request and judges it by every status code ParseMessage finds, one per batch
	''' operation or one for a plain response. 201, 202, 204 and 404 pass. 403 sets NoPermission.
	''' 400, 500 and 501 fail without touching LastStatus, and any other code, 200 included, sets
	''' SqlError. So a batch returning 204 and 403 yields False with NoPermission.
	''' </summary>
	Friend Shared Function SendMessage(ByVal message As HttpClientRequestMessage) As Boolean
		Dim response As HttpClientResponseMessage = Nothing
		Try
			response = message.GetResponse()

			Dim statusCodes As New List(Of Integer)()
			ParseMessage(response, statusCodes)

			Dim sqlError As Boolean = False
			Dim deniedError As Boolean = False
			For Each code As Integer In statusCodes
				Select Case code
					Case 201, 202 '201   Created. 
						'Successful POST
					Case 204 'Successful PUT, MERGE, PATCH or Delete
					Case 404 'Successful Delete if previously deleted
					Case 400, 500, 501
						sqlError = True
						Continue For
					Case 403
						deniedError = True
						Continue For
					Case Else
						DbLastExecuteStatus.LastStatus = DbExecuteStatus.SqlError
						sqlError = True
						Continue For
				End Select
			Next
			If deniedError Then DbLastExecuteStatus.LastStatus = DbExecuteStatus.NoPermission

			Return Not sqlError And Not deniedError
		Catch ex As System.Net.WebException
			' A WebException with an inner cause records both messages as a GeneralError.
			If ex.InnerException IsNot Nothing Then
				DbLastExecuteStatus.LastStatus = DbExecuteStatus.GeneralError
				DbLastExecuteStatus.LastMessage = ex.Message + ":" + vbCrLf + ex.InnerException.Message
			Else
				' A 403 reply's body becomes the message; the reader's disposal releases the
				' response stream.
				If (Not ex.Response Is Nothing) AndAlso CType(ex.Response, Net.HttpWebResponse).StatusCode = Net.HttpStatusCode.Forbidden Then
					DbLastExecuteStatus.LastStatus = DbExecuteStatus.NoPermission
					Using responseStream As New IO.StreamReader(ex.Response.GetResponseStream())
						DbLastExecuteStatus.LastMessage = responseStream.ReadToEnd()
					End Using
				Else
					DbLastExecuteStatus.LastStatus = DbExecuteStatus.GeneralError
					DbLastExecuteStatus.LastMessage = ex.Message
					If ex.Response IsNot Nothing Then ex.Response.Close()
				End If
			End If
			Return False
		Finally
			' Closes the response on every path, including errors that happen after it was
			' received.
			If response IsNot Nothing Then
				response.Close()
			End If
		End Try
	End Function

	''' <summary>
	''' Opens a reader with Atom metadata enabled and no model, then detects the payload kind,
	''' trusting only a single detected kind. A batch yields one code per operation in order;
	''' anything else yields the top-level status code.
	''' </summary>
	Private Shared Sub ParseMessage(ByVal message As HttpClientResponseMessage, ByVal codes As IList(Of Integer))
		Dim messageReaderSettings As New Microsoft.Data.OData.ODataMessageReaderSettings
		messageReaderSettings.EnableAtomMetadataReading = True

		Using messageReader As New ODataMessageReader(message, messageReaderSettings)
			Dim payloadDetectionResults As New List(Of Microsoft.Data.OData.ODataPayloadKindDetectionResult)()
			For Each result As Microsoft.Data.OData.ODataPayloadKindDetectionResult In messageReader.DetectPayloadKind()
				payloadDetectionResults.Add(result)
			Next

			Dim payloadKind As Microsoft.Data.OData.ODataPayloadKind = ODataPayloadKind.Unsupported
			If payloadDetectionResults.Count = 1 Then
				payloadKind = payloadDetectionResults(0).PayloadKind
			End If

			If payloadKind = ODataPayloadKind.Batch Then
				Dim reader As ODataBatchReader = messageReader.CreateODataBatchReader()

				While (reader.Read())
					Select Case reader.State
						Case ODataBatchReaderState.Operation
							Dim operationHeaders As ODataBatchOperationResponseMessage = reader.CreateOperationResponseMessage()
							codes.Add(operationHeaders.StatusCode)
					End Select
				End While
			Else
				codes.Add(message.StatusCode)
			End If
		End Using
	End Sub
End Class
End Namespace
