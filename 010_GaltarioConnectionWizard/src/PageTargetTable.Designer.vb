<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PageTargetTable
    Inherits PageBase

    'Обязательно для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.TableObjects = New System.Windows.Forms.DataGridView
        Me.ColumnObjectSchema = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ColumnObjectName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ColumnObjectTranslatedType = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ColumnObjectTranslatedName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ColumnObjectTranslatedDescription = New System.Windows.Forms.DataGridViewTextBoxColumn
        CType(Me.TableObjects, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableObjects
        '
        Me.TableObjects.AllowUserToAddRows = False
        Me.TableObjects.AllowUserToDeleteRows = False
        Me.TableObjects.AllowUserToResizeRows = False
        Me.TableObjects.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.TableObjects.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.TableObjects.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TableObjects.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.TableObjects.ColumnHeadersHeight = 21
        Me.TableObjects.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.TableObjects.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnObjectSchema, Me.ColumnObjectName, Me.ColumnObjectTranslatedType, Me.ColumnObjectTranslatedName, Me.ColumnObjectTranslatedDescription})
        Me.TableObjects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableObjects.GridColor = System.Drawing.SystemColors.Control
        Me.TableObjects.Location = New System.Drawing.Point(0, 0)
        Me.TableObjects.MultiSelect = False
        Me.TableObjects.Name = "TableObjects"
        Me.TableObjects.ReadOnly = True
        Me.TableObjects.RowHeadersVisible = False
        Me.TableObjects.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.TableObjects.Size = New System.Drawing.Size(509, 280)
        Me.TableObjects.StandardTab = True
        Me.TableObjects.TabIndex = 7
        '
        'ColumnObjectSchema
        '
        Me.ColumnObjectSchema.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnObjectSchema.DataPropertyName = "ObjectSchema"
        Me.ColumnObjectSchema.HeaderText = "Schema"
        Me.ColumnObjectSchema.Name = "ColumnObjectSchema"
        Me.ColumnObjectSchema.ReadOnly = True
        '
        'ColumnObjectName
        '
        Me.ColumnObjectName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnObjectName.DataPropertyName = "ObjectName"
        Me.ColumnObjectName.HeaderText = "Name"
        Me.ColumnObjectName.Name = "ColumnObjectName"
        Me.ColumnObjectName.ReadOnly = True
        '
        'ColumnObjectTranslatedType
        '
        Me.ColumnObjectTranslatedType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnObjectTranslatedType.DataPropertyName = "TranslatedType"
        Me.ColumnObjectTranslatedType.HeaderText = "Type"
        Me.ColumnObjectTranslatedType.Name = "ColumnObjectTranslatedType"
        Me.ColumnObjectTranslatedType.ReadOnly = True
        '
        'ColumnObjectTranslatedName
        '
        Me.ColumnObjectTranslatedName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnObjectTranslatedName.DataPropertyName = "TranslatedName"
        Me.ColumnObjectTranslatedName.HeaderText = "Translated Name"
        Me.ColumnObjectTranslatedName.Name = "ColumnObjectTranslatedName"
        Me.ColumnObjectTranslatedName.ReadOnly = True
        '
        'ColumnObjectTranslatedDescription
        '
        Me.ColumnObjectTranslatedDescription.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnObjectTranslatedDescription.DataPropertyName = "TranslatedDescription"
        Me.ColumnObjectTranslatedDescription.HeaderText = "Description"
        Me.ColumnObjectTranslatedDescription.Name = "ColumnObjectTranslatedDescription"
        Me.ColumnObjectTranslatedDescription.ReadOnly = True
        '
        'PageTargetTable
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.TableObjects)
        Me.Name = "PageTargetTable"
        CType(Me.TableObjects, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableObjects As System.Windows.Forms.DataGridView
    Friend WithEvents ColumnObjectSchema As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnObjectName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnObjectTranslatedType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnObjectTranslatedName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnObjectTranslatedDescription As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
