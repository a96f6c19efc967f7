Imports System.Text.RegularExpressions
Imports System.Data.Common
Imports System.Globalization
Imports System.Text
Namespace Galtario.Data

''' <summary>
''' Database command, batched for efficiency
''' </summary>
Public Class DbBatchCommand

#Region " Private Variables "

    Private _Server As DbServer
    Private _CommandTextFormat As String
    Private _SqlCommandFormat As String
    Private _Parameters As New List(Of BatchCommandParameter)()
    ''' <summary>
    ''' Indexed [parameter, row]. Rows are the last dimension because ReDim Preserve can only
    ''' resize the last one.
    ''' </summary>
    Private _Data(,) As Object
    Private _Capacity As Integer = 0
    Private _RowCount As Integer = 0

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Parent DbServer object
    ''' </summary>
    Public ReadOnly Property Server() As DbServer
        Get
            Return _Server
        End Get
    End Property

    ''' <summary>
    ''' SQL command text used to create prepared statement, w/ {n} replaced with @Pn
    ''' </summary>
    Public ReadOnly Property CommandTextFormat() As String
        Get
            Return _CommandTextFormat
        End Get
    End Property

    ''' <summary>
    ''' SQL command where ? to represent variables are replaced with {n} that represents index of parameters
    ''' </summary>
    ''' <remarks>
    ''' SqlCommandFormat needs to be in the following format
    ''' INSERT INTO tblA VALUES ( {0}, {1} )
    ''' OR UPDATE tblA SET ColumnA = {1} WHERE ColumnB = {0}
    ''' </remarks>
    Public Property SqlCommandFormat() As String
        Get
            Return _SqlCommandFormat
        End Get
        Set(ByVal value As String)
            _SqlCommandFormat = value
            ' Both formats are kept in step. For example, "INSERT INTO t VALUES ({0},{1})"
            ' also sets "INSERT INTO t VALUES (@P0,@P1)".
            _CommandTextFormat = GetCommandTextFromSqlCommand(value)
        End Set
    End Property

    Friend ReadOnly Property Parameters() As IList(Of BatchCommandParameter)
        Get
            Return _Parameters
        End Get
    End Property

    Public ReadOnly Property RowCount() As Integer
        Get
            Return _RowCount
        End Get
    End Property

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Instantiates an DBatchCommand with an underly capacity
    ''' </summary>
    ''' <param name="server">
    ''' The parent DbServer object
    ''' </param>
    ''' <param name="capacity">
    ''' The initial capacity to breate the locall command batcb engine
    ''' </param>
    Public Sub New(ByVal server As DbServer, ByVal capacity As Integer)
        _Server = server
        ' Capacity must be at least 1, since the first AddData writes row slot 0 of an array
        ' sized from it.
        _Capacity = capacity
    End Sub

#End Region

#Region " Public Functions "

    ''' <summary>
    ''' Adds a DbBatchCommand parameter, representing a payload column of data (like an Excel row/column)
    ''' </summary>
    ''' <param name="parameterName">
    ''' The name of the new DbBatchCommandParameter
    ''' </param>
    ''' <param name="dataTypeProperties">
    ''' The data type
    ''' </param>
    ''' <param name="tableColumn">
    ''' The useful column number mapping back to a row in an Excel worksheet
    ''' </param>
    Public Sub AddParameter(ByVal parameterName As String, ByVal dataTypeProperties As DbDataTypeProperties, ByVal tableColumn As Integer)

        Dim parameter As New BatchCommandParameter()
        parameter.ParameterName = parameterName
        parameter.DataTypeProperties = dataTypeProperties
        parameter.TableColumn = tableColumn
        _Parameters.Add(parameter)

    End Sub

    ''' <summary>
    ''' Adds data to be batched to the Database Server
    ''' </summary>
    ''' <param name="tableData">
    ''' The data to be inserted/updated/deleted from the SQL Server
    ''' </param>
    ''' <param name="tableRow">
    ''' The useful row number mapping back to a row in an Excel worksheet
    ''' </param>
    Public Sub AddData(ByVal tableData As Object(,), ByVal tableRow As Integer)
        If tableData Is Nothing Then Exit Sub
        ' The array width is fixed here from the parameter count, so all parameters must be
        ' added before the first row.
        If _RowCount = 0 Then
            'Initialize our data array
            ReDim _Data(_Parameters.Count - 1, _Capacity - 1)
        ElseIf _RowCount + 1 >= _Capacity Then
            'Increment our data array by 100
            _Capacity = _Capacity + 100
            ' Growth happens when one slot is left. With capacity 10, the tenth row (index 9)
            ' raises capacity to 110 before it is written.
            ReDim Preserve _Data(_Parameters.Count - 1, _Capacity - 1)
        End If
        'Add our payload data
        For column As Integer = 0 To _Parameters.Count - 1
            ' tableRow and TableColumn index the caller's array directly, so they must lie
            ' within its bounds, such as 1-based for an Excel range.
            _Data(column, _RowCount) = tableData(tableRow, _Parameters(column).TableColumn)
        Next
        ' A Nothing tableData returns before this point, so RowCount counts only stored rows.
        _RowCount += 1
    End Sub

    ''' <summary>
    ''' Prepares the database engine to execute a command
    ''' </summary>
    ''' <param name="command">
    ''' The command to prepare
    ''' </param>
    ''' <remarks>
    ''' Creating a parameter seems to slow down PrepareCommand more than 1.0 seconds per 1,000 inserts
    ''' </remarks>
    Public Sub PrepareCommand(ByVal command As DbCommand)

        If command Is Nothing Then Exit Sub

        ' Clearing first keeps a reused command from carrying parameters from earlier use.
        command.Parameters.Clear()
        command.CommandText = CommandTextFormat

        'Create the appropriate input parameters
        For count As Integer = 0 To Parameters.Count - 1
            Dim parameter As DbParameter = command.CreateParameter()
            ' The names @P0, @P1 and so on match CommandTextFormat, and index count matches
            ' the first index of _Data.
            parameter.ParameterName = String.Format(CultureInfo.InvariantCulture, "@P{0}", count)
            parameter.DbType = Parameters(count).DataTypeProperties.DbType
            parameter.Direction = ParameterDirection.Input
            command.Parameters.Add(parameter)
        Next

    End Sub

    ''' <summary>
    ''' Sets the values of a command parameters for a specific row
    ''' </summary>
    ''' <param name="command">
    ''' The command to set
    ''' </param>
    ''' <param name="row">
    ''' The row number of the parameters to set the command with
    ''' </param>
    Public Sub SetValues(ByVal command As DbCommand, ByVal row As Integer)
        If command Is Nothing Then Exit Sub
        ' A row outside 0 to RowCount-1 leaves the command's previous values in place.
        If row < 0 OrElse row > _RowCount - 1 Then Exit Sub
        'Set the values of the command
        For count As Integer = 0 To _Parameters.Count - 1
            'NOTE: In order for this to work with MySQL, it has to use command.Parameters
            'As opposed to cmd.Parameters (assuming cmd is assigned to command.GetCommand)
            'Note: In order for DbProviderFactory to work with OleDB, it must use _Parameters (and not ParameterName)
            'Nevertheless, either approach works fine for NpgSQL.
            command.Parameters(count).Value = _Data(count, row)
        Next
    End Sub

    ''' <summary>
    ''' Returns a SQL command for debugging. No SQL injection possible as strings are escaped
    ''' </summary>
    ''' <param name="row">
    ''' The row index of the DbBatchCommand batcbing engine
    ''' </param>
    ''' <returns>
    ''' A SQL command string
    ''' </returns>
    Public Function GetSqlCommand(ByVal row As Integer) As String

        ' Database processing to escape single quote to prevent SQL Injection

        If row < 0 OrElse row > _RowCount - 1 Then Return Nothing

        Dim val As Object
        Dim valString As String

        'Get a list of all the values
        Dim values As New List(Of String)()
        For count As Integer = 0 To _Parameters.Count - 1
            val = _Data(count, row)
            'Then, convert each value to a SQL string
            valString = _Server.DataTypes.ExcelValueToSqlValue(val, _Parameters(count).DataTypeProperties, True)
            'And finally, add that to our list
            values.Add(valString)
        Next

        'Create a SQL command by merging the list of values w/ the SqlCommand
        Return String.Format(CultureInfo.InvariantCulture, _SqlCommandFormat, values.ToArray())

    End Function

#End Region

#Region " Private Functions "

    Friend Shared Function GetCommandTextFromSqlCommand(ByVal sqlCommand As String) As String

        If String.IsNullOrEmpty(sqlCommand) Then Return sqlCommand

        ' Every {n} becomes @Pn, including any inside string literals. For example, "{12}"
        ' becomes "@P12".
        Return Regex.Replace(sqlCommand, "{(\d+)}", "@P$1", RegexOptions.Singleline)

    End Function

    Friend Shared Function GetSqlCommandFromCommandText(ByVal command As String) As String

        'Turns a conventional SELECT * FROM tblA WHERE ColumnA = ? AND ColumnB = ?
        'into a batchable SELECT * FROM tblA WHERE ColumnA = {0} AND ColumnB = {1}

        If String.IsNullOrEmpty(command) Then Return command

        ' Each '?' gets the next index in order, including a '?' inside a literal. "a = ? AND
        ' b = ?" gives "a = {0} AND b = {1}".
        Dim commandSplit As String() = command.Split(New Char() {"?"c})
        Dim result As New StringBuilder()
        result.Append(commandSplit(0))
        For count As Integer = 1 To commandSplit.Length - 1
            ' The doubled braces emit literal braces, so count 1 appends "{0}".
            result.AppendFormat("{{{0}}}", count - 1)
            result.Append(commandSplit(count))
        Next

        Return result.ToString()

    End Function

#End Region

#Region " Private Class "

    ''' <summary>
    ''' One instance is kept per placeholder, in the same order as the {n} indexes.
    ''' </summary>
    Friend Class BatchCommandParameter

        Public Property ParameterName() As String
        Public Property DataTypeProperties() As DbDataTypeProperties
        Public Property TableColumn() As Integer

    End Class

#End Region

End Class
End Namespace
