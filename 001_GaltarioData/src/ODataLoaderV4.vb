' Reads metadata and data from an OData V4 service described by an EDM model, and turns them into
' the lists and two-dimensional object arrays that DataLoader consumers expect. The metadata
' loaders only walk the in-memory model. LoadDataToArray either hands off to HttpLoader or calls
' LoadODataTable, which resolves the target, writes a header row through ReadProperties, then
' fetches pages through ReadMessage until no next-page link remains. Arrays are indexed (column,
' row): row 0 holds column names, and the page readers grow the array in 1000-row steps and trim
' it afterward. Failures return False and record DbLastExecuteStatus; SendMessage and ParseMessage
' classify the status codes of a sent request, including those inside a batch response.
Imports System.Xml
Imports Microsoft.OData.Core
Imports Microsoft.OData.Edm
Imports Microsoft.OData.Edm.Expressions

Namespace Galtario.Data
	''' <summary>
	''' Loader bound to one EDM model and one connection; every lookup goes through the model's
	''' single EntityContainer except LoadQueryLists, which scans all schema elements.
	''' </summary>
	Public Class ODataLoaderV4
		Inherits DataLoader

		''' <summary>
		''' Assigned only in the constructor; all later lookups and the response readers use this
		''' model.
		''' </summary>
		Dim EdmModel As IEdmModel
		''' <summary>
		''' Connection, Factory and DataLanguage are members of the DataLoader base; Connection
		''' supplies the service URL, Accept header and server data-type table used later.
		''' </summary>
		Friend Sub New(model As IEdmModel, connection As DbObjectConnection, factory As IDbObjectFactory, dataLanguage As String)
			Me.EdmModel = model
			Me.Connection = connection
			Me.Factory = factory
			Me.DataLanguage = dataLanguage
		End Sub
		''' <summary>
		''' Appends one entry per entity container in the model without clearing queryList first, so
		''' earlier contents stay; the result is always True.
		''' </summary>
		Public Overrides Function LoadQueryLists(Of T As IDbQueryListInfo)(queryList As ICollection(Of T)) As Boolean
			If queryList Is Nothing Then
				Throw New ArgumentNullException("queryList")
			End If
			For Each schema As IEdmSchemaElement In EdmModel.SchemaElements
				Select Case schema.SchemaElementKind
					Case EdmSchemaElementKind.EntityContainer
						Dim queryInfo = Factory.CreateQueryListInfo()
						queryInfo.ObjectSchema = schema.Namespace
						queryInfo.ObjectName = schema.Name
						queryInfo.TranslatedName = schema.Name
						queryList.Add(queryInfo)
				End Select
			Next
			Return True
		End Function
		''' <summary>
		''' Runs two passes over the container. The first pass records each entity set that a
		''' collection-returning function import targets by path. The second pass lists the
		''' remaining entity sets and the collection-returning function imports. Example: import
		''' GetOrders in container C returns a collection bound to path Orders, so "C.Orders" is
		''' recorded, Orders is not listed, and GetOrders is.
		''' </summary>
		Public Overrides Function LoadObjects(Of T As IDbObjectInfo)(queryList As String, objectList As ICollection(Of T)) As Boolean
			If objectList Is Nothing Then
				Throw New ArgumentNullException("objectList")
			End If
			Dim entityContainer = EdmModel.EntityContainer

			' Keys use the form container name, dot, set name, the same form tested in the second
			' pass.
			Dim importedSets = New HashSet(Of String)()
			For Each element In entityContainer.Elements
				If element.ContainerElementKind = EdmContainerElementKind.FunctionImport Then
					Dim functionInfo = CType(element, IEdmFunctionImport)
					If functionInfo.Operation.ReturnType.Definition.TypeKind = EdmTypeKind.Collection AndAlso functionInfo.EntitySet IsNot Nothing AndAlso functionInfo.EntitySet.ExpressionKind = EdmExpressionKind.Path Then
						Dim entitySet = entityContainer.FindEntitySet(CType(functionInfo.EntitySet, IEdmPathExpression).Path)
						importedSets.Add(entitySet.Container.Name & "." & entitySet.Name)
					End If
				End If
			Next
			' TypeName is written as "EntitySet" or "FunctionImport"; LoadODataTable later matches
			' these exact words, ignoring case.
			For Each element In entityContainer.Elements
				Select Case element.ContainerElementKind
					Case EdmContainerElementKind.EntitySet
						If Not importedSets.Contains(entityContainer.Name & "." & element.Name) Then
							Dim objectInfo = Factory.CreateObjectInfo()
							With objectInfo
								.ObjectType.TypeName = "EntitySet"
								.ObjectSchema = entityContainer.Name
								.ObjectName = element.Name
								.TranslatedName = element.Name
							End With
							objectList.Add(objectInfo)
						End If
					' Imports returning a single value are left out; a collection import is listed
					' when it is unbound or bound by a path.
					Case EdmContainerElementKind.FunctionImport
						Dim functionInfo = CType(element, IEdmFunctionImport)
						If functionInfo.Operation.ReturnType.Definition.TypeKind = EdmTypeKind.Collection Then
							If functionInfo.EntitySet Is Nothing OrElse functionInfo.EntitySet.ExpressionKind = EdmExpressionKind.Path Then
								Dim objectInfo = Factory.CreateObjectInfo()
								With objectInfo
									.ObjectType.TypeName = "FunctionImport"
									.ObjectSchema = entityContainer.Name
									.ObjectName = element.Name
									.TranslatedName = element.Name
								End With
								objectList.Add(objectInfo)
							End If
						End If
				End Select
			Next
			Return True
		End Function
		''' <summary>
		''' Clears fields and rebuilds them from the declared properties of the entity set named by
		''' name; an unknown name gives an empty list and still returns True.
		''' </summary>
		Public Overrides Function LoadFields(Of T As IDbFieldInfo)(schema As String, name As String, code As String, objectType As DbObjectType, fields As ICollection(Of T)) As Boolean
			If objectType Is Nothing Then
				Throw New ArgumentNullException("objectType")
			End If
			If fields Is Nothing Then
				Throw New ArgumentNullException("fields")
			End If
			fields.Clear()

			Dim entitySet = EdmModel.EntityContainer.FindEntitySet(name)
			If entitySet Is Nothing Then
				Return True
			End If

			Dim entity = entitySet.EntityType()

			Dim keyProperties = New HashSet(Of String)()
			' A type with no declared key leaves the set empty, so every field reports
			' IsPrimaryKey "False".
			If entity.DeclaredKey IsNot Nothing Then
				For Each keyitem In entity.DeclaredKey
					keyProperties.Add(keyitem.Name)
				Next
			End If
			For Each [property] In entity.DeclaredProperties
				Dim fieldInfo = Factory.CreateFieldInfo()
				With fieldInfo
					.Name = [property].Name
					' Position is the count before the add, so positions are zero-based strings:
					' the first property gets "0", the second "1".
					.OrdinalPosition = fields.Count.ToString("G", System.Globalization.CultureInfo.InvariantCulture)
					' The Boolean flags are stored as the strings "True" or "False".
					.IsNullable = [property].Type.IsNullable.ToString()
					.DataType = [property].Type.Definition.ToString()
					.IsPrimaryKey = keyProperties.Contains([property].Name).ToString()
				End With
				fields.Add(fieldInfo)
			Next
			Return True
		End Function
		''' <summary>
		''' Forwards to the three-argument overload, which looks up by name alone.
		''' </summary>
		Public Overrides Function LoadParameters(Of T As IDbParameterInfo)(schema As String, name As String, code As String, objectType As DbObjectType, parameters As ICollection(Of T)) As Boolean
			Return LoadParameters(schema, name, parameters)
		End Function
		''' <summary>
		''' Clears parameters, takes the first operation import with this name and lists only its
		''' primitive and enum parameters; an unknown name returns True with an empty list.
		''' </summary>
		Public Overrides Function LoadParameters(Of T As IDbParameterInfo)(schema As String, name As String, parameters As ICollection(Of T)) As Boolean
			If parameters Is Nothing Then
				Throw New ArgumentNullException("parameters")
			End If
			parameters.Clear()

			Dim operation = EdmModel.EntityContainer.FindOperationImports(name).FirstOrDefault()
			If operation Is Nothing Then
				Return True
			End If
			For Each parameter In operation.Operation.Parameters
				Select Case parameter.Type.Definition.TypeKind
					Case EdmTypeKind.Primitive, EdmTypeKind.Enum
						Dim parameterInfo = Factory.CreateParameterInfo()
						With parameterInfo
							' Positions come from the count of kept parameters, so skipped ones
							' leave no gaps: parameters (id Int32, filter complex, top Int32) give
							' id "0" and top "1".
							.OrdinalPosition = parameters.Count.ToString("G", System.Globalization.CultureInfo.InvariantCulture)
							.Name = parameter.Name
							.DataType = parameter.Type.Definition.ToString()
						End With
						parameters.Add(parameterInfo)
					Case Else
				End Select
			Next
			Return True
		End Function
		Public Overrides Function LoadTableFormat(schema As String, name As String, ByRef format As String) As Boolean
			Return True
		End Function
		''' <summary>
		''' dataArray must be non-null here, even though LoadODataTable replaces its contents with a
		''' fresh header row.
		''' </summary>
		Public Overrides Function LoadDataToArray(commandText As String, objectType As DbObjectType, ByRef dataArray(,) As Object) As Boolean
			If objectType Is Nothing Then
				Throw New ArgumentNullException("objectType")
			End If
			If dataArray Is Nothing Then
				Throw New ArgumentNullException("dataArray")
			End If
			If objectType.IsHttp Then
				Dim loader As HttpLoader = New HttpLoader() With {.Connection = Me.Connection}
				Return loader.LoadDataToArray(commandText, objectType, dataArray)
			End If
			' TypeName is the "EntitySet" or "FunctionImport" word written by LoadObjects and
			' selects how the target is resolved.
			Return LoadODataTable(EdmModel, Me.Connection.ServiceUrl, commandText, objectType.TypeName, Me.Connection.Accept, dataArray)
		End Function
		''' <summary>
		''' Resolves the target, builds the header row and column map, then loops over result pages;
		''' returns False when the target can't be resolved or a page fails.
		''' </summary>
		Friend Function LoadODataTable(model As IEdmModel, baseUri As String, commandText As String, typeName As String, accept As String, ByRef arr(,) As Object) As Boolean
			' When commandText starts with baseUri, the base is cut off and separator remembers
			' whether a slash must be put back. Example: base "S" and command "S/Orders" give
			' "Orders" with separator "/", so the request URI is rebuilt as "S/Orders".
			Dim separator As String = String.Empty
			If commandText.StartsWith(baseUri, StringComparison.Ordinal) Then
				If (baseUri.EndsWith("/", StringComparison.Ordinal)) Then
					commandText = commandText.Substring(baseUri.Length)
				Else
					commandText = commandText.Substring(baseUri.Length + 1)
					separator = "/"
				End If
			End If
			' schema and name are preset, so they keep these values if the parser does not assign
			' them.
			Dim schema As String = Nothing
			Dim name As String = commandText
			Call ODataLoader.ParseCommandTextToObjectName(baseUri, commandText, schema, name)

			Dim entityContainer As IEdmEntityContainer = Nothing

			entityContainer = model.EntityContainer


			' A leading "schema." qualifier is removed from the path sent to the service: schema
			' "NS" turns "NS.Orders" into "Orders". With an empty schema the prefix tested is ".",
			' and one character is removed.
			If commandText.StartsWith(schema + ".", StringComparison.OrdinalIgnoreCase) Then
				Dim singleSchema = True
				If Not singleSchema Then
					For Each element In model.SchemaElements
						If element.SchemaElementKind = EdmSchemaElementKind.EntityContainer Then
							If singleSchema Then
								singleSchema = False
								Exit For
							Else
								singleSchema = True
							End If
						End If
					Next
				End If
				If singleSchema Then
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
			Dim returnCollection = False
			' Resolution: an entity set gives its entity type; a function import gives the entity
			' type of its target set, or, when unbound, the entity or complex element type of its
			' returned collection. Other cases return False.
			If String.Equals(typeName, "EntitySet", StringComparison.OrdinalIgnoreCase) Then
				entitySet = entityContainer.FindEntitySet(name)
				If entitySet Is Nothing Then
					Return False
				End If
				entityType = entitySet.EntityType()
			ElseIf String.Equals(typeName, "FunctionImport", StringComparison.OrdinalIgnoreCase) Then
				Dim functionImport = entityContainer.FindOperationImports(name).FirstOrDefault()
				If functionImport Is Nothing Then
					Return False
				End If
				' Tells ReadMessage to read an ambiguous payload as a collection instead of a
				' resource set.
				returnCollection = (functionImport.Operation.ReturnType.Definition.TypeKind = EdmTypeKind.Collection)
				If functionImport.EntitySet Is Nothing Then
					If functionImport.Operation.ReturnType.Definition.TypeKind = EdmTypeKind.Collection Then
						Dim collectionType = CType(functionImport.Operation.ReturnType.Definition, IEdmCollectionType)
						Select Case collectionType.ElementType.Definition.TypeKind
							Case EdmTypeKind.Entity
								entityType = CType(collectionType.ElementType.Definition, IEdmEntityType)
							Case EdmTypeKind.Complex
								complexType = CType(collectionType.ElementType.Definition, IEdmComplexType)
							Case Else
								Return False
						End Select
					Else
						Return False
					End If
				ElseIf functionImport.EntitySet.ExpressionKind = EdmExpressionKind.Path Then
					entitySet = entityContainer.FindEntitySet(CType(functionImport.EntitySet, IEdmPathExpression).Path)
					entityType = entitySet.EntityType()
				Else
					Return False
				End If
			Else
				Return False
			End If

			' Entity results get the _RowNum and _EditLink columns; complex results do not.
			' ReadEntryOrFeed later checks header cell (0, 0) to tell the two apart.
			Dim columnMappings = New Dictionary(Of String, Integer)()
			If entityType IsNot Nothing Then
				Call ReadProperties(entityType.DeclaredProperties, columnMappings, True, arr)
			ElseIf complexType IsNot Nothing Then
				Call ReadProperties(complexType.DeclaredProperties, columnMappings, False, arr)
			Else
				Return False
			End If

			Dim _nextPageLink = String.Empty
			' The full request URI is rebuilt from the base, the separator and the possibly
			' shortened command text.
			Dim _uri = New System.Uri(baseUri & separator & commandText)
			Dim ret As Boolean

			' _uri is cleared before each call, so the loop ends unless ReadMessage hands back a
			' next-page link. Each page appends after the rows already in arr.
			Do
				_nextPageLink = _uri.ToString()

				_uri = Nothing

				ret = ReadMessage(baseUri, _nextPageLink, accept, model, entitySet, entityType, returnCollection, columnMappings, arr, _uri)
			Loop While ret AndAlso _uri IsNot Nothing
			Return ret
		End Function
		''' <summary>
		''' Issues one GET, picks a reader from the detected payload kind and appends rows to arr.
		''' Returns True on success; on failure it records DbLastExecuteStatus and returns False.
		''' </summary>
		Private Shared Function ReadMessage(baseUri As String, url As String, accept As String, model As IEdmModel, entitySet As IEdmEntitySet, entityType As IEdmEntityType, readAsCollection As Boolean, columnMappings As IDictionary(Of String, Integer), ByRef arr(,) As Object, ByRef nextPageLink As Uri) As Boolean
			Dim authInfo As String = WebAuthClient.GetServiceAuthData(baseUri)

			' Stored authentication data for the service is the condition for clearing it and
			' retrying on some failures.
			Dim useCredential As Boolean = (Not String.IsNullOrEmpty(authInfo))
			Try
				Dim requestMessage As HttpClientRequestMessage = New HttpClientRequestMessage(url)
				If String.IsNullOrEmpty(accept) Then
					accept = "application/json"
				End If
				requestMessage.SetHeader("Accept", accept)
				requestMessage.SetHeader("OData-Version", ODataUtils.ODataVersionToString(ODataVersion.V4))
				requestMessage.SetHeader("OData-MaxVersion", ODataUtils.ODataVersionToString(ODataVersion.V4))

				Using messageReader As ODataMessageReader = New ODataMessageReader(requestMessage.GetResponse(), New ODataMessageReaderSettings(), model)
					Dim results = New List(Of ODataPayloadKindDetectionResult)()
					For Each result In messageReader.DetectPayloadKind()
						results.Add(result)
					Next
					Dim payloadType As ODataPayloadKind = ODataPayloadKind.Unsupported
					' Only a single detected kind is trusted; with several or none, the
					' readAsCollection flag decides between a collection and a resource set.
					If results.Count = 1 Then
						payloadType = results(0).PayloadKind
					ElseIf readAsCollection Then
						payloadType = ODataPayloadKind.Collection
					Else
						payloadType = ODataPayloadKind.ResourceSet
					End If

					Try


						Dim resourceSetReader As ODataReader
						Select Case payloadType
							' With a known entity type, the reader is given the set and type, so
							' entries are read against the model.
							Case ODataPayloadKind.ResourceSet
								If entityType IsNot Nothing Then
									resourceSetReader = messageReader.CreateODataResourceSetReader(entitySet, entityType)
								Else
									resourceSetReader = messageReader.CreateODataResourceSetReader()
								End If
								Call ReadEntryOrFeed(baseUri, resourceSetReader, columnMappings, arr, nextPageLink)
							Case ODataPayloadKind.Resource
								Dim entryReader As ODataReader = messageReader.CreateODataResourceReader()
								Call ReadEntryOrFeed(baseUri, entryReader, columnMappings, arr, nextPageLink)
							' Collection payloads are read without paging, so the next-page link
							' is cleared and the caller's loop stops.
							Case ODataPayloadKind.Collection
								Call ReadCollection(messageReader.CreateODataCollectionReader(), columnMappings, arr)
								nextPageLink = Nothing
							Case Else
						End Select
					Catch ex As ODataContentTypeException
						' A content-type mismatch is reported as SqlError with the parser's
						' message.
						DbLastExecuteStatus.LastStatus = DbExecuteStatus.SqlError
						DbLastExecuteStatus.LastMessage = ex.Message
						Return False
					Catch ex As InvalidOperationException
						' With stored credentials, the cached authentication for the service is
						' cleared and ReadMessage is called again with the same arguments.
						If useCredential Then
							'Web認証を試みる
							WebAuthClient.ClearServiceAuthData(baseUri)

							'再度呼び出し
							Return ReadMessage(baseUri, url, accept, model, entitySet, entityType, readAsCollection, columnMappings, arr, nextPageLink)
						Else
							' The rethrown exception is caught by the outer
							' InvalidOperationException handler, which records SqlError and
							' returns False.
							Throw
						End If
					End Try
				End Using
				Return True
			Catch ex As Net.ProtocolViolationException
				DbLastExecuteStatus.LastStatus = DbExecuteStatus.SqlError
				DbLastExecuteStatus.LastMessage = ex.Message
			Catch ex As Net.WebException
				' The error response is closed so its connection is released before the status is
				' recorded.
				If ex.Response IsNot Nothing Then ex.Response.Close()
				DbLastExecuteStatus.LastStatus = DbExecuteStatus.SqlError
				DbLastExecuteStatus.LastMessage = ex.Message
				' SqlError is the default; some exact messages refine it. A cancellation with the
				' "User canceled" message becomes NoPermission. An "Access denied" unknown error
				' retries after clearing cached authentication, or becomes NoPermission when none
				' is stored.
				Select Case ex.Status
					Case Net.WebExceptionStatus.RequestCanceled
						If ex.Message = "User canceled" Then ' "利用者による取消し"
							DbLastExecuteStatus.LastStatus = DbExecuteStatus.NoPermission
						End If
					Case Net.WebExceptionStatus.UnknownError
						If ex.Message = "Access denied" Then
							If useCredential Then
								'Web認証を試みる
								WebAuthClient.ClearServiceAuthData(baseUri)

								Return ReadMessage(baseUri, url, accept, model, entitySet, entityType, readAsCollection, columnMappings, arr, nextPageLink)
							Else
								DbLastExecuteStatus.LastStatus = DbExecuteStatus.NoPermission
							End If
						End If
				End Select
			Catch ex As InvalidOperationException
				DbLastExecuteStatus.LastStatus = DbExecuteStatus.SqlError
				DbLastExecuteStatus.LastMessage = ex.Message
			Catch ex As NotSupportedException
				DbLastExecuteStatus.LastStatus = DbExecuteStatus.SqlError
				DbLastExecuteStatus.LastMessage = ex.Message
			End Try
			' Every handled failure that does not retry ends here.
			Return False
		End Function
		''' <summary>
		''' Flattens the properties into column paths, resizes arr to one header row, and maps each
		''' raw path to its column index. Example: _RowNum, _EditLink, Id, Address.City give a 4 by
		''' 1 array, with Address.City mapped to 3.
		''' </summary>
		Private Sub ReadProperties(declaredProperties As IEnumerable(Of IEdmProperty), columnMappings As IDictionary(Of String, Integer), addRowNum As Boolean, ByRef arr(,) As Object)
			Dim columns = New List(Of String)()
			If (addRowNum) Then
				columns.Add("_RowNum")
				columns.Add("_EditLink")
			End If
			ReadProperties(declaredProperties, columns, "")
			' ReDim without Preserve discards whatever arr held before.
			ReDim arr(columns.Count - 1, 0)
			For i As Integer = 0 To columns.Count - 1
				' The header shows the XML-decoded name, while the map keeps the raw path that
				' ReadValues looks up.
				arr(i, 0) = XmlConvert.DecodeName(columns(i))
				columnMappings.Add(columns(i), i)
			Next
		End Sub
		''' <summary>
		''' Adds one column path per readable property, recursing into complex and entity types with
		''' a dotted prefix. Navigation and collection properties produce no column.
		''' </summary>
		Private Sub ReadProperties(declaredProperties As IEnumerable(Of IEdmProperty), columns As List(Of String), prefix As String)
			Dim dataTypes As DbDataTypes = Me.Connection.Provider.Server.DataTypes
			For Each p In declaredProperties
				If Not TypeOf p Is IEdmNavigationProperty Then
					Select Case p.Type.Definition.TypeKind
						Case EdmTypeKind.Collection
						Case EdmTypeKind.Primitive
							Dim ptype As IEdmPrimitiveType = TryCast(p.Type.Definition, IEdmPrimitiveType)
							If ptype IsNot Nothing Then
								Dim pkind As EdmPrimitiveTypeKind = ptype.PrimitiveKind
								Dim value As DbDataTypeProperties = Nothing
								' A primitive is kept only when the server's data-type table has
								' an entry named "Edm." plus its kind, as with Edm.Int32; Binary
								' is always dropped.
								If Not dataTypes.DataTypeDictionary.TryGetValue("Edm." & pkind.ToString(), value) OrElse pkind = EdmPrimitiveTypeKind.Binary Then
									Continue For
								End If
							End If
							columns.Add(prefix & p.Name)
						Case EdmTypeKind.Complex
							Dim ptype As IEdmComplexType = TryCast(p.Type.Definition, IEdmComplexType)
							If ptype IsNot Nothing Then
								' Only the direct base type's declared properties are added, and
								' they come before the type's own properties under the same
								' prefix.
								If ptype.BaseType IsNot Nothing Then
									Call ReadProperties(ptype.BaseType.DeclaredProperties, columns, prefix & p.Name & ".")
								End If
								Call ReadProperties(ptype.DeclaredProperties, columns, prefix & p.Name & ".")
								ptype = Nothing
							Else
								columns.Add(prefix & p.Name)
							End If
						Case EdmTypeKind.Entity
							Dim ptype As IEdmEntityType = TryCast(p.Type.Definition, IEdmEntityType)
							If ptype IsNot Nothing Then
								Call ReadProperties(ptype.DeclaredProperties, columns, prefix & p.Name & ".")
								ptype = Nothing
							Else
								columns.Add(prefix & p.Name)
							End If
						Case EdmTypeKind.EntityReference
							columns.Add(prefix & p.Name)
						Case EdmTypeKind.Enum
							Dim ptype As IEdmEnumType = TryCast(p.Type.Definition, IEdmEnumType)
							If ptype IsNot Nothing Then
								columns.Add(prefix & p.Name)
							Else
								columns.Add(prefix & p.Name)
							End If
						Case Else
							columns.Add(prefix & p.Name)
					End Select
				End If
			Next
		End Sub

		''' <summary>
		''' Appends one row per complex item in a collection payload, starting after the last row
		''' already in arr. The array grows in blocks of 1000 rows and is trimmed at the end.
		''' Example: a header-only array gives row 0 and maxrow 1000, so capacity is rows 0 to 999.
		''' </summary>
		Private Shared Sub ReadCollection(reader As ODataCollectionReader, columnMappings As IDictionary(Of String, Integer), ByRef arr(,) As Object)
			Dim row As Integer = arr.GetLength(1) - 1
			Dim maxrow As Integer = row + 1000
			ReDim Preserve arr(arr.GetLength(0) - 1, maxrow - 1)

			While reader.Read()
				Select Case reader.State
					Case ODataCollectionReaderState.Value
						Dim value = reader.Item
						If value IsNot Nothing AndAlso TypeOf value Is ODataResource Then
							Dim complex As ODataResource = TryCast(value, ODataResource)
							row = row + 1
							' row equal to maxrow is one past capacity, so another 1000 rows are
							' added before writing.
							If row = maxrow Then
								maxrow = maxrow + 1000
								ReDim Preserve arr(arr.GetLength(0) - 1, maxrow - 1)
							End If
							Call ReadValues(complex.Properties, columnMappings, arr, row, "")
						End If
					Case Else
				End Select
			End While
			' Trims to row + 1 rows, so the next page or the caller sees no empty slots.
			ReDim Preserve arr(arr.GetLength(0) - 1, row)
		End Sub
		''' <summary>
		''' Reads a feed or a single entry; depth ensures only top-level resources become rows. The
		''' top-level feed's next-page link is returned through nextPageLink.
		''' </summary>
		Private Shared Sub ReadEntryOrFeed(baseUri As String, reader As ODataReader, columnMappings As IDictionary(Of String, Integer), ByRef arr(,) As Object, ByRef nextPageLink As Uri)
			nextPageLink = Nothing
			Dim baseUriUri = New System.Uri(baseUri)
			' The header row written by ReadProperties tells whether columns 0 and 1 are _RowNum
			' and _EditLink.
			Dim addrownum As Boolean = (CStr(arr(0, 0)) = "_RowNum")
			Dim row As Integer = arr.GetLength(1) - 1
			Dim maxrow As Integer = row + 1000
			ReDim Preserve arr(arr.GetLength(0) - 1, maxrow - 1)
			Dim depth As Integer = 0
			While reader.Read()
				Select Case reader.State
					Case ODataReaderState.ResourceStart
						depth += 1
					Case ODataReaderState.ResourceSetEnd
						Dim feed As ODataResourceSet = CType(reader.Item, ODataResourceSet)
						' At depth 0, the set that ends is the top-level feed, not an expanded one
						' nested inside an entry.
						If depth = 0 Then nextPageLink = feed.NextPageLink
					Case ODataReaderState.ResourceEnd
						' Nested (complex or expanded) resources are not rows.
						depth -= 1
						If depth > 0 Then Continue While
						Dim entry As ODataResource = CType(reader.Item, ODataResource)
						row = row + 1
						If row = maxrow Then
							maxrow = maxrow + 1000
							ReDim Preserve arr(arr.GetLength(0) - 1, maxrow - 1)
						End If
						If addrownum Then
							' _RowNum is zero-based and continues across pages: if page one fills
							' rows 1 to 3 with numbers 0 to 2, page two starts at row 4 with
							' number 3.
							arr(0, row) = row - 1
							If entry.EditLink IsNot Nothing Then
								' The edit link is stored relative to the service root.
								arr(1, row) = baseUriUri.MakeRelativeUri(entry.EditLink).ToString()
							End If
						End If
						Call ReadValues(entry.Properties, columnMappings, arr, row, "")
					Case Else
				End Select
			End While
			ReDim Preserve arr(arr.GetLength(0) - 1, row)
		End Sub
		''' <summary>
		''' Writes each non-null property into the column mapped to its dotted path; null values
		''' leave the cell Nothing. Nested resources are followed with the prefix extended by the
		''' property name and a dot.
		''' </summary>
		Private Shared Sub ReadValues(properties As IEnumerable(Of ODataProperty), columnMappings As IDictionary(Of String, Integer), ByRef arr(,) As Object, row As Integer, prefix As String)
			For Each p In properties
				Dim col As Integer
				If p.Value IsNot Nothing Then
					If columnMappings.TryGetValue(prefix & p.Name, col) Then
						If (TypeOf p.Value Is ODataResource) Then
							Call ReadValues(CType(p.Value, ODataResource).Properties, columnMappings, arr, row, prefix & p.Name & ".")
						ElseIf (TypeOf p.Value Is ODataResource) Then
							Call ReadValues(CType(p.Value, ODataResource).Properties, columnMappings, arr, row, prefix & p.Name & ".")
						Else
							Select Case p.Value.GetType().ToString()
								Case "System.DateTime"
									arr(col, row) = CDate(p.Value).ToOADate()
								Case "System.DateTimeOffset"
									' The clock time at the given offset is kept and the offset is
									' dropped; both date types become OLE Automation doubles.
									arr(col, row) = CType(p.Value, DateTimeOffset).DateTime.ToOADate()
								Case "System.Int64"
									' Length counts a minus sign, so 1234567890123456 and
									' -123456789012345 are stored as strings, while
									' 123456789012345 stays Int64.
									If p.Value.ToString().Length > 15 Then
										arr(col, row) = p.Value.ToString()
									Else
										arr(col, row) = p.Value
									End If
								Case Else
									arr(col, row) = p.Value
							End Select
						End If
					Else
						' An unmapped nested resource is still searched, since its inner paths may
						' have columns.
						If (TypeOf p.Value Is ODataResource) Then
							Call ReadValues(CType(p.Value, ODataResource).Properties, columnMappings, arr, row, prefix & p.Name & ".")
						End If
					End If
				End If
			Next
		End Sub
		''' <summary>
		''' Sends a request and classifies the status codes of its response, one per batch operation
		''' or one in total. Returns True only when every code is in the success list; 403 sets
		''' NoPermission, and failures record DbLastExecuteStatus.
		''' </summary>
		Friend Shared Function SendMessage(message As HttpClientRequestMessage) As Boolean
			Dim response As HttpClientResponseMessage = Nothing
			Try
				response = message.GetResponse()
				'レスポンスのパース処理
				Dim responseCodes As New List(Of Integer)()
				ParseMessage(response, responseCodes)


				' Codes 400, 500 and 501 mark an error without changing LastStatus; any other code
				' not listed sets SqlError.
				Dim errorsExist = False
				Dim needLogin As Boolean = False

				For Each statuscode In responseCodes
					Select Case statuscode
						Case 201, 202, 204, 404 '成功(Accepted202を成功扱い)
						Case 400, 500, 501 'クライアントエラー、サーバーエラー
							errorsExist = True
						Case 403
							needLogin = True
						Case Else
							DbLastExecuteStatus.LastStatus = DbExecuteStatus.SqlError
							errorsExist = True
					End Select
				Next
				If needLogin Then
					DbLastExecuteStatus.LastStatus = DbExecuteStatus.NoPermission
				End If

				Return Not errorsExist And Not needLogin
			Catch ex As Net.WebException
				' An inner exception gives GeneralError with both messages joined. A 403 gives
				' NoPermission with the response body as the message, and anything else gives
				' GeneralError.
				If ex.InnerException IsNot Nothing Then
					DbLastExecuteStatus.LastStatus = DbExecuteStatus.GeneralError
					DbLastExecuteStatus.LastMessage = ex.Message & ":" & vbCrLf & ex.InnerException.Message
				ElseIf ex.Response IsNot Nothing AndAlso CType(ex.Response, Net.HttpWebResponse).StatusCode = Net.HttpStatusCode.Forbidden Then
					DbLastExecuteStatus.LastStatus = DbExecuteStatus.NoPermission
					Using reader As New IO.StreamReader(ex.Response.GetResponseStream())
						DbLastExecuteStatus.LastMessage = reader.ReadToEnd()
					End Using
				Else
					DbLastExecuteStatus.LastStatus = DbExecuteStatus.GeneralError
					DbLastExecuteStatus.LastMessage = ex.Message
				End If
				' The error response is closed after its body has been read.
				If ex.Response IsNot Nothing Then ex.Response.Close()
			Finally
				' The normal response is closed on every path, including after a parse error.
				If response IsNot Nothing Then
					response.Close()
				End If
			End Try
			Return False
		End Function
		''' <summary>
		''' Adds one status code per batch operation when detection yields exactly one kind and it
		''' is Batch; otherwise adds the response's own status.
		''' </summary>
		Private Shared Sub ParseMessage(message As HttpClientResponseMessage, codes As IList(Of Integer))
			Dim requestMessageSettings As ODataMessageReaderSettings = New ODataMessageReaderSettings()

			Using requestMessageReader As ODataMessageReader = New ODataMessageReader(CType(message, IODataResponseMessage), requestMessageSettings)
				Dim results = New List(Of ODataPayloadKindDetectionResult)()
				For Each result In requestMessageReader.DetectPayloadKind()
					results.Add(result)
				Next
				Dim payloadType As ODataPayloadKind = ODataPayloadKind.Unsupported
				If results.Count = 1 Then
					payloadType = results(0).PayloadKind
				End If
				If (payloadType = ODataPayloadKind.Batch) Then
					Dim odataBatchReader As ODataBatchReader = requestMessageReader.CreateODataBatchReader()

					While odataBatchReader.Read()
						Select Case (odataBatchReader.State)
							Case ODataBatchReaderState.Operation
								Dim operationResponseMessage As ODataBatchOperationResponseMessage = odataBatchReader.CreateOperationResponseMessage()
								codes.Add(operationResponseMessage.StatusCode)
								Exit Select
						End Select
					End While
				Else
					codes.Add(message.StatusCode)
				End If
			End Using
		End Sub
	End Class
End Namespace
