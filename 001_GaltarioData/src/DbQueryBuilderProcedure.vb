' Turns a stored-procedure description into executable SQL text. The constructor resolves the
' canonical procedure name and builds one binding per parameter. Each binding holds the name
' prefix from the server's ParameterNameFormat and, for PostgreSQL, a cast template. Whether named
' parameters are used depends on the shape of the execute template. Query walks the bindings in
' order, converts each supplied value with the server's data type rules, joins the results with
' commas, and puts the object name and the argument list into the template as {0} and {1}.
Imports System.Globalization
Imports System.Text
Imports System.Runtime.CompilerServices

Namespace Galtario.Data
Public Class DbQueryBuilderProcedure
    Implements IDbQueryBuilderProcedure

    ''' <summary>
    ''' Per-parameter state fixed at construction. SqlName is the text the name format produces for
    ''' the parameter and is written directly before its value. ValueFormat, when set, wraps the
    ''' converted value.
    ''' </summary>
    <DebuggerDisplay("{Name}")> _
    Private Structure ParameterBinding
        Friend Name As String
        Friend SqlName As String
        Friend DataType As String
        Friend DataTypeProperties As DbDataTypeProperties
        Friend IsOutputParameter As Boolean
        Friend ValueFormat As String
    End Structure

    Private Server As DbServer
    Private ObjectName As String
    Private Parameters As New List(Of ParameterBinding)
    ''' <summary>
    ''' Template with {0} for the canonical object name and {1} for the comma-separated argument
    ''' text.
    ''' </summary>
    Private ExecuteFormat As String
    ''' <summary>
    ''' True when the template contains ODBC "{CALL" escape syntax; the arguments are then
    ''' positional and output parameters are left out.
    ''' </summary>
    Private IsOdbcFormat As Boolean


    Public Sub New(server As DbServer, executeFormat As String, _
                   procedureName As String, procedureType As String, _
                   parameters As IEnumerable(Of IDbQueryBuilderField))
        If server Is Nothing Then
            Throw New ArgumentNullException("server")
        End If
        If executeFormat Is Nothing Then
            Throw New ArgumentNullException("executeFormat")
        End If
        If procedureName Is Nothing Then
            Throw New ArgumentNullException("procedureName")
        End If
        If procedureType Is Nothing Then
            Throw New ArgumentNullException("procedureType")
        End If
        If parameters Is Nothing Then
            Throw New ArgumentNullException("parameters")
        End If

        Me.Server = server
        Me.ObjectName = server.GetCanonicObject(procedureName)
        Me.ExecuteFormat = executeFormat
        Dim parameterNameFormat = server.ParameterNameFormat
        ' Named parameters are turned off for ODBC call templates and for SQL Server templates
        ' that start with SELECT; with an empty format every SqlName becomes an empty string.
        Me.IsOdbcFormat = (executeFormat.IndexOf("{CALL", StringComparison.OrdinalIgnoreCase) >= 0)
        If Me.IsOdbcFormat Then
            parameterNameFormat = ""
        End If
        If server.ServerType = DbServerType.SqlServer AndAlso _
           executeFormat.StartsWith("SELECT", StringComparison.OrdinalIgnoreCase) Then
            parameterNameFormat = ""
        End If

        For Each parameter In parameters
            Dim binding As New ParameterBinding
            binding.Name = parameter.Name
            binding.SqlName = String.Format(CultureInfo.InvariantCulture, _
                                            parameterNameFormat, parameter.Name)
            binding.DataType = parameter.DataType
            binding.DataTypeProperties = parameter.DataTypeProperties
            binding.IsOutputParameter = parameter.IsOutputParameter
            ' PostgreSQL arguments get an explicit cast to the declared type; DataType "integer"
            ' gives ValueFormat "{0}::integer", so a converted value 5 is written as "5::integer".
            If server.ServerType = DbServerType.PostgreSQL Then
                binding.ValueFormat = "{0}::" & parameter.DataType
            End If
            Me.Parameters.Add(binding)
        Next

        Select Case server.ServerType
        End Select
    End Sub


    ''' <summary>
    ''' Values are looked up by parameter name using the dictionary's own comparer; a missing key or
    ''' a Nothing value is written as NULL.
    ''' </summary>
    Public Function Query(values As IDictionary(Of String, Object)) As String Implements IDbQueryBuilderProcedure.Query
        If values Is Nothing Then
            Throw New ArgumentNullException("values")
        End If

        Dim parameterText As New StringBuilder
        Dim value As Object = Nothing
        For i = 0 To Me.Parameters.Count - 1
            Dim binding = Me.Parameters(i)
            If binding.IsOutputParameter AndAlso Me.IsOdbcFormat Then
                'do not include output parameters by name with the ODBC calling syntax
                Continue For
            End If
            ' Outside ODBC syntax, only RefCursor output parameters are written, as ":" followed
            ' by the parameter name; every other output parameter is skipped with no separator
            ' added.
            If binding.IsOutputParameter Then
                Select Case binding.DataTypeProperties.ExcelType
                    Case DbExcelType.RefCursor
                        value = ":" & binding.Name
                    Case Else
                        Continue For
                End Select
            Else
                If Not values.TryGetValue(binding.Name, value) OrElse _
                    value Is Nothing Then
                    value = "NULL"
                Else
                    If String.Equals(binding.Name, "cellvalue", _
                                     StringComparison.OrdinalIgnoreCase) OrElse _
                       String.Equals(binding.Name, "cell_value", _
                                     StringComparison.OrdinalIgnoreCase) Then
                        'If it's a store procedure that saves a new value,
                        'convert a date value to string as it came from the
                        'spreadsheet
                        If TypeOf value Is Date Then
                            ' A Date for a cell-value parameter is converted with the server's
                            ' DateTime type properties instead of the parameter's declared type;
                            ' the jump skips the general conversion below so the value is not
                            ' converted a second time.
                            value = Me.Server.DataTypes.ExcelValueToSqlValue( _
                                            value, _
                                            Me.Server.DataTypes.GetDataTypeProperties(DbExcelType.DateTimeType), _
                                            True)
                            GoTo DbFormat
                        End If
                    End If
                    value = Me.Server.DataTypes.ExcelValueToSqlValue( _
                                    value, binding.DataTypeProperties, True)
                End If
            End If

DbFormat:
            ' The separator comes before every argument after the first, so skipped parameters
            ' leave no empty slots.
            If parameterText.Length > 0 Then
                parameterText.Append(", ")
            End If
            parameterText.Append(binding.SqlName)
            If binding.ValueFormat Is Nothing Then
                ' With no cast template, the text from above is appended as it is: a converted SQL
                ' literal, "NULL" or a ":name" cursor reference.
                parameterText.Append(value)
            Else
                parameterText.AppendFormat(CultureInfo.InvariantCulture, _
                                           binding.ValueFormat, value)
            End If
            binding = Nothing
        Next

        ' With a template "EXEC {0} {1}", the object name dbo.p and the argument text "1, NULL",
        ' the result is "EXEC dbo.p 1, NULL".
        Return String.Format(CultureInfo.InvariantCulture, ExecuteFormat, _
                             ObjectName, parameterText.ToString())
    End Function
End Class
End Namespace
