<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PageConnectText
    Inherits Galtario.ConnectionWizard.PageBase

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
        Me.LabelFileName = New System.Windows.Forms.Label
        Me.ComboBoxCodePage = New System.Windows.Forms.ComboBox
        Me.LabelCodePage = New System.Windows.Forms.Label
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.SuspendLayout()
        '
        'ButtonBrowse
        '
        Me.ButtonBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBrowse.Location = New System.Drawing.Point(424, 16)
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
        Me.TextBoxFileName.Location = New System.Drawing.Point(125, 18)
        Me.TextBoxFileName.Name = "TextBoxFileName"
        Me.TextBoxFileName.Size = New System.Drawing.Size(293, 20)
        Me.TextBoxFileName.TabIndex = 7
        '
        'ButtonTestConnection
        '
        Me.ButtonTestConnection.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonTestConnection.Location = New System.Drawing.Point(346, 254)
        Me.ButtonTestConnection.Name = "ButtonTestConnection"
        Me.ButtonTestConnection.Size = New System.Drawing.Size(154, 23)
        Me.ButtonTestConnection.TabIndex = 10
        Me.ButtonTestConnection.Text = "&Test Connection"
        Me.ButtonTestConnection.UseVisualStyleBackColor = True
        '
        'LabelFileName
        '
        Me.LabelFileName.AutoSize = True
        Me.LabelFileName.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelFileName.Location = New System.Drawing.Point(22, 21)
        Me.LabelFileName.Name = "LabelFileName"
        Me.LabelFileName.Size = New System.Drawing.Size(26, 13)
        Me.LabelFileName.TabIndex = 0
        Me.LabelFileName.Text = "File:"
        '
        'ComboBoxCodePage
        '
        Me.ComboBoxCodePage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxCodePage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxCodePage.Location = New System.Drawing.Point(125, 46)
        Me.ComboBoxCodePage.Name = "ComboBoxCodePage"
        Me.ComboBoxCodePage.Size = New System.Drawing.Size(293, 21)
        Me.ComboBoxCodePage.TabIndex = 0
        '
        'LabelCodePage
        '
        Me.LabelCodePage.AutoSize = True
        Me.LabelCodePage.Location = New System.Drawing.Point(22, 49)
        Me.LabelCodePage.Name = "LabelCodePage"
        Me.LabelCodePage.Size = New System.Drawing.Size(60, 13)
        Me.LabelCodePage.TabIndex = 19
        Me.LabelCodePage.Text = "CodePage:"
        Me.LabelCodePage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'PageConnectText
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.ButtonBrowse)
        Me.Controls.Add(Me.TextBoxFileName)
        Me.Controls.Add(Me.ButtonTestConnection)
        Me.Controls.Add(Me.LabelFileName)
        Me.Controls.Add(Me.ComboBoxCodePage)
        Me.Controls.Add(Me.LabelCodePage)
        Me.Name = "PageConnectText"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonBrowse As System.Windows.Forms.Button
    Friend WithEvents TextBoxFileName As System.Windows.Forms.TextBox
    Friend WithEvents ButtonTestConnection As System.Windows.Forms.Button
    Friend WithEvents LabelFileName As System.Windows.Forms.Label
    Friend WithEvents ComboBoxCodePage As System.Windows.Forms.ComboBox
    Friend WithEvents LabelCodePage As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
End Class
