' Builds the list of database connection choices by merging four sources: the ADO.NET factories
' registered in configuration, the OLE DB providers reported by OleDbEnumerator, the ODBC drivers
' in the registry, and the system and user ODBC data sources. GetProviders filters each source by
' name prefix. It returns pairs whose key is an ADO.NET invariant name or a connection-string
' fragment ("Provider=", "Driver=", "DSN=") and whose value is a display name. Each helper returns
' an empty collection for the failure it handles (configuration error, no OLE DB support, missing
' registry key), so the merged list just gets shorter. Every member is Shared and the constructor
' is private.
Imports Microsoft.Win32
Imports System
Imports System.Collections.Generic
Imports System.Collections
Imports System.Data
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Configuration

Namespace Galtario.Data
Friend NotInheritable Class DbProviderList

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Result order is ADO.NET entries, then OLE DB providers, then ODBC drivers, then system DSNs,
    ''' then user DSNs; a DSN name found in both hives is added twice.
    ''' </summary>
    Friend Shared Function GetProviders() As IList(Of KeyValuePair(Of String, String))
        Dim result As New List(Of KeyValuePair(Of String, String))

        'select all registered ADO.NET providers
        Dim provider As KeyValuePair(Of String, String)
        For Each provider In NetProviderFactoryClasses()
            ' Prefix tests also keep versioned or suffixed invariant names; for example
            ' "System.Data.SqlServerCe.4.0" passes the "System.Data.SqlServerCe." test.
            If provider.Key.StartsWith("System.Data.SqlClient", StringComparison.OrdinalIgnoreCase) OrElse _
                provider.Key.StartsWith("System.Data.SqlServerCe.", StringComparison.OrdinalIgnoreCase) OrElse _
                provider.Key.StartsWith("MySql.Data.MySqlClient", StringComparison.OrdinalIgnoreCase) OrElse _
                provider.Key.StartsWith("Oracle.DataAccess.Client", StringComparison.OrdinalIgnoreCase) OrElse _
                provider.Key.StartsWith("IBM.Data.DB2", StringComparison.OrdinalIgnoreCase) OrElse _
                provider.Key.StartsWith("Npgsql", StringComparison.OrdinalIgnoreCase) OrElse _
                provider.Key.StartsWith("System.Data.SQLite", StringComparison.OrdinalIgnoreCase) OrElse _
                provider.Key.StartsWith("NuoDb.Data.Client", StringComparison.OrdinalIgnoreCase) Then
                result.Add(New KeyValuePair(Of String, String)(provider.Key, provider.Value))
            End If
        Next

        For Each provider In OleDbProviderDictionary()
            If provider.Key.StartsWith("SQLOLEDB", StringComparison.OrdinalIgnoreCase) OrElse _
                provider.Key.StartsWith("SQLNCLI", StringComparison.OrdinalIgnoreCase) OrElse _
                provider.Key.StartsWith("MICROSOFT.SQLSERVER.CE.OLEDB", StringComparison.OrdinalIgnoreCase) OrElse _
                provider.Key.StartsWith("ORAOLEDB", StringComparison.OrdinalIgnoreCase) OrElse _
                provider.Key.StartsWith("MSDAORA", StringComparison.OrdinalIgnoreCase) OrElse _
                provider.Key.StartsWith("IBMDADB2", StringComparison.OrdinalIgnoreCase) OrElse _
                provider.Key.StartsWith("SQLNCLI", StringComparison.OrdinalIgnoreCase) OrElse _
                provider.Key.StartsWith("DB2OLEDB", StringComparison.OrdinalIgnoreCase) Then
                ' OLE DB keys get "Provider=" in front so they can be used as a connection-string
                ' fragment; the value is the provider description from the enumerator.
                result.Add(New KeyValuePair(Of String, String)("Provider=" & provider.Key, provider.Value))
            End If
        Next

        ' A driver is kept if it matches a listed prefix, or else if its name does not contain
        ' "Microsoft" and does not start with "NuoDB ODBC". So "Microsoft ODBC for Oracle" is kept
        ' by the first test, while a driver named "Microsoft Access Driver" is dropped.
        For Each item In OdbcDriverList()
            If item.StartsWith("SQL SERVER", StringComparison.OrdinalIgnoreCase) OrElse _
                item.StartsWith("MICROSOFT ODBC FOR ORACLE", StringComparison.OrdinalIgnoreCase) OrElse _
                item.StartsWith("IBM DB2 ODBC DRIVER", StringComparison.OrdinalIgnoreCase) OrElse _
                item.StartsWith("MariaDB ODBC", StringComparison.OrdinalIgnoreCase) OrElse _
                item.StartsWith("MySQL ODBC", StringComparison.OrdinalIgnoreCase) OrElse _
                item.StartsWith("PostgreSQL ", StringComparison.OrdinalIgnoreCase) OrElse _
                item.StartsWith("SQLite ODBC ", StringComparison.OrdinalIgnoreCase) OrElse _
                item.StartsWith("SQLite3 ODBC ", StringComparison.OrdinalIgnoreCase) Then
                result.Add(New KeyValuePair(Of String, String)("Driver=" & item, item))
            ElseIf item.IndexOf("Microsoft", StringComparison.OrdinalIgnoreCase) < 0 AndAlso _
                    Not item.StartsWith("NuoDB ODBC", StringComparison.OrdinalIgnoreCase) Then
                result.Add(New KeyValuePair(Of String, String)("Driver=" & item, item))
            End If
        Next
        ' System and user DSNs are listed without filtering, keyed as "DSN=" plus the data source
        ' name.
        For Each item In OdbcSystemDsnList()
            result.Add(New KeyValuePair(Of String, String)("DSN=" & item, item))
        Next
        For Each item In OdbcUserDsnList()
            result.Add(New KeyValuePair(Of String, String)("DSN=" & item, item))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Maps each factory row's InvariantName to its display Name. A ConfigurationException is
    ''' traced and whatever was collected before it is returned. Only that exception type is caught,
    ''' so the ArgumentException that Dictionary.Add raises for a repeated invariant name is not.
    ''' </summary>
    Private Shared Function NetProviderFactoryClasses() As IDictionary(Of String, String)
        'select all providers using a table of classes
        Dim result As New Dictionary(Of String, String)
        Try
            Dim factories = DbProviderFactories.GetFactoryClasses()
            For Each row As DataRow In factories.Rows
                result.Add(CStr(row.Item("InvariantName")), CStr(row.Item("Name")))
            Next
        Catch cfgException As ConfigurationException
            Trace.WriteLine(cfgException.Message & vbCrLf & _
                            cfgException.StackTrace)
        End Try

        Return result
    End Function

    Friend Shared Function OleDbProviderDictionary() As IDictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)

        Dim enumerator As New OleDbEnumerator
        Dim sources As DataTable
        Try
            sources = enumerator.GetElements()
        Catch ex As NotImplementedException
            ' Mono has no OLE DB: no OLE DB provider is listed.
            Return result
        End Try
        For Each row As DataRow In sources.Rows
            ' Rows of other source types are skipped; assigning through the indexer means a
            ' repeated SOURCES_NAME overwrites the earlier description instead of throwing.
            If CInt(row("SOURCES_TYPE")) = 1 Then
                'data provider
                result(CStr(row("SOURCES_NAME"))) = CStr(row("SOURCES_DESCRIPTION"))
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' The three ODBC lists return the value names under each key, which are the driver or data
    ''' source names; the value data is not read.
    ''' </summary>
    Friend Shared Function OdbcDriverList() As IList(Of String)
        Return RegistryValueList("HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBCINST.INI\ODBC Drivers")
    End Function

    Friend Shared Function OdbcSystemDsnList() As IList(Of String)
        Return RegistryValueList("HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBC.INI\ODBC Data Sources")
    End Function

    Friend Shared Function OdbcUserDsnList() As IList(Of String)
        Return RegistryValueList("HKEY_CURRENT_USER\Software\ODBC\ODBC.INI\ODBC Data Sources")
    End Function

    ''' <summary>
    ''' Takes a path such as "HKEY_LOCAL_MACHINE\SOFTWARE\ODBC" and returns the value names of its
    ''' last key. The first segment picks the hive, ignoring case. An unknown hive or a missing key
    ''' anywhere along the path gives an empty list.
    ''' </summary>
    Private Shared Function RegistryValueList(ByVal key As String) As IList(Of String)
        Dim result As New List(Of String)

        Dim keys() As String = key.Split("\"c)
        Dim subkey As RegistryKey
        Select Case UCase(keys(0))
            Case "HKEY_LOCAL_MACHINE"
                subkey = Registry.LocalMachine
            Case "HKEY_CURRENT_USER"
                subkey = Registry.CurrentUser
            Case "HKEY_CLASSES_ROOT"
                subkey = Registry.ClassesRoot
            Case "HKEY_CURRENT_CONFIG"
                subkey = Registry.CurrentConfig
            Case Else
                'unknown sub-root key
                Return result
        End Select
        ' Opens one segment at a time and closes each intermediate key once its child is open; the
        ' hive root from the Registry class is never closed here.
        For i = 1 To keys.Length - 1
            Dim parent As RegistryKey = subkey
            subkey = parent.OpenSubKey(keys(i))
            If i > 1 Then parent.Close()
            If subkey Is Nothing Then
                'no entries
                Return result
            End If
        Next
        ' The last key is closed in Finally, even if reading its value names throws.
        Try
            For Each value In subkey.GetValueNames()
                result.Add(value)
            Next
        Finally
            subkey.Close()
        End Try
        Return result
    End Function
End Class
End Namespace
