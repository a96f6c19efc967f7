Imports System.Globalization
Imports System.Text

Namespace Galtario.Data
    ''' <summary>
    ''' Constructs queries to recover data (SELECT)
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class DbQueryBuilderSelect
        ''' <summary>
        ''' The class has only Shared members, and the private constructor keeps it from being
        ''' instantiated.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Build a SQL SELECT query based on a list of fields and filter values
        ''' </summary>
        ''' <param name="server">The connection to the database with required information</param>
        ''' <param name="queryObject">Name of the object to get data from</param>
        ''' <param name="fields">Fields to appear in the query</param>
        ''' <param name="values">Values to filter the result</param>
        ''' <returns>Built query</returns>
        ''' <remarks></remarks>
        Public Shared Function SelectQuery(ByVal server As DbServer, ByVal queryObject As String, ByVal fields As IEnumerable(Of IDbQueryBuilderField), ByVal values As IDictionary(Of String, Object)) As String
            ' Every argument is required. An empty values dictionary is allowed and yields no
            ' WHERE part.
            If server Is Nothing Then Throw New ArgumentNullException("server")
            If queryObject Is Nothing Then Throw New ArgumentNullException("queryObject")
            If fields Is Nothing Then Throw New ArgumentNullException("fields")
            If values Is Nothing Then Throw New ArgumentNullException("values")

            Dim sbFields As New StringBuilder, sbWhere As New StringBuilder, sbOrder As New StringBuilder
            Dim allFields As Boolean = True, value As Object = Nothing
            Dim formattedField As String, isConverted As Boolean

            'Build the strings for each section
            For Each _field As IDbQueryBuilderField In fields
                'Field
                formattedField = _field.DataTypeProperties.FormatSelectField(_field.Name, isConverted)
                ' A skipped field stays out of the column list but can still be filtered on below.
                ' It also stops the list from collapsing to "*".
                If _field.SkipSelect Then
                    allFields = False
                ElseIf String.IsNullOrEmpty(formattedField) Then
                    allFields = False 'It has a type not suitable for select
                ElseIf isConverted Then
                    ' Converted fields are listed in their formatted form, so "*" must not replace
                    ' the list, or the raw column would come back instead of the converted one.
                    allFields = False
                    If sbFields.Length > 0 Then sbFields.Append(", ")
                    sbFields.Append(formattedField)
                Else
                    If sbFields.Length > 0 Then sbFields.Append(", ")
                    sbFields.Append(formattedField)
                End If

                'Order
                If String.Equals(_field.DataType, "HIERARCHYID", StringComparison.OrdinalIgnoreCase) Then
                    If sbOrder.Length > 0 Then sbOrder.Append(", ")
                    sbOrder.AppendFormat(server.ColumnNameFormat, _field.Name)
                End If

                'Where
                If values.TryGetValue(_field.Name, value) AndAlso value IsNot Nothing AndAlso Not String.IsNullOrEmpty(value.ToString()) Then
                    If sbWhere.Length > 0 Then sbWhere.Append(" AND ")
                    sbWhere.AppendFormat(server.ColumnNameFormat, _field.Name)

                    ' The texts "NULL" and "NOT NULL", in any case, become null tests instead of
                    ' value comparisons.
                    If value Is Nothing OrElse String.Equals(value.ToString(), "NULL", StringComparison.OrdinalIgnoreCase) Then
                        sbWhere.Append(" IS NULL")
                    ElseIf String.Equals(value.ToString(), "NOT NULL", StringComparison.OrdinalIgnoreCase) Then
                        sbWhere.Append(" IS NOT NULL")
                    Else
                        Dim comparison As String = " = "
                        ' A leading operator is read only from text longer than one character on
                        ' an integer-typed field. All other values compare with " = ".
                        If TypeOf value Is String AndAlso CStr(value).Length > 1 AndAlso _field.DataTypeProperties.ExcelType = DbExcelType.IntegerType Then
                            'This value could be a comparison
                            Dim valueStr As String = CStr(value)
                            ' Two-character operators are tested first; otherwise ">=5" would
                            ' match ">" and leave "=5" as the value.
                            If valueStr(0) = ">"c AndAlso valueStr(1) = "="c Then
                                comparison = " >= "
                                ' Example: ">= 10" gives " >= " and the value "10".
                                value = (valueStr & " ").Substring(2).Trim()
                            ElseIf valueStr(0) = "<"c AndAlso valueStr(1) = "="c Then
                                comparison = " <= "
                                value = (valueStr & " ").Substring(2).Trim()
                            ElseIf CStr(valueStr(0)) = ">" Then
                                ' Example: ">7" gives " > " and the value "7".
                                comparison = " > "
                                value = valueStr.Substring(1).Trim()
                            ElseIf CStr(valueStr(0)) = "<" Then
                                comparison = " < "
                                value = valueStr.Substring(1).Trim()
                            End If
                        End If

                        sbWhere.Append(comparison)
                        ' The remaining text still goes through ExcelValueToSqlValue, so an
                        ' operator alone, such as ">=", leaves an empty string to convert.
                        sbWhere.Append(server.DataTypes.ExcelValueToSqlValue(value, _field.DataTypeProperties, _field.IsNullable))
                    End If
                End If
            Next

            'Add report fields
            If allFields OrElse sbFields.Length = 0 Then
                sbFields.Clear()
                sbFields.Append("*")
            End If

            'Write the Where part
            If sbWhere.Length > 0 Then
                ' A value rendered as NULL would otherwise give "= NULL", which matches no row in
                ' SQL.
                sbWhere.Replace("= NULL", "IS NULL")
                sbWhere.Insert(0, " WHERE ")
            End If

            'Write the Order part
            If sbOrder.Length > 0 Then
                sbOrder.Insert(0, " ORDER BY ")
            End If

            'Write the query
            Return String.Format(CultureInfo.InvariantCulture, "SELECT {1} FROM {0}{2}{3}", server.GetCanonicObject(queryObject), sbFields.ToString(), sbWhere.ToString(), sbOrder.ToString())
        End Function

        ''' <summary>
        ''' Construct the query to get the different options that could be in a report filter, depending on the other values
        ''' </summary>
        ''' <param name="server">The connection to the database with required information</param>
        ''' <param name="queryObject">Object to get the data from</param>
        ''' <param name="fields">Query fields</param>
        ''' <param name="values">Filter values</param>
        ''' <param name="valueQueryField">Field to be filtered</param>
        ''' <returns>Query to select the filter values</returns>
        ''' <remarks>This should only return just a field</remarks>
        Public Shared Function SelectValuesQuery(ByVal server As DbServer, ByVal queryObject As String, ByVal fields As IEnumerable(Of IDbQueryBuilderField), ByVal values As IDictionary(Of String, Object), ByVal valueQueryField As IDbQueryBuilderField) As String
            ' Every argument is required. valueQueryField is matched against the list by name,
            ' case-insensitively.
            If server Is Nothing Then Throw New ArgumentNullException("server")
            If queryObject Is Nothing Then Throw New ArgumentNullException("queryObject")
            If fields Is Nothing Then Throw New ArgumentNullException("fields")
            If values Is Nothing Then Throw New ArgumentNullException("values")
            If valueQueryField Is Nothing Then Throw New ArgumentNullException("valueQueryField")

            Dim sbFields As New StringBuilder, sbWhere As New StringBuilder, sbOrder As New StringBuilder
            ' fieldCount goes down by one for each field that is filtered or is a context
            ' parameter. Added to the field total later, it gives how many fields are left to
            ' choose from.
            Dim fieldCount As Integer = 0, idPos As Integer = -1, namePos As Integer = -1, firstFieldPos As Integer = -1, secondFieldPos As Integer = -1
            Dim value As Object = Nothing, _fields As New List(Of IDbQueryBuilderField), _field As IDbQueryBuilderField, _fieldPos As Integer = -1

            'Build the strings for each section
            For Each _field In fields
                _fields.Add(_field)

                With _field
                    ' Positions count every field, including filtered ones, so they index _fields
                    ' directly.
                    _fieldPos += 1

                    ' A field with a given value becomes a filter and is never shown. A Nothing
                    ' value is tested with IS NULL.
                    If values.TryGetValue(.Name, value) Then
                        'The field has already a value, do not change it
                        fieldCount -= 1

                        If sbWhere.Length > 0 Then sbWhere.Append(" AND ")
                        sbWhere.AppendFormat(server.ColumnNameFormat, .Name)
                        If value Is Nothing Then
                            sbWhere.Append(" IS NULL")
                        Else
                            sbWhere.Append(" = ")
                            sbWhere.Append(server.DataTypes.ExcelValueToSqlValue(value, .DataTypeProperties, _field.IsNullable))
                        End If
                    ElseIf .IsContextParameter Then
                        fieldCount -= 1
                        'No default or null value, not interested
                    ElseIf Not String.IsNullOrEmpty(.DataTypeProperties.FormatSelectField(.Name)) Then
                        'This field is ok for select query
                        'Assign the selected field
                        If String.Equals(.Name, valueQueryField.Name, StringComparison.OrdinalIgnoreCase) Then
                            idPos = _fieldPos
                        ElseIf idPos = -1 AndAlso String.Equals(.Name, "id", StringComparison.OrdinalIgnoreCase) Then
                            idPos = _fieldPos
                        ElseIf String.Equals(.Name, "name", StringComparison.OrdinalIgnoreCase) Then
                            namePos = _fieldPos
                        ElseIf idPos = -1 AndAlso String.Equals(.DataType, valueQueryField.DataType, StringComparison.OrdinalIgnoreCase) Then
                            idPos = _fieldPos
                        ElseIf namePos = -1 AndAlso .DataType.IndexOf("char", StringComparison.OrdinalIgnoreCase) >= 0 Then
                            namePos = _fieldPos
                        End If

                        ' The first two selectable fields are kept as fallbacks, whatever role
                        ' they got above.
                        If firstFieldPos = -1 Then
                            firstFieldPos = _fieldPos
                        ElseIf secondFieldPos = -1 Then
                            secondFieldPos = _fieldPos
                        End If
                    End If
                End With
            Next

            'Nothing to show
            If _fields.Count = 0 Then
                ' This is reached only when fields is empty.
                Return String.Format(CultureInfo.InvariantCulture, "SELECT DISTINCT * FROM {0}", server.GetCanonicObject(queryObject))
            End If

            'Check if nothing has been selected
            fieldCount = _fields.Count + fieldCount

            'The field order, in descending order of preference, is:
            ' 1) zero value-fields, the first field
            ' 2) one value-field, the first selectable field
            ' 3) n value-fields, the first in the order: id, name, firstField, secondField

            Select Case fieldCount
                ' Every field is filtered or is a context parameter, so the first field overall is
                ' shown, even though it is also in the WHERE part.
                Case 0
                    idPos = 0
                    namePos = -1
                ' With one field left, only the first selectable field is shown, with no second
                ' column.
                Case 1
                    idPos = firstFieldPos
                    namePos = -1
                Case Else
                    ' With a single selectable field the fallback below can stay -1, and the query
                    ' then has one column.
                    If Not (idPos >= 0 And namePos >= 0) Then
                        'id or name not defined
                        If idPos >= 0 Then
                            'id defined, name does not, because is -1
                            namePos = If(idPos = firstFieldPos, secondFieldPos, firstFieldPos)
                        ElseIf namePos >= 0 Then
                            'name defined, id does not, because is -1
                            idPos = If(namePos = firstFieldPos, secondFieldPos, firstFieldPos)
                        Else
                            'none defined
                            idPos = firstFieldPos
                            namePos = secondFieldPos
                        End If
                    End If
            End Select

            'Build the select statement (id first then name)
            sbFields.Clear()

            'Id or first field
            If idPos < 0 Then
                ' No field left to show has a type suitable for select: whole rows, as in SelectQuery.
                sbFields.Append("*")
            Else
                _field = _fields(idPos)
                ' The id column always comes first in the list.
                With _field
                    sbFields.Append(.DataTypeProperties.FormatSelectField(.Name))
                End With

                'Name or second field
                If namePos >= 0 Then
                    _field = _fields(namePos)
                    sbFields.Append(", ")
                    With _field
                        sbFields.Append(.DataTypeProperties.FormatSelectField(.Name))
                    End With
                    ' Results sort on the second column when there is one.
                    sbOrder.AppendFormat(server.ColumnNameFormat, _field.Name)
                Else
                    ' _field still holds the id field here, so a one-column list sorts on that column.
                    sbOrder.AppendFormat(server.ColumnNameFormat, _field.Name)
                End If
            End If

            'Write the Where part
            If sbWhere.Length > 0 Then
                ' This is the same NULL rewrite as in SelectQuery.
                sbWhere.Replace("= NULL", "IS NULL")
                sbWhere.Insert(0, " WHERE ")
            End If

            'Write the Order part
            If sbOrder.Length > 0 Then
                sbOrder.Insert(0, " ORDER BY ")
            End If

            ' DISTINCT keeps each id/name pair only once for the filter list.
            Return String.Format(CultureInfo.InvariantCulture, "SELECT DISTINCT {1} FROM {0}{2}{3}", server.GetCanonicObject(queryObject), sbFields.ToString(), sbWhere.ToString(), sbOrder.ToString())
        End Function

        ''' <summary>
        ''' Generates the query to get the field options for champs lists
        ''' </summary>
        ''' <param name="server">The connection to the database with required information</param>
        ''' <param name="queryObject">Object to get the data from</param>
        ''' <param name="fieldName">Field names to appear in the query</param>
        ''' <param name="limit">Maximum number of values recovered</param>
        ''' <returns>Query to get the field values</returns>
        ''' <remarks></remarks>
        Public Shared Function SelectFieldValues(ByVal server As DbServer, ByVal queryObject As String, ByVal fieldName As String, ByVal limit As Integer) As String
            ' Only server is checked; queryObject and fieldName are passed on as given.
            If server Is Nothing Then Throw New ArgumentNullException("server")

            'Format the field name
            fieldName = String.Format(CultureInfo.InvariantCulture, server.ColumnNameFormat, fieldName)

            ' The limit is passed through unchanged.
            Return DbConfigQuery.GetFieldValues(server, server.GetCanonicObject(queryObject), fieldName, limit)
        End Function

        ''' <summary>
        ''' Builds a SELECT query to get the value of a result field
        ''' </summary>
        ''' <param name="server">The connection to the database with required information</param>
        ''' <param name="queryObject">Name of the object to get data from</param>
        ''' <param name="fields">Fields to define the row to be filtered</param>
        ''' <param name="selectField">Field to be selected</param>
        ''' <returns>Built query</returns>
        ''' <remarks>The values of fields must come from parameters</remarks>
        Public Shared Function SelectFieldQuery(ByVal server As DbServer, ByVal queryObject As String, ByVal fields As IEnumerable(Of IDbQueryBuilderField), ByVal selectField As IDbQueryBuilderField) As String
            If server Is Nothing Then Throw New ArgumentNullException("server")
            If queryObject Is Nothing Then Throw New ArgumentNullException("queryObject")
            If fields Is Nothing Then Throw New ArgumentNullException("fields")
            If selectField Is Nothing Then Throw New ArgumentNullException("selectField")

            ' Key fields are chosen by falling back: primary key first, then identity, then every
            ' non-computed field.
            Dim _fields As New List(Of IDbQueryBuilderField)

            'Get the primary key
            For Each _field As IDbQueryBuilderField In fields
                If _field.IsPrimaryKey Then
                    _fields.Add(_field)
                End If
            Next

            ' Identity fields are looked at only when no primary key field exists.
            If _fields.Count = 0 Then
                'Get the fields with identity or sequence
                For Each _field As IDbQueryBuilderField In fields
                    If _field.IsIdentity Then
                        _fields.Add(_field)
                    End If
                Next

                ' Without identity fields either, all non-computed fields together identify the
                ' row.
                If _fields.Count = 0 Then
                    'Get the non computed fields
                    For Each _field As IDbQueryBuilderField In fields
                        If Not _field.IsComputed Then
                            _fields.Add(_field)
                        End If
                    Next
                End If
            End If

            'Build the where conditions for the key fields
            Dim sbWhere As New StringBuilder()

            For Each _field As IDbQueryBuilderField In _fields
                If sbWhere.Length > 0 Then sbWhere.Append(" AND ")
                sbWhere.AppendFormat(server.ColumnNameFormat, _field.Name)
                sbWhere.Append(" = ")
                ' Spaces are removed from the parameter name, so a column such as "Order Id" is
                ' bound as "OrderId".
                sbWhere.AppendFormat(server.CodeParameterFormat, _field.Name.Replace(" ", ""))
            Next

            ' queryObject is inserted as passed, without GetCanonicObject, so it must already be
            ' in the form the server expects.
            Return String.Format(CultureInfo.InvariantCulture, "SELECT {0} FROM {1} WHERE {2}", String.Format(CultureInfo.InvariantCulture, server.ColumnNameFormat, selectField.Name), queryObject, sbWhere.ToString())
        End Function
    End Class
End Namespace
