' Looks up ODBC data source settings on Windows: a DSN's server, database, user, password and
' integrated-security flag, the driver a DSN uses, and that driver's file. Values come from the
' ODBC.INI registry keys, user hive before machine hive. Several lookups fall back to a db2cli.ini
' file in the user profile, read through the Win32 GetPrivateProfileString call. Every lookup that
' takes a name accepts it with or without a leading "DSN=".
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports Microsoft.Win32

Namespace Galtario.Data
  Friend NotInheritable Class OdbcTools

    ''' <summary>
    ''' Buffer capacity, in characters, for one INI value; it is passed both to the StringBuilder
    ''' and as nSize.
    ''' </summary>
    Private Const MAX_ENTRY As Integer = 32768

    Private Sub New()
      MyBase.New()
    End Sub

    Private NotInheritable Class NativeMethods
      Private Sub New()
      End Sub

      <DllImport("kernel32.dll", EntryPoint:="GetPrivateProfileString", CharSet:=CharSet.Unicode)>
      Friend Shared Function GetPrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
      End Function

    End Class

    Friend Shared Function DsnServer(ByVal dsnName As String) As String
      Dim server = DsnProperty(dsnName, New String() {"Server", "DBAlias", "DBQ", "ServerName", "Hostname"})
      If Not String.IsNullOrEmpty(server) Then Return server
      server = DsnProperty(dsnName, New String() {"Dbname"})
      ' Falls back to a Dbname of the form database@server, so "sales@host1" gives "host1". A
      ' Dbname with no "@", or one that starts with "@", yields Nothing here.
      If server IsNot Nothing AndAlso server.IndexOf("@"c) > 0 Then Return server.Substring(server.IndexOf("@"c) + 1)
      Return Nothing
    End Function

    Friend Shared Function DsnDatabase(ByVal dsnName As String) As String
      Dim dbName = DsnProperty(dsnName, New String() {"Database", "DBAlias", "Initial Catalog"})
      If Not String.IsNullOrEmpty(dbName) Then Return dbName
      dbName = DsnProperty(dsnName, New String() {"Dbname"})
      ' Splits the same Dbname from the other side, so "sales@host1" gives "sales". Without an "@"
      ' past the first character, the whole Dbname is returned.
      If dbName IsNot Nothing AndAlso dbName.IndexOf("@"c) > 0 Then Return dbName.Substring(0, dbName.IndexOf("@"c))
      Return dbName
    End Function

    Friend Shared Function DsnIntegratedSecurity(ByVal dsnName As String) As Boolean
      Dim keyNames = New String() {"Trusted_Connection", "Integrated Security"}
      Dim setting As String
      For Each key In keyNames
        ' Reads the registry only, with no INI fallback. The first key with a non-empty value
        ' decides: YES, True or T in any case give True, and anything else gives False without
        ' trying the next key.
        setting = DsnRegistryProperty(dsnName, key)
        If Not String.IsNullOrEmpty(setting) Then
          Select Case True
            Case String.Equals(setting, "YES", StringComparison.OrdinalIgnoreCase), String.Equals(setting, "True", StringComparison.OrdinalIgnoreCase), String.Equals(setting, "T", StringComparison.OrdinalIgnoreCase)
              Return True
            Case Else
              Return False
          End Select
        End If
      Next

      Return False
    End Function

    Friend Shared Function DsnUserName(ByVal dsnName As String) As String
      Return DsnProperty(dsnName, New String() {"UID", "User ID", "UserID", "UserName", "LastUser", "User"})
    End Function

    Friend Shared Function DsnPassword(ByVal dsnName As String) As String
      Dim keyNames = New String() {"PWD", "Password"}
      Dim password As String
      For Each key In keyNames
        password = DsnRegistryProperty(dsnName, key)
        If Not String.IsNullOrEmpty(password) Then Return password
      Next
      ' The last resort is the PWD entry in db2cli.ini, which can come back as String.Empty as
      ' well as Nothing.
      Return DsnDB2Property(dsnName, "PWD")
    End Function

    Friend Shared Function DsnProperty(ByVal dsnName As String, ByVal propertyNames As String()) As String
      ' dsnName must not be Nothing. Every name is tried in the registry before any is tried in
      ' the INI file, so a registry hit on a later name beats an INI hit on an earlier one. Empty
      ' values count as missing, and the result is then Nothing.
      If dsnName.StartsWith("DSN=", StringComparison.OrdinalIgnoreCase) Then dsnName = dsnName.Substring(4)
      Dim propertyVal As String
      For Each [property] In propertyNames
        propertyVal = DsnRegistryProperty(dsnName, [property])
        If Not String.IsNullOrEmpty(propertyVal) Then Return propertyVal
      Next

      Dim iniFile = DB2IniFile()
      If String.IsNullOrEmpty(iniFile) Then Return Nothing
      For Each [property] In propertyNames
        propertyVal = IniReadString(iniFile, dsnName, [property], Nothing)
        If Not String.IsNullOrEmpty(propertyVal) Then Return propertyVal
      Next

      Return Nothing
    End Function

    Friend Shared Function DsnRegistryProperty(ByVal dsnName As String, ByVal propertyName As String) As String
      If dsnName.StartsWith("DSN=", StringComparison.OrdinalIgnoreCase) Then dsnName = dsnName.Substring(4)
      ' HKEY_CURRENT_USER holds user DSNs and is checked before HKEY_LOCAL_MACHINE.
      ' Registry.GetValue gives Nothing when the key or value is missing.
      Dim s = CType(Registry.GetValue("HKEY_CURRENT_USER\Software\ODBC\ODBC.INI\" + dsnName, propertyName, Nothing), String)
      If String.IsNullOrEmpty(s) Then s = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBC.INI\" + dsnName, propertyName, Nothing), String)
      Return s
    End Function

    Friend Shared Function DsnDB2Property(ByVal dsnName As String, ByVal propertyName As String) As String
      If dsnName.StartsWith("DSN=", StringComparison.OrdinalIgnoreCase) Then dsnName = dsnName.Substring(4)
      Dim iniFile = DB2IniFile()
      If String.IsNullOrEmpty(iniFile) Then Return Nothing
      Return IniReadString(iniFile, dsnName, propertyName, Nothing)
    End Function

    Friend Shared Function DB2IniFile() As String
      ' Only the user profile folder is searched; Nothing means there is no file, and callers then
      ' skip the INI fallback.
      Dim filePath = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) & "\db2cli.ini"
      If IO.File.Exists(filePath) Then Return filePath
      Return Nothing
    End Function

    ''' <summary>
    ''' Return the name of the 'Driver' used by a DSN
    ''' </summary>
    Friend Shared Function DsnDriver(ByVal dsnName As String) As String
      If String.IsNullOrEmpty(dsnName) Then Return Nothing
      If dsnName.StartsWith("DSN=", StringComparison.OrdinalIgnoreCase) Then dsnName = dsnName.Substring(4)
      ' The ODBC Data Sources key maps each DSN name to its driver name, and user entries take
      ' precedence over machine entries.
      Dim s = CType(Registry.GetValue("HKEY_CURRENT_USER\Software\ODBC\ODBC.INI\ODBC Data Sources", dsnName, Nothing), String)
      If String.IsNullOrEmpty(s) Then s = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBC.INI\ODBC Data Sources", dsnName, Nothing), String)
      Return s
    End Function

    ''' <summary>
    ''' Return the full file path for the named driver
    ''' </summary>
    Friend Shared Function OdbcDriverFile(ByVal dsnName As String) As String
      If dsnName.StartsWith("DSN=", StringComparison.OrdinalIgnoreCase) Then dsnName = dsnName.Substring(4)
      ' The argument is used as a subkey of ODBCINST.INI, so it must be a driver name such as the
      ' one DsnDriver returns. The native key is read first, then the Wow6432Node key that holds
      ' 32-bit drivers on 64-bit Windows, and only the machine hive is searched.
      Dim s = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBCINST.INI\" & dsnName, "Driver", Nothing), String)
      If String.IsNullOrEmpty(s) Then s = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\ODBC\ODBCINST.INI\" & dsnName, "Driver", Nothing), String)
      Return s
    End Function

    Private Shared Function IniReadString(ByVal fileName As String, ByVal section As String, ByVal key As String, ByVal defVal As String) As String
      Dim val As New StringBuilder(OdbcTools.MAX_ENTRY)
      ' A zero count means nothing was copied, whether the key is missing or its value is empty;
      ' both cases return String.Empty.
      If NativeMethods.GetPrivateProfileString(section, key, defVal, val, OdbcTools.MAX_ENTRY, fileName) = 0 Then Return String.Empty
      Return val.ToString
    End Function

  End Class
End Namespace
