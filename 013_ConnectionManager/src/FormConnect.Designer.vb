<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormConnect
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormConnect))
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.ButtonHelp = New System.Windows.Forms.Button()
        Me.PanelLine2 = New System.Windows.Forms.Panel()
        Me.ButtonFinish = New System.Windows.Forms.Button()
        Me.ButtonNext = New System.Windows.Forms.Button()
        Me.ButtonBack = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.PanelTop = New System.Windows.Forms.Panel()
        Me.PanelLine1 = New System.Windows.Forms.Panel()
        Me.LabelPageInfo = New System.Windows.Forms.Label()
        Me.LabelPageName = New System.Windows.Forms.Label()
        Me.PanelMiddle = New System.Windows.Forms.Panel()
        Me.DataGridViewComboBoxColumn1 = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.PanelBottom.SuspendLayout()
        Me.PanelTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelBottom.Controls.Add(Me.ButtonHelp)
        Me.PanelBottom.Controls.Add(Me.PanelLine2)
        Me.PanelBottom.Controls.Add(Me.ButtonFinish)
        Me.PanelBottom.Controls.Add(Me.ButtonNext)
        Me.PanelBottom.Controls.Add(Me.ButtonBack)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Location = New System.Drawing.Point(0, 356)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(509, 36)
        Me.PanelBottom.TabIndex = 0
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Location = New System.Drawing.Point(12, 5)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(73, 23)
        Me.ButtonHelp.TabIndex = 6
        Me.ButtonHelp.Text = "&Help"
        Me.ButtonHelp.UseVisualStyleBackColor = True
        '
        'PanelLine2
        '
        Me.PanelLine2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelLine2.BackColor = System.Drawing.SystemColors.ControlDark
        Me.PanelLine2.Location = New System.Drawing.Point(5, 0)
        Me.PanelLine2.Name = "PanelLine2"
        Me.PanelLine2.Size = New System.Drawing.Size(499, 1)
        Me.PanelLine2.TabIndex = 5
        '
        'ButtonFinish
        '
        Me.ButtonFinish.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonFinish.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonFinish.Location = New System.Drawing.Point(424, 5)
        Me.ButtonFinish.Name = "ButtonFinish"
        Me.ButtonFinish.Size = New System.Drawing.Size(73, 23)
        Me.ButtonFinish.TabIndex = 1
        Me.ButtonFinish.Text = "&Finish"
        Me.ButtonFinish.UseVisualStyleBackColor = True
        '
        'ButtonNext
        '
        Me.ButtonNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonNext.Location = New System.Drawing.Point(343, 5)
        Me.ButtonNext.Name = "ButtonNext"
        Me.ButtonNext.Size = New System.Drawing.Size(73, 23)
        Me.ButtonNext.TabIndex = 0
        Me.ButtonNext.Text = "&Next"
        Me.ButtonNext.UseVisualStyleBackColor = True
        '
        'ButtonBack
        '
        Me.ButtonBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBack.Location = New System.Drawing.Point(268, 5)
        Me.ButtonBack.Name = "ButtonBack"
        Me.ButtonBack.Size = New System.Drawing.Size(73, 23)
        Me.ButtonBack.TabIndex = 3
        Me.ButtonBack.Text = "&Back"
        Me.ButtonBack.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(187, 5)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(73, 23)
        Me.ButtonCancel.TabIndex = 2
        Me.ButtonCancel.Text = "&Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'PanelTop
        '
        Me.PanelTop.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.PanelTop.Controls.Add(Me.PanelLine1)
        Me.PanelTop.Controls.Add(Me.LabelPageInfo)
        Me.PanelTop.Controls.Add(Me.LabelPageName)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(509, 61)
        Me.PanelTop.TabIndex = 1
        '
        'PanelLine1
        '
        Me.PanelLine1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelLine1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.PanelLine1.Location = New System.Drawing.Point(0, 60)
        Me.PanelLine1.Name = "PanelLine1"
        Me.PanelLine1.Size = New System.Drawing.Size(509, 1)
        Me.PanelLine1.TabIndex = 3
        '
        'LabelPageInfo
        '
        Me.LabelPageInfo.AutoSize = True
        Me.LabelPageInfo.Location = New System.Drawing.Point(21, 34)
        Me.LabelPageInfo.Name = "LabelPageInfo"
        Me.LabelPageInfo.Size = New System.Drawing.Size(267, 13)
        Me.LabelPageInfo.TabIndex = 2
        Me.LabelPageInfo.Text = "Enter the information required to connect to a database"
        '
        'LabelPageName
        '
        Me.LabelPageName.AutoSize = True
        Me.LabelPageName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.LabelPageName.Location = New System.Drawing.Point(12, 9)
        Me.LabelPageName.Name = "LabelPageName"
        Me.LabelPageName.Size = New System.Drawing.Size(213, 15)
        Me.LabelPageName.TabIndex = 1
        Me.LabelPageName.Text = "Connect to Server and Database"
        '
        'PanelMiddle
        '
        Me.PanelMiddle.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelMiddle.Location = New System.Drawing.Point(0, 61)
        Me.PanelMiddle.Name = "PanelMiddle"
        Me.PanelMiddle.Padding = New System.Windows.Forms.Padding(3)
        Me.PanelMiddle.Size = New System.Drawing.Size(509, 295)
        Me.PanelMiddle.TabIndex = 2
        '
        'DataGridViewComboBoxColumn1
        '
        Me.DataGridViewComboBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewComboBoxColumn1.DataPropertyName = "DbDataType"
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewComboBoxColumn1.DefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridViewComboBoxColumn1.DisplayStyleForCurrentCellOnly = True
        Me.DataGridViewComboBoxColumn1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.DataGridViewComboBoxColumn1.HeaderText = "DB Data Type"
        Me.DataGridViewComboBoxColumn1.Items.AddRange(New Object() {"int (4)", "tinyint (1)", "smallint (2)", "bigint (8)", "float(24) (4)", "float(53) (8)", "real (4)", "money (8)", "smallmoney (4)", "datetime (8)", "smalldatetime (4)", "datetime2(0) (6)", "datetimeoffset(0) (8)", "nvarchar(255)", "nvarchar(4000)", "varchar(255)", "varchar(4000)", "varchar(8000)", "char(10)"})
        Me.DataGridViewComboBoxColumn1.Name = "DataGridViewComboBoxColumn1"
        '
        'FormConnect
        '
        Me.AcceptButton = Me.ButtonFinish
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(509, 392)
        Me.Controls.Add(Me.PanelMiddle)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.PanelBottom)
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(525, 430)
        Me.Name = "FormConnect"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "gConnectionManager"
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelTop.ResumeLayout(False)
        Me.PanelTop.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents PanelMiddle As System.Windows.Forms.Panel
    Friend WithEvents ButtonFinish As System.Windows.Forms.Button
    Friend WithEvents ButtonNext As System.Windows.Forms.Button
    Friend WithEvents ButtonBack As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents LabelPageInfo As System.Windows.Forms.Label
    Friend WithEvents LabelPageName As System.Windows.Forms.Label
    Friend WithEvents PanelLine1 As System.Windows.Forms.Panel
    Friend WithEvents PanelLine2 As System.Windows.Forms.Panel
    Friend WithEvents ButtonHelp As System.Windows.Forms.Button
    Friend WithEvents DataGridViewComboBoxColumn1 As System.Windows.Forms.DataGridViewComboBoxColumn
End Class
