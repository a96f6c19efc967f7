' Reads settings from the configuration files of this assembly and of the running application, and
' builds the paths where those files are expected. The Get*Settings functions first fetch the raw
' string from appSettings, passing Nothing as the default. ParseInteger or ParseBoolean then turns
' that string into a typed value, and the caller's default is used whenever the key is missing or
' cannot be parsed. The Get* functions that take a KeyValueConfigurationCollection do the same for
' any key/value section the caller has already opened. No configuration is cached, so each call
' opens and reads the file again.
Imports System.ComponentModel
Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Reflection

Friend NotInheritable Class ConfigurationHelper

    Private Sub New()
    End Sub

    ' Get the configuration for the configuration file of this assembly/application.
    Friend Shared Function GetAssemblyConfiguration() As Configuration
        ' Get the local configuration file.
        Dim localFile As New Uri(Assembly.GetExecutingAssembly().CodeBase)
        ' The code base is a file URI, so LocalPath turns it into a disk path before ".config" is
        ' appended; for an assembly at C:\App\Lib.dll the file read is C:\App\Lib.dll.config.
        Dim map As New ExeConfigurationFileMap() With {.ExeConfigFilename = localFile.LocalPath + ".config"}
        ' The mapped file is opened directly, so the settings come from the assembly's own file
        ' rather than from the host process's configuration.
        Dim config As Configuration = ConfigurationManager.OpenMappedExeConfiguration(map, ConfigurationUserLevel.None)
        Return config
    End Function

#Region "Assembly settings"

    ''' <summary>
    ''' The assembly configuration is reopened on every call, so edits made to the file on disk are
    ''' seen by the next read.
    ''' </summary>
    Friend Shared Function GetAssemblySettingsString(ByVal name As String, ByVal defaultValue As String) As String
        Return GetAppSettingsString(GetAssemblyConfiguration(), name, defaultValue)
    End Function

    Friend Shared Function GetAssemblySettingsInteger(ByVal name As String, ByVal defaultValue As Integer) As Integer
        ' Nothing is passed as the string default so that a missing key reaches ParseInteger as
        ' Nothing and falls back to the integer default.
        Return ParseInteger(GetAssemblySettingsString(name, Nothing), defaultValue)
    End Function

    Friend Shared Function GetAssemblySettingsBoolean(ByVal name As String, ByVal defaultValue As Boolean) As Boolean
        Return ParseBoolean(GetAssemblySettingsString(name, Nothing), defaultValue)
    End Function

#End Region

#Region "Application settings"

    ''' <summary>
    ''' Converts a raw setting to an integer and returns defaultValue when the setting is absent or
    ''' not numeric.
    ''' </summary>
    Private Shared Function ParseInteger(ByVal s As String, ByVal defaultValue As Integer) As Integer
        If s Is Nothing Then
            Return defaultValue
        End If
        Dim i As Integer
        ' TryParse uses the current culture and never throws, so text such as "abc" or "12.5"
        ' returns the default instead of failing.
        If Integer.TryParse(s, i) Then
            Return i
        Else
            Return defaultValue
        End If
    End Function

    ''' <summary>
    ''' Accepts either "True"/"False" text or a number, so "true" gives True, "1" gives True, and
    ''' "0" or "-3" give False.
    ''' </summary>
    Friend Shared Function ParseBoolean(ByVal s As String, ByVal defaultValue As Boolean) As Boolean
        If s Is Nothing Then
            Return defaultValue
        End If
        Dim b As Boolean
        If Boolean.TryParse(s, b) Then
            Return b
        Else
            Dim i As Integer
            ' Only strictly positive integers count as True; text that is neither boolean nor
            ' integer, such as "yes", returns the default.
            If Integer.TryParse(s, i) Then
                Return (i > 0)
            Else
                Return defaultValue
            End If
        End If
    End Function

    Friend Shared Function GetAppSettingsString(ByVal config As Configuration, ByVal name As String, ByVal defaultValue As String) As String
        ' The indexer returns Nothing for an absent key, and a present key with a Nothing value is
        ' treated the same way.
        Dim setting As KeyValueConfigurationElement = config.AppSettings.Settings(name)
        If setting Is Nothing OrElse setting.Value Is Nothing Then
            Return defaultValue
        Else
            Return setting.Value
        End If
    End Function

    Friend Shared Function GetAppSettingsString(ByVal name As String, ByVal defaultValue As String) As String
        ' This overload reads the running executable's configuration, which can differ from the
        ' assembly's file read by GetAssemblyConfiguration.
        Return GetAppSettingsString(ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None), name, defaultValue)
    End Function

    Friend Shared Function GetAppSettingsInteger(ByVal config As Configuration, ByVal name As String, ByVal defaultValue As Integer) As Integer
        Return ParseInteger(GetAppSettingsString(config, name, Nothing), defaultValue)
    End Function

    Friend Shared Function GetAppSettingsInteger(ByVal name As String, ByVal defaultValue As Integer) As Integer
        Return ParseInteger(GetAppSettingsString(name, Nothing), defaultValue)
    End Function

    Friend Shared Function GetAppSettingsBoolean(ByVal config As Configuration, ByVal name As String, ByVal defaultValue As Boolean) As Boolean
        Return ParseBoolean(GetAppSettingsString(config, name, Nothing), defaultValue)
    End Function

    Friend Shared Function GetAppSettingsBoolean(ByVal name As String, ByVal defaultValue As Boolean) As Boolean
        Return ParseBoolean(GetAppSettingsString(name, Nothing), defaultValue)
    End Function

#End Region

    ' Reads a string from any configuration section.
    Friend Shared Function GetString(ByVal settings As KeyValueConfigurationCollection,
                            ByVal name As String, ByVal defaultValue As String) As String
        ' Only a FormatException raised while reading is turned into the default; a key that is
        ' found returns its value unchanged.
        Try
            Dim value As KeyValueConfigurationElement = settings(name)
            If value Is Nothing Then Return defaultValue
            Return value.Value
        Catch e As FormatException
            Return defaultValue
        End Try
    End Function

    ' Reads an integer from any configuration section.
    Friend Shared Function GetInteger(ByVal settings As KeyValueConfigurationCollection,
                                      ByVal name As String, ByVal defaultValue As Integer) As Integer
        Try
            Dim value As KeyValueConfigurationElement = settings(name)
            If value Is Nothing Then
                Return defaultValue
            Else
                ' The conversion uses the invariant culture so that the stored text reads the same
                ' on every machine, and non-numeric text such as "abc" falls to the
                ' FormatException handler below.
                Return Convert.ToInt32(value.Value, CultureInfo.InvariantCulture)
            End If
        Catch e As FormatException
            Return defaultValue
        End Try
    End Function

    ' Reads a boolean from any configuration section.
    Friend Shared Function GetBoolean(ByVal settings As KeyValueConfigurationCollection,
                                      ByVal name As String, ByVal defaultValue As Boolean) As Boolean
        Try
            Dim value As KeyValueConfigurationElement = settings(name)
            If value Is Nothing Then
                Return defaultValue
            Else
                ' Convert.ToBoolean accepts only "True" or "False" in any letter case, so "1"
                ' throws FormatException and yields the default.
                Return Convert.ToBoolean(value.Value, CultureInfo.InvariantCulture)
            End If
        Catch e As FormatException
            Return defaultValue
        End Try
    End Function

    ' Reads a datetime from any configuration section.
    Friend Shared Function GetDateTime(ByVal settings As KeyValueConfigurationCollection,
                                      ByVal name As String, ByVal defaultValue As DateTime) As DateTime
        Dim value As KeyValueConfigurationElement = Nothing
        Try
            value = settings(name)
            If value Is Nothing OrElse value.Value Is Nothing Then Return defaultValue
            Dim d As DateTime
            ' TryParse with the invariant culture returns the default for unparseable text instead
            ' of throwing.
            If DateTime.TryParse(value.Value, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then
                Return d
            Else
                Return defaultValue
            End If
        Catch e As FormatException
            Return defaultValue
        End Try
    End Function

    ' Reads a timespan from any configuration section.
    Friend Shared Function GetTimeSpan(ByVal settings As KeyValueConfigurationCollection,
                                      ByVal name As String, ByVal defaultValue As TimeSpan) As TimeSpan
        Dim value As KeyValueConfigurationElement = Nothing
        Try
            value = settings(name)
            If value Is Nothing OrElse value.Value Is Nothing Then Return defaultValue
            Dim t As TimeSpan
            ' A plain time span such as "01:30:00" is tried first and returned as is.
            If TimeSpan.TryParse(value.Value, CultureInfo.InvariantCulture, t) Then
                Return t
            Else
                Dim d As DateTime
                ' As a fallback, a date-time value is reduced to its time of day; a value whose
                ' time is 18:30 gives 18:30:00.
                If DateTime.TryParse(value.Value, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then
                    ' A date later than today with a midnight time gives 24:00:00 instead of zero,
                    ' so that such a value can mean the end of a day.
                    If d.Date > Now.Date AndAlso d.TimeOfDay = New TimeSpan(0, 0, 0) Then
                        Return d.TimeOfDay.Add(New TimeSpan(24, 0, 0))
                    Else
                        Return d.TimeOfDay
                    End If
                End If
                ' Reached when the text is neither a time span nor a date-time.
                Return defaultValue
            End If
        Catch e As FormatException
            Return defaultValue
        End Try
    End Function

#Region ".NET Framework Configuration overwrites"

    Friend Shared Function GetAppCulture() As CultureInfo
        ' The appCulture key in the application's configuration can override the culture.
        Dim s As String = GetAppSettingsString("appCulture", Nothing)
        If String.IsNullOrEmpty(s) Then
            Return CultureInfo.CurrentCulture
        Else
            Try
                ' An unknown culture name throws CultureNotFoundException, which falls back to the
                ' current culture.
                Return CultureInfo.GetCultureInfo(s)
            Catch e As CultureNotFoundException
                Return CultureInfo.CurrentCulture
            End Try
        End If
    End Function

    Friend Shared Function GetLocalConfigurationFileName() As String
        ' Looks for the configuration next to the process's current directory, not next to the
        ' assembly, using only the assembly's file name.
        Return Path.Combine(Environment.CurrentDirectory, Path.GetFileName(Assembly.GetExecutingAssembly().Location) + ".config")
    End Function

    Friend Shared Function GetConfigurationFileName() As String
        ' Unlike the local variant, keeps the assembly's full path, so the file sits beside the
        ' assembly itself.
        Return Assembly.GetExecutingAssembly().Location + ".config"
    End Function

    Friend Shared Function GetUserConfigurationFileName(ByVal appRoot As String) As String
        ' appRoot is concatenated without a separator, so it must end with "\" to act as a folder;
        ' for example, "Tools\" gives %LOCALAPPDATA%\Tools\Lib.dll.config.
        Return Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\" + appRoot + Path.GetFileName(Assembly.GetExecutingAssembly().Location) + ".config"
    End Function

#End Region

End Class
