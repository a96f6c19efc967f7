<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class PageObject
    Inherits Galtario.Data.ConnectionWizard.PageBase

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim dataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CheckBoxEnableQueryList = New System.Windows.Forms.CheckBox()
        Me.CheckBoxEnableAddIn = New System.Windows.Forms.CheckBox()
        Me.LabelQueryList = New System.Windows.Forms.Label()
        Me.ComboBoxQueryList = New System.Windows.Forms.ComboBox()
        Me.LabelQueryListQuery = New System.Windows.Forms.Label()
        Me.TableObjects = New System.Windows.Forms.DataGridView()
        Me.ColumnObjectSchema = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnObjectName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnObjectTranslatedType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnObjectTranslatedName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnObjectTranslatedDescription = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel1.SuspendLayout()
        CType(Me.TableObjects, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CheckBoxEnableQueryList)
        Me.Panel1.Controls.Add(Me.CheckBoxEnableAddIn)
        Me.Panel1.Controls.Add(Me.LabelQueryList)
        Me.Panel1.Controls.Add(Me.ComboBoxQueryList)
        Me.Panel1.Controls.Add(Me.LabelQueryListQuery)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(509, 69)
        Me.Panel1.TabIndex = 0
        '
        'CheckBoxEnableQueryList
        '
        Me.CheckBoxEnableQueryList.Location = New System.Drawing.Point(277, 23)
        Me.CheckBoxEnableQueryList.Name = "CheckBoxEnableQueryList"
        Me.CheckBoxEnableQueryList.Size = New System.Drawing.Size(226, 24)
        Me.CheckBoxEnableQueryList.TabIndex = 10
        Me.CheckBoxEnableQueryList.Text = "Enable Query List on the ribbon"
        Me.CheckBoxEnableQueryList.UseVisualStyleBackColor = True
        '
        'CheckBoxEnableAddIn
        '
        Me.CheckBoxEnableAddIn.Location = New System.Drawing.Point(277, 5)
        Me.CheckBoxEnableAddIn.Name = "CheckBoxEnableAddIn"
        Me.CheckBoxEnableAddIn.Size = New System.Drawing.Size(229, 19)
        Me.CheckBoxEnableAddIn.TabIndex = 9
        Me.CheckBoxEnableAddIn.Text = "Enable SaveToDB in this workbook"
        Me.CheckBoxEnableAddIn.UseVisualStyleBackColor = True
        '
        'LabelQueryList
        '
        Me.LabelQueryList.AutoSize = True
        Me.LabelQueryList.Location = New System.Drawing.Point(7, 50)
        Me.LabelQueryList.Name = "LabelQueryList"
        Me.LabelQueryList.Size = New System.Drawing.Size(119, 13)
        Me.LabelQueryList.TabIndex = 8
        Me.LabelQueryList.Text = "Select the query object:"
        '
        'ComboBoxQueryList
        '
        Me.ComboBoxQueryList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxQueryList.FormattingEnabled = True
        Me.ComboBoxQueryList.Location = New System.Drawing.Point(5, 23)
        Me.ComboBoxQueryList.Name = "ComboBoxQueryList"
        Me.ComboBoxQueryList.Size = New System.Drawing.Size(245, 21)
        Me.ComboBoxQueryList.TabIndex = 7
        '
        'LabelQueryListQuery
        '
        Me.LabelQueryListQuery.AutoSize = True
        Me.LabelQueryListQuery.Location = New System.Drawing.Point(7, 7)
        Me.LabelQueryListQuery.Name = "LabelQueryListQuery"
        Me.LabelQueryListQuery.Size = New System.Drawing.Size(90, 13)
        Me.LabelQueryListQuery.TabIndex = 6
        Me.LabelQueryListQuery.Text = "Select Query List:"
        '
        'TableObjects
        '
        Me.TableObjects.AllowUserToAddRows = False
        Me.TableObjects.AllowUserToDeleteRows = False
        Me.TableObjects.AllowUserToResizeRows = False
        Me.TableObjects.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.TableObjects.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.TableObjects.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        dataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TableObjects.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1
        Me.TableObjects.ColumnHeadersHeight = 21
        Me.TableObjects.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.TableObjects.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnObjectSchema, Me.ColumnObjectName, Me.ColumnObjectTranslatedType, Me.ColumnObjectTranslatedName, Me.ColumnObjectTranslatedDescription})
        Me.TableObjects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableObjects.GridColor = System.Drawing.SystemColors.Control
        Me.TableObjects.Location = New System.Drawing.Point(0, 69)
        Me.TableObjects.MultiSelect = False
        Me.TableObjects.Name = "TableObjects"
        Me.TableObjects.ReadOnly = True
        Me.TableObjects.RowHeadersVisible = False
        Me.TableObjects.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.TableObjects.Size = New System.Drawing.Size(509, 211)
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
        'PageObject
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.TableObjects)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "PageObject"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.TableObjects, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CheckBoxEnableQueryList As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxEnableAddIn As System.Windows.Forms.CheckBox
    Friend WithEvents LabelQueryList As System.Windows.Forms.Label
    Friend WithEvents ComboBoxQueryList As System.Windows.Forms.ComboBox
    Friend WithEvents LabelQueryListQuery As System.Windows.Forms.Label
    Friend WithEvents TableObjects As System.Windows.Forms.DataGridView
    Friend WithEvents ColumnObjectSchema As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnObjectName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnObjectTranslatedType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnObjectTranslatedName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnObjectTranslatedDescription As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
