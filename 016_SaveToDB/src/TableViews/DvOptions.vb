' Holds the add-in's user options as shared properties backed by registry values under the current
' user's TableViews key. The first get of any option calls LoadOptions, which fills every backing
' field at once through DvRegistry.GetValue with a fixed default. Each set updates its field and
' writes the registry immediately. ExcelVersion picks between separate registry names for the
' three window options and makes LoadOptions force those options off from version 15.0 on.
' DvRegistry wraps Microsoft.Win32.Registry reads and writes against one fixed key path.
Namespace TableViews
Friend NotInheritable Class DvOptions
    ''' <summary>
    ''' Compared as a string against "15.0": "16.0" and "15.0" pass, while "14.0" and the default
    ''' "12.0" do not.
    ''' </summary>
    Friend Shared Property ExcelVersion As String = "12.0"
    Private Sub New()

    End Sub
    ''' <summary>
    ''' Shared by all getters and set only in LoadOptions. A set before the first get leaves it
    ''' False, so the next get reloads every field from the registry, replacing any values set so
    ''' far with what the registry returns.
    ''' </summary>
    Private Shared OptionsLoaded As Boolean = False

    Private Shared _ShowGroupAtDataTab As Boolean
    ''' <summary>
    ''' Each option below follows the same pattern: the get loads all options lazily, and the set
    ''' writes through to the registry under the option's name.
    ''' </summary>
    Friend Shared Property ShowGroupAtDataTab As Boolean
        Get
            If OptionsLoaded = False Then LoadOptions()
            Return _ShowGroupAtDataTab
        End Get
        Set(value As Boolean)
            _ShowGroupAtDataTab = value
            DvRegistry.SetValue("ShowGroupAtDataTab", value)
        End Set
    End Property
    Private Shared _ShowGroupAtViewTab As Boolean
    Friend Shared Property ShowGroupAtViewTab As Boolean
        Get
            If OptionsLoaded = False Then LoadOptions()
            Return _ShowGroupAtViewTab
        End Get
        Set(value As Boolean)
            _ShowGroupAtViewTab = value
            DvRegistry.SetValue("ShowGroupAtViewTab", value)
        End Set
    End Property
    Private Shared _ShowGroupAtDesignTab As Boolean
    Friend Shared Property ShowGroupAtDesignTab As Boolean
        Get
            If OptionsLoaded = False Then LoadOptions()
            Return _ShowGroupAtDesignTab
        End Get
        Set(value As Boolean)
            _ShowGroupAtDesignTab = value
            DvRegistry.SetValue("ShowGroupAtDesignTab", value)
        End Set
    End Property

    Private Shared _ShowContextMenu As Boolean
    Friend Shared Property ShowContextMenu As Boolean
        Get
            If OptionsLoaded = False Then LoadOptions()
            Return _ShowContextMenu
        End Get
        Set(value As Boolean)
            _ShowContextMenu = value
            DvRegistry.SetValue("ShowContextMenu", value)
        End Set
    End Property

    Private Shared _ShowUrlMenu As Boolean
    Friend Shared Property ShowUrlMenu As Boolean
        Get
            If OptionsLoaded = False Then LoadOptions()
            Return _ShowUrlMenu
        End Get
        Set(value As Boolean)
            _ShowUrlMenu = value
            DvRegistry.SetValue("ShowUrlMenu", value)
        End Set
    End Property

    Private Shared _ShowDoubleClickCalendar As Boolean
    Friend Shared Property ShowDoubleClickCalendar As Boolean
        Get
            If OptionsLoaded = False Then LoadOptions()
            Return _ShowDoubleClickCalendar
        End Get
        Set(value As Boolean)
            _ShowDoubleClickCalendar = value
            DvRegistry.SetValue("ShowDoubleClickCalendar", value)
        End Set
    End Property

    Private Shared _ShowDoubleClickPivot As Boolean
    Friend Shared Property ShowDoubleClickPivot As Boolean
        Get
            If OptionsLoaded = False Then LoadOptions()
            Return _ShowDoubleClickPivot
        End Get
        Set(value As Boolean)
            _ShowDoubleClickPivot = value
            DvRegistry.SetValue("ShowDoubleClickPivot", value)
        End Set
    End Property

    Private Shared _ShowCellEditor As Boolean
    Friend Shared Property ShowCellEditor As Boolean
        Get
            If OptionsLoaded = False Then LoadOptions()
            Return _ShowCellEditor
        End Get
        Set(value As Boolean)
            _ShowCellEditor = value
            DvRegistry.SetValue("ShowCellEditor", value)
        End Set
    End Property

    Private Shared _AutoFilterRow As Boolean
    ''' <summary>
    ''' The registry name differs from the property name; both get and set use
    ''' ShowAutoFilterChangeRow.
    ''' </summary>
    Friend Shared Property AutoFilterRow As Boolean
        Get
            If OptionsLoaded = False Then LoadOptions()
            Return _AutoFilterRow
        End Get
        Set(value As Boolean)
            _AutoFilterRow = value
            DvRegistry.SetValue("ShowAutoFilterChangeRow", value)
        End Set
    End Property

    Private Shared _AutoOpenLastFile As Boolean
    Friend Shared Property AutoOpenLastFile As Boolean
        Get
            If OptionsLoaded = False Then LoadOptions()
            Return _AutoOpenLastFile
        End Get
        Set(value As Boolean)
            _AutoOpenLastFile = value
            DvRegistry.SetValue("AutoOpenLastFile", value)
        End Set
    End Property

#Region "WindowsOptions"
    Private Shared _AutoActivateTableRelatedWindows As Boolean
    Friend Shared Property AutoActivateTableRelatedWindows As Boolean
        Get
            If OptionsLoaded = False Then LoadOptions()
            Return _AutoActivateTableRelatedWindows
        End Get
        Set(value As Boolean)
            _AutoActivateTableRelatedWindows = value
            ' From 15.0 on (for example "16.0") the value is written to the name with the 2013
            ' suffix, and below that to the plain name. The two window options that follow split
            ' the same way.
            If ExcelVersion >= "15.0" Then
                DvRegistry.SetValue("AutoActivateTableRelatedWindows2013", value)
            Else
                DvRegistry.SetValue("AutoActivateTableRelatedWindows", value)
            End If
        End Set
    End Property

    Private Shared _AutoArrangeWindows As Boolean
    Friend Shared Property AutoArrangeWindows As Boolean
        Get
            If OptionsLoaded = False Then LoadOptions()
            Return _AutoArrangeWindows
        End Get
        Set(value As Boolean)
            _AutoArrangeWindows = value
            If ExcelVersion >= "15.0" Then
                DvRegistry.SetValue("AutoArrangeWindows2013", value)
            Else
                DvRegistry.SetValue("AutoArrangeWindows", value)
            End If
        End Set
    End Property

    Private Shared _AutoHideTaskbarMdiWindows As Boolean
    Friend Shared Property AutoHideTaskbarMdiWindows As Boolean
        Get
            If OptionsLoaded = False Then LoadOptions()
            Return _AutoHideTaskbarMdiWindows
        End Get
        Set(value As Boolean)
            _AutoHideTaskbarMdiWindows = value
            If ExcelVersion >= "15.0" Then
                DvRegistry.SetValue("AutoHideTaskbarMdiWindows2013", value)
            Else
                DvRegistry.SetValue("AutoHideTaskbarMdiWindows", value)
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Marks the options as loaded before reading, then assigns each backing field from the
    ''' registry or its default. The defaults are False for the three tab-group options, the window
    ''' options and AutoOpenLastFile, and True for the rest.
    ''' </summary>
    Private Shared Sub LoadOptions()
        OptionsLoaded = True

        _ShowGroupAtDataTab = DvRegistry.GetValue("ShowGroupAtDataTab", False)
        _ShowGroupAtViewTab = DvRegistry.GetValue("ShowGroupAtViewTab", False)
        _ShowGroupAtDesignTab = DvRegistry.GetValue("ShowGroupAtDesignTab", False)
        _ShowContextMenu = DvRegistry.GetValue("ShowContextMenu", True)
        _ShowUrlMenu = DvRegistry.GetValue("ShowUrlMenu", True)
        ' From version 15.0 on, the three window options are set False without any registry read.
        If ExcelVersion >= "15.0" Then
            ' in 2013 this is ignored
            _AutoActivateTableRelatedWindows = False
            _AutoArrangeWindows = False
            _AutoHideTaskbarMdiWindows = False
        Else
            _AutoActivateTableRelatedWindows = DvRegistry.GetValue("AutoActivateTableRelatedWindows", False)
            _AutoArrangeWindows = DvRegistry.GetValue("AutoArrangeWindows", False)
            _AutoHideTaskbarMdiWindows = DvRegistry.GetValue("AutoHideTaskbarMdiWindows", False)
        End If
        _ShowDoubleClickCalendar = DvRegistry.GetValue("ShowDoubleClickCalendar", True)
        _ShowDoubleClickPivot = DvRegistry.GetValue("ShowDoubleClickPivot", True)
        _AutoFilterRow = DvRegistry.GetValue("ShowAutoFilterChangeRow", True)
        _AutoOpenLastFile = DvRegistry.GetValue("AutoOpenLastFile", False)
        _ShowCellEditor = DvRegistry.GetValue("ShowCellEditor", True)

    End Sub

End Class

''' <summary>
''' Every read and write goes to the single key in KeyName through the static Registry.GetValue and
''' SetValue. These take the full path, including the HKEY_CURRENT_USER root.
''' </summary>
Friend NotInheritable Class DvRegistry
    Private Const KeyName As String = "HKEY_CURRENT_USER\Software\Galtario\TableViews\2.0"
    Private Sub New()

    End Sub

    Friend Shared Property InstallID As String
        Get
            ' Returns Nothing when either the key or the value is absent.
            Return CType(Microsoft.Win32.Registry.GetValue(KeyName, "InstallID", Nothing), String)
        End Get
        Set(value As String)
            Microsoft.Win32.Registry.SetValue(KeyName, "InstallID", value)
        End Set
    End Property
    Friend Shared Property Vote As Integer
        Get
            ' With no value stored, converting Nothing to Integer yields 0.
            Return CType(Microsoft.Win32.Registry.GetValue(KeyName, "Vote", Nothing), Integer)
        End Get
        Set(value As Integer)
            Microsoft.Win32.Registry.SetValue(KeyName, "Vote", value)
        End Set
    End Property
    Friend Shared Property DisplayLanguage As String
        Get
            Return CType(Microsoft.Win32.Registry.GetValue(KeyName, "DisplayLanguage", Nothing), String)
        End Get
        Set(value As String)
            Microsoft.Win32.Registry.SetValue(KeyName, "DisplayLanguage", value)
        End Set
    End Property

    ''' <summary>
    ''' Registry.GetValue returns defaultValue when only the name is missing but Nothing when the
    ''' key itself does not exist. The check makes both cases return defaultValue.
    ''' </summary>
    Friend Shared Function GetValue(ByVal name As String, ByVal defaultValue As Object) As Object
        Dim v As Object = Microsoft.Win32.Registry.GetValue(KeyName, name, defaultValue)
        If v Is Nothing Then
            v = defaultValue
        End If
        Return v
    End Function

    ''' <summary>
    ''' Registry.SetValue creates the key when it does not exist. A Boolean is stored as text, such
    ''' as True, and the assignment in LoadOptions converts it back to Boolean.
    ''' </summary>
    Friend Shared Sub SetValue(ByVal name As String, ByVal value As Object)
        Microsoft.Win32.Registry.SetValue(KeyName, name, value)
    End Sub

End Class

End Namespace
