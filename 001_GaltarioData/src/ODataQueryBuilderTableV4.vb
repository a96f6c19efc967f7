' Turns rows of a two-dimensional table array into OData v4 create, update and delete requests and
' sends them. The constructor maps each field to a table column, and optionally to a loaded-data
' column. In batch mode it also opens one $batch POST holding a single changeset. Each
' InsertQuery, UpdateQuery or DeleteQuery call then either adds an operation to that changeset or
' queues its own HTTP message. Execute closes the batch and sends the queued messages in order. In
' preview mode nothing is sent, and Query renders the messages as text instead.
Imports System.Globalization
Imports System.Text
Imports Microsoft.OData.Core
Imports Microsoft.OData.Edm

Namespace Galtario.Data
''' <summary>
''' Query Builder for OData v4.0
''' </summary>
Public Class ODataQueryBuilderTableV4
    Implements IDbQueryBuilder
    Implements IDisposable

    ''' <summary>
    ''' Optional; when Nothing, writers are built without a model, no entity set is resolved and
    ''' ExcelValueToODataValue takes its string-formatting branch.
    ''' </summary>
    Private Model As IEdmModel
    ''' <summary>
    ''' Concatenated directly with "$batch", EntityName and row ids with no separator added, so it
    ''' needs its own trailing separator; it is also parsed with New Uri, which throws if it is not
    ''' an absolute URI.
    ''' </summary>
    Private BaseUri As String

    ''' <summary>
    ''' Links one table field to its positions in the current table array and in the loaded-data
    ''' array.
    ''' </summary>
    Private Structure FieldBinding
        Friend DataType As String
        Friend ColumnName As String
        ''' <summary>
        ''' Index into tableData; whether it is the row or the column index depends on InverseArray.
        ''' </summary>
        Friend TableColumn As Integer
        Friend LoadedColumn As Integer
        Friend IsInsertField As Boolean
        Friend IsUpdateField As Boolean
        Friend IsWhereField As Boolean
    End Structure

    ''' <summary>
    ''' In preview mode messages are only recorded for Query and are never sent by Execute.
    ''' </summary>
    Private IsPreview As Boolean
    Private IsBatch As Boolean = True

    Private ContainerName As String
    Private EntityName As String
    Private EntitySet As IEdmEntitySet

    ''' <summary>
    ''' Every top-level request message in creation order: in batch mode only the single $batch
    ''' POST, otherwise one message per insert, update or delete.
    ''' </summary>
    Private Messages As New List(Of IODataRequestMessage)
    Private WriterSettings As ODataMessageWriterSettings
    Private MessageWriter As ODataMessageWriter = Nothing
    Private BatchWriter As ODataBatchWriter
    Private FormatKind As ODataFormat = ODataFormat.Json
    Private MaxVersion As ODataVersion = ODataVersion.V4
    Private Version As ODataVersion = ODataVersion.V4
    ''' <summary>
    ''' Counts queued operations and, in batch mode, also supplies each operation's content id, so
    ''' the first operation gets "0", the second "1" and so on.
    ''' </summary>
    Private CommandCount As Integer = 0

    ' Check if the order of columns in table is inverse of order of fields in Excel ListObject.
    Public Property InverseArray As Boolean Implements IDbQueryBuilder.InverseArray

    Private FieldBindings As New List(Of FieldBinding)

    ''' <summary>
    ''' Only fields whose decoded name appears in fieldColumns get a binding; the others are ignored
    ''' for every operation. model and loadedFieldColumns may be Nothing.
    ''' </summary>
    Public Sub New(model As IEdmModel, baseUri As String, containerName As String, entityName As String, fields As IEnumerable(Of IDbQueryBuilderField), fieldColumns As IDictionary(Of String, Integer), loadedFieldColumns As IDictionary(Of String, Integer), isPreview As Boolean, isBatch As Boolean)
        If fields Is Nothing Then
            Throw New ArgumentNullException("fields")
        End If
        If fieldColumns Is Nothing Then
            Throw New ArgumentNullException("fieldColumns")
        End If
        Me.Model = model
        Me.BaseUri = baseUri
        Me.ContainerName = containerName
        Me.EntityName = entityName
        Me.IsPreview = isPreview
        Me.IsBatch = isBatch
        If model IsNot Nothing Then
            Me.EntitySet = FindEntitySet(containerName, entityName)
        End If

        Dim column As Integer
        For Each field In fields
            Dim binding As New FieldBinding()
            binding.ColumnName = field.Name
            binding.DataType = field.DataType
            Dim name = System.Xml.XmlConvert.DecodeName(field.Name) ' We decode field name because field name encoded as _x0020_ doesn't match the property name containing the space.
            ' When the loaded lookup fails, LoadedColumn stays 0, which WriteUpdateQueryMessage
            ' treats as having no loaded value.
            If loadedFieldColumns IsNot Nothing AndAlso loadedFieldColumns.TryGetValue(name, column) Then
                binding.LoadedColumn = column
            End If
            If fieldColumns.TryGetValue(name, column) Then
                binding.TableColumn = column
                ' Identity and computed fields are left out of both the insert and the update
                ' payloads.
                binding.IsInsertField = Not field.IsIdentity() AndAlso Not field.IsComputed()
                binding.IsUpdateField = binding.IsInsertField
                FieldBindings.Add(binding)
            End If
        Next

        ' Prepare message.
        If isBatch Then PrepareBatchMessage()
    End Sub

    ''' <summary>
    ''' PrepareMessage has to run before the writer is created, because it is what assigns
    ''' WriterSettings. The changeset opened here stays open until Execute closes it.
    ''' </summary>
    Private Sub PrepareBatchMessage()
        ' This is the only message added to Messages in batch mode; all row operations are written
        ' inside its body.
        Dim message As IODataRequestMessage = PrepareMessage("POST", BaseUri & "$batch")
        If Me.Model IsNot Nothing Then
            Me.MessageWriter = New ODataMessageWriter(message, Me.WriterSettings, Me.Model)
        Else
            Me.MessageWriter = New ODataMessageWriter(message, Me.WriterSettings)
        End If
        Me.BatchWriter = Me.MessageWriter.CreateODataBatchWriter()
        Me.BatchWriter.WriteStartBatch()
        Me.BatchWriter.WriteStartChangeset()
        Me.BatchWriter.Flush()
    End Sub

    ''' <summary>
    ''' Registers the message for Execute, Query and Dispose. It also replaces WriterSettings on
    ''' every call, so the settings always reflect the current BaseUri and Version.
    ''' </summary>
    Private Function PrepareMessage(method As String, url As String) As IODataRequestMessage
        Dim message As IODataRequestMessage
        If Me.IsPreview Then
            message = New HttpClientRequestMessagePreview(url)
        Else
            message = New HttpClientRequestMessage(url)
        End If
        Me.Messages.Add(message)
        message.Method = method
        message.SetHeader("Accept", "application/json,multipart/mixed")
        Me.WriterSettings = New ODataMessageWriterSettings() With {.EnableCharactersCheck = False, .ODataUri = New ODataUri() With {.ServiceRoot = New Uri(Me.BaseUri)}}
        Me.WriterSettings.BaseUri = New Uri(Me.BaseUri)
        Me.WriterSettings.Version = Me.Version
        Return message
    End Function

    ''' <summary>
    ''' Only entityName is used for the lookup, and it searches the model's default entity
    ''' container.
    ''' </summary>
    Private Function FindEntitySet(containerName As String, entityName As String) As IEdmEntitySet
        Return Me.Model.EntityContainer.FindEntitySet(entityName)
    End Function

    Private disposedValue As Boolean ' To detect redundant calls.

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Preview messages are disposed one by one; in send mode only the batch MessageWriter is
        ' disposed, and it exists only in batch mode.
        If Not Me.disposedValue Then
            If disposing Then
                ' Dispose of HttpClient objects.
                If Me.IsPreview Then
                    For i As Integer = 0 To Messages.Count - 1
                        DirectCast(Messages(i), HttpClientRequestMessagePreview).Dispose()
                    Next
                ElseIf Me.MessageWriter IsNot Nothing Then
                    Me.MessageWriter.Dispose()
                End If
            End If
        End If
        ' Set even when called with disposing False, so a later Dispose(True) releases nothing.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    '''<inheritdoc />
    Public Function HasData() As Boolean Implements IDbQueryBuilder.HasData
        ' Rows skipped because of an empty id are not counted, so only a queued insert, update or
        ' delete makes this True.
        Return Me.CommandCount > 0
    End Function

    '''<inheritdoc />
    Public Function Query() As String Implements IDbQueryBuilder.Query
        ' Each message is printed as method and URL, then its body, then a blank line; in batch
        ' mode that is one entry holding the whole multipart body.
        If Me.IsPreview Then
            Dim sb As New StringBuilder()
            For i As Integer = 0 To Messages.Count - 1
                Dim message As HttpClientRequestMessagePreview = DirectCast(Messages(i), HttpClientRequestMessagePreview)
                sb.Append(message.Method)
                sb.Append(" ")
                sb.AppendLine(message.Url.ToString())
                sb.AppendLine(message.GetQuery())
                sb.AppendLine()
            Next
            Return sb.ToString()
        Else
            Return Nothing
        End If
    End Function

    Public Property GroupSize As Integer Implements IDbQueryBuilder.GroupSize

    Public ReadOnly Property BatchCommands As Global.System.Collections.Generic.IList(Of DbBatchCommand) Implements IDbQueryBuilder.BatchCommands
        Get
            Return Nothing
        End Get
    End Property

    '''<inheritdoc />
    ''' <exception cref="WebDataException">If error response is received when sending the request message.</exception>
    Public Function Execute() As Boolean
        ' The changeset and batch boundaries are written here, so no query may be added after
        ' Execute in batch mode.
        If Me.IsBatch Then
            Me.BatchWriter.WriteEndChangeset()
            Me.BatchWriter.WriteEndBatch()
            Me.BatchWriter.Flush()
        End If
        ' Stops at the first message SendMessage reports as failed; later messages are not sent,
        ' and the result is False. In preview mode the result is always True.
        If Not IsPreview Then
            For i As Integer = 0 To Messages.Count - 1
                If Not ODataLoaderV4.SendMessage(DirectCast(Messages(i), HttpClientRequestMessage)) Then
                    Return False
                End If
            Next
        End If
        Return True
    End Function

    '''<inheritdoc />
    Public Sub InsertQuery(tableData As Object(,), tableRow As Integer) Implements IDbQueryBuilder.InsertQuery
        If tableData Is Nothing Then
            Throw New ArgumentNullException("tableData")
        End If
        If IsBatch Then
            InsertQueryBatch(tableData, tableRow)
        Else
            InsertQuerySingle(tableData, tableRow)
        End If
    End Sub

    Private Sub InsertQueryBatch(tableData(,) As Object, tableRow As Integer)
        ' Inserts target BaseUri followed by EntityName. The content id is the current
        ' CommandCount in invariant culture, e.g. "2" for the third operation.
        Dim message As IODataRequestMessage = Me.BatchWriter.CreateOperationRequestMessage("POST", New Uri(BaseUri & EntityName), CommandCount.ToString(CultureInfo.InvariantCulture))
        message.SetHeader("Accept", "application/json")
        message.SetHeader("Content-Type", "application/json")
        message.SetHeader("OData-MaxVersion", ODataUtils.ODataVersionToString(Me.MaxVersion))

        WriteInsertQueryMessage(tableData, tableRow, message)
    End Sub

    Private Sub InsertQuerySingle(tableData(,) As Object, tableRow As Integer)
        Dim message As IODataRequestMessage = PrepareMessage("POST", BaseUri & EntityName)
        WriteInsertQueryMessage(tableData, tableRow, message)
    End Sub

    Private Sub WriteInsertQueryMessage(tableData(,) As Object, tableRow As Integer, message As IODataRequestMessage)
        ' Asks the service to return no entity body on success.
        message.SetHeader("Prefer", "return=minimal")

        Dim writer As ODataMessageWriter = Nothing
        Dim entryWriter As ODataWriter = Nothing
        Try
            If Me.Model IsNot Nothing Then
                writer = New ODataMessageWriter(message, Me.WriterSettings, Me.Model)
            Else
                writer = New ODataMessageWriter(message, Me.WriterSettings)
            End If
            ' With a resolved entity set, the writer is typed against its entity type; otherwise
            ' it writes an untyped resource.
            If Me.EntitySet IsNot Nothing Then
                entryWriter = writer.CreateODataResourceWriter(EntitySet, EntitySet.EntityType())
            Else
                entryWriter = writer.CreateODataResourceWriter()
            End If

            Dim props As New List(Of ODataProperty)
            For i As Integer = 0 To FieldBindings.Count - 1
                Dim binding As FieldBinding = FieldBindings(i)
                ' A Nothing cell is left out rather than sent as null. InverseArray picks
                ' tableData(column, row) over tableData(row, column).
                If binding.IsInsertField AndAlso If(InverseArray, tableData(binding.TableColumn, tableRow), tableData(tableRow, binding.TableColumn)) IsNot Nothing Then
                    If InverseArray Then
                        props.Add(New ODataProperty() With {.Name = binding.ColumnName, .Value = ExcelValueToODataValue(tableData(binding.TableColumn, tableRow), binding.DataType)})
                    Else
                        props.Add(New ODataProperty() With {.Name = binding.ColumnName, .Value = ExcelValueToODataValue(tableData(tableRow, binding.TableColumn), binding.DataType)})
                    End If
                End If
            Next
            Dim entry As New ODataResource() With {.Properties = props}
            If Me.EntitySet IsNot Nothing Then
                ' Setting the full type name lets the writer validate the properties against the
                ' model's entity type.
                entry.TypeName = Me.EntitySet.EntityType.FullName()
            End If
            entryWriter.WriteStart(entry)
            entryWriter.WriteEnd()
            entryWriter.Flush()
        Finally
            ' The per-operation writer is disposed only in batch mode, once its payload has been
            ' written into the batch operation stream.
            If IsBatch AndAlso writer IsNot Nothing Then
                writer.Dispose()
            End If
        End Try

        ' Reached only when writing succeeded, since an exception skips this increment.
        CommandCount += 1
    End Sub

    '''<inheritdoc />
    Public Sub UpdateQuery(tableData(,) As Object, tableRow As Integer) Implements Global.Galtario.Data.IDbQueryBuilder.UpdateQuery
        UpdateQuery(tableData, tableRow, Nothing, Nothing)
    End Sub

    '''<inheritdoc />
    Public Sub UpdateQuery(tableData(,) As Object, tableRow As Integer, loadedData(,) As Object, loadedRow As Integer) Implements Global.Galtario.Data.IDbQueryBuilder.UpdateQuery
        If tableData Is Nothing Then
            Throw New ArgumentNullException("tableData")
        End If
        If IsBatch Then
            UpdateQueryBatch(tableData, tableRow, loadedData, loadedRow)
        Else
            UpdateQuerySingle(tableData, tableRow, loadedData, loadedRow)
        End If
    End Sub

    Private Sub UpdateQueryBatch(tableData(,) As Object, tableRow As Integer, loadedData(,) As Object, loadedRow As Integer)
        ' Column 2 of the loaded row (of the table row without loaded data) holds the id that is
        ' appended to BaseUri as the entity's address. An empty id skips the row: no request is
        ' queued and CommandCount is unchanged.
        Dim id As String = If(loadedData Is Nothing, If(InverseArray, tableData(2, tableRow), tableData(tableRow, 2)), loadedData(loadedRow, 2))
        If String.IsNullOrEmpty(id) Then
            Exit Sub
        End If
        ' The id is appended to BaseUri without EntityName, so it must contain the whole relative
        ' address of the entity.
        Dim message As IODataRequestMessage = Me.BatchWriter.CreateOperationRequestMessage("PATCH", New Uri(Me.BaseUri & id), CommandCount.ToString(CultureInfo.InvariantCulture))
        message.SetHeader("Accept", "application/json")
        message.SetHeader("Content-Type", "application/json")
        message.SetHeader("OData-MaxVersion", ODataUtils.ODataVersionToString(Me.MaxVersion))

        WriteUpdateQueryMessage(tableData, tableRow, loadedData, loadedRow, message)
    End Sub

    Private Sub UpdateQuerySingle(tableData(,) As Object, tableRow As Integer, loadedData(,) As Object, loadedRow As Integer)
        ' Same id rule as the batch path: a Nothing cell converts to Nothing and skips the row.
        Dim id As String = If(loadedData Is Nothing, If(InverseArray, tableData(2, tableRow), tableData(tableRow, 2)), loadedData(loadedRow, 2))
        If String.IsNullOrEmpty(id) Then
            Exit Sub
        End If
        ' A separate PATCH message is queued, and Execute sends it on its own.
        Dim message As IODataRequestMessage = PrepareMessage("PATCH", BaseUri & id)
        WriteUpdateQueryMessage(tableData, tableRow, loadedData, loadedRow, message)
    End Sub

    Private Sub WriteUpdateQueryMessage(tableData(,) As Object, tableRow As Integer, loadedData(,) As Object, loadedRow As Integer, message As IODataRequestMessage)
        Dim writer As ODataMessageWriter = Nothing
        Dim entryWriter As ODataWriter = Nothing
        Try
            If Me.Model IsNot Nothing Then
                writer = New ODataMessageWriter(message, Me.WriterSettings, Me.Model)
            Else
                writer = New ODataMessageWriter(message, Me.WriterSettings)
            End If
            If Me.EntitySet IsNot Nothing Then
                entryWriter = writer.CreateODataResourceWriter(Me.EntitySet, Me.EntitySet.EntityType())
            Else
                entryWriter = writer.CreateODataResourceWriter()
            End If

            Dim props As New List(Of ODataProperty)
            For i As Integer = 0 To Me.FieldBindings.Count - 1
                Dim binding As FieldBinding = Me.FieldBindings(i)
                If binding.IsUpdateField Then
                    ' A field is sent when there is no loaded data, when it has no loaded column (0
                    ' means none was found) or when its value differs from the loaded one.
                    ' Object.Equals compares boxed values, so a Double 1 and an Integer 1 count as
                    ' different. If nothing differs, a PATCH with an empty body is still queued and
                    ' counted.
                    Dim value As Object = If(InverseArray, tableData(binding.TableColumn, tableRow), tableData(tableRow, binding.TableColumn))
                    ' LoadedColumn is used as the column index into loadedData at loadedRow.
                    If loadedData Is Nothing OrElse binding.LoadedColumn = 0 OrElse Not Object.Equals(value, loadedData(loadedRow, binding.LoadedColumn)) Then
                        props.Add(New ODataProperty() With {.Name = binding.ColumnName, .Value = ExcelValueToODataValue(value, binding.DataType)})
                    End If
                End If
            Next
            Dim entry As New ODataResource() With {.Properties = props}
            If Me.EntitySet IsNot Nothing Then
                entry.TypeName = Me.EntitySet.EntityType.FullName()
            End If
            entryWriter.WriteStart(entry)
            entryWriter.WriteEnd()
            entryWriter.Flush()
        Finally
            If IsBatch AndAlso writer IsNot Nothing Then
                writer.Dispose()
            End If
        End Try

        Me.CommandCount += 1
    End Sub

    ''' <summary>
    ''' Converts a cell value to the CLR type the OData writer expects for the field's Edm type
    ''' name; Nothing stays Nothing.
    ''' </summary>
    Private Function ExcelValueToODataValue(value As Object, datatype As String) As Object
        If value Is Nothing Then
            Return Nothing
        ElseIf Model Is Nothing Then
            Select Case datatype
                ' Without a model these are sent as invariant-culture strings, so a Double 1234.5
                ' becomes "1234.5" whatever the user's decimal separator is.
                Case "Edm.Decimal", "Edm.Int64"
                    Return String.Format(CultureInfo.InvariantCulture, "{0}", value)
                Case Else
                    Return value
            End Select
        Else
            Select Case datatype
                Case "Edm.Decimal"
                    ' These VB conversions throw on non-numeric text or out-of-range values, and
                    ' CInt, CLng and CShort round halves to even, so 2.5 becomes 2 and 3.5 becomes
                    ' 4.
                    Return CDec(value)
                Case "Edm.Int32"
                    Return CInt(value)
                Case "Edm.Int64"
                    Return CLng(value)
                Case "Edm.Int16"
                    Return CShort(value)
                Case "Edm.DateTimeOffset"
                    If TypeOf value Is DateTime Then
                        ' A DateTime of Local or Unspecified kind takes the machine's local
                        ' offset.
                        Return New DateTimeOffset(CDate(value))
                    Else
                        Return value
                    End If
                Case "Edm.Date"
                    If TypeOf value Is DateTime Then
                        ' The explicit conversion to Edm Date keeps only the date part of the
                        ' DateTime.
                        Return CType(CDate(value), Microsoft.OData.Edm.Date)
                    Else
                        Return value
                    End If
                Case "Edm.TimeOfDay"
                    If TypeOf value Is DateTime Then
                        ' Only the time-of-day part of the DateTime is kept; the date part is
                        ' dropped.
                        Return CType(CDate(value).TimeOfDay, Microsoft.OData.Edm.TimeOfDay)
                    Else
                        Return value
                    End If
                Case Else
                    Return value
            End Select
        End If
    End Function

    '''<inheritdoc />
    Public Sub DeleteQuery(loadedData(,) As Object, loadedRow As Integer) Implements Global.Galtario.Data.IDbQueryBuilder.DeleteQuery
        If loadedData Is Nothing Then
            Throw New ArgumentNullException("loadedData")
        End If
        If IsBatch Then
            DeleteQueryBatch(loadedData, loadedRow)
        Else
            DeleteQuerySingle(loadedData, loadedRow)
        End If
    End Sub

    Private Sub DeleteQueryBatch(loadedData(,) As Object, loadedRow As Integer)
        ' The id comes from column 2 of the loaded row, since deleted rows no longer exist in the
        ' table array; a Nothing or empty id skips the row.
        Dim id As String = loadedData(loadedRow, 2)
        If String.IsNullOrEmpty(id) Then
            Exit Sub
        End If
        ' A DELETE has no body, so no entry writer is created for it.
        Dim message As IODataRequestMessage = Me.BatchWriter.CreateOperationRequestMessage("DELETE", New Uri(Me.BaseUri & id), CommandCount.ToString(CultureInfo.InvariantCulture))
        message.SetHeader("OData-MaxVersion", ODataUtils.ODataVersionToString(Me.MaxVersion))
        ' The batch writer has to be flushed after each operation message is created.
        Me.BatchWriter.Flush()
        Me.CommandCount += 1
    End Sub

    Private Sub DeleteQuerySingle(loadedData(,) As Object, loadedRow As Integer)
        Dim id As String = loadedData(loadedRow, 2)
        If String.IsNullOrEmpty(id) Then
            Exit Sub
        End If
        ' The queued DELETE message gets no body and is sent as-is by Execute.
        PrepareMessage("DELETE", BaseUri & id)
        Me.CommandCount += 1
    End Sub
End Class
End Namespace
