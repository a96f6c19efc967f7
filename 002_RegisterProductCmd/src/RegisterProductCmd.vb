Imports RegisterProductCmd.Galtario.Helpers

Friend Class RegisterProductCmd

	''' <summary>
	''' Percent-escapes a field, e.g. "a b&amp;c" becomes "a%20b%26c". Null or empty input returns
	''' Nothing, which AppendFormat renders as nothing, giving pairs like "firstname=&amp;".
	''' </summary>
	Private Shared Function CodeForMail(ByVal value As String) As String
		If String.IsNullOrEmpty(value) Then
			Return Nothing
		End If
		Return System.Uri.EscapeDataString(value)
	End Function

	''' <summary>
	''' Builds name=value pairs joined by "&amp;", with the last pair having no trailing "&amp;".
	''' Fields are read from the key chosen by ProductAndVersion, so that must be set first. Role
	''' and subscribe are integers and are not escaped.
	''' </summary>
	Private Shared Function PackRegData(version As String, registrationCode As String) As String
		Dim builder As New System.Text.StringBuilder()
		builder.AppendFormat("version={0}&", CodeForMail(version))
		builder.AppendFormat("code={0}&", CodeForMail(registrationCode))
		builder.AppendFormat("firstname={0}&", CodeForMail(DbRegRegistry.FirstName))
		builder.AppendFormat("lastname={0}&", CodeForMail(DbRegRegistry.LastName))
		builder.AppendFormat("email={0}&", CodeForMail(DbRegRegistry.email))
		builder.AppendFormat("role={0}&", DbRegRegistry.Role)
		builder.AppendFormat("company={0}&", CodeForMail(DbRegRegistry.Company))
		builder.AppendFormat("country={0}&", CodeForMail(DbRegRegistry.Country))
		builder.AppendFormat("state={0}&", CodeForMail(DbRegRegistry.State))
		' Sends the current culture name, such as "en-US".
		builder.AppendFormat("language={0}&", CodeForMail(Globalization.CultureInfo.CurrentCulture.Name))
		builder.AppendFormat("subscribe={0}", DbRegRegistry.Subscribe)
		Dim registrationData As String = builder.ToString()
		Return registrationData
	End Function

	''' <summary>
	''' Does nothing on a 32-bit OS. Otherwise it exports the machine key to a .reg file in the
	''' assembly folder, named after the family with spaces removed ("A B" gives "AB.reg"). Only if
	''' the export succeeds is the file imported with GetReg32 from a 64-bit process or GetReg64
	''' from a 32-bit one. Tool messages come back through message.
	''' </summary>
	Private Shared Sub CopyAllUsersReg(productFamilyName As String, ByRef message As String)
		Dim isOS64Bit As Boolean = Environment.Is64BitOperatingSystem
		If isOS64Bit Then
			Dim currentFolder As String = InstallerHelper.GetAssemblyDirectory()
			Dim fileName As String = System.IO.Path.Combine(currentFolder, productFamilyName.Replace(" ", "") & ".reg")
			Dim arguments As String = "export """ & DbRegRegistry.MachineKeyName & """ """ & fileName & """ /y"
			Dim appName As String = InstallerHelper.GetReg()
			If InstallerHelper.ExecuteProcess(appName, arguments, currentFolder, message) Then
				If Environment.Is64BitProcess Then
					appName = InstallerHelper.GetReg32()
				Else
					appName = InstallerHelper.GetReg64()
				End If
				arguments = "import """ & fileName & """"
				InstallerHelper.ExecuteProcess(appName, arguments, currentFolder, message)
			End If
		End If
	End Sub

	''' <summary>
	''' Imports a supplied .reg file only when it exists; a missing file is ignored silently and
	''' tool output is not collected.
	''' </summary>
	Private Shared Sub AddRegFileData(fileName As String)
		If System.IO.File.Exists(fileName) Then
			Dim currentFolder As String = InstallerHelper.GetAssemblyDirectory()
			Dim arguments = "import """ & fileName & """"
			Dim appName = InstallerHelper.GetReg()
			InstallerHelper.ExecuteProcess(appName, arguments, currentFolder, Nothing)
		End If
	End Sub

	''' <summary>
	''' Chooses the registry keys from the mode, optionally imports a .reg file, and checks the
	''' required fields and admin rights. It then requests an activation code, stores both codes
	''' and, for all users, copies them to the machine key. Exit codes: 4 unhandled mode, 5 missing
	''' data, 6 not elevated, HTTP status on a failed request.
	''' </summary>
	Friend Shared Sub ExecuteCommand(parameters As CommandLineParameters)
		Dim productFamilyName As String = ""
		Dim defaultVersion As String = ""

		Select Case parameters.Mode
			Case CommandLineParameters.Modes.SaveToDB
				productFamilyName = "SaveToDB"
				defaultVersion = DbRegRegistry.GetAssemblyVersion("savetodb.dll", "6.0")
				' Versions are compared as strings. "5.2" fails "< 3.0" and "< 5.0" but passes "<
				' 6.0", which selects the 5.0 key; an unreadable assembly yields the default and
				' the highest key.
				If defaultVersion < "3.0" Then
					DbRegRegistry.ProductAndVersion = "SaveToDB\2.0"
				ElseIf defaultVersion < "5.0" Then
					DbRegRegistry.ProductAndVersion = "SaveToDB\3.0"
				ElseIf defaultVersion < "6.0" Then
					DbRegRegistry.ProductAndVersion = "SaveToDB\5.0"
				Else
					DbRegRegistry.ProductAndVersion = "SaveToDB\6.0"
				End If

			Case CommandLineParameters.Modes.ODataDB
				productFamilyName = "ODataDB"
				defaultVersion = DbRegRegistry.GetAssemblyVersion("Galtario.DataServices.dll", "1.5")
				DbRegRegistry.ProductAndVersion = "ODataDB\1.0"

			Case CommandLineParameters.Modes.RealTimeToDB
				productFamilyName = "RealTimeToDB"
				defaultVersion = DbRegRegistry.GetAssemblyVersion("realtimetodb.exe", "4.0")
				If defaultVersion < "4.0" Then
					DbRegRegistry.ProductAndVersion = "RealTimeToDB\2.0"
				Else
					DbRegRegistry.ProductAndVersion = "RealTimeToDB\4.0"
				End If

			Case CommandLineParameters.Modes.RealTimeToExcel
				productFamilyName = "RealTimeToExcel"
				defaultVersion = DbRegRegistry.GetAssemblyVersion("realtimetoexcel.dll", "4.0")
				If defaultVersion < "4.0" Then
					DbRegRegistry.ProductAndVersion = "RealTimeToExcel\2.0"
				Else
					DbRegRegistry.ProductAndVersion = "RealTimeToExcel\4.0"
				End If

			Case CommandLineParameters.Modes.gwebcmd
				productFamilyName = "gwebcmd"
				defaultVersion = DbRegRegistry.GetAssemblyVersion("gwebcmd.exe", "3.0")
				If defaultVersion < "3.0" Then
					DbRegRegistry.ProductAndVersion = "gwebcmd\2.0"
				Else
					DbRegRegistry.ProductAndVersion = "gwebcmd\3.0"
				End If

			Case CommandLineParameters.Modes.gsqlcmd
				productFamilyName = "gsqlcmd"
				defaultVersion = DbRegRegistry.GetAssemblyVersion("gsqlcmd.exe", "3.0")
				If defaultVersion < "3.0" Then
					DbRegRegistry.ProductAndVersion = "gsqlcmd\2.0"
				Else
					DbRegRegistry.ProductAndVersion = "gsqlcmd\3.0"
				End If

			Case CommandLineParameters.Modes.MarketDataDownloader
				productFamilyName = "Market Data Downloader"
				defaultVersion = DbRegRegistry.GetAssemblyVersion("market-data.exe", "1.0")
				' Clearing the segment has to come before ProductAndVersion, because only that
				' setter rebuilds the key paths.
				DbRegRegistry.RegCompanyKey = ""
				DbRegRegistry.ProductAndVersion = "MarketDataDownloader\1.0"

			Case Else
				' Exit code 4 covers a mode that passed CanContinue but has no case here.
				Console.WriteLine(My.Resources.UnknownMode, parameters.Mode.ToString())
				Environment.ExitCode = 4
				Return
		End Select

		' The file is imported after ProductAndVersion has already chosen the read key.
		If Not String.IsNullOrEmpty(parameters.RegFileName) Then
			AddRegFileData(parameters.RegFileName)
		End If

		' Check whether required user's data is available
		For Each item As String In {DbRegRegistry.ProductCode, DbRegRegistry.FirstName, DbRegRegistry.LastName, DbRegRegistry.email, _
															  DbRegRegistry.Company, DbRegRegistry.Country}
			If String.IsNullOrEmpty(item) Then
				Environment.ExitCode = 5
				Console.WriteLine("Add user's data to Windows Registry")
				Return
			End If
		Next

		' Checked before the network request, so no registration is sent that could not then be
		' saved for all users.
		If parameters.AllUsers AndAlso Not AdminHelper.IsRunAsAdmin() Then
			Environment.ExitCode = 6
			Console.WriteLine("Run the app with administrator rights to register the product for all users")
			Return
		End If

		' The registration code is derived from the product code and the licensee string;
		' NetHelper.Download fills activationCode through its ByRef argument.
		Dim registrationCode As String = RCode.Code(DbRegRegistry.ProductCode, DbRegRegistry.Licensee)
		Dim activationCode As String = Nothing
		Dim url As New Uri("http://www.product-registration.example/reg/reg.php")
		Dim registrationData As String = PackRegData(defaultVersion, registrationCode)
		Dim httpStatus As System.Net.HttpStatusCode = NetHelper.Download(url, registrationData, activationCode)
		' Any non-OK status becomes the exit code and is printed as a number, e.g. 404, and no
		' codes are stored.
		If httpStatus <> Net.HttpStatusCode.OK Then
			Environment.ExitCode = httpStatus
			Console.WriteLine(CInt(httpStatus))
			Return
		End If

		' Both codes are written to the user key. With AllUsers, SetAllUsers then copies them and
		' the personal fields to the machine key, and CopyAllUsersReg mirrors that key.
		DbRegRegistry.RegistrationCode = registrationCode
		DbRegRegistry.ActivationCode = activationCode
		If parameters.AllUsers Then
			DbRegRegistry.SetAllUsers()
			Dim message As String = Nothing
			CopyAllUsersReg(productFamilyName, message)
			If Not String.IsNullOrEmpty(message) Then
				Console.WriteLine(message)
			End If
		End If
	End Sub

	Private Shared Sub ShowShortHelp()
		Dim appVersion As Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
		Console.WriteLine(My.Resources.Help, String.Format(Globalization.CultureInfo.InvariantCulture, "{0}.{1}", appVersion.Major, appVersion.Minor))
	End Sub

	''' <summary>
	''' Returns True only when no check set ExitCode; 2 marks errors and 1 marks help.
	''' GetCommandLineArgs includes the executable path, so a Count of 1 means no arguments were
	''' given.
	''' </summary>
	Private Shared Function CanContinue(parameters As CommandLineParameters) As Boolean
		If parameters.Count < parameters.MinParameterCount() Then
			Console.WriteLine(My.Resources.NotEnoughParameters)
			Environment.ExitCode = 2
		ElseIf parameters.MaxParameterCount() > 0 Then
			' Each argument past the maximum is reported with its 1-based position; a maximum of 0
			' disables this check.
			For index As Integer = parameters.MaxParameterCount() + 1 To parameters.Count
				Console.WriteLine(My.Resources.ParameterIsNotAllowed, index, parameters(index - 1))
				Environment.ExitCode = 2
			Next
		End If
		For Each unknownOption As String In parameters.UnknownOptions
			Console.WriteLine(My.Resources.UnknownOption, unknownOption)
			Environment.ExitCode = 2
		Next
		If Environment.ExitCode <> 0 Then
			Return False
		ElseIf parameters.Count = 1 Then
			ShowShortHelp()
			Environment.ExitCode = 1
			Return False
		ElseIf parameters.Mode = CommandLineParameters.Modes.Help Then
			ShowShortHelp()
			Environment.ExitCode = 1
			Return False
		ElseIf parameters.Mode = CommandLineParameters.Modes.Unknown Then
			Console.WriteLine(My.Resources.UnknownMode, parameters(1))
			Environment.ExitCode = 2
			Return False
		Else
			Return True
		End If
	End Function

	''' <summary>
	''' Any unhandled exception sets exit code 3 and prints its message. Under a debugger the app
	''' waits for Enter so the console output stays visible.
	''' </summary>
	Shared Sub Main()
		Dim parameters As CommandLineParameters
		Try
			parameters = New CommandLineParameters(System.Environment.GetCommandLineArgs())
			If Not CanContinue(parameters) Then
				Return
			End If
			ExecuteCommand(parameters)
		Catch err As Exception
			Environment.ExitCode = 3
			Console.WriteLine(err.Message)
		Finally
			If Diagnostics.Debugger.IsAttached Then
				Console.ReadLine()
			End If
		End Try

	End Sub
End Class
