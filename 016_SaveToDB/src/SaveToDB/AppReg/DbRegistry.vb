' Stores per-user add-in settings as named values under one HKEY_CURRENT_USER key, and exposes
' each setting as a shared property. Most getters go through GetValue, which falls back to a
' caller-supplied default, and most setters go through SetValue, which writes the value or, for
' Nothing, deletes an existing one. The language and template-path properties call Registry
' directly instead. The timeout and history-limit properties check the value both when it is read
' and when it is written, so a bad value put into the registry by hand is still corrected on read.
Imports Microsoft.Win32
Imports System.Resources
Imports SaveToDB.AppLibrary
Imports Galtario.Data.DbProvider
Imports System.Configuration.Install
Imports Galtario.ConnectionWizard.ExcelClient
Imports System.Security
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports SaveToDB.ActionPane

Namespace SaveToDB.AppReg
    Friend NotInheritable Class DbRegistry

        ''' <summary>
        ''' Full path including the hive name, as Registry.GetValue and Registry.SetValue expect;
        ''' SetValue strips the hive prefix when it needs a RegistryKey opened from
        ''' Registry.CurrentUser.
        ''' </summary>
        Private Shared KeyName As String = "HKEY_CURRENT_USER\Software\Galtario\SaveToDB\5.0"

        ''' <summary>
        ''' The constructor is private because the class holds only shared members.
        ''' </summary>
        Private Sub New()

        End Sub

        Friend Shared Property InstallDate() As Date
            Get
                ' Stored in the 64-bit Date.ToBinary form; a missing value gives 0, which
                ' Date.FromBinary turns into Date.MinValue.
                Dim binValue As Long = GetValue("InstallDate", 0)
                Return Date.FromBinary(binValue)
            End Get
            Set(ByVal value As Date)
                ' Written with an explicit QWord kind so the Long from ToBinary is stored as a
                ' 64-bit integer value.
                SetValue("InstallDate", value.ToBinary, RegistryValueKind.QWord)
            End Set
        End Property

        Friend Shared Property InstallID() As String
            Get
                Return GetValue("InstallID", Nothing)
            End Get
            Set(ByVal value As String)
                SetValue("InstallID", value)
            End Set
        End Property

        Friend Shared Property Vote() As Integer
            Get
                ' Defaults to 3 when nothing is stored.
                Return GetValue("Vote", 3)
            End Get
            Set(ByVal value As Integer)
                SetValue("Vote", value)
            End Set
        End Property

        Friend Shared Property DisplayLanguage() As String
            Get
                ' Read directly from Registry, so Nothing comes back when either the key or the
                ' value is missing.
                Return Registry.GetValue(KeyName, "DisplayLanguage", Nothing)
            End Get
            Set(ByVal value As String)
                ' Calls Registry directly, so SetValue's delete-on-Nothing and exception catching
                ' do not apply here; Registry.SetValue creates the key if needed.
                Registry.SetValue(KeyName, "DisplayLanguage", value)
            End Set
        End Property

        Friend Shared Property DataLanguage() As String
            Get
                Return Registry.GetValue(KeyName, "DataLanguage", Nothing)
            End Get
            Set(ByVal value As String)
                Registry.SetValue(KeyName, "DataLanguage", value)
            End Set
        End Property

        Friend Shared Property ParameterHistoryLimit() As Integer
            Get
                Dim value As Integer = GetValue("ParameterHistoryLimit", 50)
                ' Values below 10 are raised to 10; for example, a stored 3 reads as 10, and the
                ' default is 50.
                If value < 10 Then value = 10
                Return value
            End Get
            Set(ByVal value As Integer)
                If value < 10 Then value = 10
                SetValue("ParameterHistoryLimit", value)
            End Set
        End Property

        Friend Shared Property ConnectionTimeout() As Integer
            Get
                Dim value As Integer = GetValue("ConnectionTimeout", 15)
                ' Non-positive values fall back to the 15-second default rather than being clamped
                ' to 1; for example, 0 or -5 reads as 15.
                If value < 1 Then value = 15
                Return value
            End Get
            Set(ByVal value As Integer)
                If value < 1 Then value = 15
                SetValue("ConnectionTimeout", value)
            End Set
        End Property

        Friend Shared Property CommandTimeout() As Integer
            Get
                Dim value As Integer = GetValue("CommandTimeout", 60)
                If value < 1 Then value = 60
                Return value
            End Get
            Set(ByVal value As Integer)
                ' Same rule as the getter, so a saved 0 is stored as 60 and the stored value is at
                ' least 1.
                If value < 1 Then value = 60
                SetValue("CommandTimeout", value)
            End Set
        End Property

        Friend Shared Property TaskPaneDockPosition() As Integer
            Get
                ' With no stored value, Nothing converts to 0 for the Integer result.
                Return GetValue("TaskPaneDockPosition", Nothing)
            End Get
            Set(ByVal value As Integer)
                SetValue("TaskPaneDockPosition", value)
            End Set
        End Property

        Friend Shared Property CellEditorHeight() As Integer
            Get
                Return GetValue("CellEditorHeight", 200)
            End Get
            Set(ByVal value As Integer)
                SetValue("CellEditorHeight", value)
            End Set
        End Property

        Friend Shared Property CellEditorWidth() As Integer
            Get
                Return GetValue("CellEditorWidth", 200)
            End Get
            Set(ByVal value As Integer)
                SetValue("CellEditorWidth", value)
            End Set
        End Property

        Friend Shared Property CellEditorFontSize() As Integer
            Get
                Return GetValue("CellEditorFontSize", 0)
            End Get
            Set(ByVal value As Integer)
                SetValue("CellEditorFontSize", value)
            End Set
        End Property

        Friend Shared Property GenerateSingleLineSQL() As Boolean
            Get
                ' The registry holds a Boolean in its string form, and the late-bound return
                ' converts the stored text back to Boolean.
                Return GetValue("GenerateSingleLineSQL", False)
            End Get
            Set(ByVal value As Boolean)
                SetValue("GenerateSingleLineSQL", value)
            End Set
        End Property

        Friend Shared Property TemplatePath() As String
            Get
                Return Registry.GetValue(KeyName, "TemplatePath", Nothing)
            End Get
            Set(ByVal value As String)
                Registry.SetValue(KeyName, "TemplatePath", value)
            End Set
        End Property

        Friend Shared Property HideAdvancedMenuItems() As Boolean
            Get
                Return GetValue("HideAdvancedMenuItems", False)
            End Get
            Set(ByVal value As Boolean)
                SetValue("HideAdvancedMenuItems", value)
            End Set
        End Property

        ''' <summary>
        ''' Registry.GetValue returns Nothing when the key itself is missing and returns
        ''' defaultValue only when the value is missing, so the extra check applies the default in
        ''' both cases.
        ''' </summary>
        Friend Shared Function GetValue(ByVal name As String, ByVal defaultValue As Object) As Object
            Dim value As Object = Registry.GetValue(KeyName, name, defaultValue)
            If value Is Nothing Then value = defaultValue
            Return value
        End Function

        Friend Shared Sub SetValue(ByVal name As String, ByVal value As Object)
            ' ArgumentNullException and SecurityException are caught and ignored, so a failed
            ' write or delete leaves the setting unchanged and the caller is not told.
            Try
                ' A non-Nothing value is written, and the key is created if it does not exist.
                If value IsNot Nothing Then
                    Registry.SetValue(KeyName, name, value)
                    Exit Sub
                End If

                ' Nothing means remove the stored value, but only if one exists, because
                ' DeleteValue throws for a missing name.
                If Registry.GetValue(KeyName, name, Nothing) IsNot Nothing Then
                    ' OpenSubKey works relative to the hive, so the HKEY_CURRENT_USER prefix is
                    ' removed; True opens the key writable for the delete.
                    Dim key As RegistryKey = _
                        Registry.CurrentUser.OpenSubKey(KeyName.Replace("HKEY_CURRENT_USER\", ""), True)
                    key.DeleteValue(name)
                    key.Close()
                End If
            Catch exArgument As ArgumentNullException
            Catch exSecurity As SecurityException
            End Try
        End Sub

        ''' <summary>
        ''' Overload that fixes the stored value kind instead of letting the Registry API infer it;
        ''' InstallDate uses it to store its Long as a QWord.
        ''' </summary>
        Friend Shared Sub SetValue(ByVal name As String, ByVal value As Object, ByVal valueKind As RegistryValueKind)
            Registry.SetValue(KeyName, name, value, valueKind)
            Try
                If value IsNot Nothing Then
                    Registry.SetValue(KeyName, name, value, valueKind)
                    Exit Sub
                End If

                If Registry.GetValue(KeyName, name, Nothing) IsNot Nothing Then
                    Dim key As RegistryKey = _
                        Registry.CurrentUser.OpenSubKey(KeyName.Replace("HKEY_CURRENT_USER\", ""), True)
                    key.DeleteValue(name)
                End If
            Catch exArgument As ArgumentNullException
            Catch exSecurity As SecurityException
            End Try
        End Sub

    End Class
End Namespace
