' Reads and writes registration details as values under a per-version Registration key in either
' HKCU or HKLM. Reads go through GetKeyName. Setting ProductAndVersion sets GetKeyName to the
' first hive that holds both RegistrationCode and ActivationCode, falling back to the user hive.
' Writes always go to UserKeyName, which SetAllUsers points at the machine key for a while.
' CopyRegInfo switches ProductAndVersion to an older version to read its values, then switches
' back to write them. String setters trim values and delete them when blank.
Imports System.Globalization
Imports Microsoft.Win32
Imports System.Security
Imports System.IO
Imports System.UnauthorizedAccessException
Imports System.NotSupportedException
Imports System

Namespace SaveToDB.AppReg
    Friend NotInheritable Class DbRegRegistry
        Private Sub New()
        End Sub

        Private Shared _ProductAndVersion As String = "SaveToDB\5.0"
        ''' <summary>
        ''' The setter rebuilds both key paths and reselects the read key. Every change of version
        ''' therefore re-points where reads and writes go.
        ''' </summary>
        Friend Shared Property ProductAndVersion() As String
            Get
                Return _ProductAndVersion
            End Get
            Set(ByVal Value As String)
                _ProductAndVersion = Value

                UserKeyName = "HKEY_CURRENT_USER\Software\Galtario\" & _ProductAndVersion & "\Registration"
                MachineKeyName = "HKEY_LOCAL_MACHINE\Software\Galtario\" & _ProductAndVersion & "\Registration"

                ' A hive is chosen only when both codes exist there; a key holding just one falls
                ' through to the next test.
                If Microsoft.Win32.Registry.GetValue(UserKeyName, "RegistrationCode", Nothing) IsNot Nothing AndAlso Microsoft.Win32.Registry.GetValue(UserKeyName, "ActivationCode", Nothing) IsNot Nothing Then
                    GetKeyName = UserKeyName
                ElseIf Microsoft.Win32.Registry.GetValue(MachineKeyName, "RegistrationCode", Nothing) IsNot Nothing AndAlso Microsoft.Win32.Registry.GetValue(MachineKeyName, "ActivationCode", Nothing) IsNot Nothing Then
                    GetKeyName = MachineKeyName
                Else
                    GetKeyName = UserKeyName
                End If
            End Set
        End Property
        ''' <summary>
        ''' Shared initializers run in declaration order, so these paths are built from the default
        ''' version string. Until ProductAndVersion is set, reads use the user key.
        ''' </summary>
        Friend Shared Property UserKeyName() As String = "HKEY_CURRENT_USER\Software\Galtario\" & _ProductAndVersion & "\Registration"

        Friend Shared Property MachineKeyName() As String = "HKEY_LOCAL_MACHINE\Software\Galtario\" & _ProductAndVersion & "\Registration"

        ''' <summary>
        ''' Key used by GetValue for all reads; writes ignore it and use UserKeyName.
        ''' </summary>
        Private Shared Property GetKeyName() As String = UserKeyName

        ''' <summary>
        ''' Needs all three codes to be non-empty. The activation check runs first; the registration
        ''' check uses the current Licensee string.
        ''' </summary>
        Friend Shared Function IsCodeOK() As Boolean

            Dim sPCode As String = ProductCode
            Dim sRCode As String = RegistrationCode
            Dim sACode As String = ActivationCode
            If String.IsNullOrEmpty(sPCode) OrElse String.IsNullOrEmpty(sRCode) OrElse String.IsNullOrEmpty(sACode) Then
                Return False
            End If

            If Not ACode.Verify(sRCode, sACode) OrElse Not RCode.Verify(sPCode, sRCode, Licensee) Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Copies registration data only when the current version has no FirstName and the source
        ''' is a different version. The Finally block restores ProductAndVersion on every exit path,
        ''' including early returns.
        ''' </summary>
        Friend Shared Sub CopyRegInfo(ByVal oldProductAndVersion As String)
            ' Copy Registration code from previous version if it is empty
            If Not String.IsNullOrEmpty(FirstName) Then
                ' There is some information already, do not copy anything
                Return
            End If

            ' Copying from the current version would only read and rewrite the same values, so it
            ' is skipped.
            If String.Equals(ProductAndVersion, oldProductAndVersion, StringComparison.OrdinalIgnoreCase) Then
                ' We are not copying from this version
                Return
            End If
            Dim sAddr As String = ProductAndVersion
            Try
                ' Going through the property re-points the key paths and the read key to the older
                ' version's registry entries.
                ProductAndVersion = oldProductAndVersion

                Dim sFName As String = FirstName
                ' An older version with no first name is treated as having nothing to copy;
                ' Finally still restores the version.
                If String.IsNullOrEmpty(sFName) Then
                    Return
                End If
                Dim sLName As String = LastName
                Dim sEmail As String = email
                Dim sCompany As String = Company
                Dim sCountry As String = Country
                Dim sState As String = State

                Dim PCode As String = ProductCode
                Dim ACode As String = ActivationCode
                Dim RCode As String = RegistrationCode
                Dim lRole As Integer = Role

                ' Switching back before any write makes the setters target the current version's
                ' user key. Values read above stay in locals.
                ProductAndVersion = sAddr

                If Not String.IsNullOrEmpty(sFName) Then
                    FirstName = sFName
                End If
                If Not String.IsNullOrEmpty(sLName) Then
                    LastName = sLName
                End If
                If Not String.IsNullOrEmpty(sEmail) Then
                    email = sEmail
                End If
                If Not String.IsNullOrEmpty(sCompany) Then
                    Company = sCompany
                End If
                If Not String.IsNullOrEmpty(sCountry) Then
                    Country = sCountry
                End If
                If Not String.IsNullOrEmpty(sState) Then
                    State = sState
                End If
                ' The three codes are copied together only when a product code exists and does not
                ' start with "77"; otherwise none are copied.
                If Not String.IsNullOrEmpty(PCode) AndAlso Not PCode.StartsWith("77", StringComparison.Ordinal) Then
                    If Not String.IsNullOrEmpty(PCode) Then
                        ProductCode = PCode
                    End If
                    If Not String.IsNullOrEmpty(ACode) Then
                        ActivationCode = ACode
                    End If
                    If Not String.IsNullOrEmpty(RCode) Then
                        RegistrationCode = RCode
                    End If

                End If

                ' Role is copied even when the older version had none, in which case 0 is written.
                Role = lRole
            Finally
                ProductAndVersion = sAddr
            End Try
        End Sub

        ''' <summary>
        ''' Reads every field through the current read key, then points UserKeyName at the machine
        ''' key so the setters write them to HKLM. Blank strings delete the HKLM value. Write errors
        ''' such as missing rights are swallowed. Finally restores the user key path.
        ''' </summary>
        Friend Shared Sub SetAllUsers()
            Dim bakUserKey As String = UserKeyName
            Dim sFName As String
            Dim sLName As String

            Dim sEmail As String
            Dim sCompany As String
            Dim sCountry As String
            Dim sState As String

            Dim PCode As String
            Dim ACode As String
            Dim RCode As String
            Dim lRole As Integer
            Try
                sFName = FirstName
                sLName = LastName
                sEmail = email
                sCompany = Company
                sCountry = Country
                sState = State


                PCode = ProductCode
                ACode = ActivationCode
                RCode = RegistrationCode
                lRole = Role

                ' Only the write path changes; GetKeyName is left as it was, so reads still come
                ' from the previous key.
                UserKeyName = MachineKeyName

                FirstName = sFName
                LastName = sLName
                email = sEmail
                Company = sCompany
                Country = sCountry
                State = sState


                ProductCode = PCode
                ActivationCode = ACode
                RegistrationCode = RCode
                Role = lRole

            Finally
                UserKeyName = bakUserKey
            End Try
        End Sub

        ''' <summary>
        ''' Falls back to defaultVersion when the version cannot be read, including when the file is
        ''' missing or not an assembly.
        ''' </summary>
        Friend Shared Function GetAssemblyVersion(ByVal asmName As String, ByVal defaultVersion As String) As String
            Dim version As String = GetAssemblyVersion(asmName)
            If String.IsNullOrEmpty(version) Then
                Return defaultVersion
            End If
            Return version
        End Function

        ''' <summary>
        ''' Returns "Major.Minor" of the assembly file, or Nothing on the listed exceptions. A path
        ''' that does not exist is retried as the same file name next to the executing assembly.
        ''' </summary>
        Friend Shared Function GetAssemblyVersion(ByVal asmName As String) As String
            Dim asmver As String = Nothing
            Try
                If Not System.IO.File.Exists(asmName) Then
                    ' Asm not found, try find it in the install directory
                    Dim installDir As New System.Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase)

                    asmName = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(installDir.LocalPath), System.IO.Path.GetFileName(asmName))

                End If
                ' GetAssemblyName reads the file's metadata, throwing BadImageFormatException for
                ' a file that is not an assembly.
                With System.Reflection.AssemblyName.GetAssemblyName(asmName).Version

                    asmver = String.Format(Globalization.CultureInfo.InvariantCulture, "{0}.{1}", .Major, .Minor)
                End With
            Catch ex As ArgumentException
                Return Nothing
            Catch ex As System.IO.IOException
                Return Nothing
            Catch ex As System.Security.SecurityException
                Return Nothing
            Catch ex As System.BadImageFormatException
                Return Nothing
            End Try
            Return asmver
        End Function

        ''' <summary>
        ''' Joins first name, last name and company with single spaces; missing parts become empty
        ''' strings, so no data gives two spaces. Registration checks compare against this exact
        ''' string.
        ''' </summary>
        Friend Shared ReadOnly Property Licensee() As String
            Get
                Return CStr(GetValue("FirstName", "")) & " " & CStr(GetValue("LastName", "")) & " " & CStr(GetValue("Company", ""))
            End Get
        End Property
        ''' <summary>
        ''' Returns Nothing when unset. Company, Country and State return an empty string instead,
        ''' which matters for CopyRegInfo's empty checks.
        ''' </summary>
        Friend Shared Property FirstName() As String
            Get
                Return CStr(GetValue("FirstName", Nothing))
            End Get
            Set(ByVal Value As String)
                SetValue("FirstName", Value)
            End Set
        End Property

        Friend Shared Property LastName() As String
            Get
                Return CStr(GetValue("LastName", Nothing))
            End Get
            Set(ByVal Value As String)
                SetValue("LastName", Value)
            End Set
        End Property

        Friend Shared Property Company() As String
            Get
                Return CStr(GetValue("Company", ""))
            End Get
            Set(ByVal Value As String)
                SetValue("Company", Value)
            End Set
        End Property

        Friend Shared Property email() As String
            Get
                Return CStr(GetValue("Email", Nothing))
            End Get
            Set(ByVal Value As String)
                SetValue("Email", Value)
            End Set
        End Property

        Friend Shared Property Country() As String
            Get
                Return CStr(GetValue("Country", ""))
            End Get
            Set(ByVal Value As String)
                SetValue("Country", Value)
            End Set
        End Property

        Friend Shared Property State() As String
            Get
                Return CStr(GetValue("State", ""))
            End Get
            Set(ByVal Value As String)
                SetValue("State", Value)
            End Set
        End Property

        ''' <summary>
        ''' Defaults to 0 when unset; CInt converts the stored registry value.
        ''' </summary>
        Friend Shared Property Role() As Integer
            Get
                Return CInt(GetValue("Role", 0))
            End Get
            Set(ByVal Value As Integer)

                SetValue("Role", Value)
            End Set
        End Property
        ''' <summary>
        ''' Defaults to 1 when the value is unset.
        ''' </summary>
        Friend Shared Property Subscribe() As Integer
            Get
                Return CInt(GetValue("Subscribe", 1))
            End Get
            Set(ByVal Value As Integer)
                SetValue("Subscribe", Value)
            End Set
        End Property
        Friend Shared Property ProductCode() As String
            Get
                Return CStr(GetValue("ProductCode", ""))
            End Get
            Set(ByVal Value As String)
                SetValue("ProductCode", Value)
            End Set
        End Property
        Friend Shared Property RegistrationCode() As String
            Get
                Return CStr(GetValue("RegistrationCode", ""))

            End Get
            Set(ByVal Value As String)

                SetValue("RegistrationCode", Value)
            End Set
        End Property

        Friend Shared Property ActivationCode() As String
            Get

                Return CStr(GetValue("ActivationCode", ""))
            End Get
            Set(ByVal Value As String)
                SetValue("ActivationCode", Value)
            End Set
        End Property
        ''' <summary>
        ''' Registry.GetValue returns Nothing when the key itself is missing and the default only
        ''' when the value is missing. The second check makes both cases give the default.
        ''' </summary>
        Private Shared Function GetValue(ByVal name As String, ByVal defaultValue As Object) As Object
            Dim value As Object = Microsoft.Win32.Registry.GetValue(GetKeyName, name, defaultValue)
            If value Is Nothing Then
                value = defaultValue
            End If
            Return value
        End Function

        ''' <summary>
        ''' Writes to UserKeyName, not the read key. Nothing deletes an existing value. The key is
        ''' opened by stripping the hive prefix from the path. Listed errors are swallowed, so a
        ''' failed write leaves the old value silently.
        ''' </summary>
        Private Shared Sub SetValue(ByVal name As String, ByVal value As Object)
            Try
                If value IsNot Nothing Then
                    Microsoft.Win32.Registry.SetValue(UserKeyName, name, value)
                Else
                    ' Delete key if exists
                    If Microsoft.Win32.Registry.GetValue(UserKeyName, name, Nothing) IsNot Nothing Then
                        Dim okey As RegistryKey
                        ' Only the two hive prefixes used by this class are handled; any other
                        ' path is opened under HKCU.
                        If UserKeyName.StartsWith("HKEY_LOCAL_MACHINE\", StringComparison.OrdinalIgnoreCase) Then
                            okey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(UserKeyName.Replace("HKEY_LOCAL_MACHINE\", ""), True)
                        Else
                            okey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(UserKeyName.Replace("HKEY_CURRENT_USER\", ""), True)
                        End If
                        okey.DeleteValue(name)
                    End If
                End If
            Catch ex As ArgumentNullException
            Catch ex As SecurityException
            Catch ex As UnauthorizedAccessException
            End Try

        End Sub
        ''' <summary>
        ''' Same as the overload above but with an explicit registry value kind.
        ''' </summary>
        Private Shared Sub SetValue(ByVal name As String, ByVal value As Object, ByVal valueKind As Microsoft.Win32.RegistryValueKind)
            Try
                If value IsNot Nothing Then
                    Microsoft.Win32.Registry.SetValue(UserKeyName, name, value, valueKind)
                Else
                    ' Delete key if exists
                    If Microsoft.Win32.Registry.GetValue(UserKeyName, name, Nothing) IsNot Nothing Then
                        Dim okey As RegistryKey
                        If UserKeyName.StartsWith("HKEY_LOCAL_MACHINE\", StringComparison.OrdinalIgnoreCase) Then
                            okey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(UserKeyName.Replace("HKEY_LOCAL_MACHINE\", ""), True)
                        Else
                            okey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(UserKeyName.Replace("HKEY_CURRENT_USER\", ""), True)
                        End If
                        okey.DeleteValue(name)
                    End If
                End If
            Catch ex As ArgumentNullException
            Catch ex As SecurityException
            Catch ex As UnauthorizedAccessException
            End Try
        End Sub


        ''' <summary>
        ''' String setters bind here. The value is trimmed, and a null, empty or whitespace-only
        ''' value deletes the stored one. CObj makes the call resolve to the Object overload instead
        ''' of back to this one.
        ''' </summary>
        Private Shared Sub SetValue(ByVal name As String, ByVal value As String)
            If String.IsNullOrEmpty(Trim(value)) Then
                SetValue(name, CObj(Nothing))
            Else
                SetValue(name, CObj(Trim(value)))
            End If
        End Sub


    End Class

End Namespace
