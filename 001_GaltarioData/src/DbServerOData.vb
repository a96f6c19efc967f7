' Describes an OData source to the data layer. The constructor marks it as a non-SQL server with
' no database, user name or password, integrated security on by default and a required schema. It
' sets braced {name} parameters, then registers the Edm type map and finally the variant data
' type. All names are used as they are, with no quoting.
Namespace Galtario.Data
    Public Class DbServerOData
        Inherits DbServer

        ''' <summary>
        ''' Every Edm type uses a bare {0} type format and the unquoted column name. Edm.Guid alone
        ''' passes False with its own "{0}" value format, and Edm.Binary is registered as not
        ''' supported, with no column expression or value formats.
        ''' </summary>
        Protected Sub RegisterDataTypes()
            Me.ColumnNameFormat = "{0}"
            Dim parameterFormat As String = "{0}"
            DataTypes.AddDataType("Edm.Int32", DbExcelType.IntegerType, DbType.Int32, "{0}", ColumnNameFormat, True, parameterFormat, "G")
            DataTypes.AddDataType("Edm.Int16", DbExcelType.IntegerType, DbType.Int16, "{0}", ColumnNameFormat, True, parameterFormat, "G")
            DataTypes.AddDataType("Edm.Int64", DbExcelType.IntegerType, DbType.Int64, "{0}", ColumnNameFormat, True, parameterFormat, "G")
            DataTypes.AddDataType("Edm.SByte", DbExcelType.IntegerType, DbType.SByte, "{0}", ColumnNameFormat, True, parameterFormat, "G")
            DataTypes.AddDataType("Edm.Byte", DbExcelType.IntegerType, DbType.Byte, "{0}", ColumnNameFormat, True, parameterFormat, "G")
            DataTypes.AddDataType("Edm.Boolean", DbExcelType.BooleanType, DbType.Boolean, "{0}", ColumnNameFormat, True, parameterFormat, Nothing)

            DataTypes.AddDataType("Edm.Double", DbExcelType.DoubleType, DbType.Double, "{0}", ColumnNameFormat, True, parameterFormat, "G")
            DataTypes.AddDataType("Edm.Float", DbExcelType.DoubleType, DbType.Double, "{0}", ColumnNameFormat, True, parameterFormat, "G")
            DataTypes.AddDataType("Edm.Decimal", DbExcelType.DoubleType, DbType.Decimal, "{0}", ColumnNameFormat, True, parameterFormat, "G")

            DataTypes.AddDataType("Edm.Guid", DbExcelType.GuidType, DbType.Guid, "{0}", ColumnNameFormat, False, "{0}", Nothing)
            DataTypes.AddDataType("Edm.DateTime", DbExcelType.DateTimeType, DbType.DateTime, "{0}", ColumnNameFormat, True, parameterFormat, "yyyy-MM-dd HH:mm:ss")
            ' The zzz specifier writes the offset in hours and minutes, for example "+02:00".
            DataTypes.AddDataType("Edm.DateTimeOffset", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}", ColumnNameFormat, True, parameterFormat, "yyyy-MM-dd HH:mm:ss zzz")
            DataTypes.AddDataType("Edm.Time", DbExcelType.TimeType, DbType.Time, "{0}", ColumnNameFormat, True, parameterFormat, "HH:mm:ss")

            DataTypes.AddDataType("Edm.String", DbExcelType.StringType, DbType.String, "{0}", ColumnNameFormat, True, parameterFormat, Nothing)

            DataTypes.AddDataType("Edm.Binary", DbExcelType.NotSupported, DbType.Binary, "{0}", Nothing, False, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Public, unlike the MySQL constructor. Capabilities and formats are set before
        ''' RegisterDataTypes, and RegisterVariantDataType runs last.
        ''' </summary>
        Public Sub New()
            MyBase.New(DbServerType.OData)

            MyBase.Name = "OData"
            ' ** Connections
            MyBase.DefaultProvider = "Galtario.Data.Web"
            ' ** Connection string capabilities
            Me.IsServerSupported = True
            Me.IsDatabaseSupported = False
            Me.IsDatabaseDiscoverable = False
            Me.IsFileNameSupported = False
            Me.IsIntegratedSecuritySupported = True
            Me.IsIntegratedSecurityByDefault = True
            Me.IsUserNameSupported = False
            Me.IsPasswordSupported = False
            Me.IsPasswordRequired = False
            ' ** Database server capabilities
            Me.IsServerNameCaseSensitive = True
            Me.IsSqlDB = False
            Me.IsStoredProcedureSupported = True
            Me.IsSchemaRequired = True
            Me.IsSchemaSupported = True
            ' ** Format of database elements
            Me.IsDatabaseObjectInUppercase = False
            Me.IsDatabaseObjectInLowercase = False
            Me.IsColumnNameInUppercase = False
            Me.IsColumnNameInLowercase = False
            ' ** Options
            Me.IsHandlers2Supported = False
            ' ** File Selection Dialog
            Me.FileNameFilter = FileNameFilter
            ' ** Formats
            Me.ObjectNameFormat = "{0}"
            Me.ColumnNameFormat = "{0}"
            ' NOTE: Not to be used to access UDTs or DataFileInfoDT
            ' which have to be accessed with default option case
            ' (i.e. as Name, not as "Name" or as NAME)
            Me.ParameterNameFormat = "{0}="
            ' Doubled braces are literal braces, so id becomes "{id}".
            Me.CodeParameterFormat = "{{{0}}}"
            ' Captures a whole braced name that starts with a word character, dot or underscore,
            ' for example "{Order.Id}".
            Me.SqlParameterPattern = "({[\w._][^}]*})"
            ' No procedure call format is set for this server.
            Me.ExecuteProcedureFormat = Nothing

            ' ** Data types
            RegisterDataTypes()

            ' ** Register Variant datetype
            Me.RegisterVariantDataType()
        End Sub
    End Class
End Namespace
