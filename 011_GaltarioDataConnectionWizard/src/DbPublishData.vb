' Holds the column list of a table being published from Excel data and builds the SQL script that
' creates that table and fills it. Assigning Server re-cases field names, re-checks each column's
' data type against the new server and also sets the shared server on DbPublishColumnInfo.
' GetStrongName uses ColumnNameExists to turn typed names into unique field names. GenerateSQL
' checks for a primary key, works out the identity seed, asks Server for the create statement and
' appends GenerateDataInsert, which reads the array given to SetPublishData. Server must be set
' before either method runs, since both call it.
Imports Galtario.Globalization

''' <summary>
''' Class starting data for published table and common methods for all SQL Server engines.
''' </summary>
Public Class DbPublishData

    ''' <summary>
    ''' Returns the list of the published table columns.
    ''' </summary>
    Friend ReadOnly Property ColumnInfoList As New System.ComponentModel.BindingList(Of DbPublishColumnInfo)

    Private _Server As DbServer
    ''' <summary>
    ''' Returns or sets the current server. Publish data depends on it.
    ''' </summary>
    Friend Property Server() As DbServer
        Get
            Return _Server
        End Get
        Set(value As DbServer)
            ' Skipped when the new server equals the current one, so assigning the same server
            ' again keeps whatever data types the columns hold.
            If Not DbServer.Equals(_Server, value) Then
                _Server = value
                'reset _server to all columns
                DbPublishColumnInfo.Server = value
                Dim columns = ColumnInfoList
                Dim i, j As Integer
                Dim b As Boolean
                Dim targetDataTypes As Object()
                Dim baseDataType As String
                If columns.Count > 0 Then
                    ' The first column is always reset to the first ID column data type, whatever
                    ' it held before; the loop below therefore starts at index 1.
                    columns(0).DbDataType = _
                        CStr(DbPublishColumnInfo.GetIdColumnDataTypes()(0))
                End If
                For i = 1 To columns.Count - 1
                    'reset fields caption and data type
                    If Not String.IsNullOrEmpty(columns(i).FieldName) Then
                        ' Field names follow the server's casing; a server with neither flag set
                        ' leaves names as typed.
                        If _Server.IsColumnNameInUppercase Then
                            columns(i).FieldName = columns(i).FieldName.ToUpperInvariant()
                        ElseIf _Server.IsColumnNameInLowercase Then
                            columns(i).FieldName = columns(i).FieldName.ToLowerInvariant()
                        End If
                        targetDataTypes = columns(i).GetDesignerDbDataTypes()
                        ' A column with no designer types keeps its current type untouched.
                        If targetDataTypes IsNot Nothing AndAlso targetDataTypes.Length > 0 Then
                            b = False
                            ' b records whether the current type is still offered by the server.
                            ' The base type is matched as a case-insensitive prefix of each
                            ' offered type, so a base of "varchar" matches an offered
                            ' "varchar(255)". An empty current type, or no match, falls back to
                            ' the first offered type.
                            If Not String.IsNullOrEmpty(columns(i).DbDataType) Then
                                baseDataType = columns(i).BaseDbDataType
                                For j = 0 To targetDataTypes.Length - 1
                                    If CStr(targetDataTypes(j)).StartsWith(baseDataType, StringComparison.OrdinalIgnoreCase) Then
                                        b = True
                                        Exit For
                                    End If
                                Next
                            End If
                            If Not b Then
                                columns(i).DbDataType = CStr(targetDataTypes(0))
                            End If
                        End If
                    End If
                Next
                columns = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns strongly valid column name ensuring that it is alphanumeric and unique. 
    ''' </summary>
    ''' <param name="name">Name to validate or modify</param>
    ''' <param name="index">Index of the column to skip in unique validation</param>
    ''' <returns>String with valid column name</returns>
    Friend Function GetStrongName(name As String, index As Integer) As String
        'remove all non-word characters from column name
        If Not String.IsNullOrEmpty(name) Then
            ' \W removes every character that is not a letter, digit or underscore, so "Order
            ' Date#" becomes "OrderDate".
            name = System.Text.RegularExpressions.Regex.Replace(name, "\W", String.Empty)
        End If
        ' A name that was empty, or had only non-word characters, becomes "Field".
        If String.IsNullOrEmpty(name) Then
            name = "Field"
        End If
        'unique column name
        If ColumnNameExists(name, index) Then
            ' Suffixes start at 2 and count up until free: if other columns hold "OrderDate" and
            ' "OrderDate2", the result is "OrderDate3". The check ignores case, so the re-casing
            ' below cannot create a clash.
            Dim i As Integer = 2
            Do While ColumnNameExists(name & CStr(i), index)
                i += 1
            Loop
            name = name & CStr(i)
        End If
        ' With no server yet, the name keeps its casing.
        If Server Is Nothing Then
            Return name
        End If
        If Server.IsColumnNameInUppercase Then
            Return name.ToUpperInvariant()
        ElseIf Server.IsColumnNameInLowercase Then
            Return name.ToLowerInvariant()
        Else
            Return name
        End If
    End Function

    ''' <summary>
    ''' True when a column other than the one at index has this field name, compared ignoring case;
    ''' an index outside the list, such as -1, makes every column count.
    ''' </summary>
    Private Function ColumnNameExists(ByVal name As String, ByVal index As Integer) As Boolean
        Dim i As Integer
        For i = 0 To ColumnInfoList.Count - 1
            If name.Equals(ColumnInfoList(i).FieldName, StringComparison.OrdinalIgnoreCase) Then
                If i <> index Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns either the whole script (create statement followed by inserts) or, when no column is
    ''' a primary key, a localized message in place of SQL; callers get both as the same string.
    ''' </summary>
    Friend Function GenerateSQL(objectSchema As String, objectName As String, _
                                isNewSchema As Boolean, isNewTable As Boolean) As String
        Dim hasId As Boolean = False
        For i = 0 To ColumnInfoList.Count - 1
            If ColumnInfoList(i).IsPrimaryKey Then
                hasId = True
                Exit For
            End If
        Next
        If Not hasId Then
            Return LocalizationManager.GetString("The table does not contain primary keys.\r\nBack to Design step and define PK.")
        End If
        ' Identity seed: one past the largest Excel value of a mapped identity column, so a
        ' maximum of 250 gives 251. If several mapped columns are identity, the last one wins. A
        ' result below 1, such as from a maximum of -5, is raised to 1.
        Dim newIdentity = 1
        For i = 0 To ColumnInfoList.Count - 1
            Dim col As DbPublishColumnInfo = ColumnInfoList(i)
            ' Only columns with both a field name and a mapped Excel column count, the same
            ' selection GenerateDataInsert makes.
            If Not String.IsNullOrEmpty(col.FieldName) AndAlso Not String.IsNullOrEmpty(col.ExcelColumnName) Then
                If col.IsIdentity Then
                    newIdentity = CInt(col.ExcelMaxValue) + 1
                End If
            End If
            col = Nothing
        Next
        If newIdentity < 1 Then
            newIdentity = 1
        End If
        Dim sql As String = Server.GenerateCreateTableSql(objectSchema, objectName, _
                                                          isNewSchema, isNewTable, _
                                                          ColumnInfoList, newIdentity)
        Dim insertSql As String = GenerateDataInsert(objectSchema, objectName)
        Return sql & insertSql
    End Function

#Region " GenerateDataInsert "

    ''' <summary>
    ''' Excel data. Use SetPublishData to set this property.
    ''' </summary>
    Private Property Data As Object(,)

    ''' <summary>
    ''' Allow access to Data property for the objects inside Galtario.Data.ConnectionWizard assembly.
    ''' </summary>
    ''' <param name="data">Excel data.</param>
    Friend Sub SetPublishData(ByVal data As Object(,))
        Me.Data = data
    End Sub

    ''' <summary>
    ''' Generates SQL script to insert rows into the created table with the data
    ''' from Excel workbook.
    ''' </summary>
    ''' <returns>SQL script.</returns>
    Public Function GenerateDataInsert(ByVal objectSchema As String, _
                                       ByVal objectName As String) As String
        ' Without data from SetPublishData there are no inserts, so the script is only the create
        ' statement.
        If Me.Data Is Nothing Then
            Return String.Empty
        End If
        Dim canonicObject = Server.GetCanonicObject(objectSchema, objectName) 'fullname
        Dim sb As New System.Text.StringBuilder()
        Dim columnCount = 0
        ' Both arrays are sized one past the data's column count and filled from slot 1, so slot 0
        ' stays unused and j below runs from 1 to columnCount; columns(j) holds the data column of
        ' the j-th mapped field and properties(j) its type properties.
        Dim columns As Integer() = New Integer(Me.Data.GetLength(1)) {}
        Dim properties As DbDataTypeProperties() = _
            New DbDataTypeProperties(Me.Data.GetLength(1)) {}
        Dim identityField As Integer = 0
        Dim column As DbPublishColumnInfo
        For i = 0 To ColumnInfoList.Count - 1
            column = ColumnInfoList(i)
            If Not String.IsNullOrEmpty(column.FieldName) AndAlso _
                Not String.IsNullOrEmpty(column.ExcelColumnName) Then

                If columnCount > 0 Then
                    sb.Append(", ")
                End If
                ' sb builds the column list once; it is reused unchanged for every row.
                sb.AppendFormat(Server.ColumnNameFormat, column.FieldName)
                columnCount += 1
                columns(columnCount) = column.ColumnIndex
                properties(columnCount) = Server.DataTypes.GetDataTypeProperties(column.DataType)
                If column.IsIdentity Then
                    identityField = columnCount
                End If
            End If
            column = Nothing
        Next
        Dim insertSql As New System.Text.StringBuilder()
        insertSql.Append(Server.QueryPreamble)
        ' Identity insert is switched on before the rows and off after them only when a mapped
        ' column is an identity, so its Excel values can be written explicitly.
        If identityField > 0 Then
            insertSql.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, _
                                   Server.InsertIdentityOnFormat, canonicObject)
        End If
        Dim excelData = Me.Data
        Dim currentCount = 0
        Dim currentTotal = 0
        Dim text As New System.Text.StringBuilder()
        ' Rows are read from index 1 up to the upper bound of the first dimension.
        For i = 1 To excelData.GetUpperBound(0)
            text.Clear()
            currentCount += 1
            For j = 1 To columnCount
                Dim value As Object = excelData(i, columns(j))
                ' Strings are trimmed before conversion; other values go to ExcelValueToSqlValue
                ' as they are.
                If value IsNot Nothing AndAlso TypeOf value Is String Then
                    value = CStr(value).Trim()
                End If
                If j > 1 Then
                    text.Append(", ")
                End If
                text.Append(Server.DataTypes.ExcelValueToSqlValue(value, properties(j)))
            Next
            ' InsertRowFormat receives the object name, the column list and the value list as
            ' arguments 0, 1 and 2.
            insertSql.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, _
                                   Server.InsertRowFormat, canonicObject, _
                                   sb.ToString(), text.ToString())
            insertSql.AppendLine()
            ' A running total line follows every 1000 rows: 2500 rows give totals 1000 and 2000
            ' here and 2500 after the loop.
            If currentCount = 1000 Then
                currentTotal += currentCount
                currentCount = 0
                insertSql.Append(String.Format(System.Globalization.CultureInfo.InvariantCulture, _
                                               Server.PrintTotalFormat, currentTotal))
            End If
        Next
        If identityField > 0 Then
            insertSql.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, _
                                   Server.InsertIdentityOffFormat, canonicObject)
        End If
        ' The closing total is written only for a partial batch; with exactly 2000 rows the last
        ' total is the one printed inside the loop.
        If currentCount > 0 Then
            currentTotal += currentCount
            insertSql.Append(String.Format(System.Globalization.CultureInfo.InvariantCulture, _
                                           Server.PrintTotalFormat, currentTotal))
        End If
        Return insertSql.ToString()
    End Function
#End Region

End Class
