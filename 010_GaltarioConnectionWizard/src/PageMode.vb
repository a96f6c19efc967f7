' Lets the user pick one connection-dialog mode through radio buttons that are data-bound to a
' shared mode object. Reload loads the mode from ConnectionData, and Confirm writes the chosen
' mode back to it.
Imports Galtario.Data.ModelSettings
Public Class PageMode
    Inherits PageBase

    Dim FormMode As ConnectDialogModeEx = New ConnectDialogModeEx


    Friend Overrides Function Confirm() As Boolean
        ConnectionData.DialogMode = FormMode.Mode
        Return True
    End Function

    Friend Overrides Sub Reload()
        ' Bindings are added only on the first Reload. BindControls adds all eight together, so
        ' checking one button's binding count is enough to avoid adding duplicates.
        If RadioButtonModeConnectDB.DataBindings.Count = 0 Then
            BindControls()
        End If
        FormMode.Mode = ConnectionData.DialogMode
        ' An unset (Nothing) mode falls back to ManageFramework, so the page opens with a
        ' selection.
        If FormMode.Mode = Nothing Then
            FormMode.Mode = ConnectDialogMode.ManageFramework
        End If
    End Sub

    ''' <summary>
    ''' Binds each radio button's Checked state to its own boolean property on FormMode.
    ''' </summary>
    Private Sub BindControls()
        RadioButtonModeConnectDB.DataBindings.Add("Checked", FormMode, "IsConnectDB")
        RadioButtonModePublishWizard.DataBindings.Add("Checked", FormMode, "IsPublishWizard")
        RadioButtonModeChangeConnectionStrings.DataBindings.Add("Checked", FormMode, "IsChangeConnectionStrings")
        RadioButtonModeConfigureQuery.DataBindings.Add("Checked", FormMode, "IsConfigureQuery")
        RadioButtonModeConfigureQueryList.DataBindings.Add("Checked", FormMode, "IsConfigureQueryList")
        RadioButtonModeConfigureHttpQuery.DataBindings.Add("Checked", FormMode, "IsConfigureHttpQuery")
        RadioButtonModeManageFramework.DataBindings.Add("Checked", FormMode, "IsManageFramework")
        RadioButtonModeMakeFrameworkWorkbook.DataBindings.Add("Checked", FormMode, "IsMakeFrameworkWorkbook")
    End Sub
End Class
