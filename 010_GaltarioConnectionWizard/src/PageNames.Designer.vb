<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PageNames
    Inherits Galtario.ConnectionWizard.PageBase

    'Control esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione controlli Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione controlli
    'Può essere modificata usando Progettazione controlli.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LabelTableNameMessage = New System.Windows.Forms.Label()
        Me.LabelTableSchema = New System.Windows.Forms.Label()
        Me.ComboBoxTableSchema = New System.Windows.Forms.ComboBox()
        Me.ComboBoxTableName = New System.Windows.Forms.ComboBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelTableName = New System.Windows.Forms.Label()
        Me.LabelTableSchemaMessage = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'LabelTableNameMessage
        '
        Me.LabelTableNameMessage.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.LabelTableNameMessage, 3)
        Me.LabelTableNameMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelTableNameMessage.ForeColor = System.Drawing.Color.Red
        Me.LabelTableNameMessage.Location = New System.Drawing.Point(3, 59)
        Me.LabelTableNameMessage.Name = "LabelTableNameMessage"
        Me.LabelTableNameMessage.Size = New System.Drawing.Size(503, 201)
        Me.LabelTableNameMessage.TabIndex = 6
        '
        'LabelTableSchema
        '
        Me.LabelTableSchema.AutoSize = True
        Me.LabelTableSchema.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelTableSchema.Location = New System.Drawing.Point(3, 5)
        Me.LabelTableSchema.Name = "LabelTableSchema"
        Me.LabelTableSchema.Size = New System.Drawing.Size(79, 27)
        Me.LabelTableSchema.TabIndex = 0
        Me.LabelTableSchema.Text = "Table Schema:"
        Me.LabelTableSchema.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ComboBoxTableSchema
        '
        Me.ComboBoxTableSchema.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxTableSchema.FormattingEnabled = True
        Me.ComboBoxTableSchema.Location = New System.Drawing.Point(88, 8)
        Me.ComboBoxTableSchema.Name = "ComboBoxTableSchema"
        Me.ComboBoxTableSchema.Size = New System.Drawing.Size(255, 21)
        Me.ComboBoxTableSchema.TabIndex = 2
        '
        'ComboBoxTableName
        '
        Me.ComboBoxTableName.FormattingEnabled = True
        Me.ComboBoxTableName.Location = New System.Drawing.Point(88, 35)
        Me.ComboBoxTableName.Name = "ComboBoxTableName"
        Me.ComboBoxTableName.Size = New System.Drawing.Size(255, 21)
        Me.ComboBoxTableName.TabIndex = 3
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 155.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.LabelTableNameMessage, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelTableSchema, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ComboBoxTableSchema, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ComboBoxTableName, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelTableName, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelTableSchemaMessage, 2, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(509, 280)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'LabelTableName
        '
        Me.LabelTableName.AutoSize = True
        Me.LabelTableName.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelTableName.Location = New System.Drawing.Point(3, 32)
        Me.LabelTableName.Name = "LabelTableName"
        Me.LabelTableName.Size = New System.Drawing.Size(68, 27)
        Me.LabelTableName.TabIndex = 1
        Me.LabelTableName.Text = "Table Name:"
        Me.LabelTableName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelTableSchemaMessage
        '
        Me.LabelTableSchemaMessage.AutoSize = True
        Me.LabelTableSchemaMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelTableSchemaMessage.Location = New System.Drawing.Point(349, 5)
        Me.LabelTableSchemaMessage.Name = "LabelTableSchemaMessage"
        Me.LabelTableSchemaMessage.Size = New System.Drawing.Size(157, 27)
        Me.LabelTableSchemaMessage.TabIndex = 4
        Me.LabelTableSchemaMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PageNames
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "PageNames"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LabelTableNameMessage As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelTableSchema As System.Windows.Forms.Label
    Friend WithEvents ComboBoxTableSchema As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxTableName As System.Windows.Forms.ComboBox
    Friend WithEvents LabelTableName As System.Windows.Forms.Label
    Friend WithEvents LabelTableSchemaMessage As System.Windows.Forms.Label

End Class
