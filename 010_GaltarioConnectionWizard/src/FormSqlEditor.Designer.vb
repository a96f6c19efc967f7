<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSqlEditor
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
        Me.PanelBottom = New System.Windows.Forms.Panel
        Me.PanelLine2 = New System.Windows.Forms.Panel
        Me.ButtonOK = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.PanelTop = New System.Windows.Forms.Panel
        Me.PanelLine1 = New System.Windows.Forms.Panel
        Me.LabelTitle = New System.Windows.Forms.Label
        Me.PanelMiddle = New System.Windows.Forms.Panel
        Me.TextBoxSQL = New System.Windows.Forms.TextBox
        Me.PanelBottom.SuspendLayout()
        Me.PanelTop.SuspendLayout()
        Me.PanelMiddle.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.PanelLine2)
        Me.PanelBottom.Controls.Add(Me.ButtonOK)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 249)
        Me.PanelBottom.MinimumSize = New System.Drawing.Size(0, 36)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(409, 36)
        Me.PanelBottom.TabIndex = 1
        '
        'PanelLine2
        '
        Me.PanelLine2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelLine2.BackColor = System.Drawing.SystemColors.ControlDark
        Me.PanelLine2.Location = New System.Drawing.Point(5, 0)
        Me.PanelLine2.Name = "PanelLine2"
        Me.PanelLine2.Size = New System.Drawing.Size(399, 1)
        Me.PanelLine2.TabIndex = 3
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOK.Location = New System.Drawing.Point(244, 6)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 0
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(325, 6)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'PanelTop
        '
        Me.PanelTop.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.PanelTop.Controls.Add(Me.PanelLine1)
        Me.PanelTop.Controls.Add(Me.LabelTitle)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.MinimumSize = New System.Drawing.Size(0, 41)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(409, 41)
        Me.PanelTop.TabIndex = 2
        '
        'PanelLine1
        '
        Me.PanelLine1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelLine1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.PanelLine1.Location = New System.Drawing.Point(0, 40)
        Me.PanelLine1.Name = "PanelLine1"
        Me.PanelLine1.Size = New System.Drawing.Size(409, 1)
        Me.PanelLine1.TabIndex = 1
        '
        'LabelTitle
        '
        Me.LabelTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelTitle.Location = New System.Drawing.Point(9, 9)
        Me.LabelTitle.Name = "LabelTitle"
        Me.LabelTitle.Size = New System.Drawing.Size(395, 26)
        Me.LabelTitle.TabIndex = 0
        Me.LabelTitle.Text = "You may edit the default SQL query:"
        Me.LabelTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelMiddle
        '
        Me.PanelMiddle.Controls.Add(Me.TextBoxSQL)
        Me.PanelMiddle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelMiddle.Location = New System.Drawing.Point(0, 41)
        Me.PanelMiddle.Name = "PanelMiddle"
        Me.PanelMiddle.Padding = New System.Windows.Forms.Padding(5)
        Me.PanelMiddle.Size = New System.Drawing.Size(409, 208)
        Me.PanelMiddle.TabIndex = 3
        '
        'TextBoxSQL
        '
        Me.TextBoxSQL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxSQL.Location = New System.Drawing.Point(5, 5)
        Me.TextBoxSQL.Multiline = True
        Me.TextBoxSQL.Name = "TextBoxSQL"
        Me.TextBoxSQL.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxSQL.Size = New System.Drawing.Size(399, 198)
        Me.TextBoxSQL.TabIndex = 0
        '
        'FormSqlEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(409, 285)
        Me.Controls.Add(Me.PanelMiddle)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.PanelBottom)
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(425, 323)
        Me.Name = "FormSqlEditor"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "SQL"
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelTop.ResumeLayout(False)
        Me.PanelMiddle.ResumeLayout(False)
        Me.PanelMiddle.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents LabelTitle As System.Windows.Forms.Label
    Friend WithEvents PanelMiddle As System.Windows.Forms.Panel
    Friend WithEvents PanelLine2 As System.Windows.Forms.Panel
    Friend WithEvents PanelLine1 As System.Windows.Forms.Panel
    Friend WithEvents TextBoxSQL As System.Windows.Forms.TextBox
End Class
