<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PageFramework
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
        Me.LabelFrameworkLanguage = New System.Windows.Forms.Label()
        Me.ComboBoxFrameworkLanguage = New System.Windows.Forms.ComboBox()
        Me.TableFrameworkObjects = New System.Windows.Forms.DataGridView()
        Me.ColumnFrameworkObjectsSchema = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnFrameworkObjectsName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnFrameworkObjectsType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnFrameworkObjectsStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.RadioButtonInstallFramework4 = New System.Windows.Forms.RadioButton()
        Me.RadioButtonRemoveFramework = New System.Windows.Forms.RadioButton()
        Me.LabelFrameworkObjects = New System.Windows.Forms.Label()
        Me.RadioButtonInstallFramework6 = New System.Windows.Forms.RadioButton()
        CType(Me.TableFrameworkObjects, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'LabelFrameworkLanguage
        '
        Me.LabelFrameworkLanguage.AutoSize = True
        Me.LabelFrameworkLanguage.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelFrameworkLanguage.Location = New System.Drawing.Point(303, 0)
        Me.LabelFrameworkLanguage.Name = "LabelFrameworkLanguage"
        Me.LabelFrameworkLanguage.Size = New System.Drawing.Size(113, 24)
        Me.LabelFrameworkLanguage.TabIndex = 7
        Me.LabelFrameworkLanguage.Text = "Framework Language:"
        Me.LabelFrameworkLanguage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ComboBoxFrameworkLanguage
        '
        Me.ComboBoxFrameworkLanguage.Dock = System.Windows.Forms.DockStyle.Left
        Me.ComboBoxFrameworkLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxFrameworkLanguage.FormattingEnabled = True
        Me.ComboBoxFrameworkLanguage.Location = New System.Drawing.Point(303, 27)
        Me.ComboBoxFrameworkLanguage.Name = "ComboBoxFrameworkLanguage"
        Me.TableLayoutPanel1.SetRowSpan(Me.ComboBoxFrameworkLanguage, 2)
        Me.ComboBoxFrameworkLanguage.Size = New System.Drawing.Size(182, 21)
        Me.ComboBoxFrameworkLanguage.TabIndex = 6
        '
        'TableFrameworkObjects
        '
        Me.TableFrameworkObjects.AllowUserToAddRows = False
        Me.TableFrameworkObjects.AllowUserToDeleteRows = False
        Me.TableFrameworkObjects.AllowUserToResizeRows = False
        Me.TableFrameworkObjects.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.TableFrameworkObjects.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.TableFrameworkObjects.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.TableFrameworkObjects.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.TableFrameworkObjects.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnFrameworkObjectsSchema, Me.ColumnFrameworkObjectsName, Me.ColumnFrameworkObjectsType, Me.ColumnFrameworkObjectsStatus})
        Me.TableLayoutPanel1.SetColumnSpan(Me.TableFrameworkObjects, 2)
        Me.TableFrameworkObjects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableFrameworkObjects.GridColor = System.Drawing.SystemColors.Control
        Me.TableFrameworkObjects.Location = New System.Drawing.Point(3, 96)
        Me.TableFrameworkObjects.Name = "TableFrameworkObjects"
        Me.TableFrameworkObjects.ReadOnly = True
        Me.TableFrameworkObjects.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.TableFrameworkObjects.RowHeadersVisible = False
        Me.TableFrameworkObjects.RowTemplate.DefaultCellStyle.Padding = New System.Windows.Forms.Padding(0, 0, 10, 0)
        Me.TableFrameworkObjects.Size = New System.Drawing.Size(503, 181)
        Me.TableFrameworkObjects.TabIndex = 2
        '
        'ColumnFrameworkObjectsSchema
        '
        Me.ColumnFrameworkObjectsSchema.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnFrameworkObjectsSchema.DataPropertyName = "ObjectSchema"
        Me.ColumnFrameworkObjectsSchema.HeaderText = "Schema"
        Me.ColumnFrameworkObjectsSchema.MinimumWidth = 100
        Me.ColumnFrameworkObjectsSchema.Name = "ColumnFrameworkObjectsSchema"
        Me.ColumnFrameworkObjectsSchema.ReadOnly = True
        '
        'ColumnFrameworkObjectsName
        '
        Me.ColumnFrameworkObjectsName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnFrameworkObjectsName.DataPropertyName = "ObjectName"
        Me.ColumnFrameworkObjectsName.HeaderText = "Name"
        Me.ColumnFrameworkObjectsName.Name = "ColumnFrameworkObjectsName"
        Me.ColumnFrameworkObjectsName.ReadOnly = True
        '
        'ColumnFrameworkObjectsType
        '
        Me.ColumnFrameworkObjectsType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnFrameworkObjectsType.DataPropertyName = "QueryType"
        Me.ColumnFrameworkObjectsType.HeaderText = "Type"
        Me.ColumnFrameworkObjectsType.MinimumWidth = 100
        Me.ColumnFrameworkObjectsType.Name = "ColumnFrameworkObjectsType"
        Me.ColumnFrameworkObjectsType.ReadOnly = True
        '
        'ColumnFrameworkObjectsStatus
        '
        Me.ColumnFrameworkObjectsStatus.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnFrameworkObjectsStatus.DataPropertyName = "Status"
        Me.ColumnFrameworkObjectsStatus.HeaderText = "Status"
        Me.ColumnFrameworkObjectsStatus.MinimumWidth = 100
        Me.ColumnFrameworkObjectsStatus.Name = "ColumnFrameworkObjectsStatus"
        Me.ColumnFrameworkObjectsStatus.ReadOnly = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 300.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.RadioButtonInstallFramework4, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.RadioButtonRemoveFramework, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.ComboBoxFrameworkLanguage, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.TableFrameworkObjects, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelFrameworkLanguage, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelFrameworkObjects, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.RadioButtonInstallFramework6, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 5
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(509, 280)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'RadioButtonInstallFramework4
        '
        Me.RadioButtonInstallFramework4.AutoSize = True
        Me.RadioButtonInstallFramework4.Dock = System.Windows.Forms.DockStyle.Left
        Me.RadioButtonInstallFramework4.Location = New System.Drawing.Point(3, 27)
        Me.RadioButtonInstallFramework4.Name = "RadioButtonInstallFramework4"
        Me.RadioButtonInstallFramework4.Padding = New System.Windows.Forms.Padding(5, 0, 0, 0)
        Me.RadioButtonInstallFramework4.Size = New System.Drawing.Size(245, 18)
        Me.RadioButtonInstallFramework4.TabIndex = 9
        Me.RadioButtonInstallFramework4.Text = "Install SaveToDB Framework 4 to a database"
        Me.RadioButtonInstallFramework4.UseVisualStyleBackColor = True
        '
        'RadioButtonRemoveFramework
        '
        Me.RadioButtonRemoveFramework.AutoSize = True
        Me.RadioButtonRemoveFramework.Dock = System.Windows.Forms.DockStyle.Left
        Me.RadioButtonRemoveFramework.Location = New System.Drawing.Point(3, 51)
        Me.RadioButtonRemoveFramework.Name = "RadioButtonRemoveFramework"
        Me.RadioButtonRemoveFramework.Padding = New System.Windows.Forms.Padding(5, 0, 0, 0)
        Me.RadioButtonRemoveFramework.Size = New System.Drawing.Size(260, 18)
        Me.RadioButtonRemoveFramework.TabIndex = 8
        Me.RadioButtonRemoveFramework.Text = "Remove SaveToDB Framework from a database"
        Me.RadioButtonRemoveFramework.UseVisualStyleBackColor = True
        '
        'LabelFrameworkObjects
        '
        Me.LabelFrameworkObjects.AutoSize = True
        Me.LabelFrameworkObjects.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelFrameworkObjects.Location = New System.Drawing.Point(3, 72)
        Me.LabelFrameworkObjects.Name = "LabelFrameworkObjects"
        Me.LabelFrameworkObjects.Padding = New System.Windows.Forms.Padding(4, 5, 3, 3)
        Me.LabelFrameworkObjects.Size = New System.Drawing.Size(164, 21)
        Me.LabelFrameworkObjects.TabIndex = 7
        Me.LabelFrameworkObjects.Text = "SaveToDB Framework Objects:"
        '
        'RadioButtonInstallFramework6
        '
        Me.RadioButtonInstallFramework6.AutoSize = True
        Me.RadioButtonInstallFramework6.Checked = True
        Me.RadioButtonInstallFramework6.Dock = System.Windows.Forms.DockStyle.Left
        Me.RadioButtonInstallFramework6.Location = New System.Drawing.Point(3, 3)
        Me.RadioButtonInstallFramework6.Name = "RadioButtonInstallFramework6"
        Me.RadioButtonInstallFramework6.Padding = New System.Windows.Forms.Padding(5, 0, 0, 0)
        Me.RadioButtonInstallFramework6.Size = New System.Drawing.Size(245, 18)
        Me.RadioButtonInstallFramework6.TabIndex = 4
        Me.RadioButtonInstallFramework6.TabStop = True
        Me.RadioButtonInstallFramework6.Text = "Install SaveToDB Framework 6 to a database"
        Me.RadioButtonInstallFramework6.UseVisualStyleBackColor = True
        '
        'PageFramework
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "PageFramework"
        CType(Me.TableFrameworkObjects, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableFrameworkObjects As System.Windows.Forms.DataGridView
    Friend WithEvents ColumnFrameworkObjectsSchema As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnFrameworkObjectsName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnFrameworkObjectsType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnFrameworkObjectsStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LabelFrameworkLanguage As System.Windows.Forms.Label
    Friend WithEvents ComboBoxFrameworkLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelFrameworkObjects As System.Windows.Forms.Label
    Friend WithEvents RadioButtonInstallFramework6 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonInstallFramework4 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonRemoveFramework As System.Windows.Forms.RadioButton

End Class
