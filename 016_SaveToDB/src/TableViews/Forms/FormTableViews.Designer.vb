Namespace TableViews.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormTableViews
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
        Me.PanelBottomLine = New System.Windows.Forms.Panel()
        Me.ButtonHelp = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonDown = New System.Windows.Forms.Button()
        Me.ButtonUp = New System.Windows.Forms.Button()
        Me.ButtonDeleteAll = New System.Windows.Forms.Button()
        Me.ButtonDelete = New System.Windows.Forms.Button()
        Me.ButtonRename = New System.Windows.Forms.Button()
        Me.ListBoxViews = New System.Windows.Forms.ListBox()
        Me.ComboBoxListName = New System.Windows.Forms.ComboBox()
        Me.PanelTop = New System.Windows.Forms.Panel()
        Me.LabelTableViews = New System.Windows.Forms.Label()
        Me.LabelCustomizedObject = New System.Windows.Forms.Label()
        Me.PanelBottom.SuspendLayout()
        Me.PanelTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.PanelBottomLine)
        Me.PanelBottom.Controls.Add(Me.ButtonHelp)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Controls.Add(Me.ButtonOK)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 305)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(304, 37)
        Me.PanelBottom.TabIndex = 0
        '
        'PanelBottomLine
        '
        Me.PanelBottomLine.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelBottomLine.BackColor = System.Drawing.SystemColors.ControlDark
        Me.PanelBottomLine.Location = New System.Drawing.Point(0, 0)
        Me.PanelBottomLine.Name = "PanelBottomLine"
        Me.PanelBottomLine.Size = New System.Drawing.Size(304, 1)
        Me.PanelBottomLine.TabIndex = 24
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Location = New System.Drawing.Point(11, 6)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(75, 23)
        Me.ButtonHelp.TabIndex = 2
        Me.ButtonHelp.Text = "Help"
        Me.ButtonHelp.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(219, 6)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Text = "&Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonOK.Location = New System.Drawing.Point(138, 6)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 0
        Me.ButtonOK.Text = "&OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'ButtonDown
        '
        Me.ButtonDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDown.Location = New System.Drawing.Point(194, 106)
        Me.ButtonDown.Name = "ButtonDown"
        Me.ButtonDown.Size = New System.Drawing.Size(100, 23)
        Me.ButtonDown.TabIndex = 3
        Me.ButtonDown.Text = "Dow&n"
        Me.ButtonDown.UseVisualStyleBackColor = True
        '
        'ButtonUp
        '
        Me.ButtonUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonUp.BackColor = System.Drawing.Color.Transparent
        Me.ButtonUp.Location = New System.Drawing.Point(194, 77)
        Me.ButtonUp.Name = "ButtonUp"
        Me.ButtonUp.Size = New System.Drawing.Size(100, 23)
        Me.ButtonUp.TabIndex = 2
        Me.ButtonUp.Text = "&Up"
        Me.ButtonUp.UseVisualStyleBackColor = False
        '
        'ButtonDeleteAll
        '
        Me.ButtonDeleteAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDeleteAll.Location = New System.Drawing.Point(194, 193)
        Me.ButtonDeleteAll.Name = "ButtonDeleteAll"
        Me.ButtonDeleteAll.Size = New System.Drawing.Size(100, 23)
        Me.ButtonDeleteAll.TabIndex = 6
        Me.ButtonDeleteAll.Text = "Delete &All"
        Me.ButtonDeleteAll.UseVisualStyleBackColor = True
        '
        'ButtonDelete
        '
        Me.ButtonDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDelete.Location = New System.Drawing.Point(194, 164)
        Me.ButtonDelete.Name = "ButtonDelete"
        Me.ButtonDelete.Size = New System.Drawing.Size(100, 23)
        Me.ButtonDelete.TabIndex = 5
        Me.ButtonDelete.Text = "&Delete"
        Me.ButtonDelete.UseVisualStyleBackColor = True
        '
        'ButtonRename
        '
        Me.ButtonRename.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonRename.Location = New System.Drawing.Point(194, 135)
        Me.ButtonRename.Name = "ButtonRename"
        Me.ButtonRename.Size = New System.Drawing.Size(100, 23)
        Me.ButtonRename.TabIndex = 4
        Me.ButtonRename.Text = "&Rename"
        Me.ButtonRename.UseVisualStyleBackColor = True
        '
        'ListBoxViews
        '
        Me.ListBoxViews.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListBoxViews.FormattingEnabled = True
        Me.ListBoxViews.Location = New System.Drawing.Point(11, 77)
        Me.ListBoxViews.Name = "ListBoxViews"
        Me.ListBoxViews.Size = New System.Drawing.Size(172, 212)
        Me.ListBoxViews.TabIndex = 1
        '
        'ComboBoxListName
        '
        Me.ComboBoxListName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxListName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxListName.FormattingEnabled = True
        Me.ComboBoxListName.Location = New System.Drawing.Point(11, 29)
        Me.ComboBoxListName.Name = "ComboBoxListName"
        Me.ComboBoxListName.Size = New System.Drawing.Size(283, 21)
        Me.ComboBoxListName.TabIndex = 0
        '
        'PanelTop
        '
        Me.PanelTop.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.PanelTop.Controls.Add(Me.LabelTableViews)
        Me.PanelTop.Controls.Add(Me.LabelCustomizedObject)
        Me.PanelTop.Controls.Add(Me.ButtonDown)
        Me.PanelTop.Controls.Add(Me.ComboBoxListName)
        Me.PanelTop.Controls.Add(Me.ButtonUp)
        Me.PanelTop.Controls.Add(Me.ListBoxViews)
        Me.PanelTop.Controls.Add(Me.ButtonDeleteAll)
        Me.PanelTop.Controls.Add(Me.ButtonRename)
        Me.PanelTop.Controls.Add(Me.ButtonDelete)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(304, 305)
        Me.PanelTop.TabIndex = 1
        '
        'LabelTableViews
        '
        Me.LabelTableViews.AutoSize = True
        Me.LabelTableViews.Location = New System.Drawing.Point(11, 60)
        Me.LabelTableViews.Name = "LabelTableViews"
        Me.LabelTableViews.Size = New System.Drawing.Size(68, 13)
        Me.LabelTableViews.TabIndex = 8
        Me.LabelTableViews.Text = "Table Views:"
        '
        'LabelCustomizedObject
        '
        Me.LabelCustomizedObject.AutoSize = True
        Me.LabelCustomizedObject.Location = New System.Drawing.Point(11, 11)
        Me.LabelCustomizedObject.Name = "LabelCustomizedObject"
        Me.LabelCustomizedObject.Size = New System.Drawing.Size(98, 13)
        Me.LabelCustomizedObject.TabIndex = 7
        Me.LabelCustomizedObject.Text = "Customized Object:"
        '
        'FormTableViews
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(304, 342)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.PanelBottom)
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(320, 380)
        Me.Name = "FormTableViews"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Table Views"
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelTop.ResumeLayout(False)
        Me.PanelTop.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonDeleteAll As System.Windows.Forms.Button
    Friend WithEvents ButtonDelete As System.Windows.Forms.Button
    Friend WithEvents ButtonRename As System.Windows.Forms.Button
    Friend WithEvents ListBoxViews As System.Windows.Forms.ListBox
    Friend WithEvents ComboBoxListName As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonDown As System.Windows.Forms.Button
    Friend WithEvents ButtonUp As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonHelp As System.Windows.Forms.Button
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents PanelBottomLine As System.Windows.Forms.Panel
    Friend WithEvents LabelTableViews As System.Windows.Forms.Label
    Friend WithEvents LabelCustomizedObject As System.Windows.Forms.Label
End Class
End Namespace
