' Describes one way to reach a database: a provider name and ID, its class type, its provider
' type, and the DbServer that DbServerFactory returns for a server type. The Friend constructor is
' the one that fills in the identity and the server. It sets the publish-wizard and query-table
' flags once from the class and provider types, and they cannot be changed afterwards.
' ExecuteFormat gets its statement templates from that server. The Dsn* properties pass ProviderID
' to OdbcTools on every read instead of keeping the results.
Imports System.Reflection
Imports System.Runtime.CompilerServices

Namespace Galtario.Data
<DebuggerDisplay("ProviderName: {ProviderName}")> _
Public Class DbProvider

    Private _ProviderName As String

    Private _ProviderID As String

    Private _ProviderClassType As DbProviderClassType

    Private _ProviderType As DbProviderType

    Private _Server As DbServer

    ''' <summary>
    ''' Defaults to True; the constructor clears it for the GaltarioWeb, GaltarioText and DB2OleDbMS
    ''' provider types.
    ''' </summary>
    Private _ShowInPublishWizard As Boolean = True

    ''' <summary>
    ''' Defaults to True; the constructor clears it for every .NET-class provider and for the
    ''' SqlServerCeOleDb, GaltarioWeb and GaltarioText provider types.
    ''' </summary>
    Private _IsQueryTableSupported As Boolean = True

    Private _ProviderGenericID As String

    Private _ShowInConnectionWizard As Boolean

    Private _Description As String

    Private _Installed As Boolean


    ''' <summary>
    ''' Formats the identity fields and the server's type for trace output; it reads
    ''' _Server.ServerType, so it needs the server that only the Friend constructor sets.
    ''' </summary>
    Public Function DebugName() As String
        Return String.Format(System.Globalization.CultureInfo.InvariantCulture, _
                             "DbProvider({0}, {1}, {2}, {3}, {4})", _
                             _ProviderName, _ProviderID, _
                             _ProviderClassType, _ProviderType, _Server.ServerType)
    End Function

    ''' <summary>
    ''' Two Nothing references compare equal and one Nothing compares unequal; otherwise only
    ''' ProviderName and ProviderID are compared, ignoring case, so "SQLOLEDB" and "sqloledb" with
    ''' the same name match whatever their class, provider or server type.
    ''' </summary>
    Public Shared Function Equals(objA As DbProvider, objB As DbProvider) As Boolean
        If objA Is Nothing AndAlso objB Is Nothing Then
            Return True
        ElseIf objA Is Nothing OrElse objB Is Nothing Then
            Return False
        Else
            Return String.Equals(objA.ProviderName, objB.ProviderName, _
                                 StringComparison.OrdinalIgnoreCase) AndAlso _
                   String.Equals(objA.ProviderID, objB.ProviderID, _
                                 StringComparison.OrdinalIgnoreCase)
        End If
    End Function

    ''' <summary>
    ''' Sets only the wizard defaults; ProviderName, ProviderID and Server remain Nothing on an
    ''' instance built this way.
    ''' </summary>
    Private Sub New()
        ShowInConnectionWizard = True
        Installed = False
    End Sub

    Friend Sub New(providerName As String, providerID As String, _
                   providerClassType As DbProviderClassType, _
                   providerType As DbProviderType, _
                   serverType As DbServerType)
        ShowInConnectionWizard = True
        Installed = False
        _ProviderName = providerName
        _ProviderID = providerID
        _ProviderClassType = providerClassType
        _ProviderType = providerType
        ' The checks below use _Server.ServerType from this factory result, not the serverType
        ' argument.
        _Server = DbServerFactory.GetServer(serverType)
        ' The generic ID starts out equal to the specific ID; the public setter can replace it
        ' later.
        ProviderGenericID = providerID
        ' .NET-class providers for SQL Server are hidden from the connection wizard; every other
        ' combination keeps the default of True set above.
        If providerClassType = DbProviderClassType.Net AndAlso _
           _Server.ServerType = DbServerType.SqlServer Then
            ShowInConnectionWizard = False
        End If
        If providerType = DbProviderType.GaltarioWeb OrElse _
           providerType = DbProviderType.GaltarioText OrElse _
           providerType = DbProviderType.DB2OleDbMS Then
            _ShowInPublishWizard = False
        End If
        If _ProviderClassType = DbProviderClassType.Net OrElse _
           _ProviderType = DbProviderType.SqlServerCeOleDb OrElse _
           _ProviderType = DbProviderType.GaltarioWeb OrElse _
           _ProviderType = DbProviderType.GaltarioText Then
            _IsQueryTableSupported = False
        End If
        ' DebugName is formatted only when the factory's provider trace is enabled.
        If DbServerFactory.TraceProvider.Enabled Then
            Trace.WriteLine(String.Format(System.Globalization.CultureInfo.InvariantCulture, _
                                          "DbProvider created: {0}", DebugName()))
        End If
    End Sub

    <Obfuscation(Exclude:=False, Feature:="-rename")> _
    Public ReadOnly Property ProviderName() As String
        Get
            Return _ProviderName
        End Get
    End Property

    <Obfuscation(Exclude:=False, Feature:="-rename")> _
    Public ReadOnly Property ProviderID() As String
        Get
            Return _ProviderID
        End Get
    End Property

    <Obfuscation(Exclude:=False, Feature:="-rename")> _
    Public Property ProviderGenericID() As String
        Get
            Return _ProviderGenericID
        End Get
        Set(value As String)
            _ProviderGenericID = value
        End Set
    End Property

    <Obfuscation(Exclude:=False, Feature:="-rename")> _
    Public ReadOnly Property ProviderClassType() As DbProviderClassType
        Get
            Return _ProviderClassType
        End Get
    End Property

    <Obfuscation(Exclude:=False, Feature:="-rename")> _
    Public ReadOnly Property ProviderType() As DbProviderType
        Get
            Return _ProviderType
        End Get
    End Property

    Public ReadOnly Property Server() As DbServer
        Get
            Return _Server
        End Get
    End Property

    ''' <summary>
    ''' Asks the server for the execute template of an object type; .NET-class providers ask for the
    ''' key with "_NET" appended, so "PROCEDURE" becomes "PROCEDURE_NET", and every other class type
    ''' uses the bare key.
    ''' </summary>
    Public Function ExecuteFormat(objectType As String) As String
        Select Case _ProviderClassType
            Case DbProviderClassType.Net
                Return Server.ExecuteFormat(objectType & "_NET")
            Case Else
                Return Server.ExecuteFormat(objectType)
        End Select
    End Function

    Public Property ShowInConnectionWizard() As Boolean
        Get
            Return _ShowInConnectionWizard
        End Get
        Set(value As Boolean)
            _ShowInConnectionWizard = value
        End Set
    End Property

    Public ReadOnly Property ShowInPublishWizard() As Boolean
        Get
            Return _ShowInPublishWizard
        End Get
    End Property

    <Obfuscation(Exclude:=False, Feature:="-rename")> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(value As String)
            _Description = value
        End Set
    End Property

    <Obfuscation(Exclude:=False, Feature:="-rename")> _
    Public Property Installed() As Boolean
        Get
            Return _Installed
        End Get
        Set(value As Boolean)
            _Installed = value
        End Set
    End Property

    Public ReadOnly Property IsQueryTableSupported() As Boolean
        Get
            Return _IsQueryTableSupported
        End Get
    End Property

    <Obfuscation(Exclude:=False, Feature:="-rename")> _
    Public ReadOnly Property IsDsn() As Boolean
        Get
            ' True only for the Dsn class type; the Dsn* properties below are lookups keyed by
            ' ProviderID.
            Return ProviderClassType = DbProviderClassType.Dsn
        End Get
    End Property

    <Obfuscation(Exclude:=False, Feature:="-rename")> _
    Public ReadOnly Property DsnServer() As String
        Get
            ' Each Dsn* getter asks OdbcTools again with ProviderID on every read; nothing is kept
            ' in this object.
            Return OdbcTools.DsnServer(_ProviderID)
        End Get
    End Property

    <Obfuscation(Exclude:=False, Feature:="-rename")> _
    Public ReadOnly Property DsnDatabase() As String
        Get
            Return OdbcTools.DsnDatabase(_ProviderID)
        End Get
    End Property

    <Obfuscation(Exclude:=False, Feature:="-rename")> _
    Public ReadOnly Property DsnIntegratedSecurity() As Boolean
        Get
            Return OdbcTools.DsnIntegratedSecurity(_ProviderID)
        End Get
    End Property

    <Obfuscation(Exclude:=False, Feature:="-rename")> _
    Public ReadOnly Property DsnUserName() As String
        Get
            Return OdbcTools.DsnUserName(_ProviderID)
        End Get
    End Property

    <Obfuscation(Exclude:=False, Feature:="-rename")> _
    Public ReadOnly Property DsnPassword() As String
        Get
            Return OdbcTools.DsnPassword(_ProviderID)
        End Get
    End Property

End Class
End Namespace
