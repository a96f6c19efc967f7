Namespace SaveToDB.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormParameters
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
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormParameters))
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.ButtonHelp = New System.Windows.Forms.Button()
        Me.PanelLine2 = New System.Windows.Forms.Panel()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.PanelTop = New System.Windows.Forms.Panel()
        Me.PanelLine1 = New System.Windows.Forms.Panel()
        Me.LabelTitle = New System.Windows.Forms.Label()
        Me.PanelMiddle = New System.Windows.Forms.Panel()
        Me.TableParameters = New System.Windows.Forms.DataGridView()
        Me.ColumnSelect = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.ColumnParameter = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnDatatype = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnValue = New SaveToDB.DataGridViewComboBoxColumnEdit()
        Me.ColumnWhere = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.ColumnEdit = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.DataGridViewComboBoxColumnEdit1 = New SaveToDB.DataGridViewComboBoxColumnEdit()
        Me.PanelBottom.SuspendLayout()
        Me.PanelTop.SuspendLayout()
        Me.PanelMiddle.SuspendLayout()
        CType(Me.TableParameters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.ButtonHelp)
        Me.PanelBottom.Controls.Add(Me.PanelLine2)
        Me.PanelBottom.Controls.Add(Me.ButtonOK)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 293)
        Me.PanelBottom.MinimumSize = New System.Drawing.Size(0, 36)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(509, 36)
        Me.PanelBottom.TabIndex = 1
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Location = New System.Drawing.Point(12, 6)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(73, 23)
        Me.ButtonHelp.TabIndex = 7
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
        Me.PanelLine2.TabIndex = 3
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOK.Location = New System.Drawing.Point(344, 6)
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
        Me.ButtonCancel.Location = New System.Drawing.Point(425, 6)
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
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(509, 44)
        Me.PanelTop.TabIndex = 2
        '
        'PanelLine1
        '
        Me.PanelLine1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelLine1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.PanelLine1.Location = New System.Drawing.Point(0, 43)
        Me.PanelLine1.Name = "PanelLine1"
        Me.PanelLine1.Size = New System.Drawing.Size(509, 1)
        Me.PanelLine1.TabIndex = 1
        '
        'LabelTitle
        '
        Me.LabelTitle.Location = New System.Drawing.Point(9, 9)
        Me.LabelTitle.Name = "LabelTitle"
        Me.LabelTitle.Size = New System.Drawing.Size(491, 26)
        Me.LabelTitle.TabIndex = 0
        Me.LabelTitle.Text = "Edit procedure parameters"
        Me.LabelTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelMiddle
        '
        Me.PanelMiddle.AutoScroll = True
        Me.PanelMiddle.Controls.Add(Me.TableParameters)
        Me.PanelMiddle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelMiddle.Location = New System.Drawing.Point(0, 44)
        Me.PanelMiddle.Name = "PanelMiddle"
        Me.PanelMiddle.Padding = New System.Windows.Forms.Padding(5)
        Me.PanelMiddle.Size = New System.Drawing.Size(509, 249)
        Me.PanelMiddle.TabIndex = 3
        '
        'TableParameters
        '
        Me.TableParameters.AllowUserToAddRows = False
        Me.TableParameters.AllowUserToDeleteRows = False
        Me.TableParameters.AllowUserToResizeRows = False
        Me.TableParameters.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.TableParameters.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.TableParameters.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.TableParameters.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.TableParameters.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnSelect, Me.ColumnParameter, Me.ColumnDatatype, Me.ColumnValue, Me.ColumnWhere, Me.ColumnEdit})
        Me.TableParameters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableParameters.GridColor = System.Drawing.SystemColors.Control
        Me.TableParameters.Location = New System.Drawing.Point(5, 5)
        Me.TableParameters.MultiSelect = False
        Me.TableParameters.Name = "TableParameters"
        Me.TableParameters.RowHeadersVisible = False
        Me.TableParameters.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.TableParameters.ShowEditingIcon = False
        Me.TableParameters.Size = New System.Drawing.Size(499, 239)
        Me.TableParameters.TabIndex = 0
        '
        'ColumnSelect
        '
        Me.ColumnSelect.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnSelect.HeaderText = "S"
        Me.ColumnSelect.Name = "ColumnSelect"
        Me.ColumnSelect.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ColumnSelect.Width = 20
        '
        'ColumnParameter
        '
        Me.ColumnParameter.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle1.Padding = New System.Windows.Forms.Padding(5, 0, 15, 0)
        Me.ColumnParameter.DefaultCellStyle = DataGridViewCellStyle1
        Me.ColumnParameter.FillWeight = 90.0!
        Me.ColumnParameter.HeaderText = "Parameter"
        Me.ColumnParameter.Name = "ColumnParameter"
        Me.ColumnParameter.ReadOnly = True
        Me.ColumnParameter.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ColumnParameter.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ColumnParameter.Width = 61
        '
        'ColumnDatatype
        '
        Me.ColumnDatatype.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle2.Padding = New System.Windows.Forms.Padding(5, 0, 15, 0)
        Me.ColumnDatatype.DefaultCellStyle = DataGridViewCellStyle2
        Me.ColumnDatatype.FillWeight = 70.0!
        Me.ColumnDatatype.HeaderText = "DataType"
        Me.ColumnDatatype.Name = "ColumnDatatype"
        Me.ColumnDatatype.ReadOnly = True
        Me.ColumnDatatype.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ColumnDatatype.Width = 60
        '
        'ColumnValue
        '
        Me.ColumnValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnValue.FillWeight = 40.0!
        Me.ColumnValue.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ColumnValue.HeaderText = "Value"
        Me.ColumnValue.Name = "ColumnValue"
        '
        'ColumnWhere
        '
        Me.ColumnWhere.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnWhere.HeaderText = "W"
        Me.ColumnWhere.Name = "ColumnWhere"
        Me.ColumnWhere.ToolTipText = "Check to place the field at the Ribbon and use it in WHERE clause."
        Me.ColumnWhere.Width = 24
        '
        'ColumnEdit
        '
        Me.ColumnEdit.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle3.Padding = New System.Windows.Forms.Padding(3, 1, 2, 1)
        Me.ColumnEdit.DefaultCellStyle = DataGridViewCellStyle3
        Me.ColumnEdit.HeaderText = ""
        Me.ColumnEdit.MinimumWidth = 23
        Me.ColumnEdit.Name = "ColumnEdit"
        Me.ColumnEdit.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ColumnEdit.Text = " ..."
        Me.ColumnEdit.ToolTipText = "Edit parameter values"
        Me.ColumnEdit.UseColumnTextForButtonValue = True
        Me.ColumnEdit.Width = 23
        '
        'DataGridViewComboBoxColumnEdit1
        '
        Me.DataGridViewComboBoxColumnEdit1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewComboBoxColumnEdit1.FillWeight = 41.56543!
        Me.DataGridViewComboBoxColumnEdit1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.DataGridViewComboBoxColumnEdit1.HeaderText = "Value"
        Me.DataGridViewComboBoxColumnEdit1.Name = "DataGridViewComboBoxColumnEdit1"
        '
        'FormParameters
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(509, 329)
        Me.Controls.Add(Me.PanelMiddle)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.PanelBottom)
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(525, 367)
        Me.Name = "FormParameters"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Query Parameters"
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelTop.ResumeLayout(False)
        Me.PanelMiddle.ResumeLayout(False)
        CType(Me.TableParameters, System.ComponentModel.ISupportInitialize).EndInit()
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
    Friend WithEvents ButtonHelp As System.Windows.Forms.Button
    Friend WithEvents TableParameters As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewComboBoxColumnEdit1 As SaveToDB.DataGridViewComboBoxColumnEdit
    Friend WithEvents ColumnSelect As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents ColumnParameter As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnDatatype As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnValue As SaveToDB.DataGridViewComboBoxColumnEdit
    Friend WithEvents ColumnWhere As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents ColumnEdit As System.Windows.Forms.DataGridViewButtonColumn
End Class
End Namespace
