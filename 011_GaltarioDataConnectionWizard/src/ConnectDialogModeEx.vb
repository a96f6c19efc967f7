''' <summary>
''' All Is* flags are views of the single Mode value, so at most one is True.
''' </summary>
Friend Class ConnectDialogModeEx
    ''' <summary>
    ''' A new instance starts as NotInitialized.
    ''' </summary>
    Public Property Mode As ConnectDialogMode = ConnectDialogMode.NotInitialized

    ''' <summary>
    ''' Reads True from construction until another flag is set True or Mode is assigned, so setting
    ''' it True is how callers return to the starting state through the flags.
    ''' </summary>
    Public Property IsNotInitialized() As Boolean
        Get
            Return Mode = ConnectDialogMode.NotInitialized
        End Get
        Set(value As Boolean)
            ' Setting a flag to True switches Mode. Setting it to False does nothing and
            ' leaves the current mode as it was.
            If value Then
                Mode = ConnectDialogMode.NotInitialized
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setting this True clears whichever flag was True before, because every getter compares the
    ''' same Mode; with Mode at PublishWizard, IsConnectDB = True makes IsPublishWizard read False.
    ''' </summary>
    Public Property IsConnectDB() As Boolean
        Get
            Return Mode = ConnectDialogMode.ConnectDB
        End Get
        Set(value As Boolean)
            ' Assigning False while Mode is ConnectDB leaves IsConnectDB reading True; to leave
            ' this mode, set another flag True or assign Mode directly.
            If value Then
                Mode = ConnectDialogMode.ConnectDB
            End If
        End Set
    End Property

    Public Property IsPublishWizard() As Boolean
        Get
            ' The getter is only a comparison, so reading a flag never changes Mode.
            Return Mode = ConnectDialogMode.PublishWizard
        End Get
        Set(value As Boolean)
            If value Then
                Mode = ConnectDialogMode.PublishWizard
            End If
        End Set
    End Property

    Public Property IsChangeConnectionStrings() As Boolean
        Get
            Return Mode = ConnectDialogMode.ChangeConnectionStrings
        End Get
        Set(value As Boolean)
            If value Then
                Mode = ConnectDialogMode.ChangeConnectionStrings
            End If
        End Set
    End Property

    Public Property IsConfigureQuery() As Boolean
        Get
            Return Mode = ConnectDialogMode.ConfigureQuery
        End Get
        Set(value As Boolean)
            If value Then
                Mode = ConnectDialogMode.ConfigureQuery
            End If
        End Set
    End Property

    Public Property IsConfigureQueryList() As Boolean
        Get
            ' The test is exact equality, so with Mode at ConfigureQueryList, IsConfigureQuery
            ' reads False even though the names overlap.
            Return Mode = ConnectDialogMode.ConfigureQueryList
        End Get
        Set(value As Boolean)
            If value Then
                Mode = ConnectDialogMode.ConfigureQueryList
            End If
        End Set
    End Property

    Public Property IsConfigureHttpQuery() As Boolean
        Get
            ' If Mode holds a value that none of these getters tests, every flag reads False.
            Return Mode = ConnectDialogMode.ConfigureHttpQuery
        End Get
        Set(value As Boolean)
            If value Then
                Mode = ConnectDialogMode.ConfigureHttpQuery
            End If
        End Set
    End Property

    Public Property IsLogonHttpQuery() As Boolean
        Get
            Return Mode = ConnectDialogMode.LogonHttpQuery
        End Get
        Set(value As Boolean)
            If value Then
                Mode = ConnectDialogMode.LogonHttpQuery
            End If
        End Set
    End Property

    Public Property IsManageFramework() As Boolean
        Get
            Return Mode = ConnectDialogMode.ManageFramework
        End Get
        Set(value As Boolean)
            If value Then
                Mode = ConnectDialogMode.ManageFramework
            End If
        End Set
    End Property

    Public Property IsMakeFrameworkWorkbook() As Boolean
        Get
            Return Mode = ConnectDialogMode.MakeFrameworkWorkbook
        End Get
        Set(value As Boolean)
            If value Then
                ' Assigning True when Mode already holds this value stores the same value again,
                ' so repeated True assignments leave the state as it was.
                Mode = ConnectDialogMode.MakeFrameworkWorkbook
            End If
        End Set
    End Property

End Class
