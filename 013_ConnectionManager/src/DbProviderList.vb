' Gathers the providers visible on this machine as pairs of a connection-string fragment and a
' display name. GetProviders reads five sources in a fixed order: registered .NET provider
' factories, enumerated OLE DB providers, installed ODBC drivers, system DSNs and then user DSNs.
' The .NET and OLE DB entries are filtered by name prefix. The ODBC names are registry value names
' read by RegistryValueList, which walks a backslash-separated key path.
Imports System
Imports System.Collections.Generic
Imports System.Configuration
Imports System.Data
Imports System.Data.Common
Imports System.Data.OleDb

Friend NotInheritable Class DbProviderList
	Private Sub New()

	End Sub

	Friend Shared Function GetProviders() As IList(Of KeyValuePair(Of String, String))
		Dim ListProviders As New List(Of KeyValuePair(Of String, String))()

		For Each OP As KeyValuePair(Of String, String) In NetProviderFactoryClasses()
			' Matching .NET factories keep the bare invariant name as their key, unlike the
			' prefixed keys added below.
			If OP.Key.StartsWith("System.Data.SqlClient", StringComparison.OrdinalIgnoreCase) OrElse OP.Key.StartsWith("System.Data.SqlServerCe.", StringComparison.OrdinalIgnoreCase) OrElse OP.Key.StartsWith("MySql.Data.MySqlClient", StringComparison.OrdinalIgnoreCase) OrElse OP.Key.StartsWith("Oracle.DataAccess.Client", StringComparison.OrdinalIgnoreCase) OrElse OP.Key.StartsWith("IBM.Data.DB2", StringComparison.OrdinalIgnoreCase) OrElse OP.Key.StartsWith("Npgsql",StringComparison.OrdinalIgnoreCase) OrElse OP.Key.StartsWith("NuoDb.Data.Client", StringComparison.OrdinalIgnoreCase) Then
				ListProviders.Add(New KeyValuePair(Of String, String)(OP.Key, OP.Value))
			End If
		Next

		For Each OP As KeyValuePair(Of String, String) In OleDbProviderDictionary()
			' OLE DB keys get 'Provider=' placed in front of the enumerated name.
			If OP.Key.StartsWith("SQLOLEDB", StringComparison.OrdinalIgnoreCase) OrElse OP.Key.StartsWith("SQLNCLI", StringComparison.OrdinalIgnoreCase) OrElse OP.Key.StartsWith("MICROSOFT.SQLSERVER.CE.OLEDB", StringComparison.OrdinalIgnoreCase) OrElse OP.Key.StartsWith("ORAOLEDB", StringComparison.OrdinalIgnoreCase) OrElse OP.Key.StartsWith("MSDAORA", StringComparison.OrdinalIgnoreCase) OrElse OP.Key.StartsWith("IBMDADB2", StringComparison.OrdinalIgnoreCase) OrElse OP.Key.StartsWith("SQLNCLI", StringComparison.OrdinalIgnoreCase) OrElse OP.Key.StartsWith("DB2OLEDB", StringComparison.OrdinalIgnoreCase) Then
				ListProviders.Add(New KeyValuePair(Of String, String)("Provider=" + OP.Key, OP.Value))
			End If
		Next

		For Each OP As String In OdbcDriverList()
			' The order of the tests matters: a listed name is kept first, so 'Microsoft ODBC for
			' Oracle' is added even though it contains 'Microsoft'. Other names containing
			' 'Microsoft' or starting with 'NuoDB ODBC' are dropped, and every remaining driver is
			' added.
			If OP.StartsWith("SQL SERVER", StringComparison.OrdinalIgnoreCase) OrElse OP.StartsWith("MICROSOFT ODBC FOR ORACLE", StringComparison.OrdinalIgnoreCase) OrElse OP.StartsWith("IBM DB2 ODBC DRIVER", StringComparison.OrdinalIgnoreCase) OrElse OP.StartsWith("MariaDB ODBC",StringComparison.OrdinalIgnoreCase) OrElse OP.StartsWith("MySQL ODBC", StringComparison.OrdinalIgnoreCase) OrElse OP.StartsWith("PostgreSQL ", StringComparison.OrdinalIgnoreCase)  Then
				ListProviders.Add(New KeyValuePair(Of String, String)("Driver=" + OP, OP))
               ElseIf OP.IndexOf("Microsoft", System.StringComparison.OrdinalIgnoreCase) >= 0 OrElse OP.StartsWith("NuoDB ODBC", StringComparison.OrdinalIgnoreCase) Then
                   'skipping these
               Else
                   ListProviders.Add(New KeyValuePair(Of String, String)("Driver=" + OP, OP))
			End If
		Next

		' A name found among both system and user DSNs is added twice with the same 'DSN=' key; no
		' step removes duplicates.
		For Each OP As String In OdbcSystemDsnList()
			ListProviders.Add(New KeyValuePair(Of String, String)("DSN=" + OP, OP))
		Next

		For Each OP As String In OdbcUserDsnList()
			ListProviders.Add(New KeyValuePair(Of String, String)("DSN=" + OP, OP))
		Next

		Return ListProviders
	End Function

	Private Shared Function NetProviderFactoryClasses() As IDictionary(Of String, String)
		Dim providers As New Dictionary(Of String, String)()

		Try
			Dim DT As DataTable = DbProviderFactories.GetFactoryClasses()
			' Dictionary.Add throws on a repeated invariant name. Only a ConfigurationException is
			' caught, and in that case the entries added before it are returned, possibly none.
			For Each DR As DataRow In DT.Rows
				providers.Add(CStr(DR("InvariantName")), CStr(DR("Name")))
			Next
		Catch ex As ConfigurationException
		End Try
		Return providers
	End Function

	Friend Shared Function OleDbProviderDictionary() As IDictionary(Of String, String)
		Dim B As New Dictionary(Of String, String)()
		Dim OE As New OleDbEnumerator()
		Dim DT As DataTable = OE.GetElements()
		For Each DR As DataRow In DT.Rows
			' Only rows whose SOURCES_TYPE is 1 are kept; indexer assignment lets a repeated
			' SOURCES_NAME overwrite the earlier description instead of throwing.
			If CInt(DR("SOURCES_TYPE")) = 1 Then
				B(CStr(DR("SOURCES_NAME"))) = CStr(DR("SOURCES_DESCRIPTION"))
			End If
		Next
		Return B
	End Function

	Friend Shared Function OdbcDriverList() As IList(Of String)
		Return RegistryValueList("HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBCINST.INI\ODBC Drivers")
	End Function

	Friend Shared Function OdbcSystemDsnList() As IList(Of String)
		Return RegistryValueList("HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBC.INI\ODBC Data Sources")
	End Function

	Friend Shared Function OdbcUserDsnList() As IList(Of String)
		Return RegistryValueList("HKEY_CURRENT_USER\Software\ODBC\ODBC.INI\ODBC Data Sources")
	End Function

	Private Shared Function RegistryValueList(ByVal key As String) As IList(Of String)
		Dim B As New List(Of String)()

		Dim S As String() = key.Split(New Char() {"\"c})
		Dim RK As Microsoft.Win32.RegistryKey
		' The first path segment picks the hive, matched without regard to case through UCase; an
		' unrecognised hive yields an empty list.
		Select Case UCase(S(0))
			Case "HKEY_LOCAL_MACHINE"
				RK = Microsoft.Win32.Registry.LocalMachine
			Case "HKEY_CURRENT_USER"
				RK = Microsoft.Win32.Registry.CurrentUser
			Case "HKEY_CLASSES_ROOT"
				RK = Microsoft.Win32.Registry.ClassesRoot
			Case "HKEY_CURRENT_CONFIG"
				RK = Microsoft.Win32.Registry.CurrentConfig
			Case Else
				Return B
		End Select

           ' Opens one segment at a time: 'HKEY_CURRENT_USER\Software\ODBC\ODBC.INI\ODBC Data
           ' Sources' opens Software, ODBC, ODBC.INI and ODBC Data Sources in turn, closing each
           ' previous subkey but not the hive root. A missing segment returns an empty list.
           For I As Integer = 1 To S.Length - 1
               Dim Parent As Microsoft.Win32.RegistryKey = RK
               RK = RK.OpenSubKey(S(I))
               If I > 1 Then Parent.Close()
               If RK Is Nothing Then
                   Return B
               End If
           Next

		Try
			' Only the value names are collected, not their data, and the Finally closes the last
			' key even if reading the names fails.
			For Each RV As String In RK.GetValueNames()
				B.Add(RV)
			Next
		Finally
			RK.Close()
		End Try

		Return B
	End Function
End Class
