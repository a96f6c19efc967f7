Namespace SaveToDB.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormInsertAs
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
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.RadioButtonPivotTable = New System.Windows.Forms.RadioButton()
        Me.RadioButtonDataTable = New System.Windows.Forms.RadioButton()
        Me.LabelTitle = New System.Windows.Forms.Label()
        Me.PanelTop = New System.Windows.Forms.Panel()
        Me.PanelLine2 = New System.Windows.Forms.Panel()
        Me.PanelBottom.SuspendLayout()
        Me.PanelTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.PanelLine2)
        Me.PanelBottom.Controls.Add(Me.ButtonOK)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 222)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(314, 35)
        Me.PanelBottom.TabIndex = 0
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOK.Location = New System.Drawing.Point(146, 7)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 3
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(227, 7)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 4
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'RadioButtonPivotTable
        '
        Me.RadioButtonPivotTable.AutoSize = True
        Me.RadioButtonPivotTable.Location = New System.Drawing.Point(21, 104)
        Me.RadioButtonPivotTable.Margin = New System.Windows.Forms.Padding(12, 3, 3, 3)
        Me.RadioButtonPivotTable.Name = "RadioButtonPivotTable"
        Me.RadioButtonPivotTable.Size = New System.Drawing.Size(79, 17)
        Me.RadioButtonPivotTable.TabIndex = 2
        Me.RadioButtonPivotTable.TabStop = True
        Me.RadioButtonPivotTable.Text = "&Pivot Table"
        Me.RadioButtonPivotTable.UseVisualStyleBackColor = True
        '
        'RadioButtonDataTable
        '
        Me.RadioButtonDataTable.AutoSize = True
        Me.RadioButtonDataTable.Checked = True
        Me.RadioButtonDataTable.Location = New System.Drawing.Point(21, 72)
        Me.RadioButtonDataTable.Margin = New System.Windows.Forms.Padding(12, 3, 3, 3)
        Me.RadioButtonDataTable.Name = "RadioButtonDataTable"
        Me.RadioButtonDataTable.Size = New System.Drawing.Size(78, 17)
        Me.RadioButtonDataTable.TabIndex = 1
        Me.RadioButtonDataTable.TabStop = True
        Me.RadioButtonDataTable.Text = "&Data Table"
        Me.RadioButtonDataTable.UseVisualStyleBackColor = True
        '
        'LabelTitle
        '
        Me.LabelTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelTitle.Location = New System.Drawing.Point(18, 18)
        Me.LabelTitle.Name = "LabelTitle"
        Me.LabelTitle.Size = New System.Drawing.Size(290, 42)
        Me.LabelTitle.TabIndex = 3
        Me.LabelTitle.Text = "Select how you want to view this data in your workbook."
        '
        'PanelTop
        '
        Me.PanelTop.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.PanelTop.Controls.Add(Me.LabelTitle)
        Me.PanelTop.Controls.Add(Me.RadioButtonPivotTable)
        Me.PanelTop.Controls.Add(Me.RadioButtonDataTable)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(314, 222)
        Me.PanelTop.TabIndex = 4
        '
        'PanelLine2
        '
        Me.PanelLine2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelLine2.BackColor = System.Drawing.SystemColors.ControlDark
        Me.PanelLine2.Location = New System.Drawing.Point(0, 0)
        Me.PanelLine2.Name = "PanelLine2"
        Me.PanelLine2.Size = New System.Drawing.Size(314, 1)
        Me.PanelLine2.TabIndex = 7
        '
        'FormInsertAs
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(314, 257)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.PanelBottom)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormInsertAs"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Insert As"
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelTop.ResumeLayout(False)
        Me.PanelTop.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents RadioButtonPivotTable As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonDataTable As System.Windows.Forms.RadioButton
    Friend WithEvents LabelTitle As System.Windows.Forms.Label
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents PanelLine2 As System.Windows.Forms.Panel
End Class
End Namespace
