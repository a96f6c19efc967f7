''' <summary>
''' Names the task the connection dialog performs; PageProvider picks its provider list by it.
''' </summary>
Public Enum ConnectDialogMode
    NotInitialized
    ConnectDB
    PublishWizard
    ChangeConnectionStrings
    ConfigureQuery
    ConfigureQueryList
    ConfigureHttpQuery
    ManageFramework
    MakeFrameworkWorkbook
    LogonHttpQuery
End Enum
