Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

' RegisterProductCmd and the RegisterProduct wizard run as a user runs them, each in its own HOME (so its own Mono
' registry) and temp folder. The registration server cannot be had: http_proxy (which Mono's web requests read) points
' at a closed port on 127.0.0.1, so no outside host is asked.
Public Class RegisterTests
    Implements IDisposable

    ''' <summary>
    ''' The repository root, three folders above the test assembly's folder.
    ''' </summary>
    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(RegisterTests).Assembly.Location), "..", "..", ".."))
    Private Shared ReadOnly CmdExe As String = Path.Combine(Root, "002_RegisterProductCmd", "src", "bin", "Release", "RegisterProductCmd.exe")
    ''' <summary>
    ''' Run puts this folder first on PATH, so its reg.exe is found before any other.
    ''' </summary>
    Private Shared ReadOnly RegDir As String = Path.Combine(Root, "stubs", "RegStandIn", "bin", "Release")
    Private Shared ReadOnly DriverDir As String = Path.Combine(Root, "tests", "RegisterDriver", "bin")
    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test gets its own folder. Dispose
    ''' deletes it.
    ''' </summary>
    Private ReadOnly Home As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "register-" & Guid.NewGuid().ToString("N"))).FullName
    ''' <summary>
    ''' The key that WriteReg fills and Registry exports.
    ''' </summary>
    Private Const Key As String = "HKEY_CURRENT_USER\Software\Galtario\SaveToDB\6.0\Registration"

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Home, True)
    End Sub

    Private NotInheritable Class XServer
        ' A connection held by this process keeps Xvfb from resetting (and refusing the next driver) when a driver exits.
        Friend Shared ReadOnly Held As Boolean = Windows.Forms.SystemInformation.MenuAccessKeysUnderlined OrElse True
    End Class

    Private Function Run(exe As String, args As String, Optional steps As String = Nothing) As (Code As Integer, Output As String)
        ' Only wizard runs pass steps. Reading Held forces the type's initializer, and so the
        ' display connection, before the first driver starts.
        If steps IsNot Nothing Then Assert.True(XServer.Held)
        ' A free port is taken and released, so nothing listens on it. Requests through the proxy
        ' then fail at once.
        Dim closed As New TcpListener(IPAddress.Loopback, 0)
        closed.Start()
        Dim port As Integer = CType(closed.LocalEndpoint, IPEndPoint).Port
        closed.Stop()
        ' Runs the program under mono with the quoted exe path, with output captured and Home as
        ' the working folder.
        Dim info As New ProcessStartInfo("mono", """" & exe & """ " & args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .WorkingDirectory = Home}
        Directory.CreateDirectory(Path.Combine(Home, "tmp"))
        ' TMPDIR points the child's temp folder at Home/tmp, where later tests look for .eml
        ' files. REGISTER_STEPS carries the steps to the driver.
        For Each pair In {("HOME", Home), ("TMPDIR", Path.Combine(Home, "tmp")), ("MONO_IOMAP", "all"), ("REGISTER_STEPS", steps),
                          ("http_proxy", "http://127.0.0.1:" & port), ("PATH", RegDir & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))}
            info.EnvironmentVariables(pair.Item1) = pair.Item2
        Next
        Using p As Process = Process.Start(info)
            ' Standard error is read asynchronously while standard output is read to its end. A
            ' full pipe on either stream cannot then block the child.
            Dim errors = p.StandardError.ReadToEndAsync()
            Dim output As String = p.StandardOutput.ReadToEnd()
            ' Fails the test if the child has not exited within two minutes.
            Assert.True(p.WaitForExit(120000))
            ' Error output is appended after standard output, so assertions see both.
            Return (p.ExitCode, output & errors.Result)
        End Using
    End Function

    Private Function Cmd(args As String) As (Code As Integer, Output As String)
        Return Run(CmdExe, args)
    End Function

    ''' <summary>
    ''' Each "Name=Value" becomes "Name"="Value": every "=" turns into "=" wrapped in quotes, then
    ''' the whole string is quoted. For example, "Country=US" becomes "Country"="US". The file is
    ''' written as UTF-16 with the .reg header and the key section.
    ''' </summary>
    Private Function WriteReg(ParamArray values As String()) As String
        Dim file As String = Path.Combine(Home, "savetodb_reg.reg")
        IO.File.WriteAllText(file, "Windows Registry Editor Version 5.00" & vbCrLf & vbCrLf & "[" & Key & "]" & vbCrLf &
            String.Join(vbCrLf, values.Select(Function(v) """" & v.Replace("=", """=""") & """")) & vbCrLf, Text.Encoding.Unicode)
        Return file
    End Function

    ''' <summary>
    ''' Exports the key with the reg.exe from RegDir and returns the file's text. A nonzero exit
    ''' fails the test.
    ''' </summary>
    Private Function Registry() As String
        Dim file As String = Path.Combine(Home, "export.reg")
        Assert.Equal(0, Run(Path.Combine(RegDir, "reg.exe"), "export """ & Key & """ """ & file & """ /y").Code)
        Return IO.File.ReadAllText(file)
    End Function

    <Fact>
    Public Sub CmdShowsHelp()
        ' No arguments and "help" both print usage and exit with code 1.
        For Each args In {"", "help"}
            Dim r = Cmd(args)
            Assert.Equal(1, r.Code)
            Assert.Contains("Usage: RegisterProductCmd <mode>", r.Output)
        Next
    End Sub

    <Fact>
    Public Sub CmdRefusesWrongArguments()
        ' Argument errors exit with code 2 and name the offending argument.
        Dim r = Cmd("savetodb a.reg extra")
        Assert.Equal(2, r.Code)
        Assert.Contains("Parameter 4 is not allowed: extra", r.Output)
        r = Cmd("savetodb /bogus")
        Assert.Equal(2, r.Code)
        Assert.Contains("Unknown option: /bogus", r.Output)
    End Sub

    <Fact>
    Public Sub CmdRefusesUnknownMode()
        Dim r = Cmd("excel2000")
        Assert.Equal(2, r.Code)
        Assert.Contains("Unknown mode: excel2000", r.Output)
    End Sub

    <Fact>
    Public Sub CmdImportsRegFileAndNeedsAllUserData()
        ' Without Country and ProductCode the command exits with 5. The values it was given are
        ' still written to the registry.
        Dim r = Cmd("savetodb """ & WriteReg("FirstName=John", "LastName=Smith", "Email=john@example.com", "Company=Acme") & """")
        Assert.Equal(5, r.Code)
        Assert.Contains("Add user's data to Windows Registry", r.Output)
        Dim reg As String = Registry()
        Assert.Contains("""FirstName""=""John""", reg)
        Assert.Contains("""Company""=""Acme""", reg)
    End Sub

    <Fact>
    Public Sub CmdOnlineRegistrationFailsWithoutServer()
        Dim r = Cmd("savetodb """ & WriteReg("FirstName=John", "LastName=Smith", "Email=john@example.com", "Company=Acme", "Country=US", "ProductCode=22222-22222-22222-222") & """")
        ' 503 And 255 is 247, the low byte of 503 that a process exit code keeps.
        Assert.Equal(HttpStatusCode.ServiceUnavailable And 255, r.Code)
        Assert.Equal("503", r.Output.Trim())
        ' With the server unreachable, no registration code may be stored.
        Assert.DoesNotContain("RegistrationCode", Registry())
    End Sub

    <Fact>
    Public Sub RegistryKeyBeforeAProductIsSetIsSaveToDB5()
        ' The add-in reads the registration without setting ProductAndVersion.
        Assert.Equal("HKEY_CURRENT_USER\Software\Galtario\SaveToDB\5.0\Registration", SaveToDB.AppReg.DbRegRegistry.UserKeyName)
    End Sub

    <Fact>
    Public Sub WizardOpensOnProductPageWithoutProduct()
        ' With no arguments the wizard starts on the product page. After a product is chosen and
        ' Next clicked, it moves to the code page and its title names the product.
        Dim r = Run(Path.Combine(DriverDir, "RegisterDriver.exe"), "", "print TabControl1.SelectedTab.Name;print Text;check RadioButtonCopyrightProductSaveToDB;click ButtonNext;print TabControl1.SelectedTab.Name;print Text")
        ' The driver ends each printed line with vbLf.
        Assert.Contains("TabControl1.SelectedTab.Name=TabPageProduct" & vbLf & "Text=Register Product" & vbLf & "TabControl1.SelectedTab.Name=TabPageProductCode" & vbLf & "Text=Register SaveToDB", r.Output)
    End Sub

    <Fact>
    Public Sub WizardOpensOnProductCodePageAndRefusesInvalidCode()
        Dim r = Run(Path.Combine(DriverDir, "RegisterDriver.exe"), "savetodb",
            "print TabControl1.SelectedTab.Name;print RadioButtonExpressEdition.Visible;check RadioButtonCopyrightPE;set MaskedTextBoxCode=22222222222222222B;print LabelCopyrightCheckProductCode.Text;print ButtonNext.Enabled")
        Assert.Contains("TabControl1.SelectedTab.Name=TabPageProductCode" & vbLf & "RadioButtonExpressEdition.Visible=False" & vbLf &
            "LabelCopyrightCheckProductCode.Text=Not valid" & vbLf & "ButtonNext.Enabled=False", r.Output)
    End Sub

    ''' <summary>
    ''' Starts with Next from the first page. The trailing ";" lets further steps be appended
    ''' directly.
    ''' </summary>
    Private Const UserData As String = "click ButtonNext;set TextBoxFirstName=John;set TextBoxLastName=Smith;set TextBoxCompany=Acme;set TextBoxCountry=US;"

    <Fact>
    Public Sub WizardRefusesInvalidEmail()
        Dim r = Run(Path.Combine(DriverDir, "RegisterDriver.exe"), "savetodb 5.0", UserData & "set TextBoxEmail=john@@example;validate;set TextBoxEmail=john@example.com;validate")
        ' "\n" is literal here: the driver prints line breaks inside a message box text as
        ' backslash-n, while its own lines end in vbLf.
        Assert.Contains("msgbox=RegisterProduct|Email address must be valid email address format." & "\n" & "For example 'someone@example.com'" & vbLf & "validate=False" & vbLf & "validate=True", r.Output)
    End Sub

    <Fact>
    Public Sub WizardEmailRegistrationWritesEmlAndRefusesWrongActivationCode()
        Dim r = Run(Path.Combine(DriverDir, "RegisterDriver.exe"), "savetodb 5.0", UserData &
            "set TextBoxEmail=john@example.com;check CheckBoxAgreement;check RadioButtonRegisterByEmail;click ButtonNext;print LabelPage2Important.Text;click ButtonNext;print TabControl1.SelectedTab.Name;set TextBoxActivationCode=AAAA;print ButtonNext.Enabled")
        Assert.Contains("LabelPage2Important.Text=Send the e-mail that opens in your mail program. Your activation code will be emailed back to john@example.com.", r.Output)
        ' The mail program cannot be started here: the .eml file is there while the program shows why.
        Assert.Matches("eml=From: <john@example.com>\\nTo: <reg@vendor.example>;<reg2@vendor.example>\\nSubject: SaveToDB Registration\\n.*\\n\\nversion=5.0&code=[0-9-]+&firstname=John&lastname=Smith&email=john%40example.com&", r.Output)
        Assert.Contains("TabControl1.SelectedTab.Name=TabPageActivationCode" & vbLf & "msgbox=RegisterProduct|The activation code is wrong. Please check both codes." & vbLf & "ButtonNext.Enabled=False", r.Output)
        ' The .eml file is gone by the end of the run: no .eml remains in the child's temp folder.
        Assert.Empty(Directory.GetFiles(Path.Combine(Home, "tmp"), "*.eml"))
    End Sub

    <Fact>
    Public Sub WizardLanguageSwitchReloadsTexts()
        Dim app As String = Path.Combine(Home, "app")
        ' The driver's files are copied so that a Languages folder can sit beside them.
        Directory.CreateDirectory(Path.Combine(app, "Languages"))
        For Each file In Directory.GetFiles(DriverDir)
            IO.File.Copy(file, Path.Combine(app, Path.GetFileName(file)))
        Next
        ' Each line holds a source text and its translation, separated by a tab. Keys are either a
        ' text such as "Register {0}" or a control name such as "FormRegistration.ButtonNext".
        IO.File.WriteAllText(Path.Combine(app, "Languages", "RegisterProduct-fr.txt"), "Register {0}" & vbTab & "Enregistrer {0}" & vbLf & "FormRegistration.ButtonNext" & vbTab & "Suivant >" & vbLf)
        ' Selecting index 1 of the language list is expected to reload the texts from the added
        ' file.
        Dim r = Run(Path.Combine(app, "RegisterDriver.exe"), "savetodb 5.0", "print ButtonNext.Text;select ComboBoxLanguage=1;print Text;print ButtonNext.Text")
        Assert.Contains("ButtonNext.Text=&Next" & vbLf & "Text=Enregistrer SaveToDB" & vbLf & "ButtonNext.Text=Suivant >", r.Output)
    End Sub
End Class
