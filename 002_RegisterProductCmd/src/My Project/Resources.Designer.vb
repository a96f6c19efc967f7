Namespace My.Resources

    ''' <summary>The strings of My Project/Resources.resx.</summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager
        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("RegisterProductCmd.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
        Friend ReadOnly Property Help() As String
            Get
                Return ResourceManager.GetString("Help", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotEnoughParameters() As String
            Get
                Return ResourceManager.GetString("NotEnoughParameters", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ParameterIsNotAllowed() As String
            Get
                Return ResourceManager.GetString("ParameterIsNotAllowed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnknownMode() As String
            Get
                Return ResourceManager.GetString("UnknownMode", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnknownOption() As String
            Get
                Return ResourceManager.GetString("UnknownOption", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
