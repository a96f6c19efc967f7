' Reads individual settings out of database connection strings and builds new ones for many OLE
' DB, ODBC, DSN and .NET providers. The readers go through GetTerm, which finds a key by
' case-insensitive substring search and cuts its value at a closing quote, a closing brace or a
' semicolon. GetOracleTerm and ChangeTermValue build on it to handle Oracle descriptor text and
' in-place replacement. MakeConnectionString is the builder behind DatabaseConnectionString and
' ExcelConnectionString: it derives a credentials fragment from the provider's class and type,
' writes provider-specific keys, then appends the caller's specific and extended text. Many of the
' keys it writes are the ones Server, Database, FileName and the flag readers look for, so
' renaming a key on one side needs the matching change on the other.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Globalization
Namespace Galtario.Data

Public NotInheritable Class DbConnectionStrings

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated from outside; every member
    ''' is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

#Region "Connection String parsing"

    ''' <summary>
    ''' Gets server, database, filename, user name, password
    ''' </summary>
    '''<remarks>
    ''' Oracle OleDb: Provider = OraOLEDB.Oracle; Password = "myPassword"; PLSQLRSet = "True"; User ID="myUser"; Data Source = myhost
    ''' Oracle OleDb MS: Data Provider="OraOLEDB.Oracle"; User ID="myUser"; OSAuthent=1; Password="myPassword"; Data Source="myhost"
    ''' DB2 ODBC: Provider=IBM DB2 ODBC DRIVER
    ''' DB2 OleDb: Provider=IBMDADB2;Mode=ReadWrite;User ID=myUser;Password=myPassword;Data Source=myhost;Location=myLocation;
    ''' DB2 OSAL: Data Source=.; Database=myDb
    ''' Oracle ODBC: Driver=Microsoft ODBC for Oracle; Server=myserver.world; uid=myUser; pwd=myPassword
    ''' Interbase ODBC: Driver=INTERBASE; Uid=SYSDBA; dbname=C:\EMPLOYEE.GDB; Initstmt=SET DIALECT 3
    ''' MS SQL Server: Server=myServer; Database=Northwind; Integrated Security=True
    ''' MS SQL Server File: Data Source=.\SQLEXPRESS; AttachDbFilename=C:\MyFolder\MyDataFile2.mdf; Integrated Security=True; User Instance=True
    ''' MS Access: Provider=Microsoft.Jet.OLEDB.4.0; Password=myPassword; User ID=myUser; Data Source="C:\myData.mdf"
    ''' Oracle .NET: .Net: Server=DB1; User ID=SCOTT; Password=TIGER
    ''' OO4O: Server=DB1; User ID=SCOTT; Password=TIGER  - user id may be "/" (Windows NT authentication) 
    ''' PgSql: Server=127.0.0.1; Port=5432; Userid=postgres; Password=myPassword; Database=mydb
    '''</remarks>
    <DebuggerStepThrough()> Private Shared Function GetTerm(ByVal s As String, ByVal name As String) As String
        ' The key is matched, '=' included, at its first case-insensitive occurrence, so 'Server =
        ' x' with spaces around '=' is not found, and a key inside a longer one (e.g. 'Port='
        ' inside 'Network Port=') can match first.
        Dim i As Integer = s.IndexOf(name, System.StringComparison.OrdinalIgnoreCase)
        If (i < 0) Then Return String.Empty
        ' Everything after the key is kept and trimmed, and the value is then cut from it
        ' according to its first character.
        s = s.Substring(i + name.Length).Trim()
        If String.IsNullOrEmpty(s) Then Return String.Empty
        ' Example: for 'Data Source="C:\myData.mdf"; User ID=u' and key 'Data Source=', the
        ' remainder starts with a quote, so the text up to the next quote, C:\myData.mdf, is
        ' returned; for 'Database=Northwind; Uid=u' the unquoted value ends at the first semicolon
        ' and gives Northwind.
        Select Case s.Substring(0, 1)
            Case """"
                ' An opening quote without a closing one yields an empty string rather than a
                ' partial value; the brace case below follows the same rule, which keeps
                ' semicolons inside a braced driver name such as '{Microsoft Text Driver (*.txt;
                ' *.csv)}' from ending the value.
                If (s.Length = 1) OrElse (s.IndexOf(""""c, 1) < 0) Then Return String.Empty
                s = s.Substring(1, s.IndexOf(""""c, 1) - 1).Trim()
            Case "{"
                If (s.Length = 1) OrElse (s.IndexOf("}"c, 1) < 0) Then Return String.Empty
                s = s.Substring(1, s.IndexOf("}"c, 1) - 1).Trim()
            Case Else
                ' Without a semicolon the value runs to the end of the string.
                If (s.IndexOf(";"c) >= 0) Then s = s.Substring(0, s.IndexOf(";"c)).Trim()
        End Select
        ' A trailing quote left on an unquoted value, such as myhost" at the end of the string, is
        ' dropped.
        If s.EndsWith("""", System.StringComparison.Ordinal) Then s = s.Substring(0, s.Length - 1).Trim()
        Return s
    End Function

    ''' <summary>
    ''' Returns the server or host part, choosing the key by recognising the driver family; the
    ''' checks run in order and the first matching family wins, so DB2 ODBC strings are tested
    ''' before the generic Driver/DSN rule that would otherwise read Server=. Returns Nothing for
    ''' null or empty input and when none of the tested keys is present.
    ''' </summary>
    Public Shared Function Server(ByVal connectionString As String) As String
        If String.IsNullOrEmpty(connectionString) Then Return Nothing
        ' The '> 0' test needs 'IBM DB2 ODBC' after the first character, as in 'Driver=IBM DB2
        ' ODBC DRIVER'; such strings keep the host under Hostname=, the key MakeConnectionString
        ' writes for DB2Odbc.
        If (connectionString.IndexOf("IBM DB2 ODBC", System.StringComparison.OrdinalIgnoreCase) > 0) AndAlso (connectionString.IndexOf("Driver=", System.StringComparison.OrdinalIgnoreCase) >= 0) Then
            ' Driver=IBM DB2 ODBC DRIVER;Hostname=host_name;Port=1234;Protocol=TCPIP;Database=DBName;Uid=user_name;Pwd=password
            Return GetTerm(connectionString, "Hostname=")
        End If
        ' For other ODBC and DSN strings Server= is preferred and DBQ=, the key written for
        ' OracleOdbc, is the fallback; an empty result comes back as an empty string, not Nothing.
        If (connectionString.IndexOf("Driver=", System.StringComparison.OrdinalIgnoreCase) >= 0) OrElse (connectionString.IndexOf("DSN=", System.StringComparison.OrdinalIgnoreCase) >= 0) Then
            Dim serverName As String = GetTerm(connectionString, "Server=")
            If String.IsNullOrEmpty(serverName) Then serverName = GetTerm(connectionString, "DBQ=")
            Return serverName
        End If
        ' IBM OLE DB strings keep the database in Data Source and the host in Location, so
        ' Location is the server here and Data Source is read by Database instead.
        If (connectionString.IndexOf("IBMDADB2", System.StringComparison.OrdinalIgnoreCase) > 0) AndAlso (connectionString.IndexOf("Provider=", System.StringComparison.OrdinalIgnoreCase) >= 0) Then
            '    Provider=IBMDADB2;Mode=ReadWrite;User ID=myUser;Password=myPassword;Data Source=myhost;Location=myLocation;
            Return GetTerm(connectionString, "Location=")
        End If
        ' An Oracle connect descriptor is reduced to host[:port]/service by OracleServer.
        If (connectionString.IndexOf("(DESCRIPTION=", System.StringComparison.OrdinalIgnoreCase) >= 0) Then
            Return OracleServer(connectionString)
        End If
        ' Remaining families are tried by key in the order Server=, Data Source=, Host=, so a
        ' string holding both Server= and Data Source= yields the Server value.
        If (connectionString.IndexOf("Server=", System.StringComparison.OrdinalIgnoreCase) >= 0) Then Return GetTerm(connectionString, "Server=")
        If (connectionString.IndexOf("Data Source=", System.StringComparison.OrdinalIgnoreCase) >= 0) Then Return GetTerm(connectionString, "Data Source=")
        If (connectionString.IndexOf("Host=", System.StringComparison.OrdinalIgnoreCase) >= 0) Then
            Return GetTerm(connectionString, "Host=")
            '  "Host=myhost;Port=5432;User Id=postgres;Password=myPassword;Pooling=true;Encoding=UNICODE;Timeout=15"
        End If
        Return Nothing
    End Function

    ' HOST=THINK PORT=1521 SID=ORA7 
    ' connectionString  DATA SOURCE = (DESCRIPTION=(ADDRESS_LIST=(ADDRESS=(PROTOCOL=TCP)(HOST=pc-server)(PORT=1521)(SUBNET= = philadelphia)(PRIORITY=10))(ADDRESS=(PROTOCOL=tcp)(HOST=boston-server)(PORT=1521)(SUBNET=boston)(PRIORITY=5))(ADDRESS=(PROTOCOL=tcp)(HOST=server-3)(PORT=1521)(SUBNET=houston)(PRIORITY=10)))(CONNECT_DATA=(SERVICE_NAME=sales)(FAILOVER_MODE=(TYPE=session)(METHOD=basic)(RETRIES=20)(DELAY=15))(SERVER=DEDICATED)) )
    ' "... " "HOST=myhost "..." PORT=1521...." SERVICE_NAME=services.world "... myhost/services.world
    ' "... " "HOST=myhost "..." PORT=12345...." SERVICE_NAME=services.world "... myhost:12345/services.world
    <DebuggerStepThrough()> Private Shared Function GetOracleTerm(ByVal s As String, ByVal name As String) As String
        ' Inside a descriptor GetTerm runs on past the closing parenthesis, e.g.
        ' 'HOST=pc-server)(PORT=1521)...' up to the next semicolon, so the value is cut at the
        ' first ')' to give pc-server. Only the first occurrence of the key counts, so with
        ' several ADDRESS entries the first host is used.
        Dim term As String = GetTerm(s, name)
        If (term.IndexOf(")"c) >= 0) Then term = term.Substring(0, term.IndexOf(")"c))
        Return term
    End Function

    ''' <summary>
    ''' Builds host/service and adds :port only when the port text differs from 1521: HOST=myhost,
    ''' PORT=1521, SERVICE_NAME=services.world gives myhost/services.world, while PORT=12345 gives
    ''' myhost:12345/services.world.
    ''' </summary>
    Private Shared Function OracleServer(ByVal connectionString As String) As String
        Dim host As String = GetOracleTerm(connectionString, "HOST=")
        Dim port As String = GetOracleTerm(connectionString, "PORT=")
        Dim service As String = GetOracleTerm(connectionString, "SERVICE_NAME=")
        If String.Equals(port, "1521")
            Return host & "/" & service
        Else
            Return host & ":" & port & "/" & service
        End If
    End Function

    ''' <summary>
    ''' Reads the database name with the same family checks as Server: Database= for ODBC and DSN
    ''' strings, Data Source= for IBMDADB2 strings, otherwise Database= if present, else Initial
    ''' Catalog=. When no key matches, GetTerm's empty string is returned rather than Nothing.
    ''' </summary>
    Public Shared Function Database(ByVal connectionString As String) As String
        If String.IsNullOrEmpty(connectionString) Then Return Nothing
        If (connectionString.IndexOf("Driver=", System.StringComparison.OrdinalIgnoreCase) >= 0) OrElse (connectionString.IndexOf("DSN=", System.StringComparison.OrdinalIgnoreCase) >= 0) Then Return GetTerm(connectionString, "Database=")
        If (connectionString.IndexOf("IBMDADB2", System.StringComparison.OrdinalIgnoreCase) > 0) Then Return GetTerm(connectionString, "Data Source=")
        If (connectionString.IndexOf("Database=", System.StringComparison.OrdinalIgnoreCase) >= 0) Then Return GetTerm(connectionString, "Database=")
        Return GetTerm(connectionString, "Initial Catalog=")
    End Function

    ''' <summary>
    ''' Rewrites the database value under the same key Database would read, so the two stay in step;
    ''' when that key is absent or has no value the string is returned unchanged and no key is
    ''' added.
    ''' </summary>
    Public Shared Function ChangeDatabase(ByVal connectionString As String, ByVal newDatabase As String) As String
        If String.IsNullOrEmpty(connectionString) Then Return Nothing
        If (connectionString.IndexOf("Driver=", System.StringComparison.OrdinalIgnoreCase) >= 0) OrElse (connectionString.IndexOf("DSN=", System.StringComparison.OrdinalIgnoreCase) >= 0) Then Return ChangeTermValue(connectionString, "Database=", newDatabase)
        If (connectionString.IndexOf("IBMDADB2", System.StringComparison.OrdinalIgnoreCase) > 0) Then Return ChangeTermValue(connectionString, "Data Source=", newDatabase)
        If (connectionString.IndexOf("Database=", System.StringComparison.OrdinalIgnoreCase) >= 0) Then Return ChangeTermValue(connectionString, "Database=", newDatabase)
        Return ChangeTermValue(connectionString, "Initial Catalog=", newDatabase)
    End Function

    ''' <summary>
    ''' Tries Initial File Name= (written for SQL Server OLE DB) and then AttachDbFileName= (written
    ''' for the .NET and ODBC SQL Server types); the first non-empty value wins, and Nothing means
    ''' neither is set.
    ''' </summary>
    Public Shared Function FileName(ByVal connectionString As String) As String
        If String.IsNullOrEmpty(connectionString) Then Return Nothing
        Dim s As String
        Dim names As String() = New String() {"Initial File Name=", "AttachDbFileName="}
        For Each name As String In names
            s = GetTerm(connectionString, name)
            If Not String.IsNullOrEmpty(s) Then Return s
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Tries the user keys in a fixed order and returns the first non-empty value; matching ignores
    ''' case, so 'Uid', 'User Id' and 'Userid' all match, and 'UIC=' covers the NuoDb ODBC form
    ''' written by MakeConnectionString.
    ''' </summary>
    Public Shared Function UserName(ByVal connectionString As String) As String
        If String.IsNullOrEmpty(connectionString) Then Return Nothing
        Dim s As String
        Dim names As String() = New String() {"UID=", "USER ID=", "USERID=", "USER=", "UIC="}
        For Each name As String In names
            s = GetTerm(connectionString, name)
            If Not String.IsNullOrEmpty(s) Then Return s
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Same first-non-empty search over PWD= and PASSWORD=; the second key also matches inside
    ''' 'SSCE:Database Password='.
    ''' </summary>
    Public Shared Function Password(ByVal connectionString As String) As String
        If String.IsNullOrEmpty(connectionString) Then Return Nothing
        Dim s As String
        Dim names As String() = New String() {"PWD=", "PASSWORD="}
        For Each name As String In names
            s = GetTerm(connectionString, name)
            If Not String.IsNullOrEmpty(s) Then Return s
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Replaces the value of the first password key that currently has a value, through
    ''' ChangeTermValue; if neither key has a value the string comes back unchanged, so a password
    ''' is not added to a string that had none.
    ''' </summary>
    Public Shared Function ChangePassword(ByVal connectionString As String, ByVal newPassword As String) As String
        If String.IsNullOrEmpty(connectionString) Then Return Nothing
        Dim s As String
        Dim names As String() = New String() {"PWD=", "PASSWORD="}
        For Each name As String In names
            s = GetTerm(connectionString, name)
            If Not String.IsNullOrEmpty(s) Then Return ChangeTermValue(connectionString, name, newPassword)
        Next
        Return connectionString
    End Function

    ''' <summary>
    ''' Finds the current value with GetTerm, then locates key and value written together and
    ''' splices the new value in at that spot, keeping the original spelling of the key and
    ''' everything after the value.
    ''' </summary>
    Private Shared Function ChangeTermValue(ByVal connectionString As String, ByVal term As String, ByVal newValue As String) As String
        Dim s As String = GetTerm(connectionString, term)
        If Not String.IsNullOrEmpty(s) Then
            ' The search for term & value succeeds only when nothing sits between '=' and the
            ' value; a quoted or braced value, or a space after '=', is not found, and the string
            ' is returned as is.
            Dim i As Integer = connectionString.IndexOf(term & s, System.StringComparison.OrdinalIgnoreCase)
            If (i < 0) Then Return connectionString
            ' Example: for 'Server=a;Database=old' and term 'Database=', i is 9, and 9 + 9 + 3
            ' equals the length 21, so the prefix up to '=' plus newValue is returned. If ';Uid=u'
            ' follows, the next line removes the 3 characters of 'old' and inserts newValue in
            ' their place.
            If (i + term.Length + s.Length = connectionString.Length) Then
                Return connectionString.Substring(0, i + term.Length) & newValue
            End If
            Return connectionString.Remove(i + term.Length, s.Length).Insert(i + term.Length, newValue)
        End If
        Return connectionString
    End Function

    ''' <summary>
    ''' Reads Integrated Security= and then Trusted_Connection=, turning the first non-empty value
    ''' into a Boolean through GetBooleanValue, so SSPI and Yes count as true. A null or empty
    ''' connection string returns True, but a string holding neither key returns False.
    ''' </summary>
    Public Shared Function IntergatedSecurity(ByVal connectionString As String) As Boolean
        If String.IsNullOrEmpty(connectionString) Then Return True
        Dim s As String
        Dim names As String() = New String() {"Integrated Security=", "Trusted_Connection="}
        For Each name As String In names
            s = GetTerm(connectionString, name)
            If Not String.IsNullOrEmpty(s) Then Return GetBooleanValue(s)
        Next
        Return False ' default
    End Function

    ''' <summary>
    ''' Reads back the flag MakeConnectionString writes as 'Encrypt=True', or as 'Encrypt=Yes' for
    ''' SQL Server ODBC; GetBooleanValue treats both as true. Missing or empty input gives False.
    ''' </summary>
    Public Shared Function Encrypt(ByVal connectionString As String) As Boolean
        If String.IsNullOrEmpty(connectionString) Then Return False
        Dim s As String
        Dim names As String() = New String() {"Encrypt="}
        For Each name As String In names
            s = GetTerm(connectionString, name)
            If Not String.IsNullOrEmpty(s) Then Return GetBooleanValue(s)
        Next
        Return False ' default
    End Function

    ''' <summary>
    ''' Reads TrustServerCertificate= the same way; an absent key means False.
    ''' </summary>
    Public Shared Function Trust(ByVal connectionString As String) As Boolean
        If String.IsNullOrEmpty(connectionString) Then Return False
        Dim s As String
        Dim names As String() = New String() {"TrustServerCertificate="}
        For Each name As String In names
            s = GetTerm(connectionString, name)
            If Not String.IsNullOrEmpty(s) Then Return GetBooleanValue(s)
        Next
        Return False ' default
    End Function

    ''' <summary>
    ''' Comparison ignores case through UCase; only TRUE, YES and SSPI are true, so values such as
    ''' '1' or 'on', and null or empty input, all give False.
    ''' </summary>
    Friend Shared Function GetBooleanValue(ByVal value As String) As Boolean
        If Not String.IsNullOrEmpty(value) Then
            Select Case UCase(value)
                Case "TRUE", "YES", "SSPI"
                    Return True
                Case Else
            End Select
        End If
        Return False
    End Function

    ''' <summary>
    ''' The key carries its leading semicolon, so CodePage is found only after another entry, as in
    ''' 'ODBC;CodePage=1254;Driver=...', and not at the very start of the string.
    ''' </summary>
    Friend Shared Function CodePage(ByVal connectionString As String) As String
        If String.IsNullOrEmpty(connectionString) Then Return Nothing
        Dim s As String
        Dim names As String() = New String() {";CodePage="} '"Encoding=" for PG, "Encrypt for .net client
        For Each name As String In names
            s = GetTerm(connectionString, name)
            If Not String.IsNullOrEmpty(s) Then Return s
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Resolves a host name or address text through DNS and returns one address as text, preferring
    ''' the first whose text contains a dot (the IPv4 dotted form) and otherwise the first address.
    ''' The lookup goes over the network and can block; it runs while DB2 OLE DB strings are built.
    ''' </summary>
    Public Shared Function HostIP(ByVal hostNameOrAddress As String) As String
        If hostNameOrAddress Is Nothing Then
            Return Nothing
        End If
        Try
            ' GetHostAddresses does not handle "server:port"
            Dim ipList As System.Net.IPAddress() = System.Net.Dns.GetHostAddresses(hostNameOrAddress)
            For i As Integer = 0 To ipList.Length - 1
                If ipList(i).ToString().Contains(".") Then
                    Return ipList(i).ToString()
                End If
            Next
            ' Reached only when no address text contains a dot; an empty list gives Nothing.
            If ipList.Length = 0 Then Return Nothing
            Return ipList(0).ToString()
        Catch ex As ArgumentException
            ' empty HostNameOrAddress
        Catch ex As System.Net.Sockets.SocketException
            ' unknown HostNameOrAddress
        End Try
        ' Empty or unresolvable input ends here with Nothing after the caught exception; other
        ' exception types still propagate.
        Return Nothing
    End Function


#End Region    ' Connection String parsing

#Region "PORT"

    ''' <summary>
    ''' Returns the first Port= value, cut at ')' by GetOracleTerm so that '(PORT=1521)' inside a
    ''' descriptor yields 1521; as with any GetTerm key, the first case-insensitive occurrence
    ''' counts, including one inside a longer key such as 'Network Port='.
    ''' </summary>
    Public Shared Function Port(ByVal connectionString As String) As String
        If String.IsNullOrEmpty(connectionString) Then Return Nothing
        Dim s As String
        Dim names As String() = New String() {"Port="}
        For Each name As String In names
            s = GetOracleTerm(connectionString, name)
            If Not String.IsNullOrEmpty(s) Then Return s
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Puts port after the host part of a server name and keeps any trailing instance or service
    ''' part. The host is split at the first '/' (Oracle service) or else at the first '\' (SQL
    ''' Server instance), a port already attached with the same delimiter is dropped, and the pieces
    ''' are joined again.
    ''' </summary>
    Friend Shared Function AddPort(ByVal server As String, ByVal port As String, ByVal delimiter As String) As String
        ' With no server only the delimiter and port are returned, e.g. ':1600'.
        If String.IsNullOrEmpty(server) Then Return delimiter & port
        ' ORACLE  server.world/servicename:portnumber
        Dim instance As String
        ' Example: server 'myhost:1521/svc', port '1600' and delimiter ':' give instance '/svc'
        ' and host 'myhost:1521', trimmed to 'myhost', so the result is 'myhost:1600/svc';
        ' 'srv\SQLEXPRESS' with ',' and '1433' gives 'srv,1433\SQLEXPRESS'. A separator at
        ' position 0 is not treated as one.
        If (server.IndexOf("/"c) > 0) Then
            instance = server.Substring(server.IndexOf("/"c)) '"/servicename:portnumber"
            server = server.Substring(0, server.IndexOf("/"c))
        ElseIf (server.IndexOf("\"c) > 0) Then
            instance = server.Substring(server.IndexOf("\"c)) '"\instance"
            server = server.Substring(0, server.IndexOf("\"c))
        Else
            instance = String.Empty
        End If
        ' Only a delimiter after the first character counts as an existing port, and the text from
        ' it onward is discarded.
        If (server.IndexOf(delimiter, System.StringComparison.Ordinal) > 0) Then server = server.Substring(0, server.IndexOf(delimiter, System.StringComparison.Ordinal))
        Return server & delimiter & port & instance
    End Function

#End Region ' PORT

#Region "CONNECTION STRING BUILDING"

    ''' <summary>
    ''' Builds a plain provider connection string; a null provider gives Nothing, and any other
    ''' result, including Nothing for uninitialised or unknown provider classes, comes straight from
    ''' MakeConnectionString.
    ''' </summary>
    Public Shared Function DatabaseConnectionString(ByVal provider As DbProvider, ByVal server As String, ByVal database As String, ByVal fileName As String, ByVal userName As String, ByVal _
       password As String, ByVal extended As String, ByVal specific As String, ByVal encrypt As Boolean, ByVal trust As Boolean) As String ' specific and extended - as connection string without provider
        If provider Is Nothing Then Return Nothing
        Return MakeConnectionString(provider, server, database, fileName, userName, password, extended, specific, encrypt, trust)
    End Function

    ''' <summary>
    ''' Builds the same string and wraps it in the prefixed form shown in the comments below:
    ''' 'OLEDB;' plus 'Persist Security Info=True' for strings with Provider=, 'ODBC;' for Driver=
    ''' or DSN= strings, and otherwise the ProviderID followed by ';'.
    ''' </summary>
    Public Shared Function ExcelConnectionString(ByVal provider As DbProvider, ByVal server As String, ByVal database As String, ByVal fileName As String, ByVal userName As String, ByVal _
      password As String, ByVal extended As String, ByVal specific As String, ByVal encrypt As Boolean, ByVal trust As Boolean) As String
        If provider Is Nothing Then Return Nothing
        Dim cs As String = MakeConnectionString(provider, server, database, fileName, userName, password, extended, specific, encrypt, trust)
        If (cs Is Nothing) Then Return Nothing
        If (cs.IndexOf("Provider=", System.StringComparison.OrdinalIgnoreCase) >= 0) Then

            ' "OLEDB;Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\BB\t1.mdb;Persist Security Info=True"
            Return "OLEDB;" & cs & ";Persist Security Info=True"
        End If
        If (cs.IndexOf("Driver=", System.StringComparison.OrdinalIgnoreCase) >= 0) OrElse (cs.IndexOf("DSN=", System.StringComparison.OrdinalIgnoreCase) >= 0) Then
            ' ODBC;CodePage=1254;Driver={Microsoft Text Driver (*.txt; *.csv)};DefaultDir=c:\bb;Dbq=.;Extensions=txt,csv,tab,asc;
            Return "ODBC;" & cs
        End If
        ' Keeps the ProviderID from being doubled when the built string already starts with it, as
        ' the Web and Text formats do.
        If (cs.StartsWith(provider.ProviderID & ";", System.StringComparison.Ordinal)) Then Return cs
        Return provider.ProviderID & ";" & cs
    End Function

    ''' <summary>
    ''' Returns Nothing when the provider, or its class, is missing, uninitialised or unknown. Web
    ''' and Text classes return early with their own formats; every other class goes through a
    ''' credentials step, then a DSN or per-type key step, then the shared tail that appends
    ''' specific and extended. A provider type with no case below raises
    ''' UnsupportedDbFeaturesException.
    ''' </summary>
    Private Shared Function MakeConnectionString(ByVal provider As DbProvider, ByVal server As String, ByVal database As String, ByVal fileName As String, ByVal userName As String, ByVal _
        password As String, ByVal extended As String, ByVal specific As String, ByVal encrypt As Boolean, ByVal trust As Boolean) As String
        If provider Is Nothing OrElse provider.ProviderClassType = DbProviderClassType.NotInitialized OrElse provider.ProviderClassType = DbProviderClassType.Unknown Then Return Nothing
        If provider.ProviderClassType = DbProviderClassType.Web Then
            ' The server value fills both Data Source and Service Document Url; specific and
            ' extended are not used for this class.
            Return String.Format(CultureInfo.InvariantCulture, "{0};Data Source={1};Service Document Url={1}", provider.ProviderID, server)
        End If
        If provider.ProviderClassType = DbProviderClassType.Text Then
            ' A leading semicolon is added to extended when it is missing, so it joins Data Source
            ' correctly; specific is not used for Text providers.
            If (Not String.IsNullOrEmpty(extended)) AndAlso (Not extended.StartsWith(";", System.StringComparison.Ordinal)) Then extended = ";" & extended
            Return String.Format(CultureInfo.InvariantCulture, "{0};Data Source={1}{2}", provider.ProviderID, fileName, extended)
        End If

        ' Each credentials fragment starts with ';' because it is appended after a first key. With
        ' no user name most branches switch to integrated or trusted authentication; otherwise
        ' user and password are both written even when the password is empty, e.g.
        ' ';Password=;User ID=sa'.
        Dim credentials As String ' ;Integrated Security='SSPI;User ID=...;Password=...

        Select Case provider.ProviderClassType
            Case DbProviderClassType.Odbc, DbProviderClassType.Dsn
                Select Case provider.ProviderType
                    Case DbProviderType.NuoDbOdbc
                        ' NuoDb ODBC writes the user under UIC=, which UserName also recognises.
                        credentials = If(String.IsNullOrEmpty(userName), ";Trusted_Connection=Yes", String.Format(CultureInfo.InvariantCulture, ";PWD={1};UIC={0}", userName, password))
                    Case Else
                        credentials = If(String.IsNullOrEmpty(userName), ";Trusted_Connection=Yes", String.Format(CultureInfo.InvariantCulture, ";Pwd={1};UID={0}", userName, password))
                End Select

            Case Else
                Select Case provider.ProviderType
                    Case DbProviderType.SqlServerCeNet
                        ' The two SQL Server CE types ignore the user name and write a password
                        ' only when one is given.
                        credentials = If(String.IsNullOrEmpty(password), "", String.Format(CultureInfo.InvariantCulture, ";Password={0}", password))
                    Case DbProviderType.SqlServerCeOleDb
                        credentials = If(String.IsNullOrEmpty(password), "", String.Format(CultureInfo.InvariantCulture, ";SSCE:Database Password={0}", password))
                    Case DbProviderType.DB2Net
                        credentials = If(String.IsNullOrEmpty(userName), ";Integrated Security=SSPI", String.Format(CultureInfo.InvariantCulture, ";UserID={0};Password={1}", userName, password))
                    Case DbProviderType.NuoDbNet
                        credentials = If(String.IsNullOrEmpty(userName), ";Integrated Security=SSPI", String.Format(CultureInfo.InvariantCulture, ";User={0};Password={1}", userName, password))
                    Case DbProviderType.PostgreSqlNet
                        credentials = If(String.IsNullOrEmpty(userName), ";Integrated Security=true", String.Format(CultureInfo.InvariantCulture, ";User Id={0};Password={1}", userName, password))
                    Case Else
                        credentials = If(String.IsNullOrEmpty(userName), ";Integrated Security=SSPI", String.Format(CultureInfo.InvariantCulture, ";Password={1};User ID={0}", userName, password))
                End Select
        End Select

        Dim b As New Text.StringBuilder
        ' For a DSN, only the ProviderID, the server and database that the DSN does not already
        ' fix (DsnServer, DsnDatabase) and the credentials are written, and then control jumps
        ' past the per-type keys to the shared tail.
        If provider.ProviderClassType = DbProviderClassType.Dsn Then
            b.Append(provider.ProviderID)
            If String.IsNullOrEmpty(provider.DsnServer) AndAlso (Not String.IsNullOrEmpty(server)) Then b.AppendFormat(CultureInfo.InvariantCulture, ";Server={0}", server)      ' NO SQL SERVER DSN
            If String.IsNullOrEmpty(provider.DsnDatabase) AndAlso (Not String.IsNullOrEmpty(database)) Then b.AppendFormat(CultureInfo.InvariantCulture, ";Database={0}", database) ' NO SQL SERVER DSN
            ' no FILE for DSN !!!
            b.Append(credentials)
            GoTo end_server
        End If
        Select Case provider.ProviderType
            Case DbProviderType.SqlServerNet '" Server=myServer; Database=Northwind;  'System.Data.SqlClient  Server=localhost\SQLEXPRESS;AttachDBFilename=|DataDirectory|\Database.mdf; User Instance=True
                ' Encrypt and TrustServerCertificate are written as True here and read back by
                ' Encrypt and Trust; AttachDbFileName is the key FileName falls back to.
                b.AppendFormat(CultureInfo.InvariantCulture, "Data Source={0}", server)
                If (Not String.IsNullOrEmpty(database)) Then b.AppendFormat(CultureInfo.InvariantCulture, ";Initial Catalog={0}", database)
                If (Not String.IsNullOrEmpty(fileName)) Then b.AppendFormat(CultureInfo.InvariantCulture, ";AttachDbFileName={0}", fileName)
                b.Append(credentials)
                If encrypt Then b.Append(";Encrypt=True")
                If trust Then b.Append(";TrustServerCertificate=True")

            Case DbProviderType.SqlServerOleDb, DbProviderType.SqlServerOleDb10, DbProviderType.SqlServerOleDb11 ' MS SQL Server : Provider=SQLNCLI;Server=myServer;Database=Northwind;Uid=myUser;Pwd=myPassword
                b.Append(provider.ProviderID)
                b.AppendFormat(CultureInfo.InvariantCulture, ";Data Source={0}", server)
                If (Not String.IsNullOrEmpty(database)) Then b.AppendFormat(CultureInfo.InvariantCulture, ";Initial Catalog={0}", database)
                ' OLE DB uses Initial File Name, the first key FileName tries.
                If (Not String.IsNullOrEmpty(fileName)) Then b.AppendFormat(CultureInfo.InvariantCulture, ";Initial File Name={0}", fileName)
                b.Append(credentials)
                If encrypt Then b.Append(";Encrypt=True")
                If trust Then b.Append(";TrustServerCertificate=True")
            Case DbProviderType.SqlServerOdbc, DbProviderType.SqlServerOdbc10, DbProviderType.SqlServerOdbc11
                'SQL Server ODBC:Driver={SQL Server};Server=myServer;Database=Northwind;Trusted_Connection=yes
                b.Append(provider.ProviderID)
                b.AppendFormat(CultureInfo.InvariantCulture, ";Server={0}", server)
                If (Not String.IsNullOrEmpty(database)) Then b.AppendFormat(CultureInfo.InvariantCulture, ";Database={0}", database)
                If (Not String.IsNullOrEmpty(fileName)) Then b.AppendFormat(CultureInfo.InvariantCulture, ";AttachDbFileName={0}", fileName)
                b.Append(credentials)
                ' ODBC writes Encrypt=Yes, which GetBooleanValue also treats as true.
                If encrypt Then b.Append(";Encrypt=Yes")
                If trust Then b.Append(";TrustServerCertificate=True")

            Case DbProviderType.SqlServerCeNet ' MS SQL Server CE :  Data Source="Northwind.sdf"; Password="<your strong password>"
                ' The file name is used as the data source when given, else the database name; the
                ' encryption flag is written only together with a password.
                b.AppendFormat(CultureInfo.InvariantCulture, "Data Source={0}", If(String.IsNullOrEmpty(fileName), database, fileName))
                b.Append(credentials)
                If encrypt AndAlso Not String.IsNullOrEmpty(password) Then b.Append(";Encrypt Database=True")
            Case DbProviderType.SqlServerCeOleDb ' MS SQL Server – Provider=Microsoft.SQLSERVER.CE.OLEDB.3.5;Data Source=Northwind.sdf; SSCE:Database Password=PassWord
                b.Append(provider.ProviderID)
                b.AppendFormat(CultureInfo.InvariantCulture, ";Data Source={0}", If(String.IsNullOrEmpty(fileName), database, fileName))
                b.Append(credentials)
                If encrypt AndAlso Not String.IsNullOrEmpty(password) Then b.Append(";SSCE:Encrypt Database=True")

            Case DbProviderType.OracleNet ' Data Source="service.world"; User ID="user"; Password="Secret"
                ' User '/' with no password switches to integrated security, replacing the User
                ' ID/Password fragment built above.
                If userName = "/" AndAlso String.IsNullOrEmpty(password) Then credentials = ";Integrated Security=SSPI"
                b.AppendFormat(CultureInfo.InvariantCulture, "Data Source={0}", server)
                b.Append(credentials)
            Case DbProviderType.OracleOleDb
                ' Provider=OraOLEDB.Oracle;Password="myPassword";PLSQLRSet="True";User ID="myUser";Data Source=myhost
                If String.IsNullOrEmpty(userName) Then
                    credentials = ";OSAuthent=1"
                ElseIf userName = "/" AndAlso String.IsNullOrEmpty(password) Then
                    credentials = String.Format(CultureInfo.InvariantCulture, ";User ID={0}", userName)
                End If
                b.Append(provider.ProviderID)
                b.Append(credentials)
                b.AppendFormat(CultureInfo.InvariantCulture, ";Data Source={0}", server)
                ' PLSQLRSet=True is added only when extended does not already contain it, because
                ' extended is appended unchanged at the end and the key would otherwise appear
                ' twice.
                If (String.IsNullOrEmpty(extended) OrElse extended.IndexOf("PLSQLRSet", System.StringComparison.OrdinalIgnoreCase) < 0) Then b.Append(";PLSQLRSet=True")
            Case DbProviderType.OracleOleDbMS
                ' Microsoft Data Access: Data Provider="OraOLEDB.Oracle";User ID="myUser";OSAuthent=1;Password="myPassword";Data Source="myhost"
                If String.IsNullOrEmpty(userName) Then
                    credentials = ";OSAuthent=1"
                ElseIf userName = "/" And String.IsNullOrEmpty(password) Then
                    credentials = String.Format(CultureInfo.InvariantCulture, ";User ID={0}", userName)
                End If
                b.Append(provider.ProviderID)
                b.Append(credentials)
                b.AppendFormat(CultureInfo.InvariantCulture, ";Data Source={0}", server)
            Case DbProviderType.OracleOdbc                    '  ODBC: Driver=Microsoft ODBC for Oracle; Server=myserver.world; uid=myUser; pwd=myPassword    =   <DSN>;Server=serverName.world;Uid=UserName;Pwd=myPassword
                b.Append(provider.ProviderID)
                ' This type writes the server under DBQ=, which Server reads as the fallback for
                ' Driver= strings.
                b.AppendFormat(CultureInfo.InvariantCulture, ";DBQ={0}", server)
                b.Append(credentials)

            Case DbProviderType.OracleOdbcMS              ' Microsoft (R) ODBC Driver for Oracle: Driver=Microsoft ODBC for Oracle; ConnectString=;Server=myserver
                b.Append(provider.ProviderID)
                b.AppendFormat(CultureInfo.InvariantCulture, ";Server={0}", server)
                b.Append(credentials)
            Case DbProviderType.DB2OleDbMS
                ' Provider=MSDASQL;Driver=Microsoft ODBC Driver for DB/2 (version 6);User ID=myUser;Password=myPassword;Data Source=myDb;Network Protocol=TCP;Network Address=myhost;Network Port=50000
                '    Data Source=DB2; or    Database=MyDbName
                b.Append(provider.ProviderID)
                ' Credentials come before Data Source here; the server value is also parsed as
                ' host[:port] for Network Address and Network Port below.
                b.Append(credentials)
                b.AppendFormat(CultureInfo.InvariantCulture, ";Data Source={0}", server) ' ODBC Driver Name - NOT DATABASE
                If (Not String.IsNullOrEmpty(database)) Then b.AppendFormat(CultureInfo.InvariantCulture, ";Initial Catalog={0}", database)
                ' Example: 'db2host:50001' resolves db2host through HostIP and writes port 50001;
                ' a bare 'db2host' gets port 50000; ':50001' leaves the address empty. A failed
                ' lookup returns Nothing, which AppendFormat writes as an empty address.
                If (String.IsNullOrEmpty(server) OrElse (Not server.Contains(":"))) Then
                    b.AppendFormat(CultureInfo.InvariantCulture, ";Network Address={0}", HostIP(server)) ' covert host name to IP
                    b.AppendFormat(CultureInfo.InvariantCulture, ";Network Port={0}", "50000")
                ElseIf (server.IndexOf(":"c) = 0) Then
                    b.AppendFormat(CultureInfo.InvariantCulture, ";Network Address={0}", "")
                    b.AppendFormat(CultureInfo.InvariantCulture, ";Network Port={0}", server.Substring(server.IndexOf(":"c) + 1))
                Else
                    b.AppendFormat(CultureInfo.InvariantCulture, ";Network Address={0}", HostIP(server.Substring(0, server.IndexOf(":"c)))) ' covert host name to IP
                    b.AppendFormat(CultureInfo.InvariantCulture, ";Network Port={0}", server.Substring(server.IndexOf(":"c) + 1))
                End If   ' Data Source=MyControlDatabase;User ID=myUsername;Password=myPassword;Initial Catalog=myCatalog;Provider="IBMDARLADO";Network Transport Library=TCPIP;Network Address=MyServer;Network Port=50000;Package Collection=myCollection
                ' A given database name is written both as Initial Catalog and as Package
                ' Collection.
                If (Not String.IsNullOrEmpty(database)) Then b.AppendFormat(CultureInfo.InvariantCulture, ";Package Collection={0}", database)

            Case DbProviderType.DB2Net 'IBM .NET:  DB2 .Net: Server=DB1; User ID=USER; Password=password; Database=dbname
                b.AppendFormat(CultureInfo.InvariantCulture, "Server={0}", server)
                If (Not String.IsNullOrEmpty(database)) Then b.AppendFormat(CultureInfo.InvariantCulture, ";Database={0}", database)
                b.Append(credentials)
            Case DbProviderType.DB2OleDb  ' IBM OLEDB  – "Provider=IBMDADB2; Data Source=DBNAME; Network Address=localhost; Network Port=50000; User ID=admin; Password=password; Default Schema=test;"
                ' Provider=IBMDADB2;Mode=ReadWrite;User ID=myUser;Password=myPassword;Data Source=myDb;Location=myhost;
                credentials = credentials.Replace(";Password=", ";Pwd=")
                b.Append(provider.ProviderID)
                b.Append(credentials)
                ' The database goes under Data Source and the server under Location, the same
                ' mapping Database and Server use when reading IBMDADB2 strings.
                If (Not String.IsNullOrEmpty(database)) Then b.AppendFormat(CultureInfo.InvariantCulture, ";Data Source={0}", database)
                b.AppendFormat(CultureInfo.InvariantCulture, ";Location={0}", server)
                b.Append(";Mode=ReadWrite")


            Case DbProviderType.DB2Odbc   ' : "Driver=IBM DB2 ODBC DRIVER; Database=DBName; Hostname=host_name; Port=1234; Protocol=TCPIP; Uid=user_name; Pwd=password"
                b.Append(provider.ProviderID)
                ' Same host[:port] split as DB2OleDbMS but without a DNS lookup: 'h:1234' gives
                ' ';Hostname=h;Port=1234;Protocol=TCPIP', and a bare host gets port 50000.
                If (String.IsNullOrEmpty(server) OrElse (Not server.Contains(":"))) Then
                    b.AppendFormat(CultureInfo.InvariantCulture, ";Hostname={0}", server)
                    b.AppendFormat(CultureInfo.InvariantCulture, ";Port={0};Protocol=TCPIP", "50000")
                ElseIf (server.IndexOf(":"c) = 0) Then
                    b.AppendFormat(CultureInfo.InvariantCulture, ";Hostname={0}", "")
                    b.AppendFormat(CultureInfo.InvariantCulture, ";Port={0};Protocol=TCPIP", server.Substring(server.IndexOf(":"c) + 1))
                Else
                    b.AppendFormat(CultureInfo.InvariantCulture, ";Hostname={0}", server.Substring(0, server.IndexOf(":"c)))
                    b.AppendFormat(CultureInfo.InvariantCulture, ";Port={0};Protocol=TCPIP", server.Substring(server.IndexOf(":"c) + 1))
                End If   ' Driver=IBM DB2 ODBC DRIVER;Hostname=host_name;Port=1234;Protocol=TCPIP;Database=DBName;Uid=user_name;Pwd=password

                If (Not String.IsNullOrEmpty(database)) Then b.AppendFormat(CultureInfo.InvariantCulture, ";Database={0}", database)
                b.Append(credentials)
                ' LONGDATACOMPAT=1 is added unless extended already sets it, which again avoids a
                ' duplicate key once extended is appended.
                If (String.IsNullOrEmpty(extended) OrElse extended.IndexOf("LONGDATACOMPAT=", System.StringComparison.OrdinalIgnoreCase) < 0) Then b.Append(";LONGDATACOMPAT=1")

            Case DbProviderType.MySqlOdbc  '         Driver={MySQL ODBC 3.51 Driver}; Server=localhost; Database=test; User=userid; Password=password; Option=3;
                b.Append(provider.ProviderID)
                If (Not String.IsNullOrEmpty(server)) Then b.AppendFormat(CultureInfo.InvariantCulture, ";Server={0}", server)
                If (Not String.IsNullOrEmpty(database)) Then b.AppendFormat(CultureInfo.InvariantCulture, ";Database={0}", database)
                b.Append(credentials)
            Case DbProviderType.MySqlNet      ' Data Source=myServerAddress;Database=myDataBase;User Id=myUsername;Password=myPassword;Use Procedure Bodies=false;
                ' For the .NET MySQL and NuoDb types the credentials sit between Server and
                ' Database, and keys with empty values are left out.
                If (Not String.IsNullOrEmpty(server)) Then b.AppendFormat(CultureInfo.InvariantCulture, "Server={0}", server)
                b.Append(credentials)
                If (Not String.IsNullOrEmpty(database)) Then b.AppendFormat(CultureInfo.InvariantCulture, ";Database={0}", database)
            Case DbProviderType.NuoDbOdbc      ' Driver={Nuodb ODBC Driver (32-bit)}; Server=localhost; Database=demo; User=userid; Password=password
                b.Append(provider.ProviderID)
                If (Not String.IsNullOrEmpty(server)) Then b.AppendFormat(CultureInfo.InvariantCulture, ";Server={0}", server)
                If (Not String.IsNullOrEmpty(database)) Then b.AppendFormat(CultureInfo.InvariantCulture, ";Database={0}", database)
                b.Append(credentials)
            Case DbProviderType.NuoDbNet
                If (Not String.IsNullOrEmpty(server)) Then b.AppendFormat(CultureInfo.InvariantCulture, "Server={0}", server)
                b.Append(credentials)
                If (Not String.IsNullOrEmpty(database)) Then b.AppendFormat(CultureInfo.InvariantCulture, ";Database={0}", database)
            Case DbProviderType.PostgreSqlNet 'Data Source=myServerAddress;Database=myDataBase;User Id=myUsername;Password=myPassword;
                ' An empty database defaults to postgres for both PostgreSQL types, so a Database
                ' key is always written for them.
                If String.IsNullOrEmpty(database) Then database = "postgres"
                If (Not String.IsNullOrEmpty(server)) Then b.AppendFormat(CultureInfo.InvariantCulture, "Server={0}", server)
                If (Not String.IsNullOrEmpty(database)) Then b.AppendFormat(CultureInfo.InvariantCulture, ";Database={0}", database)
                b.Append(credentials)
            Case DbProviderType.PostgreSqlOdbc  ' Driver={PostgreSQL}; Server=IP address; Port=5432; Database=myDataBase; Uid=myUsername; Pwd=myPassword;
                If String.IsNullOrEmpty(database) Then database = "postgres"
                b.Append(provider.ProviderID)
                If (Not String.IsNullOrEmpty(server)) Then b.AppendFormat(CultureInfo.InvariantCulture, ";Server={0}", server)
                If (Not String.IsNullOrEmpty(database)) Then b.AppendFormat(CultureInfo.InvariantCulture, ";Database={0}", database)
                b.Append(credentials)
            Case DbProviderType.SQLiteNet ' Data Source=mydb.sqlite
                ' SQLite gets only the file name; the credentials fragment is not used.
                b.AppendFormat(CultureInfo.InvariantCulture, "Data Source={0}", fileName)
            ' Nothing is appended for these types, so the result consists only of the specific and
            ' extended parts, each preceded by ';'.
            Case DbProviderType.NotInitialized, DbProviderType.Unknown
                ' called directly - connection string is returned from dialog 
            Case Else
                Throw New UnsupportedDbFeaturesException(provider.ProviderType)
        End Select
end_server:

        ' Provider specific parameters and extended properties are appended as given.
        If (Not String.IsNullOrEmpty(specific)) Then
            b.Append(";"c)
            b.Append(specific)
        End If
        If (Not String.IsNullOrEmpty(extended)) Then
            b.Append(";"c)
            b.Append(extended)
        End If
        ' Keys are not de-duplicated here, which is why the Oracle OLE DB and DB2 ODBC branches
        ' check extended before adding their default keys.
        Return b.ToString()
    End Function

#End Region ' CONNECTION STRING BUILDING

End Class
End Namespace
