' Declares the contracts the data layer builds on: descriptions of database objects, fields,
' parameters and event handlers; a factory that creates those descriptions; builders that turn a
' row of a two-dimensional value array or a name-to-value dictionary into command text; and a
' source of server-specific catalog query texts. Only members are declared here, so the behaviour
' lives in the implementing classes. ODataQueryBuilder reads a field's Name and
' DataTypeProperties.ExcelType to decide how to write each parameter.
Imports System
Imports System.Collections.Generic

Namespace Galtario.Data

''' <summary>
''' Friend, so only code in this assembly can see or implement it; it pairs a method that takes a
''' data reader with a string Result property.
''' </summary>
Friend Interface IDataReaderConverter

    Property Result() As String

    Sub ConvertDataReader(reader As IDataReader)

End Interface

''' <summary>
''' Uses Boolean flags, unlike IDbFieldInfo, whose key, identity and nullability properties are
''' strings.
''' </summary>
Public Interface IDbCreateTableFieldInfo

    Property FieldName() As String
    Property DataType() As String
    Property IsPrimaryKey() As Boolean
    Property IsIdentity() As Boolean
    Property IsRowGuidCol() As Boolean

End Interface

Public Interface IDbFieldBaseInfo

    Property Name() As String
    Property DataType() As String
    Property MaxLength() As String
    Property Precision() As String
    Property Scale() As String
    Property OrdinalPosition() As String
    Property ParameterMode() As String
    Property TranslatedName() As String
    Property TranslatedDescription() As String
    ''' <summary>
    ''' ReadOnly here, unlike the value query schema, name and code next to it, so callers of the
    ''' interface cannot assign the type directly.
    ''' </summary>
    ReadOnly Property ValueQueryType() As DbObjectType
    Property ValueQuerySchema() As String
    Property ValueQueryName() As String
    Property ValueQueryCode() As String
    Property HasValueNames() As Boolean

    ''' <summary>
    ''' Takes an ordered list of name-value pairs rather than a dictionary, so order and repeated
    ''' names reach the implementation as given.
    ''' </summary>
    Sub SetValues(values As IList(Of KeyValuePair(Of String, Object)))

End Interface

''' <summary>
''' Adds column-level facts to the base field description; every flag here is typed as String, so
''' callers compare text rather than test a Boolean.
''' </summary>
Public Interface IDbFieldInfo : Inherits IDbFieldBaseInfo

    Property ColumnDefault() As String
    Property IsNullable() As String
    Property IsIdentity() As String
    Property IsComputed() As String
    Property IsPrimaryKey() As String

End Interface

Public Interface IDbHandlerInfo

    Property ObjectSchema() As String

    Property ObjectName() As String

    Property ColumnName() As String

    Property EventName() As String

    Property HandlerSchema() As String
    Property HandlerName() As String
    Property HandlerCode() As String
    ReadOnly Property HandlerType() As DbObjectType

    Property TargetSheet() As String

    Property TranslatedHandlerName() As String
    Property TranslatedHandlerDescription() As String
    Property TranslatedHandlerComment() As String

    Property MenuOrder() As String
    Property EditParameters() As String


End Interface

''' <summary>
''' Lets callers obtain an instance of each description interface without naming the implementing
''' classes.
''' </summary>
Public Interface IDbObjectFactory

    Function CreateQueryListInfo() As IDbQueryListInfo

    Function CreateObjectInfo() As IDbObjectInfo

    Function CreateFieldInfo() As IDbFieldInfo

    Function CreateParameterInfo() As IDbParameterInfo

    Function CreateHandlerInfo() As IDbHandlerInfo

End Interface

Public Interface IDbObjectInfo

    Property ObjectSchema() As String
    Property ObjectName() As String
    Property ObjectCode() As String
    ReadOnly Property ObjectType() As DbObjectType
    ReadOnly Property TranslatedType() As String
    Property InsertProcedure() As String
    Property UpdateProcedure() As String
    Property DeleteProcedure() As String
    Property EditProcedureType() As String
    Property TranslatedName() As String
    Property TranslatedDescription() As String
    Property TranslatedComment() As String

    Sub CopyFromObjectInfo(objectInfo As IDbObjectInfo)

End Interface

''' <summary>
''' Row-oriented builder: each Insert, Update or Delete call names a two-dimensional array and a row
''' index within it. HasData, Query and BatchCommands are the members for reading back what was
''' built.
''' </summary>
Public Interface IDbQueryBuilder

    Sub InsertQuery(tableData As Object(,), tableRow As Integer)
    Sub UpdateQuery(tableData As Object(,), tableRow As Integer)
    ''' <summary>
    ''' This overload takes both the edited row and the row as first loaded, each as its own array
    ''' and index.
    ''' </summary>
    Sub UpdateQuery(tableData As Object(,), tableRow As Integer, loadedData As Object(,), loadedRow As Integer)
    ''' <summary>
    ''' Delete takes only the loaded array and row, not an edited one.
    ''' </summary>
    Sub DeleteQuery(loadedData As Object(,), loadedRow As Integer)

    Function HasData() As Boolean
    Function Query() As String

    ReadOnly Property BatchCommands() As IList(Of DbBatchCommand)
    Property InverseArray() As Boolean
    Property GroupSize() As Integer

End Interface

''' <summary>
''' Read-only description of one column or parameter as a builder sees it. Only SkipSelect and
''' DoNotSave are writable, so a caller can exclude a field from selection or saving after the
''' description exists.
''' </summary>
Public Interface IDbQueryBuilderField

    ReadOnly Property Name() As String
    ReadOnly Property DataType() As String
    ReadOnly Property DataTypeProperties() As DbDataTypeProperties
    ReadOnly Property IsNullable() As Boolean
    ReadOnly Property IsPrimaryKey() As Boolean
    ReadOnly Property IsIdentity() As Boolean
    ReadOnly Property IsComputed() As Boolean
    ReadOnly Property IsContextParameter() As Boolean
    ReadOnly Property IsOutputParameter() As Boolean
    Property SkipSelect() As Boolean
    Property DoNotSave() As Boolean

End Interface

''' <summary>
''' Builds procedure command text from a name-to-value dictionary, the same shape
''' ODataQueryBuilder.BuildQuery takes for its values.
''' </summary>
Public Interface IDbQueryBuilderProcedure

    Function Query(values As IDictionary(Of String, Object)) As String

End Interface

''' <summary>
''' Table-procedure counterpart that reads its values from one row of a two-dimensional array
''' instead of a dictionary.
''' </summary>
Public Interface IDbQueryBuilderTableProcedure

    Property InverseArray() As Boolean

    Function Query(data As Object(,), row As Integer) As String

End Interface

Public Interface IDbQueryListInfo

    Property ObjectSchema() As String
    Property ObjectName() As String
    Property QueryObject() As String
    Property TranslatedName() As String
    Property Version() As String

End Interface

''' <summary>
''' Friend source of catalog query texts for one server kind. Several queries come in numbered
''' variants and in Translated forms, each a separate method.
''' </summary>
Friend Interface IDbServerQueries

    Function GetDatabaseName() As String
    Function GetDatabases() As String
    Function GetFields() As String
    Function GetFieldsTranslated() As String
    Function GetFieldsWithValuesQuery20() As String
    Function GetFieldsWithValuesQueryTranslated20() As String
    Function GetFieldsWithValuesQuery50() As String
    Function GetFieldsWithValuesQueryTranslated50() As String
    Function GetFieldValues() As String
    Function GetHandlers20() As String
    Function GetHandlers30() As String
    Function GetHandlers50() As String
    Function GetHandlersTranslated20() As String
    Function GetHandlersTranslated30() As String
    Function GetHandlersTranslated50() As String
    Function GetObjectFormat() As String
    Function GetObjectFormatList() As String
    Function GetObjectsDefault() As String
    Function GetObjectsDefaultTranslated() As String
    Function GetObjectsUser20() As String
    Function GetObjectsUserTranslated20() As String
    Function GetObjectsUser50() As String
    Function GetObjectsUserTranslated50() As String
    Function GetObjectsWhereDefault() As String
    Function GetObjectsWhereDefaultTranslated() As String
    Function GetObjectsWhereUser20() As String
    Function GetObjectsWhereUserTranslated20() As String
    Function GetObjectsWhereUser50() As String
    Function GetObjectsWhereUserTranslated50() As String
    Function GetParameters() As String
    Function GetParametersTranslated() As String
    Function GetParametersWithValuesQuery20() As String
    Function GetParametersWithValuesQueryTranslated20() As String
    Function GetParametersWithValuesQuery50() As String
    Function GetParametersWithValuesQueryTranslated50() As String
    Function GetProcedureFieldsTranslated() As String
    Function GetQueryForColumnTranslation() As String
    Function GetQueryForEventHandlers() As String
    Function GetQueryForObjectFormats() As String
    Function GetQueryForObjectFormatUpdate() As String
    Function GetQueryForObjectTranslation() As String
    Function GetQueryForParameterValues() As String
    Function GetQueryForQueryList() As String
    Function GetQueryForQueryListTranslated() As String
    Function GetSchemasCanCreateTable() As String
    Function SaveObjectFormat() As String
    Function GetParamList() As String

End Interface

End Namespace
