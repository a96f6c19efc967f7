Namespace Galtario.Data

''' <summary>A routine parameter as the loaders fill it.</summary>
Public Interface IDbParameterInfo : Inherits IDbFieldBaseInfo
End Interface

''' <summary>A loaded field that the table query builders can also take.</summary>
Public Interface IDbFieldInfo2 : Inherits IDbFieldInfo, IDbQueryBuilderField
End Interface

''' <summary>Default query list info.</summary>
Public Class DbQueryListInfo : Implements IDbQueryListInfo
    ''' <summary>
    ''' Filled by the loaders; QueryObject below is built from these two on every read.
    ''' </summary>
    Public Property ObjectSchema As String Implements IDbQueryListInfo.ObjectSchema
    Public Property ObjectName As String Implements IDbQueryListInfo.ObjectName
    ''' <summary>The loaders fill schema and name; the query object is made of them.</summary>
    Public Property QueryObject As String Implements IDbQueryListInfo.QueryObject
        Get
            ' Schema dbo and name Orders give dbo.Orders; an empty schema gives just Orders, and
            ' no brackets or quotes are added.
            Return If(String.IsNullOrEmpty(ObjectSchema), ObjectName, ObjectSchema & "." & ObjectName)
        End Get
        Set(value As String)
        End Set
    End Property
    Public Property TranslatedName As String Implements IDbQueryListInfo.TranslatedName
    Public Property Version As String Implements IDbQueryListInfo.Version
End Class

''' <summary>Default object info: a database object, code or web command and its edit procedures.</summary>
Public Class DbObjectInfo : Implements IDbObjectInfo

    Public Property ObjectSchema As String Implements IDbObjectInfo.ObjectSchema
    Public Property ObjectName As String Implements IDbObjectInfo.ObjectName
    Public Property ObjectCode As String Implements IDbObjectInfo.ObjectCode
    ''' <summary>
    ''' Created with the info and never replaced; its TypeName is changed in place, which is why
    ''' CopyFromObjectInfo copies the name rather than the instance.
    ''' </summary>
    Public ReadOnly Property ObjectType As New DbObjectType
    ''' <summary>
    ''' Private explicit implementation so that the interface and the public property return the
    ''' same instance.
    ''' </summary>
    Private ReadOnly Property IObjectType As DbObjectType Implements IDbObjectInfo.ObjectType
        Get
            Return ObjectType
        End Get
    End Property
    Public Overridable ReadOnly Property TranslatedType As String Implements IDbObjectInfo.TranslatedType
        Get
            ' Without an override the translated type is the raw type name, for example TABLE.
            Return ObjectType.TypeName
        End Get
    End Property
    Public Property InsertProcedure As String Implements IDbObjectInfo.InsertProcedure
    Public Property UpdateProcedure As String Implements IDbObjectInfo.UpdateProcedure
    Public Property DeleteProcedure As String Implements IDbObjectInfo.DeleteProcedure
    Public Property EditProcedureType As String Implements IDbObjectInfo.EditProcedureType
    Private _TranslatedName As String
    Public Property TranslatedName As String Implements IDbObjectInfo.TranslatedName
        Get
            ' Falls back to the object's name when there is no translation, as field infos do.
            Return If(String.IsNullOrEmpty(_TranslatedName), ObjectName, _TranslatedName)
        End Get
        Set(value As String)
            _TranslatedName = value
        End Set
    End Property
    Public Property TranslatedDescription As String Implements IDbObjectInfo.TranslatedDescription
    Public Property TranslatedComment As String Implements IDbObjectInfo.TranslatedComment

    Public Overridable Sub CopyFromObjectInfo(objectInfo As IDbObjectInfo) Implements IDbObjectInfo.CopyFromObjectInfo
        If objectInfo Is Nothing Then Throw New ArgumentNullException("objectInfo")
        With objectInfo
            ObjectSchema = .ObjectSchema
            ObjectName = .ObjectName
            ObjectCode = .ObjectCode
            ' Copies the type name into this object's own DbObjectType, so later changes to the
            ' source's type do not reach this copy.
            ObjectType.TypeName = .ObjectType.TypeName
            InsertProcedure = .InsertProcedure
            UpdateProcedure = .UpdateProcedure
            DeleteProcedure = .DeleteProcedure
            EditProcedureType = .EditProcedureType
            ' Reads the source's TranslatedName property; a DbObjectInfo source without a
            ' translation yields its object name, which is then stored here as the translation.
            TranslatedName = .TranslatedName
            TranslatedDescription = .TranslatedDescription
            TranslatedComment = .TranslatedComment
        End With
    End Sub

    ''' <summary>Sets schema and name from "schema.name" (brackets and quotes removed) and reports the change.</summary>
    Public Sub SetQueryObject(queryObject As String)
        Dim schema As String = Nothing, name As String = Nothing
        ' Parsing is skipped for an empty argument, so schema and name stay Nothing before bracket
        ' removal.
        If Not String.IsNullOrEmpty(queryObject) Then DbSqlHelper.ParseQueryObject(queryObject, schema, name)
        ObjectSchema = DbSqlHelper.RemoveNameBrackets(schema)
        ObjectName = DbSqlHelper.RemoveNameBrackets(name)
        ' Called after both schema and name are set, so an override sees the new pair together.
        QueryObjectChanged()
    End Sub

    Protected Overridable Sub QueryObjectChanged()
    End Sub

    Public Shared Function EqualSchemaName(objA As IDbObjectInfo, objB As IDbObjectInfo) As Boolean
        ' Two Nothing infos count as equal; exactly one Nothing does not.
        If objA Is Nothing OrElse objB Is Nothing Then Return objA Is objB
        ' Nothing and empty schemas or names count as equal and case is ignored, so (Nothing,
        ' "Orders") matches ("", "ORDERS").
        Return String.Equals(If(objA.ObjectSchema, ""), If(objB.ObjectSchema, ""), StringComparison.OrdinalIgnoreCase) AndAlso
               String.Equals(If(objA.ObjectName, ""), If(objB.ObjectName, ""), StringComparison.OrdinalIgnoreCase)
    End Function

    Public Shared Function EqualSchemaNameType(objA As IDbObjectInfo, objB As IDbObjectInfo) As Boolean
        ' When objA is Nothing, EqualSchemaName has already required objB to be Nothing too, so
        ' the type compare is skipped; otherwise objB is not Nothing either.
        Return EqualSchemaName(objA, objB) AndAlso (objA Is Nothing OrElse
               String.Equals(If(objA.ObjectType.TypeName, ""), If(objB.ObjectType.TypeName, ""), StringComparison.OrdinalIgnoreCase))
    End Function

    Public Shared Function EqualSchemaNameTypeCode(objA As IDbObjectInfo, objB As IDbObjectInfo) As Boolean
        ' Code compares ordinally with case, unlike schema, name and type: two codes that differ
        ' only in case are different.
        Return EqualSchemaNameType(objA, objB) AndAlso (objA Is Nothing OrElse
               String.Equals(If(objA.ObjectCode, ""), If(objB.ObjectCode, ""), StringComparison.Ordinal))
    End Function

End Class

''' <summary>Default field or parameter info; its data type properties come from the connection's server.</summary>
Public MustInherit Class DbFieldBaseInfo : Implements IDbFieldBaseInfo, IDbQueryBuilderField

    ''' <summary>
    ''' Used only by DataTypeProperties, which is Nothing while this is unset.
    ''' </summary>
    Public Property Connection As DbObjectConnection
    Public Property Name As String Implements IDbFieldBaseInfo.Name, IDbQueryBuilderField.Name
    Public Property DataType As String Implements IDbFieldBaseInfo.DataType, IDbQueryBuilderField.DataType
    ''' <summary>
    ''' Size values stay the strings the metadata queries return and reach DbDataTypes as such.
    ''' </summary>
    Public Property MaxLength As String Implements IDbFieldBaseInfo.MaxLength
    Public Property Precision As String Implements IDbFieldBaseInfo.Precision
    Public Property Scale As String Implements IDbFieldBaseInfo.Scale
    Public Property OrdinalPosition As String Implements IDbFieldBaseInfo.OrdinalPosition
    Public Property ParameterMode As String Implements IDbFieldBaseInfo.ParameterMode
    Public Property TranslatedName As String Implements IDbFieldBaseInfo.TranslatedName
    Public Property TranslatedDescription As String Implements IDbFieldBaseInfo.TranslatedDescription
    ''' <summary>
    ''' One instance per field, like DbObjectInfo.ObjectType; the private member below exposes the
    ''' same instance through the interface.
    ''' </summary>
    Public ReadOnly Property ValueQueryType As New DbObjectType
    Private ReadOnly Property IValueQueryType As DbObjectType Implements IDbFieldBaseInfo.ValueQueryType
        Get
            Return ValueQueryType
        End Get
    End Property
    Public Property ValueQuerySchema As String Implements IDbFieldBaseInfo.ValueQuerySchema
    Public Property ValueQueryName As String Implements IDbFieldBaseInfo.ValueQueryName
    Public Property ValueQueryCode As String Implements IDbFieldBaseInfo.ValueQueryCode
    Public Property HasValueNames As Boolean Implements IDbFieldBaseInfo.HasValueNames
    Public Property SkipSelect As Boolean Implements IDbQueryBuilderField.SkipSelect
    Public Property DoNotSave As Boolean Implements IDbQueryBuilderField.DoNotSave
    ''' <summary>The value list (display text, value) loaded by LoadFieldValues.</summary>
    Public ReadOnly Property Values As New List(Of KeyValuePair(Of String, Object))

    Public Sub SetValues(values As IList(Of KeyValuePair(Of String, Object))) Implements IDbFieldBaseInfo.SetValues
        ' Replaces the list's contents, not the list, so references to Values stay valid; Nothing
        ' just empties it.
        Me.Values.Clear()
        If values IsNot Nothing Then Me.Values.AddRange(values)
    End Sub

    Public ReadOnly Property DataTypeProperties As DbDataTypeProperties Implements IDbQueryBuilderField.DataTypeProperties
        Get
            If Connection Is Nothing Then Return Nothing
            ' Resolved on each read from the provider and the stored strings, so it follows any
            ' later change of DataType or sizes.
            Return DbDataTypes.GetDataTypeProperties(Connection.Provider, DataType, MaxLength, Precision, Scale)
        End Get
    End Property

    Public Overridable ReadOnly Property IsNullable As Boolean Implements IDbQueryBuilderField.IsNullable
        Get
            ' Base defaults of nullable and no key, identity or computed flag; DbFieldInfo
            ' overrides them from the server's flags, while parameters keep them.
            Return True
        End Get
    End Property
    Public Overridable ReadOnly Property IsPrimaryKey As Boolean Implements IDbQueryBuilderField.IsPrimaryKey
        Get
            Return False
        End Get
    End Property
    Public Overridable ReadOnly Property IsIdentity As Boolean Implements IDbQueryBuilderField.IsIdentity
        Get
            Return False
        End Get
    End Property
    Public Overridable ReadOnly Property IsComputed As Boolean Implements IDbQueryBuilderField.IsComputed
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property IsOutputParameter As Boolean Implements IDbQueryBuilderField.IsOutputParameter
        Get
            ' Substring match without case: IN OUT, INOUT, OUT and OUTPUT all count, IN does not,
            ' and Nothing gives False.
            Return ParameterMode IsNot Nothing AndAlso ParameterMode.IndexOf("OUT", StringComparison.OrdinalIgnoreCase) >= 0
        End Get
    End Property
    Public ReadOnly Property IsContextParameter As Boolean Implements IDbQueryBuilderField.IsContextParameter
        Get
            Return False
        End Get
    End Property
End Class

''' <summary>Default field info (metadata flags as the server returns them, read as Booleans by the query builders).</summary>
Public Class DbFieldInfo : Inherits DbFieldBaseInfo : Implements IDbFieldInfo2

    Public Property ColumnDefault As String Implements IDbFieldInfo.ColumnDefault
    ''' <summary>
    ''' The server's flag strings, kept as returned; the Boolean overrides below read them.
    ''' </summary>
    Public Property DbIsNullable As String Implements IDbFieldInfo.IsNullable
    Public Property DbIsIdentity As String Implements IDbFieldInfo.IsIdentity
    Public Property DbIsComputed As String Implements IDbFieldInfo.IsComputed
    Public Property DbIsPrimaryKey As String Implements IDbFieldInfo.IsPrimaryKey

    Public Overrides ReadOnly Property IsNullable As Boolean
        Get
            ' An empty or missing flag counts as nullable; any other value goes through
            ' GetBooleanValue.
            Return String.IsNullOrEmpty(DbIsNullable) OrElse DbSqlHelper.GetBooleanValue(DbIsNullable)
        End Get
    End Property
    Public Overrides ReadOnly Property IsPrimaryKey As Boolean
        Get
            ' The other flags have no such default: whatever they hold goes through
            ' GetBooleanValue.
            Return DbSqlHelper.GetBooleanValue(DbIsPrimaryKey)
        End Get
    End Property
    Public Overrides ReadOnly Property IsIdentity As Boolean
        Get
            Return DbSqlHelper.GetBooleanValue(DbIsIdentity)
        End Get
    End Property
    Public Overrides ReadOnly Property IsComputed As Boolean
        Get
            Return DbSqlHelper.GetBooleanValue(DbIsComputed)
        End Get
    End Property
End Class

''' <summary>Default routine parameter info.</summary>
Public Class DbParameterInfo : Inherits DbFieldBaseInfo : Implements IDbParameterInfo
End Class

End Namespace
