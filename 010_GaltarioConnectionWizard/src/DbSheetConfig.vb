Imports System
Imports Galtario.Core
Imports Galtario.Data

''' <summary>
''' Represents data of a sheet of a workbook.
''' </summary>
''' <remarks></remarks>
Public Class DbSheetConfig
    Private _SheetName As String
    Private _ObjectSchema As String
    Private _ObjectName As String
    Private _QueryType As String
    Private _QueryList As String
    Private _QueryLocked As Boolean
    Private _Found As Boolean

#Region "Properties"
    ''' <summary>
    ''' Gets or sets the name of the sheet.
    ''' </summary>
    ''' <value>A String containing the name of the sheet.</value>
    ''' <returns>A String containing the name of the sheet.</returns>
    ''' <remarks></remarks>
    <Reflection.Obfuscation(Exclude:=False, Feature:="-rename")>
    Public Property SheetName() As String
        Get
            Return _SheetName
        End Get
        Set(ByVal value As String)
            _SheetName = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the schema of the object.
    ''' </summary>
    ''' <value>A String containing the schema of the object.</value>
    ''' <returns>A String containing the schema of the object.</returns>
    ''' <remarks></remarks>
    <Reflection.Obfuscation(Exclude:=False, Feature:="-rename")>
    Public Property ObjectSchema() As String
        Get
            Return _ObjectSchema
        End Get
        Set(ByVal value As String)
            _ObjectSchema = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the name of the object.
    ''' </summary>
    ''' <value>A String containing the name of the object.</value>
    ''' <returns>A String containing the name of the object.</returns>
    ''' <remarks></remarks>
    <Reflection.Obfuscation(Exclude:=False, Feature:="-rename")>
    Public Property ObjectName() As String
        Get
            Return _ObjectName
        End Get
        Set(ByVal value As String)
            _ObjectName = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the type of the query.
    ''' </summary>
    ''' <value>A String containing the type of the query.</value>
    ''' <returns>A String containing the type of the query.</returns>
    ''' <remarks></remarks>
    <Reflection.Obfuscation(Exclude:=False, Feature:="-rename")>
    Public Property QueryType() As String
        Get
            Return _QueryType
        End Get
        Set(ByVal value As String)
            _QueryType = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a string containing the list of columns to add/include.
    ''' </summary>
    ''' <value>A String containing the list of columns.</value>
    ''' <returns>A String containing the list of columns.</returns>
    ''' <remarks></remarks>
    <Reflection.Obfuscation(Exclude:=False, Feature:="-rename")>
    Public Property QueryList() As String
        Get
            Return _QueryList
        End Get
        Set(ByVal value As String)
            _QueryList = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets whether the parameter form must be hidden or not.
    ''' </summary>
    ''' <value>True if the parameter form must be hidden, false otherwise.</value>
    ''' <returns>True if the parameter form must be hidden, false otherwise.</returns>
    ''' <remarks></remarks>
    <Reflection.Obfuscation(Exclude:=False, Feature:="-rename")>
    Public Property QueryLocked() As Boolean
        Get
            Return _QueryLocked
        End Get
        Set(ByVal value As Boolean)
            _QueryLocked = value
        End Set
    End Property
    ''' <summary>
    ''' Specifies if the database object exists or not.
    ''' </summary>
    ''' <value>True if the object exists, false otherwise.</value>
    ''' <returns>True if the object exists, false otherwise.</returns>
    ''' <remarks></remarks>
    <Reflection.Obfuscation(Exclude:=False, Feature:="-rename")>
    Public Property Found() As Boolean
        Get
            Return _Found
        End Get
        Set(ByVal value As Boolean)
            _Found = value
        End Set
    End Property
#End Region

#Region "Readonly fields"
    ''' <summary>
    ''' Gets a string containing the text representation of the Found property.
    ''' </summary>
    ''' <value>The status of the sheet.</value>
    ''' <returns>A string containing the status of the worksheet (Found or Not found).</returns>
    ''' <remarks></remarks>
    <Reflection.Obfuscation(Exclude:=False, Feature:="-rename")>
    Public ReadOnly Property Status() As String
        Get
            ' The status text is localized from the Found flag and has only two values.
            If Found Then
                Return LocalizationManager.GetString("Found")
            End If
            Return LocalizationManager.GetString("Not found")
        End Get
    End Property
    ''' <summary>
    ''' Gets or sets the schema and the name of the object connected with the specified sheet.
    ''' </summary>
    ''' <value>schema.objectName or objectName if no schema is required.</value>
    ''' <returns>schema.objectName or objectName if not schema is required.</returns>
    ''' <remarks></remarks>
    <Reflection.Obfuscation(Exclude:=False, Feature:="-rename")>
    Public Property QueryObject() As String
        Get
            ' QueryObject is derived from ObjectSchema and ObjectName and is not stored itself.
            ' Changing either part changes this value.
            Return FormatQueryObject(ObjectSchema, ObjectName)
        End Get
        Set(ByVal value As String)
            ' Setting QueryObject splits the text into ObjectSchema and ObjectName.
            DbSqlHelper.ParseQueryObject(value, ObjectSchema, ObjectName)
        End Set
    End Property
    ''' <summary>
    ''' Returns the schema and the name of the object connected with the specified sheet pasing the schemaName and the objectName.
    ''' </summary>
    ''' <param name="schema">The name of the schema.</param>
    ''' <param name="name">The name of the object.</param>
    ''' <returns>schema.objectName or objectName if no schema is required.</returns>
    ''' <remarks></remarks>
    <Reflection.Obfuscation(Exclude:=False, Feature:="-rename")>
    Friend Shared Function FormatQueryObject(ByVal schema As String, ByVal name As String) As String
        ' Without a schema the name is returned alone. For example, ("dbo", "Sales") gives
        ' "dbo.Sales" and ("", "Sales") gives "Sales".
        If String.IsNullOrEmpty(schema) Then
            Return name
        End If
        ' This format is also the lookup key in UpdateObjectInfoFromDatabase, so the two must stay
        ' identical.
        Return schema & "." & name
    End Function
#End Region

End Class
