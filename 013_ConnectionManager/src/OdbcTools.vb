Imports System.Data
Imports System.Data.Odbc
Imports System.Text
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

''' <summary>
''' Retrieve inforamation about DSN
''' </summary>
Friend NotInheritable Class OdbcTools

    ' Initialization Values
    Private Const MAX_ENTRY As Integer = 32768

    ''' <summary>
    ''' All members are shared, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns the Server name of a DSN.
    ''' </summary>
    ''' <param name="dsnName">Name of a DSN</param>
    ''' <returns>Server name specified in the dsn or supporting files</returns>
    ''' <remarks>Looks for a few possible "Server Key" definitions . If not 
    ''' found, returns Nothing.</remarks>
    Friend Shared Function DsnServer(ByVal dsnName As String) As String
        Dim result As String

        ' Names are tried in this order and the first non-empty value wins, so "Server" takes
        ' precedence over "DBAlias" and the rest.
        Dim serverPropertyNames As String() = {"Server", "DBAlias", "DBQ", "ServerName", "Hostname"}
        result = OdbcTools.DsnProperty(dsnName, serverPropertyNames)
        If Not String.IsNullOrEmpty(result) Then Return result

        ' Retrieve server name from NetTeradata.ini with below format
        ' Dbname=database@server
        result = OdbcTools.DsnProperty(dsnName, New String() {"Dbname"})
        ' IndexOf > 0 needs at least one character before the '@'. For example, "sales@tdprod"
        ' returns "tdprod", while a value with no '@' gives Nothing.
        If result IsNot Nothing AndAlso result.IndexOf("@"c) > 0 Then
            Return result.Substring(result.IndexOf("@"c) + 1)
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns the database name.
    ''' </summary>
    ''' <param name="dsnName">Name of a DSN</param>
    ''' <returns>Returns Database name specified in the dsn or supporting files</returns>
    ''' <remarks>Looks for a few possible "Database Key" definitions. If not 
    ''' found, returns Nothing.</remarks>
    Friend Shared Function DsnDatabase(ByVal dsnName As String) As String

        Dim result As String

        Dim databasePropertyNames As String() = {"Database", "DBAlias", "Initial Catalog"}
        result = OdbcTools.DsnProperty(dsnName, databasePropertyNames)
        If Not String.IsNullOrEmpty(result) Then Return result

        ' Retrieve db name from NetTeradata.ini with below format
        ' Dbname=database@server
        result = OdbcTools.DsnProperty(dsnName, New String() {"Dbname"})
        ' For example, "sales@tdprod" returns "sales". Unlike DsnServer, a Dbname value
        ' without an '@' is returned whole.
        If result IsNot Nothing AndAlso result.IndexOf("@"c) > 0 Then
            Return result.Substring(0, result.IndexOf("@"c))
        End If

        Return result

    End Function

    ''' <summary>
    ''' Value that indicates if the dsn uses Integrated Windows security
    ''' </summary>
    ''' <param name="dsnName">DSN Name</param>
    ''' <returns>True if Integrated Windows is being used for logon, false if standard security.</returns>
    ''' <remarks>Looks for a few possible "Integrated Windows Security Key" definitions.</remarks>
    Friend Shared Function DsnIntegratedSecurity(ByVal dsnName As String) As Boolean

        ' DSN uses Integrated Security
        Dim integratedSecurityPropertyNames As String() = {"Trusted_Connection", "Integrated Security"}
        ' Only the first name that has a value decides the answer. Names after it are not
        ' read, and only the registry is consulted.
        For Each PropertyName As String In integratedSecurityPropertyNames
            Dim PropertyValue As String = OdbcTools.DsnRegistryProperty(dsnName, PropertyName)
            'Throws an error if reading propertyvalue errors out
            If Not String.IsNullOrEmpty(PropertyValue) Then
                ' The comparison ignores case, so "yes", "TRUE" and "t" all count as
                ' integrated security. Any other value, such as "No", returns False.
                If PropertyValue.Equals("YES", StringComparison.OrdinalIgnoreCase) Or PropertyValue.Equals("True", StringComparison.OrdinalIgnoreCase) Or PropertyValue.Equals("T", StringComparison.OrdinalIgnoreCase) Then
                    Return True
                Else
                    Return False
                End If
            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' Returns the Username
    ''' </summary>
    ''' <param name="dsnName">DSN Name</param>
    ''' <returns>Username specified in the dsn or supporting files</returns>
    ''' <remarks>Looks for a few possible "Username Key" definitions. If not 
    ''' found, returns Nothing.</remarks>
    Friend Shared Function DsnUserName(ByVal dsnName As String) As String

        ' These names are in precedence order, and the registry is searched for all of them
        ' before the DB2 file.
        Dim propertyNames As String() = {"UID", "User ID", "UserID", "UserName", "LastUser", "User"}
        Dim result As String = OdbcTools.DsnProperty(dsnName, propertyNames)
        Return result

    End Function

    ''' <summary>
    ''' Returns the Password.
    ''' </summary>
    ''' <param name="dsnName">DSN Name</param>
    ''' <returns>Password specified in the dsn or supporting files</returns>
    ''' <remarks>Looks for a few possible "Password Key" definitions. If not 
    ''' found, returns Nothing.</remarks>
    Friend Shared Function DsnPassword(ByVal dsnName As String) As String

        ' Both names are checked in the registry before the DB2 file, and only "PWD" is read
        ' from that file.
        Dim propertyNames As String() = {"PWD", "Password"}
        For Each PropertyName As String In propertyNames
            Dim PropertyValue As String = OdbcTools.DsnRegistryProperty(dsnName, PropertyName)
            If Not String.IsNullOrEmpty(PropertyValue) Then
                Return PropertyValue
            End If
        Next

        Dim result As String = OdbcTools.DsnDB2Property(dsnName, "PWD")
        Return result

    End Function

    ''' <summary>
    ''' Reads the value of a property of a DSN.
    ''' </summary>
    ''' <param name="dsnName">Name of a DSN</param>
    ''' <param name="propertyNames">Array of the names of desired property to be read in order of 
    ''' importance. For instance, if "Server" then "DBAlias" then "DBQ" is passed, value of the "Server" 
    ''' key will be returned if it exists, else value of "DBAlias" will be returned.</param>
    ''' <returns>Value of the property or Nothing if no matching property name is found.</returns>
    ''' <remarks>Looks in both system registry and .ini files. Returns the first match. If no match is found, 
    ''' Nothing is returned.</remarks>
    Friend Shared Function DsnProperty(ByVal dsnName As String, ByVal propertyNames As String()) As String

        ' DSN name may begin with DSN= prefix.
        If dsnName.StartsWith("DSN=", StringComparison.OrdinalIgnoreCase) Then
            ' Removes the 4-character prefix, so "DSN=Sales" is looked up as "Sales".
            dsnName = dsnName.Substring(4)
        End If

        ' Look in the system registry for dsn information
        Dim result As String
        For Each PropertyName As String In propertyNames

            result = OdbcTools.DsnRegistryProperty(dsnName, PropertyName)
            If Not String.IsNullOrEmpty(result) Then Return result

        Next PropertyName

        ' Find the db2 ini file
        Dim db2file As String = OdbcTools.DB2IniFile
        ' With no db2cli.ini, only registry values can be returned.
        If String.IsNullOrEmpty(db2file) Then Return Nothing

        ' Look in the DB2 ini file (if it exists) for dsn information
        For Each PropertyName As String In propertyNames

            ' The DSN name is used as the ini section. An empty read comes back as
            ' String.Empty and is treated as not found.
            result = OdbcTools.IniReadString(db2file, dsnName, PropertyName, Nothing)
            If Not String.IsNullOrEmpty(result) Then Return result

        Next PropertyName

        Return Nothing

    End Function

    ''' <summary>
    ''' Reads the value of a property of a DSN.
    ''' </summary>
    ''' <param name="dsnName">Name of a DSN</param>
    ''' <param name="propertyName">Name of the desired property to be read.</param>
    ''' <returns>Value of the property. If the property does not exist, Nothing 
    ''' is returned.</returns>
    ''' <remarks>Looks in registry only, first for the user and then for the machine.</remarks>
    Friend Shared Function DsnRegistryProperty(ByVal dsnName As String, ByVal propertyName As String) As String

        ' DSN name may begin with DSN= prefix.
        If dsnName.StartsWith("DSN=", StringComparison.OrdinalIgnoreCase) Then
            dsnName = dsnName.Substring(4)
        End If

        ' Look in the system registry for dsn information
        Dim result As String
        ' The user DSN is read before the machine DSN, so a user DSN with the same name takes
        ' precedence.
        result = CStr(Registry.GetValue("HKEY_CURRENT_USER\Software\ODBC\ODBC.INI\" & dsnName, _
                     propertyName, Nothing))

        If String.IsNullOrEmpty(result) Then
            result = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBC.INI\" & dsnName, _
                     propertyName, Nothing))
        End If

        Return result

    End Function

    Friend Shared Function DsnDB2Property(ByVal dsnName As String, ByVal propertyName As String) As String

        ' DSN name may begin with DSN= prefix.
        If dsnName.StartsWith("DSN=", StringComparison.OrdinalIgnoreCase) Then dsnName = dsnName.Substring(4)

        ' Find the db2 ini file
        Dim db2file As String = OdbcTools.DB2IniFile
        If String.IsNullOrEmpty(db2file) Then
            ' No DB2 ini file. 
            Return Nothing
        Else
            ' Look in the DB2 ini file (if it exists) for dsn information
            Return OdbcTools.IniReadString(db2file, dsnName, propertyName, Nothing)
        End If

    End Function

    ''' <summary>
    ''' Returns the location of the db2 cli ini file
    ''' </summary>
    Friend Shared Function DB2IniFile() As String
        ' Only the user profile folder is searched for the file.
        Dim strIniFile As String = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) & "\db2cli.ini"
        If System.IO.File.Exists(strIniFile) Then
            Return strIniFile
        Else
            Return Nothing
        End If
    End Function

    Friend Shared Function DsnDriver(ByVal dsnName As String) As String
        ' Get the driver used by the dsn
        If String.IsNullOrEmpty(dsnName) Then Return Nothing

        ' DSN name may begin with DSN= prefix.
        If dsnName.StartsWith("DSN=", StringComparison.OrdinalIgnoreCase) Then
            dsnName = dsnName.Substring(4)
        End If

        ' Look in the system registry for dsn information
        Dim result As String
        ' "ODBC Data Sources" lists each DSN name with its driver description as the value.
        result = CStr(Registry.GetValue("HKEY_CURRENT_USER\Software\ODBC\ODBC.INI\ODBC Data Sources", _
                     dsnName, Nothing))

        If String.IsNullOrEmpty(result) Then
            result = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBC.INI\ODBC Data Sources", _
                     dsnName, Nothing))
        End If

        Return result

    End Function

    Friend Shared Function OdbcDriverFile(ByVal dsnName As String) As String
        ' Return the driver file of the named datasource

        ' DSN name may begin with DSN= prefix.
        If dsnName.StartsWith("DSN=", StringComparison.OrdinalIgnoreCase) Then
            dsnName = dsnName.Substring(4)
        End If

        ' Look in the system registry for dsn information
        Dim result As String
        ' The name is used as a subkey of ODBCINST.INI to read its Driver value. The
        ' Wow6432Node branch, where 64-bit Windows keeps 32-bit driver registrations, is tried
        ' second.
        result = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBCINST.INI\" & dsnName, _
                     "Driver", Nothing))

        If String.IsNullOrEmpty(result) Then
            result = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\ODBC\ODBCINST.INI\" & dsnName, _
                     "Driver", Nothing))
        End If

        Return result

    End Function

    Private Shared Function IniReadString(ByVal fileName As String, ByVal section As String, ByVal key As String, ByVal defVal As String) As String

        ' The buffer holds MAX_ENTRY characters, and longer values are cut off by the API.
        Dim temp As New StringBuilder(OdbcTools.MAX_ENTRY)

        ' The return value is the count of characters copied. Zero covers both a missing key
        ' and an empty value, and both give String.Empty.
        If NativeMethods.GetPrivateProfileString(section, key, defVal, temp, OdbcTools.MAX_ENTRY, fileName) = 0 Then
            Return String.Empty
        Else
            Return temp.ToString()
        End If

    End Function

    ''' <summary>
    ''' The Unicode charset binds the wide-character entry point.
    ''' </summary>
    Private NotInheritable Class NativeMethods

        <DllImportAttribute("kernel32.dll", EntryPoint:="GetPrivateProfileString", CharSet:=CharSet.Unicode)> _
        Friend Shared Function GetPrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        End Function 'GetPrivateProfileString

        Private Sub New()
        End Sub 'New

    End Class 'NativeMethods

End Class 'OdbcTools
