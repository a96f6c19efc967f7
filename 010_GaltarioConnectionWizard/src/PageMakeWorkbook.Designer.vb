<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PageMakeWorkbook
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
        Me.TableMakeWorkbook = New System.Windows.Forms.DataGridView()
        Me.ColumnMakeWorkbookSchema = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnMakeWorkbookName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnMakeWorkbookType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnMakeWorkbookStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelWorkbookObjects = New System.Windows.Forms.Label()
        Me.ComboBoxFrameworkLanguage = New System.Windows.Forms.ComboBox()
        Me.LabelWorkbookLanguage = New System.Windows.Forms.Label()
        CType(Me.TableMakeWorkbook, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableMakeWorkbook
        '
        Me.TableMakeWorkbook.AllowUserToAddRows = False
        Me.TableMakeWorkbook.AllowUserToDeleteRows = False
        Me.TableMakeWorkbook.AllowUserToResizeRows = False
        Me.TableMakeWorkbook.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.TableMakeWorkbook.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.TableMakeWorkbook.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[None]
        Me.TableMakeWorkbook.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.TableMakeWorkbook.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnMakeWorkbookSchema, Me.ColumnMakeWorkbookName, Me.ColumnMakeWorkbookType, Me.ColumnMakeWorkbookStatus})
        Me.TableLayoutPanel1.SetColumnSpan(Me.TableMakeWorkbook, 2)
        Me.TableMakeWorkbook.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableMakeWorkbook.GridColor = System.Drawing.SystemColors.Control
        Me.TableMakeWorkbook.Location = New System.Drawing.Point(3, 51)
        Me.TableMakeWorkbook.Name = "TableMakeWorkbook"
        Me.TableMakeWorkbook.ReadOnly = True
        Me.TableMakeWorkbook.RowHeadersVisible = False
        Me.TableMakeWorkbook.RowTemplate.DefaultCellStyle.Padding = New System.Windows.Forms.Padding(0, 0, 10, 0)
        Me.TableMakeWorkbook.Size = New System.Drawing.Size(503, 226)
        Me.TableMakeWorkbook.TabIndex = 1
        '
        'ColumnMakeWorkbookSchema
        '
        Me.ColumnMakeWorkbookSchema.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnMakeWorkbookSchema.DataPropertyName = "ObjectSchema"
        Me.ColumnMakeWorkbookSchema.HeaderText = "Schema"
        Me.ColumnMakeWorkbookSchema.MinimumWidth = 100
        Me.ColumnMakeWorkbookSchema.Name = "ColumnMakeWorkbookSchema"
        Me.ColumnMakeWorkbookSchema.ReadOnly = True
        '
        'ColumnMakeWorkbookName
        '
        Me.ColumnMakeWorkbookName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnMakeWorkbookName.DataPropertyName = "ObjectName"
        Me.ColumnMakeWorkbookName.HeaderText = "Name"
        Me.ColumnMakeWorkbookName.Name = "ColumnMakeWorkbookName"
        Me.ColumnMakeWorkbookName.ReadOnly = True
        '
        'ColumnMakeWorkbookType
        '
        Me.ColumnMakeWorkbookType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnMakeWorkbookType.DataPropertyName = "QueryType"
        Me.ColumnMakeWorkbookType.HeaderText = "Type"
        Me.ColumnMakeWorkbookType.MinimumWidth = 100
        Me.ColumnMakeWorkbookType.Name = "ColumnMakeWorkbookType"
        Me.ColumnMakeWorkbookType.ReadOnly = True
        '
        'ColumnMakeWorkbookStatus
        '
        Me.ColumnMakeWorkbookStatus.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnMakeWorkbookStatus.DataPropertyName = "Status"
        Me.ColumnMakeWorkbookStatus.HeaderText = "Status"
        Me.ColumnMakeWorkbookStatus.MinimumWidth = 100
        Me.ColumnMakeWorkbookStatus.Name = "ColumnMakeWorkbookStatus"
        Me.ColumnMakeWorkbookStatus.ReadOnly = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.LabelWorkbookObjects, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.ComboBoxFrameworkLanguage, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TableMakeWorkbook, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelWorkbookLanguage, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(509, 280)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'LabelWorkbookObjects
        '
        Me.LabelWorkbookObjects.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.LabelWorkbookObjects, 2)
        Me.LabelWorkbookObjects.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelWorkbookObjects.Location = New System.Drawing.Point(3, 27)
        Me.LabelWorkbookObjects.Name = "LabelWorkbookObjects"
        Me.LabelWorkbookObjects.Padding = New System.Windows.Forms.Padding(4, 5, 3, 3)
        Me.LabelWorkbookObjects.Size = New System.Drawing.Size(106, 21)
        Me.LabelWorkbookObjects.TabIndex = 10
        Me.LabelWorkbookObjects.Text = "Workbook Objects:"
        '
        'ComboBoxFrameworkLanguage
        '
        Me.ComboBoxFrameworkLanguage.Dock = System.Windows.Forms.DockStyle.Left
        Me.ComboBoxFrameworkLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxFrameworkLanguage.FormattingEnabled = True
        Me.ComboBoxFrameworkLanguage.Location = New System.Drawing.Point(153, 3)
        Me.ComboBoxFrameworkLanguage.Name = "ComboBoxFrameworkLanguage"
        Me.ComboBoxFrameworkLanguage.Size = New System.Drawing.Size(182, 21)
        Me.ComboBoxFrameworkLanguage.TabIndex = 9
        '
        'LabelWorkbookLanguage
        '
        Me.LabelWorkbookLanguage.AutoSize = True
        Me.LabelWorkbookLanguage.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelWorkbookLanguage.Location = New System.Drawing.Point(3, 0)
        Me.LabelWorkbookLanguage.Name = "LabelWorkbookLanguage"
        Me.LabelWorkbookLanguage.Padding = New System.Windows.Forms.Padding(4, 0, 0, 0)
        Me.LabelWorkbookLanguage.Size = New System.Drawing.Size(115, 27)
        Me.LabelWorkbookLanguage.TabIndex = 8
        Me.LabelWorkbookLanguage.Text = "Workbook Language:"
        Me.LabelWorkbookLanguage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PageMakeWorkbook
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "PageMakeWorkbook"
        CType(Me.TableMakeWorkbook, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableMakeWorkbook As System.Windows.Forms.DataGridView
    Friend WithEvents ColumnMakeWorkbookSchema As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnMakeWorkbookName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnMakeWorkbookType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnMakeWorkbookStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents LabelWorkbookLanguage As Label
    Friend WithEvents ComboBoxFrameworkLanguage As ComboBox
    Friend WithEvents LabelWorkbookObjects As Label
End Class
