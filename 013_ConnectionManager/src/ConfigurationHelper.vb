''' <summary>
''' Reads typed settings from .NET configuration files and builds the paths of configuration files
''' tied to the executing assembly. Settings come from the config file beside this assembly, from
''' the running executable's own config, or from a configuration or KeyValueConfigurationCollection
''' the caller supplies. The string readers feed ParseInteger and ParseBoolean, and a missing key
''' gives the caller's default. The parsing readers also return that default for text they cannot
''' parse. Nothing is cached: GetAssemblyConfiguration and the name-only overloads open the file
''' again on every call.
''' </summary>
Friend NotInheritable Class ConfigurationHelper
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Maps the config file that sits next to this assembly's code base rather than the process's
    ''' own exe config. CodeBase is a file URI and LocalPath turns it into a plain path, so a DLL at
    ''' C:\App\Lib.dll maps to C:\App\Lib.dll.config.
    ''' </summary>
    Friend Shared Function GetAssemblyConfiguration() As Configuration.Configuration
        Dim executingAssembly As New Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase)
        Dim configFileMap = New Configuration.ExeConfigurationFileMap()
        configFileMap.ExeConfigFilename = executingAssembly.LocalPath & ".config"

        Dim config = Configuration.ConfigurationManager.OpenMappedExeConfiguration(configFileMap, Configuration.ConfigurationUserLevel.None)
        Return config
    End Function
    ''' <summary>
    ''' Each call reopens the assembly's config file through GetAssemblyConfiguration before it
    ''' looks up the key.
    ''' </summary>
    Friend Shared Function GetAssemblySettingsString(name As String, defaultValue As String) As String
        Dim config = GetAssemblyConfiguration()
        Return GetAppSettingsString(config, name, defaultValue)
    End Function
    Friend Shared Function GetAssemblySettingsInteger(name As String, defaultValue As Integer) As Integer
        ' Passing Nothing as the inner default leaves a missing key as Nothing. ParseInteger then
        ' turns both a missing key and unparsable text into defaultValue.
        Dim value = GetAssemblySettingsString(name, Nothing)
        Return ParseInteger(value, defaultValue)
    End Function
    Friend Shared Function GetAssemblySettingsBoolean(name As String, defaultValue As Boolean) As Boolean
        Dim value = GetAssemblySettingsString(name, Nothing)
        Return ParseBoolean(value, defaultValue)
    End Function
    ''' <summary>
    ''' Nothing gives defaultValue, and so does text that Integer.TryParse rejects, such as "12a" or
    ''' a number beyond the Int32 range.
    ''' </summary>
    Private Shared Function ParseInteger(s As String, defaultValue As Integer) As Integer
        If s Is Nothing Then
            Return defaultValue
        End If
        Dim value = 0
        If Integer.TryParse(s, value) Then
            Return value
        End If
        Return defaultValue
    End Function
    ''' <summary>
    ''' Tries Boolean.TryParse words first and then integers. "true" and "3" give True, "0" and "-1"
    ''' give False, and "yes" or Nothing give defaultValue.
    ''' </summary>
    Friend Shared Function ParseBoolean(s As String, defaultValue As Boolean) As Boolean
        If s Is Nothing Then
            Return defaultValue
        End If
        Dim value = False
        If Boolean.TryParse(s, value) Then
            Return value
        End If
        Dim n As Integer
        If Integer.TryParse(s, n) Then
            Return n > 0
        End If
        Return defaultValue
    End Function
    ''' <summary>
    ''' An absent key and a key whose Value is Nothing both return defaultValue, while an empty
    ''' string is returned as it is.
    ''' </summary>
    Friend Shared Function GetAppSettingsString(config As Configuration.Configuration, name As String, defaultValue As String) As String
        Dim appSettings = config.AppSettings
        Dim setting = appSettings.Settings(name)
        If (setting Is Nothing) OrElse (setting.Value Is Nothing) Then
            Return defaultValue
        End If
        Return setting.Value
    End Function
    ''' <summary>
    ''' Opens the running executable's own config file, unlike the GetAssembly* readers, which use
    ''' the file next to this assembly.
    ''' </summary>
    Friend Shared Function GetAppSettingsString(name As String, defaultValue As String) As String
        Dim config = Configuration.ConfigurationManager.OpenExeConfiguration(Configuration.ConfigurationUserLevel.None)
        Return GetAppSettingsString(config, name, defaultValue)
    End Function
    Friend Shared Function GetAppSettingsInteger(config As Configuration.Configuration, name As String, defaultValue As Integer) As Integer
        Dim value = GetAppSettingsString(config, name, CStr(Nothing))
        Return ParseInteger(value, defaultValue)
    End Function
    Friend Shared Function GetAppSettingsInteger(name As String, defaultValue As Integer) As Integer
        Dim value = GetAppSettingsString(name, CStr(Nothing))
        Return ParseInteger(value, defaultValue)
    End Function
    Friend Shared Function GetAppSettingsBoolean(config As Configuration.Configuration, name As String, defaultValue As Boolean) As Boolean
        Dim value = GetAppSettingsString(config, name, CStr(Nothing))
        Return ParseBoolean(value, defaultValue)
    End Function
    Friend Shared Function GetAppSettingsBoolean(name As String, defaultValue As Boolean) As Boolean
        Dim value = GetAppSettingsString(name, CStr(Nothing))
        Return ParseBoolean(value, defaultValue)
    End Function
    ''' <summary>
    ''' Reads straight from a KeyValueConfigurationCollection. A missing key gives defaultValue, but
    ''' a present key's Value is returned even when it is Nothing.
    ''' </summary>
    Friend Shared Function GetString(settings As Configuration.KeyValueConfigurationCollection, name As String,
                                     defaultValue As String) As String
        Try
            Dim element = settings(name)
            If element Is Nothing Then
                Return defaultValue
            End If
            Return element.Value
        Catch ex As System.FormatException
            Return defaultValue
        End Try
    End Function
    Friend Shared Function GetInteger(settings As Configuration.KeyValueConfigurationCollection, name As String,
                                      defaultValue As Integer) As Integer
        Try
            Dim element = settings(name)
            If element Is Nothing Then
                Return defaultValue
            End If
            ' Parses with the invariant culture, so the text must be a plain integer. Other text
            ' raises FormatException, which the Catch turns into defaultValue.
            Return Convert.ToInt32(element.Value, System.Globalization.CultureInfo.InvariantCulture)
        Catch ex As System.FormatException
            Return defaultValue
        End Try
    End Function
    Friend Shared Function GetBoolean(settings As Configuration.KeyValueConfigurationCollection, name As String,
                               defaultValue As Boolean) As Boolean
        Try
            Dim element = settings(name)
            If element Is Nothing Then
                Return defaultValue
            End If
            ' Convert.ToBoolean accepts only "True" or "False" in any case, unlike ParseBoolean,
            ' which also takes integers. Other text ends in defaultValue through the
            ' FormatException handler.
            Return Convert.ToBoolean(element.Value, System.Globalization.CultureInfo.InvariantCulture)
        Catch ex As System.FormatException
            Return defaultValue
        End Try
    End Function
    Friend Shared Function GetDateTime(settings As Configuration.KeyValueConfigurationCollection, name As String,
                                       defaultValue As DateTime) As DateTime
        Dim element As Configuration.KeyValueConfigurationElement = Nothing
        Try
            element = settings(name)
            If (element Is Nothing) OrElse (element.Value Is Nothing) Then
                Return defaultValue
            End If
            Dim d As DateTime
            ' Invariant-culture parsing makes the stored text independent of the machine's
            ' regional settings. Unparsable text returns defaultValue.
            If DateTime.TryParse(element.Value, System.Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then
                Return d
            End If
            Return defaultValue
        Catch ex As System.FormatException
            Return defaultValue
        End Try
    End Function
    ''' <summary>
    ''' Accepts either a TimeSpan form or anything DateTime.TryParse reads, and in the second case
    ''' keeps only the time of day. "1:30:00" parses directly as 1 h 30 min, while "2:15 PM" fails
    ''' as a TimeSpan and becomes 14:15 through the DateTime path.
    ''' </summary>
    Friend Shared Function GetTimeSpan(settings As Configuration.KeyValueConfigurationCollection, name As String,
                                       defaultValue As TimeSpan) As TimeSpan
        Dim element As Configuration.KeyValueConfigurationElement = Nothing
        Try
            element = settings(name)
            If (element Is Nothing) OrElse (element.Value Is Nothing) Then
                Return defaultValue
            End If
            Dim span As TimeSpan
            If TimeSpan.TryParse(element.Value, System.Globalization.CultureInfo.InvariantCulture, span) Then
                Return span
            End If
            Dim dt As DateTime

            If DateTime.TryParse(element.Value, System.Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dt) Then
                ' A value that parses to midnight on a date later than today is read as the end of
                ' a day, so the result is 24 hours rather than zero.
                If (dt.Date > Now.Date) AndAlso dt.TimeOfDay = New TimeSpan Then
                    Return dt.TimeOfDay.Add(New TimeSpan(24, 0, 0))
                End If
                Return dt.TimeOfDay
            End If

            Return defaultValue
        Catch ex As System.FormatException
            Return defaultValue
        End Try
    End Function
    ''' <summary>
    ''' Reads appCulture from the running executable's config. An empty or missing value, or a name
    ''' GetCultureInfo does not know, falls back to the current culture.
    ''' </summary>
    Friend Shared Function GetAppCulture() As System.Globalization.CultureInfo
        Dim name = GetAppSettingsString("appCulture", Nothing)
        If String.IsNullOrEmpty(name) Then
            Return Globalization.CultureInfo.CurrentCulture
        Else
            Try
                Return Globalization.CultureInfo.GetCultureInfo(name)
            Catch ex As Globalization.CultureNotFoundException
                Return Globalization.CultureInfo.CurrentCulture
            End Try
        End If
    End Function
    ''' <summary>
    ''' Builds the name in the current working directory, not the assembly's folder, so the result
    ''' follows any directory change. Tool.exe run from C:\Work gives C:\Work\Tool.exe.config.
    ''' </summary>
    Friend Shared Function GetLocalConfigurationFileName() As String
        Dim localConfiguration = System.IO.Path.Combine(Environment.CurrentDirectory, _
            System.IO.Path.GetFileName(Reflection.Assembly.GetExecutingAssembly().Location) & ".config")
        Return localConfiguration
    End Function
    ''' <summary>
    ''' Uses the assembly's Location, so the name sits beside the loaded assembly file itself.
    ''' </summary>
    Friend Shared Function GetConfigurationFileName() As String
        Dim globalConfiguration = Reflection.Assembly.GetExecutingAssembly().Location & ".config"
        Return globalConfiguration
    End Function
    ''' <summary>
    ''' appRoot is joined straight onto the file name, so it must carry its own trailing separator.
    ''' appRoot "App\" with Tool.exe gives &lt;LocalApplicationData&gt;\App\Tool.exe.config.
    ''' </summary>
    Friend Shared Function GetUserConfigurationFileName(appRoot As String) As String
        Dim userConfiguration = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\" & _
            appRoot & System.IO.Path.GetFileName(Reflection.Assembly.GetExecutingAssembly().Location) & ".config"

        Return userConfiguration
    End Function
End Class
