<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormCreateSqlServerCeDatabase
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormCreateSqlServerCeDatabase))
        Me.LabelFileName = New System.Windows.Forms.Label()
        Me.TextBoxFileName = New System.Windows.Forms.TextBox()
        Me.ButtonBrowse = New System.Windows.Forms.Button()
        Me.CheckBoxOverwriteFile = New System.Windows.Forms.CheckBox()
        Me.GroupBoxDatabaseProperties = New System.Windows.Forms.GroupBox()
        Me.CheckBoxCaseSensitive = New System.Windows.Forms.CheckBox()
        Me.LabelCollation = New System.Windows.Forms.Label()
        Me.ComboBoxCollation = New System.Windows.Forms.ComboBox()
        Me.GroupBoxEncryptionProperties = New System.Windows.Forms.GroupBox()
        Me.ComboBoxEncryptionMode = New System.Windows.Forms.ComboBox()
        Me.LabelEncryptionMode = New System.Windows.Forms.Label()
        Me.TextBoxConfirmPassword = New System.Windows.Forms.TextBox()
        Me.TextBoxPassword = New System.Windows.Forms.TextBox()
        Me.LabelConfirmPassword = New System.Windows.Forms.Label()
        Me.LabelNewPassword = New System.Windows.Forms.Label()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.GroupBoxDatabaseProperties.SuspendLayout()
        Me.GroupBoxEncryptionProperties.SuspendLayout()
        Me.SuspendLayout()
        '
        'LabelFileName
        '
        Me.LabelFileName.AutoSize = True
        Me.LabelFileName.Location = New System.Drawing.Point(12, 14)
        Me.LabelFileName.Name = "LabelFileName"
        Me.LabelFileName.Size = New System.Drawing.Size(271, 13)
        Me.LabelFileName.TabIndex = 0
        Me.LabelFileName.Text = "Enter the new SQL Server Compact database file name:"
        '
        'TextBoxFileName
        '
        Me.TextBoxFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxFileName.Location = New System.Drawing.Point(13, 30)
        Me.TextBoxFileName.Name = "TextBoxFileName"
        Me.TextBoxFileName.Size = New System.Drawing.Size(354, 20)
        Me.TextBoxFileName.TabIndex = 1
        '
        'ButtonBrowse
        '
        Me.ButtonBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBrowse.Location = New System.Drawing.Point(382, 28)
        Me.ButtonBrowse.Name = "ButtonBrowse"
        Me.ButtonBrowse.Size = New System.Drawing.Size(123, 23)
        Me.ButtonBrowse.TabIndex = 2
        Me.ButtonBrowse.Text = "Browse..."
        Me.ButtonBrowse.UseVisualStyleBackColor = True
        '
        'CheckBoxOverwriteFile
        '
        Me.CheckBoxOverwriteFile.AutoSize = True
        Me.CheckBoxOverwriteFile.Location = New System.Drawing.Point(15, 56)
        Me.CheckBoxOverwriteFile.Name = "CheckBoxOverwriteFile"
        Me.CheckBoxOverwriteFile.Size = New System.Drawing.Size(172, 17)
        Me.CheckBoxOverwriteFile.TabIndex = 3
        Me.CheckBoxOverwriteFile.Text = "Overwrite existing database file"
        Me.CheckBoxOverwriteFile.UseVisualStyleBackColor = True
        '
        'GroupBoxDatabaseProperties
        '
        Me.GroupBoxDatabaseProperties.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxDatabaseProperties.Controls.Add(Me.CheckBoxCaseSensitive)
        Me.GroupBoxDatabaseProperties.Controls.Add(Me.LabelCollation)
        Me.GroupBoxDatabaseProperties.Controls.Add(Me.ComboBoxCollation)
        Me.GroupBoxDatabaseProperties.Location = New System.Drawing.Point(12, 93)
        Me.GroupBoxDatabaseProperties.Name = "GroupBoxDatabaseProperties"
        Me.GroupBoxDatabaseProperties.Size = New System.Drawing.Size(493, 77)
        Me.GroupBoxDatabaseProperties.TabIndex = 4
        Me.GroupBoxDatabaseProperties.TabStop = False
        Me.GroupBoxDatabaseProperties.Text = "Destination Database Properties"
        '
        'CheckBoxCaseSensitive
        '
        Me.CheckBoxCaseSensitive.AutoSize = True
        Me.CheckBoxCaseSensitive.Location = New System.Drawing.Point(223, 47)
        Me.CheckBoxCaseSensitive.Name = "CheckBoxCaseSensitive"
        Me.CheckBoxCaseSensitive.Size = New System.Drawing.Size(94, 17)
        Me.CheckBoxCaseSensitive.TabIndex = 2
        Me.CheckBoxCaseSensitive.Text = "Case sensitive"
        Me.CheckBoxCaseSensitive.UseVisualStyleBackColor = True
        '
        'LabelCollation
        '
        Me.LabelCollation.AutoSize = True
        Me.LabelCollation.Location = New System.Drawing.Point(7, 23)
        Me.LabelCollation.Name = "LabelCollation"
        Me.LabelCollation.Size = New System.Drawing.Size(50, 13)
        Me.LabelCollation.TabIndex = 0
        Me.LabelCollation.Text = "Collation:"
        '
        'ComboBoxCollation
        '
        Me.ComboBoxCollation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxCollation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxCollation.FormattingEnabled = True
        Me.ComboBoxCollation.Location = New System.Drawing.Point(223, 20)
        Me.ComboBoxCollation.Name = "ComboBoxCollation"
        Me.ComboBoxCollation.Size = New System.Drawing.Size(251, 21)
        Me.ComboBoxCollation.TabIndex = 1
        '
        'GroupBoxEncryptionProperties
        '
        Me.GroupBoxEncryptionProperties.Controls.Add(Me.ComboBoxEncryptionMode)
        Me.GroupBoxEncryptionProperties.Controls.Add(Me.LabelEncryptionMode)
        Me.GroupBoxEncryptionProperties.Controls.Add(Me.TextBoxConfirmPassword)
        Me.GroupBoxEncryptionProperties.Controls.Add(Me.TextBoxPassword)
        Me.GroupBoxEncryptionProperties.Controls.Add(Me.LabelConfirmPassword)
        Me.GroupBoxEncryptionProperties.Controls.Add(Me.LabelNewPassword)
        Me.GroupBoxEncryptionProperties.Location = New System.Drawing.Point(12, 176)
        Me.GroupBoxEncryptionProperties.Name = "GroupBoxEncryptionProperties"
        Me.GroupBoxEncryptionProperties.Size = New System.Drawing.Size(493, 107)
        Me.GroupBoxEncryptionProperties.TabIndex = 5
        Me.GroupBoxEncryptionProperties.TabStop = False
        Me.GroupBoxEncryptionProperties.Text = "Encryption Properties"
        '
        'ComboBoxEncryptionMode
        '
        Me.ComboBoxEncryptionMode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxEncryptionMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxEncryptionMode.FormattingEnabled = True
        Me.ComboBoxEncryptionMode.Location = New System.Drawing.Point(223, 75)
        Me.ComboBoxEncryptionMode.Name = "ComboBoxEncryptionMode"
        Me.ComboBoxEncryptionMode.Size = New System.Drawing.Size(251, 21)
        Me.ComboBoxEncryptionMode.TabIndex = 5
        '
        'LabelEncryptionMode
        '
        Me.LabelEncryptionMode.AutoSize = True
        Me.LabelEncryptionMode.Location = New System.Drawing.Point(7, 78)
        Me.LabelEncryptionMode.Name = "LabelEncryptionMode"
        Me.LabelEncryptionMode.Size = New System.Drawing.Size(89, 13)
        Me.LabelEncryptionMode.TabIndex = 4
        Me.LabelEncryptionMode.Text = "Encryption mode:"
        '
        'TextBoxConfirmPassword
        '
        Me.TextBoxConfirmPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxConfirmPassword.Location = New System.Drawing.Point(223, 47)
        Me.TextBoxConfirmPassword.Name = "TextBoxConfirmPassword"
        Me.TextBoxConfirmPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBoxConfirmPassword.Size = New System.Drawing.Size(251, 20)
        Me.TextBoxConfirmPassword.TabIndex = 3
        '
        'TextBoxPassword
        '
        Me.TextBoxPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxPassword.Location = New System.Drawing.Point(223, 17)
        Me.TextBoxPassword.Name = "TextBoxPassword"
        Me.TextBoxPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBoxPassword.Size = New System.Drawing.Size(251, 20)
        Me.TextBoxPassword.TabIndex = 1
        '
        'LabelConfirmPassword
        '
        Me.LabelConfirmPassword.AutoSize = True
        Me.LabelConfirmPassword.Location = New System.Drawing.Point(7, 50)
        Me.LabelConfirmPassword.Name = "LabelConfirmPassword"
        Me.LabelConfirmPassword.Size = New System.Drawing.Size(93, 13)
        Me.LabelConfirmPassword.TabIndex = 2
        Me.LabelConfirmPassword.Text = "Confirm password:"
        '
        'LabelNewPassword
        '
        Me.LabelNewPassword.AutoSize = True
        Me.LabelNewPassword.Location = New System.Drawing.Point(7, 20)
        Me.LabelNewPassword.Name = "LabelNewPassword"
        Me.LabelNewPassword.Size = New System.Drawing.Size(80, 13)
        Me.LabelNewPassword.TabIndex = 0
        Me.LabelNewPassword.Text = "New password:"
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.Location = New System.Drawing.Point(331, 300)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 6
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(412, 300)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 7
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'FormCreateSqlServerCeDatabase
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(518, 332)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.GroupBoxEncryptionProperties)
        Me.Controls.Add(Me.GroupBoxDatabaseProperties)
        Me.Controls.Add(Me.CheckBoxOverwriteFile)
        Me.Controls.Add(Me.ButtonBrowse)
        Me.Controls.Add(Me.TextBoxFileName)
        Me.Controls.Add(Me.LabelFileName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormCreateSqlServerCeDatabase"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Create New SQL Server Compact Database"
        Me.GroupBoxDatabaseProperties.ResumeLayout(False)
        Me.GroupBoxDatabaseProperties.PerformLayout()
        Me.GroupBoxEncryptionProperties.ResumeLayout(False)
        Me.GroupBoxEncryptionProperties.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelFileName As System.Windows.Forms.Label
    Friend WithEvents TextBoxFileName As System.Windows.Forms.TextBox
    Friend WithEvents ButtonBrowse As System.Windows.Forms.Button
    Friend WithEvents CheckBoxOverwriteFile As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBoxDatabaseProperties As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBoxCaseSensitive As System.Windows.Forms.CheckBox
    Friend WithEvents LabelCollation As System.Windows.Forms.Label
    Friend WithEvents ComboBoxCollation As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBoxEncryptionProperties As System.Windows.Forms.GroupBox
    Friend WithEvents ComboBoxEncryptionMode As System.Windows.Forms.ComboBox
    Friend WithEvents LabelEncryptionMode As System.Windows.Forms.Label
    Friend WithEvents TextBoxConfirmPassword As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxPassword As System.Windows.Forms.TextBox
    Friend WithEvents LabelConfirmPassword As System.Windows.Forms.Label
    Friend WithEvents LabelNewPassword As System.Windows.Forms.Label
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
End Class
