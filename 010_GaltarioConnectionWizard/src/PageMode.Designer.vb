Imports Microsoft.VisualBasic
Imports System
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PageMode
	Inherits Galtario.ConnectionWizard.PageBase

    'Overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.RadioButtonModeConnectDB = New System.Windows.Forms.RadioButton
		Me.RadioButtonModePublishWizard = New System.Windows.Forms.RadioButton
		Me.RadioButtonModeChangeConnectionStrings = New System.Windows.Forms.RadioButton
		Me.RadioButtonModeConfigureQuery = New System.Windows.Forms.RadioButton
		Me.RadioButtonModeConfigureQueryList = New System.Windows.Forms.RadioButton
		Me.RadioButtonModeManageFramework = New System.Windows.Forms.RadioButton
		Me.RadioButtonModeMakeFrameworkWorkbook = New System.Windows.Forms.RadioButton
		Me.RadioButtonModeConfigureHttpQuery = New System.Windows.Forms.RadioButton
		Me.SuspendLayout()
		'
		'RadioButtonModeConnectDB
		'
		Me.RadioButtonModeConnectDB.AutoSize = True
		Me.RadioButtonModeConnectDB.Location = New System.Drawing.Point(24, 24)
		Me.RadioButtonModeConnectDB.Name = "RadioButtonModeConnectDB"
		Me.RadioButtonModeConnectDB.Size = New System.Drawing.Size(141, 17)
		Me.RadioButtonModeConnectDB.TabIndex = 0
		Me.RadioButtonModeConnectDB.TabStop = True
		Me.RadioButtonModeConnectDB.Text = "Data Connection Wizard"
		Me.RadioButtonModeConnectDB.UseVisualStyleBackColor = True
		'
		'RadioButtonModePublishWizard
		'
		Me.RadioButtonModePublishWizard.AutoSize = True
		Me.RadioButtonModePublishWizard.Location = New System.Drawing.Point(24, 48)
		Me.RadioButtonModePublishWizard.Name = "RadioButtonModePublishWizard"
		Me.RadioButtonModePublishWizard.Size = New System.Drawing.Size(95, 17)
		Me.RadioButtonModePublishWizard.TabIndex = 1
		Me.RadioButtonModePublishWizard.TabStop = True
		Me.RadioButtonModePublishWizard.Text = "Publish Wizard"
		Me.RadioButtonModePublishWizard.UseVisualStyleBackColor = True
		'
		'RadioButtonModeChangeConnectionStrings
		'
		Me.RadioButtonModeChangeConnectionStrings.AutoSize = True
		Me.RadioButtonModeChangeConnectionStrings.Location = New System.Drawing.Point(24, 71)
		Me.RadioButtonModeChangeConnectionStrings.Name = "RadioButtonModeChangeConnectionStrings"
		Me.RadioButtonModeChangeConnectionStrings.Size = New System.Drawing.Size(190, 17)
		Me.RadioButtonModeChangeConnectionStrings.TabIndex = 2
		Me.RadioButtonModeChangeConnectionStrings.TabStop = True
		Me.RadioButtonModeChangeConnectionStrings.Text = "Change Connection Strings Wizard"
		Me.RadioButtonModeChangeConnectionStrings.UseVisualStyleBackColor = True
		'
		'RadioButtonModeConfigureQuery
		'
		Me.RadioButtonModeConfigureQuery.AutoSize = True
		Me.RadioButtonModeConfigureQuery.Location = New System.Drawing.Point(24, 94)
		Me.RadioButtonModeConfigureQuery.Name = "RadioButtonModeConfigureQuery"
		Me.RadioButtonModeConfigureQuery.Size = New System.Drawing.Size(137, 17)
		Me.RadioButtonModeConfigureQuery.TabIndex = 3
		Me.RadioButtonModeConfigureQuery.TabStop = True
		Me.RadioButtonModeConfigureQuery.Text = "Configure Query Wizard"
		Me.RadioButtonModeConfigureQuery.UseVisualStyleBackColor = True
		'
		'RadioButtonModeConfigureQueryList
		'
		Me.RadioButtonModeConfigureQueryList.AutoSize = True
		Me.RadioButtonModeConfigureQueryList.Location = New System.Drawing.Point(24, 117)
		Me.RadioButtonModeConfigureQueryList.Name = "RadioButtonModeConfigureQueryList"
		Me.RadioButtonModeConfigureQueryList.Size = New System.Drawing.Size(156, 17)
		Me.RadioButtonModeConfigureQueryList.TabIndex = 4
		Me.RadioButtonModeConfigureQueryList.Text = "Configure Query List Wizard"
		Me.RadioButtonModeConfigureQueryList.UseVisualStyleBackColor = True
		'
		'RadioButtonModeManageFramework
		'
		Me.RadioButtonModeManageFramework.AutoSize = True
		Me.RadioButtonModeManageFramework.Checked = True
		Me.RadioButtonModeManageFramework.Location = New System.Drawing.Point(24, 163)
		Me.RadioButtonModeManageFramework.Name = "RadioButtonModeManageFramework"
		Me.RadioButtonModeManageFramework.Size = New System.Drawing.Size(172, 17)
		Me.RadioButtonModeManageFramework.TabIndex = 5
		Me.RadioButtonModeManageFramework.TabStop = True
		Me.RadioButtonModeManageFramework.Text = "SaveToDB Framework Installer"
		Me.RadioButtonModeManageFramework.UseVisualStyleBackColor = True
		'
		'RadioButtonModeMakeFrameworkWorkbook
		'
		Me.RadioButtonModeMakeFrameworkWorkbook.AutoSize = True
		Me.RadioButtonModeMakeFrameworkWorkbook.Location = New System.Drawing.Point(24, 186)
		Me.RadioButtonModeMakeFrameworkWorkbook.Name = "RadioButtonModeMakeFrameworkWorkbook"
		Me.RadioButtonModeMakeFrameworkWorkbook.Size = New System.Drawing.Size(246, 17)
		Me.RadioButtonModeMakeFrameworkWorkbook.TabIndex = 6
		Me.RadioButtonModeMakeFrameworkWorkbook.TabStop = True
		Me.RadioButtonModeMakeFrameworkWorkbook.Text = "Configuration Workbook Generator"
		Me.RadioButtonModeMakeFrameworkWorkbook.UseVisualStyleBackColor = True
		'
		'RadioButtonModeConfigureHttpQuery
		'
		Me.RadioButtonModeConfigureHttpQuery.AutoSize = True
		Me.RadioButtonModeConfigureHttpQuery.Location = New System.Drawing.Point(24, 140)
		Me.RadioButtonModeConfigureHttpQuery.Name = "RadioButtonModeConfigureHttpQuery"
		Me.RadioButtonModeConfigureHttpQuery.Size = New System.Drawing.Size(169, 17)
		Me.RadioButtonModeConfigureHttpQuery.TabIndex = 7
		Me.RadioButtonModeConfigureHttpQuery.TabStop = True
		Me.RadioButtonModeConfigureHttpQuery.Text = "Configure HTTP Query Wizard"
		Me.RadioButtonModeConfigureHttpQuery.UseVisualStyleBackColor = True
		'
		'PageMode
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.Controls.Add(Me.RadioButtonModeConfigureHttpQuery)
		Me.Controls.Add(Me.RadioButtonModeMakeFrameworkWorkbook)
		Me.Controls.Add(Me.RadioButtonModeManageFramework)
		Me.Controls.Add(Me.RadioButtonModeConfigureQueryList)
		Me.Controls.Add(Me.RadioButtonModeConfigureQuery)
		Me.Controls.Add(Me.RadioButtonModeChangeConnectionStrings)
		Me.Controls.Add(Me.RadioButtonModePublishWizard)
		Me.Controls.Add(Me.RadioButtonModeConnectDB)
		Me.Name = "PageMode"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents RadioButtonModeConnectDB As System.Windows.Forms.RadioButton
	Friend WithEvents RadioButtonModePublishWizard As System.Windows.Forms.RadioButton
	Friend WithEvents RadioButtonModeChangeConnectionStrings As System.Windows.Forms.RadioButton
	Friend WithEvents RadioButtonModeConfigureQuery As System.Windows.Forms.RadioButton
	Friend WithEvents RadioButtonModeConfigureQueryList As System.Windows.Forms.RadioButton
	Friend WithEvents RadioButtonModeManageFramework As System.Windows.Forms.RadioButton
	Friend WithEvents RadioButtonModeMakeFrameworkWorkbook As System.Windows.Forms.RadioButton
	Friend WithEvents RadioButtonModeConfigureHttpQuery As System.Windows.Forms.RadioButton
End Class
