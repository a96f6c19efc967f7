Namespace Galtario.Data
    ''' <summary>Query builder for table</summary>
    Public Class DbQueryBuilderTable
        Inherits DbQueryBuilderTableBase
        Implements IDbQueryBuilder

        ' Format for each row command
        Private InsertCommandFormat As String
        Private UpdateCommandFormat As String
        Private DeleteCommandFormat As String

        ' Database table fields mapped to worksheet fields
        Private Fields As New List(Of DbQueryFieldBinding)

        ''' <summary>For internal use only</summary>
        ''' <param name="server">Server object for the connection</param>
        ''' <param name="queryObject">Database object</param>
        ''' <param name="tableFields">Query builder fields</param>
        ''' <param name="fieldColumns">Column order of the data to send</param>
        ''' <param name="loadedFieldColumns">Column order of previously loaded data</param>
        ''' <param name="values">Dictionary of fields and values if inserting new table row</param>
        ''' <param name="insertIdentity">True if it is inserting new row</param>
        ''' <exception cref="ArgumentNullException">server, tableFields or fieldColumns is null</exception>
        Public Sub New(server As DbServer,
                       queryObject As String, tableFields As IEnumerable(Of IDbQueryBuilderField),
                       fieldColumns As IDictionary(Of String, Integer), loadedFieldColumns As IDictionary(Of String, Integer),
                       values As IDictionary(Of String, Object),
                       insertIdentity As Boolean)
            ' VB requires the base constructor call first, so the base receives server before the
            ' null check below.
            MyBase.New(server)
            If server Is Nothing Then Throw New ArgumentNullException("server")
            If tableFields Is Nothing Then Throw New ArgumentNullException("tableFields")
            If fieldColumns Is Nothing Then Throw New ArgumentNullException("fieldColumns")
            ' Set query object
            Me.QueryObject = server.GetCanonicObject(queryObject)
            ' Set commands
            Me.InsertCommandFormat = server.InsertRowFormat
            ' Strings are immutable, so removing TOP(1) below changes only this builder's copies,
            ' not the server's formats.
            Me.UpdateCommandFormat = server.UpdateRowFormat
            Me.DeleteCommandFormat = server.DeleteRowFormat
            ' Check if we have previously loaded data, to trow error in case we don't
            Me.HasLoadedData = (loadedFieldColumns IsNot Nothing)
            ' Initialize new fields
            InitializeFields(server, tableFields, fieldColumns, loadedFieldColumns, values, insertIdentity, Me.Fields)
            ' Check for insert identity
            If insertIdentity Then
                ' Only the first identity field counts. HasInsertIdentity stays unset unless
                ' insertIdentity is True.
                For Each field In Me.Fields
                    If field.IsIdentity Then
                        Me.HasInsertIdentity = field.IsInsertField
                        Exit For
                    End If
                Next
            End If
            ' Remove TOP(1) if we have primary keys
            For Each field In Me.Fields
                ' Any key or identity field lets the statements drop " TOP(1)". Without one, the
                ' text stays as the server gives it. The match is case-sensitive and needs the
                ' leading space.
                If field.IsPrimaryKey OrElse field.IsIdentity Then
                    Me.UpdateCommandFormat = Me.UpdateCommandFormat.Replace(" TOP(1)", "")
                    Me.DeleteCommandFormat = Me.DeleteCommandFormat.Replace(" TOP(1)", "")
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>Returns resulting query</summary>
        Public Shadows Function Query() As String Implements IDbQueryBuilder.Query
            ' Shadows lets the base method be exposed through the interface.
            Return MyBase.Query()
        End Function

        ''' <summary>Size of each group in BatchCommands</summary>
        Public Property GroupSize As Integer Implements IDbQueryBuilder.GroupSize
            Get
                ' The group size is stored in the base class.
                Return Me.BaseGroupSize
            End Get
            Set(value As Integer)
                Me.BaseGroupSize = value
            End Set
        End Property

        ''' <summary>Batch update commands</summary>
        Public ReadOnly Property BatchCommands As IList(Of DbBatchCommand) Implements IDbQueryBuilder.BatchCommands
            Get
                ' This builder always returns Nothing here. Statements are only accumulated into
                ' the text returned by Query.
                Return Nothing
            End Get
        End Property


        ''' <summary>Checks if there are updates to execute</summary>
        ''' <returns>True if there are updates to execute</returns>
        Public Shadows Function HasData() As Boolean Implements IDbQueryBuilder.HasData
            Return MyBase.HasData()
        End Function

        ''' <summary>Add an inser statement to the query for given row of data</summary>
        ''' <param name="tableData">Data to insert</param>
        ''' <param name="tableRow">Row to insert</param>
        Public Sub InsertQuery(tableData As Object(,), tableRow As Integer) Implements IDbQueryBuilder.InsertQuery
            ' Compose query
            Dim q = BuildInsertQuery(tableData, tableRow, InverseArray, Me.Server, Me.QueryObject, Me.Fields, Me.InsertCommandFormat, Me.InsertNulls)
            ' An empty result adds nothing, so the command count always matches the statements
            ' appended.
            If Not String.IsNullOrEmpty(q) Then
                Me.IncrementCommandCount()
                Me.TotalQuery.Append(q)
            End If
        End Sub

        ''' <summary>Add an update statement to the query for given row of data</summary>
        ''' <param name="tableData">Data to insert</param>
        ''' <param name="tableRow">Row to update</param>
        Public Sub UpdateQuery(tableData As Object(,), tableRow As Integer) Implements IDbQueryBuilder.UpdateQuery
            ' Without loaded data, Nothing and row 0 are passed as the original values.
            UpdateQuery(tableData, tableRow, Nothing, 0)
        End Sub

        ''' <summary>Add an update statement to the query for given row of data</summary>
        ''' <param name="tableData">Data to update</param>
        ''' <param name="tableRow">Row to update</param>
        ''' <param name="loadedData">
        ''' Original values of the data. If there are identity or primary fields in the Fields property those
        ''' values must remain unchanged in tableData
        ''' </param>
        ''' <param name="loadedRow">Data row of the original values</param>
        ''' <exception cref="ArgumentNullException">Throws error if tableData is null</exception>
        Public Sub UpdateQuery(tableData As Object(,), tableRow As Integer, loadedData As Object(,), loadedRow As Integer) Implements IDbQueryBuilder.UpdateQuery
            If tableData Is Nothing Then Throw New ArgumentNullException("tableData")
            ' Compose query
            Dim q = BuildUpdateQuery(tableData, tableRow, loadedData, loadedRow, InverseArray, Me.Server, Me.QueryObject, Me.Fields, Me.InsertCommandFormat, Me.UpdateCommandFormat, Me.InsertNulls)
            If Not String.IsNullOrEmpty(q) Then
                Me.IncrementCommandCount()
                Me.TotalQuery.Append(q)
            End If
        End Sub

        ''' <summary>Add a delete statement to the query for given row of data</summary>
        ''' <param name="loadedData">Original values of the data, containing fields for each primary key declared in Fields</param>
        ''' <param name="loadedRow">Data row of the original values</param>
        ''' <exception cref="ArgumentNullException">Throws error if loadedData is null</exception>
        Public Sub DeleteQuery(loadedData As Object(,), loadedRow As Integer) Implements IDbQueryBuilder.DeleteQuery
            If loadedData Is Nothing Then Throw New ArgumentNullException("loadedData")
            ' Compose query
            Dim q = BuildDeleteQuery(loadedData, loadedRow, Not HasLoadedData, InverseArray, Me.Server, Me.QueryObject, Me.Fields, Me.DeleteCommandFormat)
            If Not String.IsNullOrEmpty(q) Then
                Me.IncrementCommandCount()
                Me.TotalQuery.Append(q)
            End If
        End Sub

        ' Set to true if data is inverted in array
        Public Property InverseArray As Boolean Implements IDbQueryBuilder.InverseArray

        ' Set to true if insert nulls
        Public Property InsertNulls As Boolean

        ' True if we have loaded data to replace
        Private HasLoadedData As Boolean
    End Class
End Namespace
