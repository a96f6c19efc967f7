Imports System.Globalization
Imports System.Security
Imports System.Runtime.InteropServices

Namespace SaveToDB.AppReg
''' <summary>
''' Registry routines
''' </summary>
Friend NotInheritable Class DbRegRegistry
	''' <summary>
	''' Full registry path of the per-user registration key. Every SetValue overload writes to this
	''' path, so pointing it somewhere else sends all writes there; SetAllUsers relies on this.
	''' </summary>
	Private Shared _UserKeyName As String
	''' <summary>
	''' Machine-wide counterpart of the user path, built from the same company and product segments.
	''' </summary>
	Private Shared _MachineKeyName As String

	''' <summary>
	''' Key that GetValue reads from. It can differ from UserKeyName: once the ProductAndVersion
	''' setter finds codes only under the machine key, reads come from there while writes still go
	''' to the user key.
	''' </summary>
	Private Shared Property GetKeyName As String
	''' <summary>
	''' Fills the name segments and both paths directly, without the registry probe that the
	''' ProductAndVersion setter runs. Reads therefore start from the user key until a caller
	''' assigns ProductAndVersion.
	''' </summary>
	Shared Sub New()
		RegCompanyKey = "Galtario\"
		_ProductAndVersion = "SaveToDB\5.0"
		UserKeyName = "HKEY_CURRENT_USER\Software\" & RegCompanyKey & _ProductAndVersion & "\Registration"
		MachineKeyName = "HKEY_LOCAL_MACHINE\Software\" & RegCompanyKey & _ProductAndVersion & "\Registration"
		DbRegRegistry.GetKeyName = UserKeyName
	End Sub

	Friend Shared Property UserKeyName As String
		Get
			Return _UserKeyName
		End Get
		Set(value As String)
			_UserKeyName = value
		End Set
	End Property

	Friend Shared Property MachineKeyName As String
		Get
			Return _MachineKeyName
		End Get
		Set(value As String)
			_MachineKeyName = value
		End Set
	End Property

	''' <summary>
	''' The private constructor keeps this all-Shared class from being instantiated.
	''' </summary>
	Private Sub New()
	End Sub
	Private Shared _RegCompanyKey As String

	''' <summary>
	''' Segment placed between "Software\" and the product part. Setting it does not rebuild
	''' UserKeyName or MachineKeyName, so assign it before ProductAndVersion for it to take effect.
	''' </summary>
	Friend Shared Property RegCompanyKey As String
		Get
			Return _RegCompanyKey
		End Get
		Set(value As String)
			_RegCompanyKey = value
		End Set
	End Property

	Private Shared _ProductAndVersion As String

	Friend Shared Property ProductAndVersion() As String
		Get
			Return _ProductAndVersion
		End Get
		Set(ByVal value As String)
			' After this, both paths are rebuilt and the read key is chosen. The user key wins if
			' it holds both RegistrationCode and ActivationCode, then the machine key if it holds
			' both, else the user key. Example: codes present only under HKLM make reads use the
			' machine key while writes stay on the user key.
			_ProductAndVersion = value
			UserKeyName = "HKEY_CURRENT_USER\Software\" & _RegCompanyKey & _ProductAndVersion & "\Registration"
			MachineKeyName = "HKEY_LOCAL_MACHINE\Software\" & _RegCompanyKey & _ProductAndVersion & "\Registration"
			' When the default is Nothing, Registry.GetValue returns Nothing for a missing key and
			' for a missing value alike, so each test covers both cases.
			If Microsoft.Win32.Registry.GetValue(UserKeyName, "RegistrationCode", Nothing) IsNot Nothing AndAlso _
			 Microsoft.Win32.Registry.GetValue(UserKeyName, "ActivationCode", Nothing) IsNot Nothing Then
				GetKeyName = UserKeyName
			ElseIf Microsoft.Win32.Registry.GetValue(MachineKeyName, "RegistrationCode", Nothing) IsNot Nothing AndAlso _
			 Microsoft.Win32.Registry.GetValue(MachineKeyName, "ActivationCode", Nothing) IsNot Nothing Then
				GetKeyName = MachineKeyName
			Else
				GetKeyName = UserKeyName
			End If
		End Set
	End Property

	''' <summary>
	''' True only when the product, registration and activation codes are all non-empty and both
	''' verifiers accept them. AndAlso skips RCode.Verify when ACode.Verify fails, and Licensee is
	''' rebuilt from the registry on every call.
	''' </summary>
	Friend Shared Function IsCodeOK() As Boolean
		Dim productCode As String = DbRegRegistry.ProductCode
		Dim registrationCode As String = DbRegRegistry.RegistrationCode
		Dim activationCode As String = DbRegRegistry.ActivationCode
		If Not String.IsNullOrEmpty(productCode) AndAlso Not String.IsNullOrEmpty(registrationCode) AndAlso Not String.IsNullOrEmpty(activationCode) Then
			Return ACode.Verify(registrationCode, activationCode) AndAlso RCode.Verify(productCode, registrationCode, Licensee)
		Else
			Return False
		End If
	End Function

	Friend Shared Sub CopyRegInfo(oldProductAndVersion As String)
		' Runs only when the current version has no first name and the old version string differs
		' ignoring case. For example, "A\5.0" against "a\5.0" counts as the same version and
		' nothing is copied.
		If String.IsNullOrEmpty(FirstName) AndAlso Not [String].Equals(ProductAndVersion, oldProductAndVersion, StringComparison.OrdinalIgnoreCase) Then
			Dim newProductAndVersion As String = ProductAndVersion
			' Each ProductAndVersion assignment redirects both reads and writes. The Finally
			' restores the new version even after the early Return or an exception.
			Try
				' From here on, values are read from whichever key of the old version the setter
				' picked: user or machine.
				ProductAndVersion = oldProductAndVersion
				Dim firstName As String = DbRegRegistry.FirstName
				If String.IsNullOrEmpty(firstName) Then
					Return
				End If
				Dim lastName As String = DbRegRegistry.LastName
				Dim email As String = DbRegRegistry.email
				Dim company As String = DbRegRegistry.Company
				Dim country As String = DbRegRegistry.Country
				Dim state As String = DbRegRegistry.State
				Dim productCode As String = DbRegRegistry.ProductCode
				Dim activationCode As String = DbRegRegistry.ActivationCode
				Dim registrationCode As String = DbRegRegistry.RegistrationCode
				Dim role As Integer = DbRegRegistry.Role
				' Switching back before any write makes the values land in the new version's user
				' key.
				ProductAndVersion = newProductAndVersion
				' Empty values are skipped because writing an empty string through SetValue
				' deletes the existing entry.
				If Not String.IsNullOrEmpty(firstName) Then
					DbRegRegistry.FirstName = firstName
				End If
				If Not String.IsNullOrEmpty(lastName) Then
					DbRegRegistry.LastName = lastName
				End If
				If Not String.IsNullOrEmpty(email) Then
					DbRegRegistry.email = email
				End If
				If Not String.IsNullOrEmpty(company) Then
					DbRegRegistry.Company = company
				End If
				If Not String.IsNullOrEmpty(country) Then
					DbRegRegistry.Country = country
				End If
				If Not String.IsNullOrEmpty(state) Then
					DbRegRegistry.State = state
				End If
				' The three codes are carried over only when a product code exists and starts with
				' none of the listed prefixes. Personal fields are copied either way.
				Dim newProduct As Boolean = Not String.IsNullOrEmpty(productCode) AndAlso Not productCode.StartsWith("77", StringComparison.Ordinal) AndAlso Not productCode.StartsWith("82", StringComparison.Ordinal) AndAlso Not productCode.StartsWith("93", StringComparison.Ordinal) AndAlso Not productCode.StartsWith("9B", StringComparison.Ordinal) AndAlso Not productCode.StartsWith("9G", StringComparison.Ordinal)
				If newProduct Then
					If Not String.IsNullOrEmpty(productCode) Then
						DbRegRegistry.ProductCode = productCode
					End If
					If Not String.IsNullOrEmpty(activationCode) Then
						DbRegRegistry.ActivationCode = activationCode
					End If
					If Not String.IsNullOrEmpty(registrationCode) Then
						DbRegRegistry.RegistrationCode = registrationCode
					End If
				End If
				' Role is written unconditionally, so a missing old Role arrives in the new key as
				' 0.
				DbRegRegistry.Role = role
			Finally
				ProductAndVersion = newProductAndVersion
			End Try
		End If
	End Sub

	''' <summary>
	''' Copies every field from the current read key to the machine key. Values are read through
	''' GetKeyName, then UserKeyName is pointed at MachineKeyName so SetValue writes there. Empty
	''' fields delete the matching machine value, and access failures are swallowed by SetValue.
	''' </summary>
	Friend Shared Sub SetAllUsers()
		Dim originalKeyName As String = UserKeyName
		Try
			Dim firstName As String = DbRegRegistry.FirstName
			Dim lastName As String = DbRegRegistry.LastName
			Dim email As String = DbRegRegistry.email
			Dim company As String = DbRegRegistry.Company
			Dim country As String = DbRegRegistry.Country
			Dim state As String = DbRegRegistry.State
			Dim productCode As String = DbRegRegistry.ProductCode
			Dim activationCode As String = DbRegRegistry.ActivationCode
			Dim registrationCode As String = DbRegRegistry.RegistrationCode
			Dim role As Integer = DbRegRegistry.Role
			UserKeyName = MachineKeyName
			DbRegRegistry.FirstName = firstName
			DbRegRegistry.LastName = lastName
			DbRegRegistry.email = email
			DbRegRegistry.Company = company
			DbRegRegistry.Country = country
			DbRegRegistry.State = state
			DbRegRegistry.ProductCode = productCode
			DbRegRegistry.ActivationCode = activationCode
			DbRegRegistry.RegistrationCode = registrationCode
			DbRegRegistry.Role = role
		Finally
			' Restoring UserKeyName sends later writes back to the user key; GetKeyName is
			' untouched throughout.
			UserKeyName = originalKeyName
		End Try
	End Sub

	''' <summary>
	''' Returns defaultVersion whenever the lookup yields Nothing or an empty string, for example
	''' when the assembly file cannot be found or loaded.
	''' </summary>
	Friend Shared Function GetAssemblyVersion(ByVal asmName As String, defaultVersion As String) As String
		Dim version As String = GetAssemblyVersion(asmName)
		If String.IsNullOrEmpty(version) Then
			Return defaultVersion
		Else
			Return version
		End If
	End Function

	Friend Shared Function GetAssemblyVersion(ByVal asmName As String) As String
		Try
			' A name not found relative to the current directory is retried in the folder of the
			' running assembly, keeping only the file-name part.
			If Not System.IO.File.Exists(asmName) Then
				asmName = System.IO.Path.Combine(System.IO.Path.GetDirectoryName((New Uri(System.Reflection.Assembly.GetExecutingAssembly.CodeBase)).LocalPath), System.IO.Path.GetFileName(asmName))
			End If
			Dim version As System.Version = System.Reflection.AssemblyName.GetAssemblyName(asmName).Version
			Return [String].Format(System.Globalization.CultureInfo.InvariantCulture, "{0}.{1}", version.Major, version.Minor)
		Catch exception1 As ArgumentException
		Catch exception2 As System.IO.IOException
		Catch exception3 As System.Security.SecurityException
		Catch exception4 As BadImageFormatException
		End Try
		' Reached only after one of the four caught exception types; any other exception
		' propagates to the caller.
		Return Nothing
	End Function

	''' <summary>
	''' Gets licensee
	''' </summary>
	Friend Shared ReadOnly Property Licensee() As String
		Get
			' Missing parts read as "", so both separators always remain. First name "A", last
			' name "B" and no company give "A B ".
			Return CStr(GetValue("FirstName", "")) & " " & CStr(GetValue("LastName", "")) & " " & CStr(GetValue("Company", ""))
		End Get
	End Property

	''' <summary>
	''' Gets or sets user's first name
	''' </summary>
	Friend Shared Property FirstName() As String
		Get
			' FirstName, LastName and email default to Nothing, while the other string fields
			' default to "". String.IsNullOrEmpty treats both as empty.
			Return CStr(GetValue("FirstName", Nothing))
		End Get
		Set(ByVal value As String)
			SetValue("FirstName", value)
		End Set
	End Property

	''' <summary>
	''' Gets or sets user's last name
	''' </summary>
	Friend Shared Property LastName() As String
		Get
			Return CStr(GetValue("LastName", Nothing))
		End Get
		Set(ByVal value As String)
			SetValue("LastName", value)
		End Set
	End Property

	''' <summary>
	''' Gets or sets company
	''' </summary>
	Friend Shared Property Company() As String
		Get
			Return CStr(GetValue("Company", ""))
		End Get
		Set(ByVal value As String)
			SetValue("Company", value)
		End Set
	End Property

	''' <summary>
	''' Gets or sets email
	''' </summary>
	Friend Shared Property email() As String
		Get
			Return CStr(GetValue("Email", Nothing))
		End Get
		Set(ByVal value As String)
			SetValue("Email", value)
		End Set
	End Property

	''' <summary>
	''' Gets or sets country
	''' </summary>
	Friend Shared Property Country() As String
		Get
			Return CStr(GetValue("Country", ""))
		End Get
		Set(ByVal value As String)
			SetValue("Country", value)
		End Set
	End Property

	''' <summary>
	''' Gets or sets state
	''' </summary>
	Friend Shared Property State() As String
		Get
			Return CStr(GetValue("State", ""))
		End Get
		Set(ByVal value As String)
			SetValue("State", value)
		End Set
	End Property

	''' <summary>
	''' Gets or sets role
	''' </summary>
	Friend Shared Property Role() As Integer
		Get
			Return CInt(GetValue("Role", 0))
		End Get
		Set(ByVal value As Integer)
			' An Integer binds to the Object overload of SetValue, not the trimming String
			' overload.
			SetValue("Role", value)
		End Set
	End Property

	''' <summary>
	''' Gets or sets newsletter subscription
	''' </summary>
	Friend Shared Property Subscribe() As Integer
		Get
			' A missing Subscribe value reads as 1, so PackRegData reports a subscription unless a
			' stored value says otherwise.
			Return CInt(GetValue("Subscribe", 1))
		End Get
		Set(ByVal value As Integer)
			SetValue("Subscribe", value)
		End Set
	End Property

	''' <summary>
	''' Gets or sets product code
	''' </summary>
	Friend Shared Property ProductCode() As String
		Get
			Return CStr(GetValue("ProductCode", ""))
		End Get
		Set(ByVal value As String)
			SetValue("ProductCode", value)
		End Set
	End Property

	''' <summary>
	''' Gets or sets registration code
	''' </summary>
	Friend Shared Property RegistrationCode() As String
		Get
			Return CStr(GetValue("RegistrationCode", ""))
		End Get
		Set(ByVal value As String)
			SetValue("RegistrationCode", value)
		End Set
	End Property

	''' <summary>
	''' Get or set ActivationCode
	''' </summary>
	Friend Shared Property ActivationCode() As String
		Get
			Return CStr(GetValue("ActivationCode", ""))
		End Get
		Set(ByVal value As String)
			SetValue("ActivationCode", value)
		End Set
	End Property

	''' <summary>
	''' Gets or sets InstallDate
	''' </summary>
	Friend Shared Property InstallDate() As DateTime
		Get
			' Stored in the 64-bit ToBinary form. A missing value reads as 0, which FromBinary
			' turns into zero ticks of unspecified kind.
			Return DateTime.FromBinary(CLng(GetValue("InstallDate", 0)))
		End Get
		Set(ByVal value As DateTime)
			' QWord is passed explicitly so the Long is stored as a 64-bit registry value.
			SetValue("InstallDate", value.ToBinary(), Microsoft.Win32.RegistryValueKind.QWord)
		End Set
	End Property

	'''<summary>
	'''Reads value from registry
	'''</summary>
	'''<param name="name">Name of value</param><param name="defaultValue">Default value</param>
	Private Shared Function GetValue(ByVal name As String, ByVal defaultValue As Object) As Object
		' Registry.GetValue returns defaultValue for a missing value but Nothing for a missing
		' key; this check maps both cases to defaultValue.
		Dim value As Object = Microsoft.Win32.Registry.GetValue(GetKeyName, name, defaultValue)
		If value Is Nothing Then
			value = defaultValue
		End If
		Return value
	End Function

	''' <summary>
	''' Writes value to registry
	''' </summary>
	''' <param name="name">Name of value</param>
	''' <param name="value">Value</param>
	Private Shared Sub SetValue(ByVal name As String, ByVal value As Object)
		' A non-null value is written to UserKeyName; Nothing deletes an existing value instead.
		' Only the three caught exception types are ignored, and others propagate.
		Try
			If value IsNot Nothing Then
				Microsoft.Win32.Registry.SetValue(UserKeyName, name, value)
			ElseIf Microsoft.Win32.Registry.GetValue(UserKeyName, name, Nothing) IsNot Nothing Then
				Dim key As Microsoft.Win32.RegistryKey
				' The hive is chosen by the path prefix, and the prefix is stripped to get the
				' subkey path. Any path not starting with HKEY_LOCAL_MACHINE is opened under
				' CurrentUser.
				If UserKeyName.StartsWith("HKEY_LOCAL_MACHINE\", StringComparison.OrdinalIgnoreCase) Then
					key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(UserKeyName.Replace("HKEY_LOCAL_MACHINE\", ""), True)
				Else
					key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(UserKeyName.Replace("HKEY_CURRENT_USER\", ""), True)
				End If
				key.DeleteValue(name)
			End If
		Catch exception1 As ArgumentNullException
			' Ignore exceptions to avoid problems when registry cannot be read or written
		Catch exception2 As SecurityException
			' Ignore exceptions to avoid problems when registry cannot be read or written
		Catch exception3 As UnauthorizedAccessException
			' Ignore exceptions to avoid problems when registry cannot be read or written
		End Try
	End Sub

	''' <summary>
	''' Writes value to registry
	''' </summary>
	''' <param name="name">Name of value</param>
	''' <param name="value">Value</param>
	Private Shared Sub SetValue(ByVal name As String, ByVal value As Object, ByVal valueKind As Microsoft.Win32.RegistryValueKind)
		' Same write-or-delete rule as the two-argument overload, but the value is stored with the
		' given kind instead of one inferred from its type.
		Try
			If value IsNot Nothing Then
				Microsoft.Win32.Registry.SetValue(UserKeyName, name, value, valueKind)
			ElseIf Microsoft.Win32.Registry.GetValue(UserKeyName, name, Nothing) IsNot Nothing Then
				Dim key As Microsoft.Win32.RegistryKey
				If UserKeyName.StartsWith("HKEY_LOCAL_MACHINE\", StringComparison.OrdinalIgnoreCase) Then
					key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(UserKeyName.Replace("HKEY_LOCAL_MACHINE\", ""), True)
				Else
					key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(UserKeyName.Replace("HKEY_CURRENT_USER\", ""), True)
				End If
				key.DeleteValue(name)
			End If
		Catch exception1 As ArgumentNullException
			' Ignore exceptions to avoid problems when registry cannot be read or written
		Catch exception2 As SecurityException
			' Ignore exceptions to avoid problems when registry cannot be read or written
		Catch exception3 As UnauthorizedAccessException
			' Ignore exceptions to avoid problems when registry cannot be read or written
		End Try
	End Sub

	''' <summary>
	''' Writes string value to registry
	''' </summary>
	''' <param name="name">Name of value</param>
	''' <param name="value">Trimmed value</param>
	Private Shared Sub SetValue(ByVal name As String, ByVal value As String)
		' Values are trimmed, so "  abc " is stored as "abc", while "   " or "" deletes the value.
		' CObj forces the Object overload; without it the call would bind back to this String
		' overload and recurse.
		If String.IsNullOrEmpty(Trim(value)) Then
			SetValue(name, CObj(Nothing))
		Else
			SetValue(name, CObj(Trim(value)))
		End If
	End Sub

End Class
End Namespace
