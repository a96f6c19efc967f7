<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PageConnectDB
    Inherits PageBase

    'Form overrides dispose to clean up the component list.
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
        Me.ButtonBrowse = New System.Windows.Forms.Button
        Me.TextBoxFileName = New System.Windows.Forms.TextBox
        Me.ButtonTestConnection = New System.Windows.Forms.Button
        Me.RadioButtonDatabase = New System.Windows.Forms.RadioButton
        Me.RadioButtonFileName = New System.Windows.Forms.RadioButton
        Me.ButtonCreateDatabase = New System.Windows.Forms.Button
        Me.ComboBoxDatabase = New System.Windows.Forms.ComboBox
        Me.TextBoxPassword = New System.Windows.Forms.TextBox
        Me.TextBoxUserName = New System.Windows.Forms.TextBox
        Me.LabelServerName = New System.Windows.Forms.Label
        Me.PanelDatabaseLabels = New System.Windows.Forms.Panel
        Me.LabelDatabase = New System.Windows.Forms.Label
        Me.LinkLabelConnectionExamples = New System.Windows.Forms.LinkLabel
        Me.ComboBoxServer = New System.Windows.Forms.ComboBox
        Me.LabelPassword = New System.Windows.Forms.Label
        Me.LabelUserName = New System.Windows.Forms.Label
        Me.RadioButtonNativeAuth = New System.Windows.Forms.RadioButton
        Me.RadioButtonWindowsAuth = New System.Windows.Forms.RadioButton
        Me.LabelLogonCredentials = New System.Windows.Forms.Label
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.ButtonProperties = New System.Windows.Forms.CheckBox
        Me.PanelBottom = New System.Windows.Forms.Panel
        Me.PanelTop = New System.Windows.Forms.Panel
        Me.PanelDatabaseLabels.SuspendLayout()
        Me.PanelBottom.SuspendLayout()
        Me.PanelTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonBrowse
        '
        Me.ButtonBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBrowse.Location = New System.Drawing.Point(427, 207)
        Me.ButtonBrowse.Name = "ButtonBrowse"
        Me.ButtonBrowse.Size = New System.Drawing.Size(73, 23)
        Me.ButtonBrowse.TabIndex = 8
        Me.ButtonBrowse.Text = "Browse"
        Me.ButtonBrowse.UseVisualStyleBackColor = True
        '
        'TextBoxFileName
        '
        Me.TextBoxFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxFileName.Location = New System.Drawing.Point(158, 209)
        Me.TextBoxFileName.Name = "TextBoxFileName"
        Me.TextBoxFileName.Size = New System.Drawing.Size(260, 20)
        Me.TextBoxFileName.TabIndex = 7
        '
        'ButtonTestConnection
        '
        Me.ButtonTestConnection.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonTestConnection.Location = New System.Drawing.Point(346, 9)
        Me.ButtonTestConnection.Name = "ButtonTestConnection"
        Me.ButtonTestConnection.Size = New System.Drawing.Size(154, 23)
        Me.ButtonTestConnection.TabIndex = 2
        Me.ButtonTestConnection.Text = "&Test Connection"
        Me.ButtonTestConnection.UseVisualStyleBackColor = True
        '
        'RadioButtonDatabase
        '
        Me.RadioButtonDatabase.AutoSize = True
        Me.RadioButtonDatabase.Location = New System.Drawing.Point(36, 1)
        Me.RadioButtonDatabase.Name = "RadioButtonDatabase"
        Me.RadioButtonDatabase.Size = New System.Drawing.Size(74, 17)
        Me.RadioButtonDatabase.TabIndex = 0
        Me.RadioButtonDatabase.TabStop = True
        Me.RadioButtonDatabase.Text = "Database:"
        Me.RadioButtonDatabase.UseVisualStyleBackColor = True
        '
        'RadioButtonFileName
        '
        Me.RadioButtonFileName.AutoSize = True
        Me.RadioButtonFileName.Location = New System.Drawing.Point(36, 29)
        Me.RadioButtonFileName.Name = "RadioButtonFileName"
        Me.RadioButtonFileName.Size = New System.Drawing.Size(44, 17)
        Me.RadioButtonFileName.TabIndex = 1
        Me.RadioButtonFileName.TabStop = True
        Me.RadioButtonFileName.Text = "File:"
        Me.RadioButtonFileName.UseVisualStyleBackColor = True
        '
        'ButtonCreateDatabase
        '
        Me.ButtonCreateDatabase.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCreateDatabase.Location = New System.Drawing.Point(31, 9)
        Me.ButtonCreateDatabase.Name = "ButtonCreateDatabase"
        Me.ButtonCreateDatabase.Size = New System.Drawing.Size(154, 23)
        Me.ButtonCreateDatabase.TabIndex = 0
        Me.ButtonCreateDatabase.Text = "Create Database"
        Me.ButtonCreateDatabase.UseVisualStyleBackColor = True
        '
        'ComboBoxDatabase
        '
        Me.ComboBoxDatabase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxDatabase.FormattingEnabled = True
        Me.ComboBoxDatabase.Location = New System.Drawing.Point(158, 181)
        Me.ComboBoxDatabase.Name = "ComboBoxDatabase"
        Me.ComboBoxDatabase.Size = New System.Drawing.Size(260, 21)
        Me.ComboBoxDatabase.TabIndex = 6
        '
        'TextBoxPassword
        '
        Me.TextBoxPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxPassword.Location = New System.Drawing.Point(158, 150)
        Me.TextBoxPassword.Name = "TextBoxPassword"
        Me.TextBoxPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBoxPassword.Size = New System.Drawing.Size(260, 20)
        Me.TextBoxPassword.TabIndex = 4
        '
        'TextBoxUserName
        '
        Me.TextBoxUserName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxUserName.Location = New System.Drawing.Point(158, 124)
        Me.TextBoxUserName.Name = "TextBoxUserName"
        Me.TextBoxUserName.Size = New System.Drawing.Size(260, 20)
        Me.TextBoxUserName.TabIndex = 3
        '
        'LabelServerName
        '
        Me.LabelServerName.AutoSize = True
        Me.LabelServerName.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelServerName.Location = New System.Drawing.Point(22, 21)
        Me.LabelServerName.Name = "LabelServerName"
        Me.LabelServerName.Size = New System.Drawing.Size(82, 13)
        Me.LabelServerName.TabIndex = 0
        Me.LabelServerName.Text = "1. &Server name:"
        '
        'PanelDatabaseLabels
        '
        Me.PanelDatabaseLabels.Controls.Add(Me.RadioButtonDatabase)
        Me.PanelDatabaseLabels.Controls.Add(Me.RadioButtonFileName)
        Me.PanelDatabaseLabels.Controls.Add(Me.LabelDatabase)
        Me.PanelDatabaseLabels.Location = New System.Drawing.Point(9, 181)
        Me.PanelDatabaseLabels.Name = "PanelDatabaseLabels"
        Me.PanelDatabaseLabels.Size = New System.Drawing.Size(143, 49)
        Me.PanelDatabaseLabels.TabIndex = 5
        '
        'LabelDatabase
        '
        Me.LabelDatabase.AutoSize = True
        Me.LabelDatabase.Location = New System.Drawing.Point(13, 3)
        Me.LabelDatabase.Name = "LabelDatabase"
        Me.LabelDatabase.Size = New System.Drawing.Size(16, 13)
        Me.LabelDatabase.TabIndex = 9
        Me.LabelDatabase.Text = "3."
        '
        'LinkLabelConnectionExamples
        '
        Me.LinkLabelConnectionExamples.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LinkLabelConnectionExamples.AutoSize = True
        Me.LinkLabelConnectionExamples.Location = New System.Drawing.Point(429, 76)
        Me.LinkLabelConnectionExamples.Name = "LinkLabelConnectionExamples"
        Me.LinkLabelConnectionExamples.Size = New System.Drawing.Size(52, 13)
        Me.LinkLabelConnectionExamples.TabIndex = 11
        Me.LinkLabelConnectionExamples.TabStop = True
        Me.LinkLabelConnectionExamples.Text = "Examples"
        '
        'ComboBoxServer
        '
        Me.ComboBoxServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxServer.Location = New System.Drawing.Point(158, 18)
        Me.ComboBoxServer.Name = "ComboBoxServer"
        Me.ComboBoxServer.Size = New System.Drawing.Size(260, 21)
        Me.ComboBoxServer.TabIndex = 0
        '
        'LabelPassword
        '
        Me.LabelPassword.Location = New System.Drawing.Point(28, 149)
        Me.LabelPassword.Name = "LabelPassword"
        Me.LabelPassword.Size = New System.Drawing.Size(124, 20)
        Me.LabelPassword.TabIndex = 25
        Me.LabelPassword.Text = "Password:"
        Me.LabelPassword.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelUserName
        '
        Me.LabelUserName.Location = New System.Drawing.Point(25, 123)
        Me.LabelUserName.Name = "LabelUserName"
        Me.LabelUserName.Size = New System.Drawing.Size(127, 20)
        Me.LabelUserName.TabIndex = 23
        Me.LabelUserName.Text = "User name:"
        Me.LabelUserName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'RadioButtonNativeAuth
        '
        Me.RadioButtonNativeAuth.AutoSize = True
        Me.RadioButtonNativeAuth.Location = New System.Drawing.Point(45, 97)
        Me.RadioButtonNativeAuth.Name = "RadioButtonNativeAuth"
        Me.RadioButtonNativeAuth.Size = New System.Drawing.Size(227, 17)
        Me.RadioButtonNativeAuth.TabIndex = 2
        Me.RadioButtonNativeAuth.Text = "Use the following user name and password"
        Me.RadioButtonNativeAuth.UseVisualStyleBackColor = True
        '
        'RadioButtonWindowsAuth
        '
        Me.RadioButtonWindowsAuth.AutoSize = True
        Me.RadioButtonWindowsAuth.Checked = True
        Me.RadioButtonWindowsAuth.Location = New System.Drawing.Point(45, 74)
        Me.RadioButtonWindowsAuth.Name = "RadioButtonWindowsAuth"
        Me.RadioButtonWindowsAuth.Size = New System.Drawing.Size(162, 17)
        Me.RadioButtonWindowsAuth.TabIndex = 1
        Me.RadioButtonWindowsAuth.TabStop = True
        Me.RadioButtonWindowsAuth.Text = "Use Windows Authentication"
        Me.RadioButtonWindowsAuth.UseVisualStyleBackColor = True
        '
        'LabelLogonCredentials
        '
        Me.LabelLogonCredentials.AutoSize = True
        Me.LabelLogonCredentials.Location = New System.Drawing.Point(22, 49)
        Me.LabelLogonCredentials.Name = "LabelLogonCredentials"
        Me.LabelLogonCredentials.Size = New System.Drawing.Size(103, 13)
        Me.LabelLogonCredentials.TabIndex = 19
        Me.LabelLogonCredentials.Text = "2. Logon credentials"
        Me.LabelLogonCredentials.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'ButtonProperties
        '
        Me.ButtonProperties.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonProperties.Appearance = System.Windows.Forms.Appearance.Button
        Me.ButtonProperties.Location = New System.Drawing.Point(190, 9)
        Me.ButtonProperties.Name = "ButtonProperties"
        Me.ButtonProperties.Size = New System.Drawing.Size(154, 23)
        Me.ButtonProperties.TabIndex = 1
        Me.ButtonProperties.Text = "Properties"
        Me.ButtonProperties.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ButtonProperties.UseVisualStyleBackColor = True
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.ButtonTestConnection)
        Me.PanelBottom.Controls.Add(Me.ButtonProperties)
        Me.PanelBottom.Controls.Add(Me.ButtonCreateDatabase)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 245)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(509, 35)
        Me.PanelBottom.TabIndex = 1
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.ButtonBrowse)
        Me.PanelTop.Controls.Add(Me.TextBoxFileName)
        Me.PanelTop.Controls.Add(Me.ComboBoxDatabase)
        Me.PanelTop.Controls.Add(Me.TextBoxPassword)
        Me.PanelTop.Controls.Add(Me.TextBoxUserName)
        Me.PanelTop.Controls.Add(Me.LabelServerName)
        Me.PanelTop.Controls.Add(Me.PanelDatabaseLabels)
        Me.PanelTop.Controls.Add(Me.LinkLabelConnectionExamples)
        Me.PanelTop.Controls.Add(Me.ComboBoxServer)
        Me.PanelTop.Controls.Add(Me.LabelPassword)
        Me.PanelTop.Controls.Add(Me.LabelUserName)
        Me.PanelTop.Controls.Add(Me.RadioButtonNativeAuth)
        Me.PanelTop.Controls.Add(Me.RadioButtonWindowsAuth)
        Me.PanelTop.Controls.Add(Me.LabelLogonCredentials)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(509, 245)
        Me.PanelTop.TabIndex = 0
        '
        'PageConnectDB
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.PanelBottom)
        Me.Name = "PageConnectDB"
        Me.PanelDatabaseLabels.ResumeLayout(False)
        Me.PanelDatabaseLabels.PerformLayout()
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelTop.ResumeLayout(False)
        Me.PanelTop.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonBrowse As System.Windows.Forms.Button
    Friend WithEvents TextBoxFileName As System.Windows.Forms.TextBox
    Friend WithEvents ButtonTestConnection As System.Windows.Forms.Button
    Friend WithEvents RadioButtonDatabase As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonFileName As System.Windows.Forms.RadioButton
    Friend WithEvents ButtonCreateDatabase As System.Windows.Forms.Button
    Friend WithEvents ComboBoxDatabase As System.Windows.Forms.ComboBox
    Friend WithEvents TextBoxPassword As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxUserName As System.Windows.Forms.TextBox
    Friend WithEvents LabelServerName As System.Windows.Forms.Label
    Friend WithEvents PanelDatabaseLabels As System.Windows.Forms.Panel
    Friend WithEvents LabelDatabase As System.Windows.Forms.Label
    Friend WithEvents LinkLabelConnectionExamples As System.Windows.Forms.LinkLabel
    Friend WithEvents ComboBoxServer As System.Windows.Forms.ComboBox
    Friend WithEvents LabelPassword As System.Windows.Forms.Label
    Friend WithEvents LabelUserName As System.Windows.Forms.Label
    Friend WithEvents RadioButtonNativeAuth As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonWindowsAuth As System.Windows.Forms.RadioButton
    Friend WithEvents LabelLogonCredentials As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ButtonProperties As System.Windows.Forms.CheckBox
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents PanelTop As System.Windows.Forms.Panel

End Class
