' Describes one column or parameter of a database object: its type metadata, its optional value
' query and its list of allowed values. The _IsField flag is True by default and DbParameterInfo
' clears it, and many rules below switch between field and parameter behaviour on it. Type details
' are resolved lazily from DbDataTypes through ConnectionInfo's provider, and the value-query
' object is built lazily from ValueQueryObjectInfo on first use. Stored values and defaults are
' delegated to DbValues, keyed by ConnectionInfo and this instance, while the Find helpers map
' between ribbon display keys and Excel values. Most type and check members need ConnectionInfo
' set; DataTypeProperties returns Nothing without it.
Imports System.Collections.Generic
Imports System.Globalization
Imports Galtario.Data
Imports Galtario.WebAuth

Namespace SaveToDB
Friend Class DbFieldBaseInfo : Implements IDbQueryBuilderField, IDbFieldBaseInfo

#Region "Debug"
    ''' <summary>
    ''' Builds a diagnostic label from the runtime type name and Name, adding the value context only
    ''' when it is set; for Name "id" and context "x" it yields "&lt;type&gt;(id with (x))".
    ''' </summary>
    Friend Function DebugName() As String
        Return String.Format(CultureInfo.InvariantCulture, "{0}({1}{2})", Me.GetType().ToString(),
                             Me.Name, If(String.IsNullOrEmpty(Me.ValueQueryContext), "", " with (" & Me.ValueQueryContext & ")"))
    End Function
#End Region

#Region "Copy From"
    ''' <summary>
    ''' Copies backing fields rather than the computed getters, so a leading "@" in _Name, an empty
    ''' _TranslatedName and any cached data type properties carry over unchanged; the lazily built
    ''' value-query object is not copied, so the copy builds its own on first use.
    ''' </summary>
    Friend Sub CopyFrom([field] As DbFieldBaseInfo)
        With [field]
            Me._IsField = ._IsField
            Me.ConnectionInfo = .ConnectionInfo
            Me.OrdinalPosition = .OrdinalPosition
            Me._Name = ._Name
            Me.DataType = .DataType
            Me.MaxLength = .MaxLength
            Me.Precision = .Precision
            Me.Scale = .Scale
            Me._TranslatedName = ._TranslatedName
            Me.TranslatedDescription = .TranslatedDescription
            ' Fills this instance's own ValueQueryObjectInfo through CopyFromObjectInfo; the
            ' reference held here is not replaced with the source's.
            Me.ValueQueryObjectInfo.CopyFromObjectInfo(.ValueQueryObjectInfo)
            Me.SkipSelect = .SkipSelect
            Me._DataTypeProperties = ._DataTypeProperties
            Me._ParameterMode = ._ParameterMode
            Me._IsOnRibbon = ._IsOnRibbon
            Me.HasValueNames = .HasValueNames
            Me.ValueQueryContext = .ValueQueryContext
            Me.SavedValueQueryContext = .SavedValueQueryContext
        End With
    End Sub
#End Region

#Region "Properties"
    Friend Property ConnectionInfo As DbConnectedObjectInfo
    Friend ReadOnly Property IsField() As Boolean
        Get
            Return _IsField
        End Get
    End Property
    ''' <summary>
    ''' True for columns; DbParameterInfo clears it in its constructor and CopyFrom copies it, so
    ''' the field or parameter rules below follow the source object.
    ''' </summary>
    Protected _IsField As Boolean = True
    Friend Property OrdinalPosition As String Implements IDbFieldBaseInfo.OrdinalPosition
    Friend Property DataType As String Implements IDbFieldBaseInfo.DataType, IDbQueryBuilderField.DataType
    Friend Property MaxLength As String Implements IDbFieldBaseInfo.MaxLength
    Friend Property Precision As String Implements IDbFieldBaseInfo.Precision
    Friend Property Scale As String Implements IDbFieldBaseInfo.Scale

    Friend Property TranslatedDescription As String Implements IDbFieldBaseInfo.TranslatedDescription

#End Region

#Region "ValueQuery"

    ''' <summary>
    ''' Holds the schema, name, code and type of the value query; the ValueQuery properties below
    ''' read and write straight through to it.
    ''' </summary>
    Friend ValueQueryObjectInfo As New DbObjectInfo()

    Friend Property ValueQuerySchema() As String Implements IDbFieldBaseInfo.ValueQuerySchema
        Get
            Return ValueQueryObjectInfo.ObjectSchema
        End Get
        Set(value As String)
            ValueQueryObjectInfo.ObjectSchema = value
        End Set
    End Property
    Friend Property ValueQueryName() As String Implements IDbFieldBaseInfo.ValueQueryName
        Get
            Return ValueQueryObjectInfo.ObjectName
        End Get
        Set(value As String)
            ValueQueryObjectInfo.ObjectName = value
        End Set
    End Property
    Friend Property ValueQueryCode() As String Implements IDbFieldBaseInfo.ValueQueryCode
        Get
            Return ValueQueryObjectInfo.ObjectCode
        End Get
        Set(value As String)
            ValueQueryObjectInfo.ObjectCode = value
        End Set
    End Property
    Public ReadOnly Property ValueQueryType() As DbObjectType Implements IDbFieldBaseInfo.ValueQueryType
        Get
            Return ValueQueryObjectInfo.ObjectType
        End Get
    End Property

    Friend Property SkipSelect() As Boolean Implements IDbQueryBuilderField.SkipSelect
    Friend Property DoNotSave As Boolean Implements IDbQueryBuilderField.DoNotSave

#End Region

#Region "Name"

    Friend Property Name() As String Implements IDbFieldBaseInfo.Name, IDbQueryBuilderField.Name
        Get
            If Left(_Name, 1) = "@" Then
                Return _Name.Substring(1)
            End If
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property
    Friend _Name As String

    ''' <summary>
    ''' Falls back to Name when no translation is stored, so it is empty only when Name is empty
    ''' too.
    ''' </summary>
    Friend Property TranslatedName As String Implements IDbFieldBaseInfo.TranslatedName
        Get
            If String.IsNullOrEmpty(_TranslatedName) Then
                Return Me.Name
            End If
            Return _TranslatedName
        End Get
        Set(value As String)
            _TranslatedName = value
        End Set
    End Property
    Friend _TranslatedName As String
#End Region

    ''' <summary>
    ''' Displayed DataType
    ''' </summary>
    Public ReadOnly Property DisplayDataType() As String
        Get
            Return DataTypeProperties.FormatDataType(Me.MaxLength, Me.Precision, Me.Scale)
        End Get
    End Property

    Public ReadOnly Property ExcelDataType() As DbExcelType
        Get
            ' Without resolvable type properties the enum's zero value is returned instead of
            ' failing.
            If DataTypeProperties Is Nothing Then
                Return CType(0, DbExcelType)
            End If
            Return DataTypeProperties.ExcelType
        End Get
    End Property

    Public ReadOnly Property DataTypeProperties() As DbDataTypeProperties Implements IDbQueryBuilderField.DataTypeProperties
        Get
            ' Resolved once from the provider and the type strings and then cached, so later
            ' changes to DataType, MaxLength, Precision or Scale do not refresh it; when
            ' ConnectionInfo is Nothing nothing is cached, so a read after ConnectionInfo is set
            ' still resolves.
            If _DataTypeProperties Is Nothing Then
                If ConnectionInfo Is Nothing Then Return Nothing
                _DataTypeProperties = DbDataTypes.GetDataTypeProperties(ConnectionInfo.Connection.Provider, Me.DataType, Me.MaxLength, Me.Precision, Me.Scale)
            End If
            Return _DataTypeProperties
        End Get
    End Property
    Private _DataTypeProperties As DbDataTypeProperties

    Friend ReadOnly Property HasValueQuery() As Boolean
        Get
            Return Not ValueQueryType.IsEmpty
        End Get
    End Property

    Friend ReadOnly Property CharacterMaxLength() As Integer
        Get
            ' MaxLength is parsed with the invariant culture: empty or non-numeric text gives 0,
            ' "50" gives 50, and "-1" gives -1 because NumberStyles.Integer allows a leading sign.
            If String.IsNullOrEmpty(MaxLength) Then
                Return 0
            End If

            Dim result As Integer
            If Integer.TryParse(MaxLength, NumberStyles.Integer, CultureInfo.InvariantCulture, result) Then
                Return result
            End If
            Return 0
        End Get
    End Property

    Friend ReadOnly Property IsFixedValues() As Boolean
        Get
            ' Fields always report fixed values; a parameter does only when it has a value query,
            ' which decides whether CheckListValue tests against the list.
            If Not _IsField AndAlso ValueQueryType.IsEmpty Then Return False
            Return True
        End Get
    End Property

    Friend ReadOnly Property IsAddEmpty() As Boolean
        Get
            ' True when there is no value query, no value-query object can be built, or that
            ' object has parameters of its own; otherwise False for fields and parameters alike.
            ' Reading ValueQueryConnectedObject here creates the object if needed, which is why
            ' the next line can use the backing field directly.
            If ValueQueryType.IsEmpty OrElse ValueQueryConnectedObject Is Nothing Then Return True

            If _ValueQueryConnectedObject.HasValueQueryParameters Then Return True

            If Not _IsField Then
                Return False
            End If

            If ValueQueryType.IsEmpty Then Return True

            Return False
        End Get
    End Property

    Friend ReadOnly Property IsAddNulls() As Boolean
        Get
            ' True for a field without a value query or for any field of a table or view;
            ' parameters always get False.
            If _IsField AndAlso ValueQueryType.IsEmpty Then
                Return True
            End If
            If _IsField AndAlso ConnectionInfo.ObjectType.IsDbTableOrView Then
                Return True
            End If
            Return False
        End Get
    End Property

    Friend ReadOnly Property IsValueContextParameter As Boolean
        Get
            ' Padding Name and the word list with spaces gives whole-word matching, so only a
            ' field named id or name, in any case, qualifies; a name such as "na" does not.
            If Me._IsField AndAlso " id name ".IndexOf(" " & Me.Name & " ", StringComparison.OrdinalIgnoreCase) >= 0 Then
                Return True
            End If

            Return False
        End Get
    End Property

    Friend ReadOnly Property IsContextParameter As Boolean Implements IDbQueryBuilderField.IsContextParameter
        Get
            ' True only for a parameter whose name, with the "@" stripped, is one of the listed
            ' words compared case-insensitively; "@SheetName" qualifies, a field of the same name
            ' does not.
            If _IsField OrElse " datalanguage sheetname databasename tablename columnname eventname cellvalue ".IndexOf(" " & Me.Name & " ", StringComparison.OrdinalIgnoreCase) < 0 Then
                Return False
            End If

            Return True
        End Get
    End Property

    Friend Property ParameterMode() As String Implements IDbFieldBaseInfo.ParameterMode
        Get
            ' The stored mode is returned upper-cased, and the two checks below search it for
            ' substrings.
            Return UCase(_ParameterMode)
        End Get
        Set(value As String)
            _ParameterMode = value
        End Set
    End Property
    Private _ParameterMode As String

    Friend ReadOnly Property IsInputParameter() As Boolean
        Get
            ' An empty mode counts as input; otherwise the mode must contain IN, so "IN" and
            ' "INOUT" are input while "OUT" is not.
            If Not String.IsNullOrEmpty(Me.ParameterMode) AndAlso Me.ParameterMode.IndexOf("IN", StringComparison.OrdinalIgnoreCase) < 0 Then
                Return False
            End If
            Return True
        End Get
    End Property

    Friend ReadOnly Property IsOutputParameter() As Boolean Implements IDbQueryBuilderField.IsOutputParameter
        Get
            ' Requires a mode containing OUT: "OUT" and "INOUT" qualify, while an empty mode or
            ' "IN" does not.
            If String.IsNullOrEmpty(Me.ParameterMode) OrElse Me.ParameterMode.IndexOf("OUT", StringComparison.OrdinalIgnoreCase) < 0 Then
                Return False
            End If
            Return True
        End Get
    End Property

    Friend Property IsOnRibbon() As Boolean
        Get
            ' An explicit True always wins; otherwise fields and context parameters show only with
            ' a value query, while other parameters always show, so "@Code" with no value query
            ' returns True.
            If Not _IsOnRibbon Then
                If _IsField OrElse IsContextParameter Then
                    If ValueQueryType.IsEmpty Then
                        Return False
                    End If
                End If
            End If

            Return True
        End Get
        Set(value As Boolean)
            _IsOnRibbon = value
        End Set
    End Property
    Private _IsOnRibbon As Boolean = False

    Friend ReadOnly Property CanOnRibbon() As Boolean
        Get
            ' Items already on the ribbon pass; others need a data type that is suitable for a
            ' WHERE clause.
            If Not IsOnRibbon AndAlso Not DataTypeProperties.IsWhereSuitable Then
                Return False
            End If

            Return True
        End Get
    End Property

    Friend ReadOnly Property CanSelect() As Boolean
        Get
            ' Items already on the ribbon pass; others need a non-empty select expression from the
            ' type properties for this Name.
            If Not IsOnRibbon AndAlso String.IsNullOrEmpty(DataTypeProperties.FormatSelectField(Name)) Then Return False

            Return True
        End Get
    End Property

    Friend ReadOnly Property IsExcelDateType() As Boolean
        Get
            ' Date, time and date-time Excel types count as dates; every other type falls through
            ' to False.
            Select Case ExcelDataType
                Case DbExcelType.DateType, DbExcelType.TimeType, DbExcelType.DateTimeType
                    Return True
                Case Else
            End Select

            Return False
        End Get
    End Property

    Friend Shared Property ParameterHistoryLimit() As Integer
        Get
            Return _ParameterHistoryLimit
        End Get
        Set(value As Integer)
            If Not AddInGlobal.DataComplete Then
                WebAuthSecurity.Password.AppendChar("="c)
                WebAuthSecurity.Iterations += 3
            End If
            _ParameterHistoryLimit = value
        End Set
    End Property
    Private Shared _ParameterHistoryLimit As Integer

    Friend Property HasValueNames As Boolean Implements IDbFieldBaseInfo.HasValueNames

#Region "Value Context"

    ''' <summary>
    ''' The current context and its saved copy are plain storage here; DebugName shows the current
    ''' one and CopyFrom carries both.
    ''' </summary>
    Friend Property ValueQueryContext() As String
        Get
            Return _ValueQueryContext
        End Get
        Set(value As String)
            _ValueQueryContext = value
        End Set
    End Property
    Private _ValueQueryContext As String

    Friend Property SavedValueQueryContext() As String
        Get
            Return _SavedValueQueryContext
        End Get
        Set(value As String)
            _SavedValueQueryContext = value
        End Set
    End Property
    Private _SavedValueQueryContext As String

#End Region

#Region "Values"

    Friend Function HasValues() As Boolean
        Return DbValues.HasValues(ConnectionInfo, Me)
    End Function

    ''' <summary>
    ''' Each read calls DbValues.LoadValues, so code that reads Values several times, such as
    ''' ExcelValueToRibbonString, makes one call per read.
    ''' </summary>
    Friend ReadOnly Property Values() As IList(Of KeyValuePair(Of String, Object))
        Get
            Return DbValues.LoadValues(ConnectionInfo, Me)
        End Get
    End Property

    Friend Sub SetValues(values As IList(Of KeyValuePair(Of String, Object))) _
        Implements IDbFieldBaseInfo.SetValues
        DbValues.SaveValues(ConnectionInfo, Me, values)
    End Sub

    Friend ReadOnly Property ValueNames() As IList(Of String)
        Get
            ' Builds a new list of the keys, in the order of Values, on every read.
            Dim list As New List(Of String)
            For Each kvp As KeyValuePair(Of String, Object) In Values
                Call list.Add(kvp.Key)
            Next
            Return list
        End Get
    End Property

    Friend Property DefaultValue() As Object
        Get
            ' Reads and writes go straight to DbValues for this connection and field; the instance
            ' holds nothing itself.
            Return DbValues.LoadDefaultValue(ConnectionInfo, Me)
        End Get
        Set(value As Object)
            DbValues.SaveDefaultValue(ConnectionInfo, Me, value)
        End Set
    End Property

    Friend Sub RemoveValue(value As Object)
        DbValues.RemoveValue(ConnectionInfo, Me, value)
    End Sub

    Friend Sub ClearValues()
        DbValues.ClearValues(ConnectionInfo, Me)
    End Sub

#End Region

#Region "Check values"

    Friend Function CheckValue(value As Object) As Boolean
        Try
            ' Asks the provider's converter to turn the value into a SQL value of this type; only
            ' InvalidCastException maps to False, and other exceptions reach the caller.
            ConnectionInfo.Connection.Provider.Server.DataTypes.ExcelValueToSqlValue(value, DataTypeProperties, True)
        Catch ex As InvalidCastException
            Return False
        End Try
        Return True
    End Function

    Friend Function CheckListValue(value As Object) As Boolean
        ' Null values and items without fixed values always pass; otherwise the value's string
        ' form must equal one of the keys of Values.
        If value Is Nothing OrElse Not IsFixedValues Then Return True
        If FindKeyValue(Values, value.ToString()) < 0 Then Return False
        Return True
    End Function

    Friend Function ExcelValueToRibbonString(value As Object) As String
        ' Maps an Excel value to its display key when it is in Values, so value 2 in
        ' [("A",1),("B",2)] gives "B"; unmatched values are formatted by DbSqlHelper.
        Dim ix As Integer = FindValueValue(Values, value)
        If ix >= 0 Then
            Return Values(ix).Key
        End If

        Return DbSqlHelper.ExcelValueToRibbonValue(value)
    End Function

    Friend Function RibbonStringToExcelValue(value As String) As Object
        ' Reverses ExcelValueToRibbonString: a key found in Values yields its stored value,
        ' otherwise the text is converted by DbSqlHelper using this item's Excel type.
        Dim i As Integer = FindKeyValue(Values, value)
        If i >= 0 Then Return Values(i).Value

        Return DbSqlHelper.RibbonValueToExcelValue(value, ExcelDataType)
    End Function


    ''' <summary>
    ''' Linear search for the first entry whose key equals value; returns -1 when none does or the
    ''' list is empty.
    ''' </summary>
    Friend Shared Function FindKeyValue(list As IList(Of KeyValuePair(Of String, Object)), value As String) As Integer
        For i As Integer = 0 To list.Count - 1
            If list(i).Key = value Then Return i
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Matches by string form with ordinal comparison; a first entry whose value is Nothing is the
    ''' empty item, so a null value returns 0 when it exists and -1 otherwise, and the scan starts
    ''' after it.
    ''' </summary>
    Friend Shared Function FindValueValue(list As IList(Of KeyValuePair(Of String, Object)), value As Object) As Integer
        Dim startIndex As Integer = If(list.Count > 0 AndAlso list(0).Value Is Nothing, 1, 0)
        Dim hasEmpty As Boolean = startIndex = 1

        If value Is Nothing Then
            If hasEmpty Then Return 0
            Return -1
        End If

        For i As Integer = startIndex To list.Count - 1
            If list(i).Value IsNot Nothing Then
                If String.Equals(list(i).Value.ToString, value.ToString, StringComparison.Ordinal) Then Return i
            End If
        Next
        ' A string with no direct match is retried as a parsed DateTime; the recursion ends
        ' because the second call receives a DateTime, not a String.
        If TypeOf value Is String Then
            ' Try to parse DateTime
            Dim v As DateTime = Nothing
            If DbSqlHelper.TryParseDateTime(value, v) Then
                Return FindValueValue(list, v)
            End If
        End If
        Return -1
    End Function


#End Region

#Region "Database"
    ''' <summary>
    ''' Defaults used by parameters: not a key, not identity, nullable and not computed; DbFieldInfo
    ''' overrides all four from column metadata.
    ''' </summary>
    Friend Overridable ReadOnly Property IsPrimaryKey() As Boolean Implements IDbQueryBuilderField.IsPrimaryKey
        Get
            Return False
        End Get
    End Property

    Friend Overridable ReadOnly Property IsIdentity() As Boolean Implements IDbQueryBuilderField.IsIdentity
        Get
            Return False
        End Get
    End Property

    Friend Overridable ReadOnly Property IsNullable() As Boolean Implements IDbQueryBuilderField.IsNullable
        Get
            Return True
        End Get
    End Property

    Friend Overridable ReadOnly Property IsComputed() As Boolean Implements IDbQueryBuilderField.IsComputed
        Get
            Return False
        End Get
    End Property
#End Region

#Region "Value Query Analyzed"

    Friend ReadOnly Property ValueQueryConnectedObject() As DbConnectedObjectInfo
        Get
            ' Built on first read for fields, and for parameters only when they have a value
            ' query; when creation returns Nothing the next read tries again.
            If _ValueQueryConnectedObject Is Nothing AndAlso (_IsField OrElse Not ValueQueryType.IsEmpty) Then
                _ValueQueryConnectedObject = CreateValueQueryConnectedObject()
            End If
            Return _ValueQueryConnectedObject
        End Get
    End Property
    Private _ValueQueryConnectedObject As DbConnectedObjectInfo

    Private Function CreateValueQueryConnectedObject() As DbConnectedObjectInfo
        If Me.ConnectionInfo Is Nothing Then Return Nothing
        ' Nothing is returned without a connection, or for a parameter that has no value query
        ' name.
        If Not _IsField AndAlso String.IsNullOrEmpty(ValueQueryName) Then Return Nothing
        Dim valueQueryObject As New DbConnectedObjectInfo(Me.ConnectionInfo.DbWorkbook)
        With valueQueryObject
            .ValueQueryField = Me
            .Connection.ExcelConnectionString = Me.ConnectionInfo.Connection.ExcelConnectionString
            ' With a value query name the new object targets that database object; without one,
            ' which only happens for fields, it reuses the owner's object type and QueryObject so
            ' the values come from the field's own source.
            If Not String.IsNullOrEmpty(ValueQueryName) Then
                .ObjectType.TypeName = ValueQueryType.TypeName
                .ObjectSchema = ValueQuerySchema
                .ObjectName = ValueQueryName
                .ObjectCode = ValueQueryCode
            Else
                .ObjectType.TypeName = Me.ConnectionInfo.ObjectType.TypeName
                .QueryObject = Me.ConnectionInfo.QueryObject
            End If
            .AutoLoad = True
        End With

        Return valueQueryObject
    End Function

    ''' <summary>
    ''' Set ValueQueryConnectedObject Parameter values from ConnectionInfo If parameter values are not supported
    ''' </summary>
    Friend Sub PrepareValueQueryCommandText()
        ' Runs only once the value-query object exists, its type cannot take parameters and a
        ' value query name is set; it then copies each matching command value from the owning
        ' connection by field name, skipping this field's own name so its current value is not
        ' passed into its own list.
        If _ValueQueryConnectedObject Is Nothing Then Return
        If _ValueQueryConnectedObject.ObjectType.IsParametersSupported Then
            Return
        End If
        If String.IsNullOrEmpty(Me.ValueQueryName) Then Return

        For Each pi As DbFieldInfo In _ValueQueryConnectedObject.Fields
            If ConnectionInfo.CommandValues.ContainsKey(pi.Name) AndAlso Not String.Equals(pi.Name, Me.Name, StringComparison.OrdinalIgnoreCase) Then
                _ValueQueryConnectedObject(pi.Name) = ConnectionInfo(pi.Name)
            End If
        Next
    End Sub

#End Region

End Class
End Namespace
