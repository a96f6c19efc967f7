Namespace TableViews.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormDvRate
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
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.PanelBottomLine = New System.Windows.Forms.Panel()
        Me.ButtonRate = New System.Windows.Forms.Button()
        Me.PanelTop = New System.Windows.Forms.Panel()
        Me.LabelTitle = New System.Windows.Forms.Label()
        Me.PanelTopLine = New System.Windows.Forms.Panel()
        Me.PanelMiddle = New System.Windows.Forms.Panel()
        Me.RadioButtonVeryBad = New System.Windows.Forms.RadioButton()
        Me.RadioButtonBad = New System.Windows.Forms.RadioButton()
        Me.RadioButtonSoSo = New System.Windows.Forms.RadioButton()
        Me.RadioButtonGood = New System.Windows.Forms.RadioButton()
        Me.RadioButtonVeryGood = New System.Windows.Forms.RadioButton()
        Me.PanelBottom.SuspendLayout()
        Me.PanelTop.SuspendLayout()
        Me.PanelMiddle.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(267, 6)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 22
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'PanelBottom
        '
        Me.PanelBottom.BackColor = System.Drawing.Color.Transparent
        Me.PanelBottom.Controls.Add(Me.PanelBottomLine)
        Me.PanelBottom.Controls.Add(Me.ButtonRate)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 237)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(354, 35)
        Me.PanelBottom.TabIndex = 0
        '
        'PanelBottomLine
        '
        Me.PanelBottomLine.BackColor = System.Drawing.SystemColors.ControlDark
        Me.PanelBottomLine.Location = New System.Drawing.Point(12, 0)
        Me.PanelBottomLine.Name = "PanelBottomLine"
        Me.PanelBottomLine.Size = New System.Drawing.Size(330, 1)
        Me.PanelBottomLine.TabIndex = 32
        '
        'ButtonRate
        '
        Me.ButtonRate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonRate.Location = New System.Drawing.Point(186, 6)
        Me.ButtonRate.Name = "ButtonRate"
        Me.ButtonRate.Size = New System.Drawing.Size(75, 23)
        Me.ButtonRate.TabIndex = 31
        Me.ButtonRate.Text = "Rate"
        Me.ButtonRate.UseVisualStyleBackColor = True
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.LabelTitle)
        Me.PanelTop.Controls.Add(Me.PanelTopLine)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(354, 55)
        Me.PanelTop.TabIndex = 1
        '
        'LabelTitle
        '
        Me.LabelTitle.Location = New System.Drawing.Point(12, 9)
        Me.LabelTitle.Name = "LabelTitle"
        Me.LabelTitle.Size = New System.Drawing.Size(330, 35)
        Me.LabelTitle.TabIndex = 22
        Me.LabelTitle.Text = "Please rate our product. Your opinion is very important for us."
        Me.LabelTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelTopLine
        '
        Me.PanelTopLine.BackColor = System.Drawing.SystemColors.ControlDark
        Me.PanelTopLine.Location = New System.Drawing.Point(12, 54)
        Me.PanelTopLine.Name = "PanelTopLine"
        Me.PanelTopLine.Size = New System.Drawing.Size(330, 1)
        Me.PanelTopLine.TabIndex = 21
        '
        'PanelMiddle
        '
        Me.PanelMiddle.Controls.Add(Me.RadioButtonVeryBad)
        Me.PanelMiddle.Controls.Add(Me.RadioButtonBad)
        Me.PanelMiddle.Controls.Add(Me.RadioButtonSoSo)
        Me.PanelMiddle.Controls.Add(Me.RadioButtonGood)
        Me.PanelMiddle.Controls.Add(Me.RadioButtonVeryGood)
        Me.PanelMiddle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelMiddle.Location = New System.Drawing.Point(0, 55)
        Me.PanelMiddle.Name = "PanelMiddle"
        Me.PanelMiddle.Size = New System.Drawing.Size(354, 182)
        Me.PanelMiddle.TabIndex = 2
        '
        'RadioButtonVeryBad
        '
        Me.RadioButtonVeryBad.AutoSize = True
        Me.RadioButtonVeryBad.Location = New System.Drawing.Point(15, 128)
        Me.RadioButtonVeryBad.Name = "RadioButtonVeryBad"
        Me.RadioButtonVeryBad.Size = New System.Drawing.Size(68, 17)
        Me.RadioButtonVeryBad.TabIndex = 4
        Me.RadioButtonVeryBad.TabStop = True
        Me.RadioButtonVeryBad.Text = "Very Bad"
        Me.RadioButtonVeryBad.UseVisualStyleBackColor = True
        '
        'RadioButtonBad
        '
        Me.RadioButtonBad.AutoSize = True
        Me.RadioButtonBad.Location = New System.Drawing.Point(15, 104)
        Me.RadioButtonBad.Name = "RadioButtonBad"
        Me.RadioButtonBad.Size = New System.Drawing.Size(44, 17)
        Me.RadioButtonBad.TabIndex = 3
        Me.RadioButtonBad.TabStop = True
        Me.RadioButtonBad.Text = "Bad"
        Me.RadioButtonBad.UseVisualStyleBackColor = True
        '
        'RadioButtonSoSo
        '
        Me.RadioButtonSoSo.AutoSize = True
        Me.RadioButtonSoSo.Location = New System.Drawing.Point(15, 79)
        Me.RadioButtonSoSo.Name = "RadioButtonSoSo"
        Me.RadioButtonSoSo.Size = New System.Drawing.Size(54, 17)
        Me.RadioButtonSoSo.TabIndex = 2
        Me.RadioButtonSoSo.TabStop = True
        Me.RadioButtonSoSo.Text = "So-So"
        Me.RadioButtonSoSo.UseVisualStyleBackColor = True
        '
        'RadioButtonGood
        '
        Me.RadioButtonGood.AutoSize = True
        Me.RadioButtonGood.Location = New System.Drawing.Point(15, 56)
        Me.RadioButtonGood.Name = "RadioButtonGood"
        Me.RadioButtonGood.Size = New System.Drawing.Size(51, 17)
        Me.RadioButtonGood.TabIndex = 1
        Me.RadioButtonGood.TabStop = True
        Me.RadioButtonGood.Text = "Good"
        Me.RadioButtonGood.UseVisualStyleBackColor = True
        '
        'RadioButtonVeryGood
        '
        Me.RadioButtonVeryGood.AutoSize = True
        Me.RadioButtonVeryGood.Location = New System.Drawing.Point(15, 32)
        Me.RadioButtonVeryGood.Name = "RadioButtonVeryGood"
        Me.RadioButtonVeryGood.Size = New System.Drawing.Size(75, 17)
        Me.RadioButtonVeryGood.TabIndex = 0
        Me.RadioButtonVeryGood.TabStop = True
        Me.RadioButtonVeryGood.Text = "Very Good"
        Me.RadioButtonVeryGood.UseVisualStyleBackColor = True
        '
        'FormDvRate
        '
        Me.AcceptButton = Me.ButtonRate
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(354, 272)
        Me.Controls.Add(Me.PanelMiddle)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.PanelBottom)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormDvRate"
        Me.ShowInTaskbar = False
        Me.Text = "Rate TableViews"
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelTop.ResumeLayout(False)
        Me.PanelMiddle.ResumeLayout(False)
        Me.PanelMiddle.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents ButtonRate As System.Windows.Forms.Button
    Friend WithEvents PanelBottomLine As System.Windows.Forms.Panel
    Friend WithEvents PanelMiddle As System.Windows.Forms.Panel
    Friend WithEvents LabelTitle As System.Windows.Forms.Label
    Friend WithEvents PanelTopLine As System.Windows.Forms.Panel
    Friend WithEvents RadioButtonVeryBad As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonBad As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonSoSo As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonGood As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonVeryGood As System.Windows.Forms.RadioButton
End Class
End Namespace
