Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ConnectionManager.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property ConnectionManager() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("ConnectionManager", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to SELECT CURRENT_SERVER SERVER_NAME FROM SYSIBM.SYSDUMMY1.
        '''</summary>
        Friend ReadOnly Property Db2GetDatabaseName() As String
            Get
                Return ResourceManager.GetString("Db2GetDatabaseName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to SELECT SCHEMANAME AS SCHEMA_NAME FROM SYSCAT.SCHEMATA WHERE SCHEMANAME NOT LIKE &apos;SYS%&apos; ORDER BY 1.
        '''</summary>
        Friend ReadOnly Property Db2GetDatabases() As String
            Get
                Return ResourceManager.GetString("Db2GetDatabases", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property help() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("help", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property logo_en() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("logo_en", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to SELECT DATABASE() DATABASE_NAME.
        '''</summary>
        Friend ReadOnly Property MySqlGetDatabaseName() As String
            Get
                Return ResourceManager.GetString("MySqlGetDatabaseName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to SELECT IFNULL(TABLE_SCHEMA, &apos;&apos;) DATABASE_NAME FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_TYPE = &apos;BASE TABLE&apos; GROUP BY TABLE_SCHEMA ORDER BY TABLE_SCHEMA.
        '''</summary>
        Friend ReadOnly Property MySqlGetDatabases() As String
            Get
                Return ResourceManager.GetString("MySqlGetDatabases", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to select sys_context(&apos;USERENV&apos;, &apos;DB_NAME&apos;) DATABASE_NAME FROM DUAL.
        '''</summary>
        Friend ReadOnly Property OraGetDatabaseName() As String
            Get
                Return ResourceManager.GetString("OraGetDatabaseName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to select distinct USERNAME DATABASE_NAME FROM MDSYS.SDO_COORD_AXIS_NAME_TL ORDER BY DATABASE_NAME.
        '''</summary>
        Friend ReadOnly Property OraGetDatabases() As String
            Get
                Return ResourceManager.GetString("OraGetDatabases", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to SELECT &apos;BBDD&apos;.
        '''</summary>
        Friend ReadOnly Property SqlCeGetDatabaseName() As String
            Get
                Return ResourceManager.GetString("SqlCeGetDatabaseName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to SELECT DB_NAME() DATABASE_NAME.
        '''</summary>
        Friend ReadOnly Property SqlGetDatabaseName() As String
            Get
                Return ResourceManager.GetString("SqlGetDatabaseName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to SELECT NAME DATABASE_NAME FROM SYS.DATABASES WHERE SOURCE_DATABASE_ID IS NULL ORDER BY NAME.
        '''</summary>
        Friend ReadOnly Property SqlGetDatabases() As String
            Get
                Return ResourceManager.GetString("SqlGetDatabases", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to SELECT NAME DATABASE_NAME FROM SYSDATABASES ORDER BY NAME.
        '''</summary>
        Friend ReadOnly Property SqlGetDatabasesAzure() As String
            Get
                Return ResourceManager.GetString("SqlGetDatabasesAzure", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to SELECT current_schema DATABASE_NAME.
        '''</summary>
        Friend ReadOnly Property NuoDbGetDatabaseName() As String
            Get
                Return ResourceManager.GetString("NuoDbGetDatabaseName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to SELECT DISTINCT schema_name DATABASE_NAME FROM system.SCHEMA_INFO A WHERE deletedness = 0 ORDER BY 1.
        '''</summary>
        Friend ReadOnly Property NuoDbGetDatabases() As String
            Get
                Return ResourceManager.GetString("NuoDbGetDatabases", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to SELECT CURRENT_SCHEMA DATABASE_NAME .
        '''</summary>
        Friend ReadOnly Property PostgreSqlGetDatabaseName() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetDatabaseName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to SELECT schema_name DATABASE_NAME FROM information_schema.schemata WHERE NOT schema_name LIKE &apos;pg_%&apos; and schema_name &lt;&gt; &apos;information_schema&apos; ORDER BY schema_name.
        '''</summary>
        Friend ReadOnly Property PostgreSqlGetDatabases() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetDatabases", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
