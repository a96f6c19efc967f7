<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PageDesign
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ButtonDesignDelete = New System.Windows.Forms.Button()
        Me.ButtonDesignDown = New System.Windows.Forms.Button()
        Me.ButtonDesignUp = New System.Windows.Forms.Button()
        Me.ButtonDesignAdd = New System.Windows.Forms.Button()
        Me.TableDesign = New System.Windows.Forms.DataGridView()
        Me.ColumnDesignExcelColumnName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnDesignExcelDataType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnDesignDbColumnName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnDesignDbDataType = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ColumnDesignIsPrimaryKey = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Panel1.SuspendLayout()
        CType(Me.TableDesign, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ButtonDesignDelete)
        Me.Panel1.Controls.Add(Me.ButtonDesignDown)
        Me.Panel1.Controls.Add(Me.ButtonDesignUp)
        Me.Panel1.Controls.Add(Me.ButtonDesignAdd)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 248)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(509, 32)
        Me.Panel1.TabIndex = 0
        '
        'ButtonDesignDelete
        '
        Me.ButtonDesignDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDesignDelete.Location = New System.Drawing.Point(427, 6)
        Me.ButtonDesignDelete.Name = "ButtonDesignDelete"
        Me.ButtonDesignDelete.Size = New System.Drawing.Size(73, 23)
        Me.ButtonDesignDelete.TabIndex = 9
        Me.ButtonDesignDelete.Text = "Delete"
        Me.ButtonDesignDelete.UseVisualStyleBackColor = True
        '
        'ButtonDesignDown
        '
        Me.ButtonDesignDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDesignDown.Location = New System.Drawing.Point(346, 6)
        Me.ButtonDesignDown.Name = "ButtonDesignDown"
        Me.ButtonDesignDown.Size = New System.Drawing.Size(73, 23)
        Me.ButtonDesignDown.TabIndex = 8
        Me.ButtonDesignDown.Text = "Down"
        Me.ButtonDesignDown.UseVisualStyleBackColor = True
        '
        'ButtonDesignUp
        '
        Me.ButtonDesignUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDesignUp.Location = New System.Drawing.Point(271, 6)
        Me.ButtonDesignUp.Name = "ButtonDesignUp"
        Me.ButtonDesignUp.Size = New System.Drawing.Size(73, 23)
        Me.ButtonDesignUp.TabIndex = 7
        Me.ButtonDesignUp.Text = "Up"
        Me.ButtonDesignUp.UseVisualStyleBackColor = True
        '
        'ButtonDesignAdd
        '
        Me.ButtonDesignAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDesignAdd.Location = New System.Drawing.Point(190, 6)
        Me.ButtonDesignAdd.Name = "ButtonDesignAdd"
        Me.ButtonDesignAdd.Size = New System.Drawing.Size(73, 23)
        Me.ButtonDesignAdd.TabIndex = 6
        Me.ButtonDesignAdd.Text = "Add"
        Me.ButtonDesignAdd.UseVisualStyleBackColor = True
        '
        'TableDesign
        '
        Me.TableDesign.AllowUserToAddRows = False
        Me.TableDesign.AllowUserToDeleteRows = False
        Me.TableDesign.AllowUserToResizeRows = False
        Me.TableDesign.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.TableDesign.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TableDesign.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.TableDesign.ColumnHeadersHeight = 21
        Me.TableDesign.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.TableDesign.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnDesignExcelColumnName, Me.ColumnDesignExcelDataType, Me.ColumnDesignDbColumnName, Me.ColumnDesignDbDataType, Me.ColumnDesignIsPrimaryKey})
        Me.TableDesign.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableDesign.GridColor = System.Drawing.SystemColors.Control
        Me.TableDesign.Location = New System.Drawing.Point(0, 0)
        Me.TableDesign.Margin = New System.Windows.Forms.Padding(0)
        Me.TableDesign.Name = "TableDesign"
        Me.TableDesign.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TableDesign.RowHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.TableDesign.RowHeadersVisible = False
        Me.TableDesign.Size = New System.Drawing.Size(509, 248)
        Me.TableDesign.TabIndex = 2
        '
        'ColumnDesignExcelColumnName
        '
        Me.ColumnDesignExcelColumnName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnDesignExcelColumnName.DataPropertyName = "ExcelColumnName"
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        Me.ColumnDesignExcelColumnName.DefaultCellStyle = DataGridViewCellStyle6
        Me.ColumnDesignExcelColumnName.HeaderText = "Excel Column Name"
        Me.ColumnDesignExcelColumnName.Name = "ColumnDesignExcelColumnName"
        Me.ColumnDesignExcelColumnName.ReadOnly = True
        '
        'ColumnDesignExcelDataType
        '
        Me.ColumnDesignExcelDataType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnDesignExcelDataType.DataPropertyName = "ExcelType"
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        Me.ColumnDesignExcelDataType.DefaultCellStyle = DataGridViewCellStyle7
        Me.ColumnDesignExcelDataType.HeaderText = "Excel Type"
        Me.ColumnDesignExcelDataType.Name = "ColumnDesignExcelDataType"
        Me.ColumnDesignExcelDataType.ReadOnly = True
        Me.ColumnDesignExcelDataType.Width = 85
        '
        'ColumnDesignDbColumnName
        '
        Me.ColumnDesignDbColumnName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnDesignDbColumnName.DataPropertyName = "FieldName"
        Me.ColumnDesignDbColumnName.HeaderText = "DB Column Name"
        Me.ColumnDesignDbColumnName.MaxInputLength = 128
        Me.ColumnDesignDbColumnName.Name = "ColumnDesignDbColumnName"
        '
        'ColumnDesignDbDataType
        '
        Me.ColumnDesignDbDataType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnDesignDbDataType.DataPropertyName = "DbDataType"
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ColumnDesignDbDataType.DefaultCellStyle = DataGridViewCellStyle9
        Me.ColumnDesignDbDataType.DisplayStyleForCurrentCellOnly = True
        Me.ColumnDesignDbDataType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ColumnDesignDbDataType.HeaderText = "DB Data Type"
        Me.ColumnDesignDbDataType.Name = "ColumnDesignDbDataType"
        Me.ColumnDesignDbDataType.Width = 81
        '
        'ColumnDesignIsPrimaryKey
        '
        Me.ColumnDesignIsPrimaryKey.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnDesignIsPrimaryKey.DataPropertyName = "IsPrimaryKey"
        Me.ColumnDesignIsPrimaryKey.HeaderText = "PK"
        Me.ColumnDesignIsPrimaryKey.MinimumWidth = 30
        Me.ColumnDesignIsPrimaryKey.Name = "ColumnDesignIsPrimaryKey"
        Me.ColumnDesignIsPrimaryKey.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ColumnDesignIsPrimaryKey.Width = 30
        '
        'PageDesign
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.TableDesign)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "PageDesign"
        Me.Panel1.ResumeLayout(False)
        CType(Me.TableDesign, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ButtonDesignDelete As System.Windows.Forms.Button
    Friend WithEvents ButtonDesignDown As System.Windows.Forms.Button
    Friend WithEvents ButtonDesignUp As System.Windows.Forms.Button
    Friend WithEvents ButtonDesignAdd As System.Windows.Forms.Button
    Friend WithEvents TableDesign As System.Windows.Forms.DataGridView
    Friend WithEvents ColumnDesignExcelColumnName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnDesignExcelDataType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnDesignDbColumnName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnDesignDbDataType As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents ColumnDesignIsPrimaryKey As System.Windows.Forms.DataGridViewCheckBoxColumn

End Class
