Namespace Galtario.Data
    ''' <summary>
    ''' Text file source, addressed only by file name. It has no server, database, credentials,
    ''' schema or stored procedures.
    ''' </summary>
    Public Class DbServerText
        Inherits DbServer

        Public Sub New()
            MyBase.New(DbServerType.Text)

            MyBase.Name = "Text"
            ' ** Connections
            MyBase.DefaultProvider = "Galtario.Data.Text"
            ' ** Connection string capabilities
            Me.IsServerSupported = False
            Me.IsDatabaseSupported = False
            Me.IsDatabaseDiscoverable = False
            Me.IsFileNameSupported = True
            Me.IsIntegratedSecuritySupported = False
            Me.IsIntegratedSecurityByDefault = False
            Me.IsUserNameSupported = False
            Me.IsPasswordSupported = False
            Me.IsPasswordRequired = False
            ' ** Database server capabilities
            Me.IsServerNameCaseSensitive = False
            Me.IsSqlDB = False
            Me.IsStoredProcedureSupported = False
            Me.IsSchemaRequired = False
            Me.IsSchemaSupported = False
            ' ** Format of database elements
            Me.IsDatabaseObjectInUppercase = False
            Me.IsDatabaseObjectInLowercase = False
            Me.IsColumnNameInUppercase = False
            Me.IsColumnNameInLowercase = False
            ' ** Options
            Me.IsHandlers2Supported = False
            ' ** File Selection Dialog
            Me.FileNameFilter = "All files (*.*)|*.*|CSV files (*.csv)|*.csv|XML files (*.xml)|*.xml|HTML files (*.hml;*.html)|*.htm;*.html|JSON files (*.json)|*.json"
            ' ** Formats
            Me.ObjectNameFormat = "{0}"
            Me.ColumnNameFormat = "{0}"
            ' NOTE: Not to be used to access UDTs or DataFileInfoDT
            ' which have to be accessed with default option case
            ' (i.e. as Name, not as "Name" or as NAME)
            Me.ParameterNameFormat = "{0}="
            ' Parameters use the same "{name}" syntax and pattern as OData.
            Me.CodeParameterFormat = "{{{0}}}"
            Me.SqlParameterPattern = "({[\w._][^}]*})"
            Me.ExecuteProcedureFormat = Nothing

            ' ** Register Variant datetype
            Me.RegisterVariantDataType()
        End Sub
    End Class
End Namespace
