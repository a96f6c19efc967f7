<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class PageChange
    Inherits PageBase

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim dataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.TableChangeConnection = New System.Windows.Forms.DataGridView()
        Me.ColumnChangeUpdate = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.ColumnChangeSheet = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnChangeTable = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnChangeServer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnChangeDatabase = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnChangeUserName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnChangeObject = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.TableChangeConnection, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableChangeConnection
        '
        Me.TableChangeConnection.AllowUserToAddRows = False
        Me.TableChangeConnection.AllowUserToDeleteRows = False
        Me.TableChangeConnection.AllowUserToResizeRows = False
        Me.TableChangeConnection.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.TableChangeConnection.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.TableChangeConnection.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        dataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TableChangeConnection.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1
        Me.TableChangeConnection.ColumnHeadersHeight = 21
        Me.TableChangeConnection.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.TableChangeConnection.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnChangeUpdate, Me.ColumnChangeSheet, Me.ColumnChangeTable, Me.ColumnChangeServer, Me.ColumnChangeDatabase, Me.ColumnChangeUserName, Me.ColumnChangeObject})
        Me.TableChangeConnection.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableChangeConnection.GridColor = System.Drawing.SystemColors.Control
        Me.TableChangeConnection.Location = New System.Drawing.Point(0, 0)
        Me.TableChangeConnection.Name = "TableChangeConnection"
        Me.TableChangeConnection.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.TableChangeConnection.RowHeadersVisible = False
        Me.TableChangeConnection.Size = New System.Drawing.Size(509, 280)
        Me.TableChangeConnection.TabIndex = 1
        '
        'ColumnChangeUpdate
        '
        Me.ColumnChangeUpdate.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ColumnChangeUpdate.DataPropertyName = "Apply"
        Me.ColumnChangeUpdate.FillWeight = 67.51269!
        Me.ColumnChangeUpdate.Frozen = True
        Me.ColumnChangeUpdate.HeaderText = ""
        Me.ColumnChangeUpdate.MinimumWidth = 19
        Me.ColumnChangeUpdate.Name = "ColumnChangeUpdate"
        Me.ColumnChangeUpdate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ColumnChangeUpdate.Width = 19
        '
        'ColumnChangeSheet
        '
        Me.ColumnChangeSheet.DataPropertyName = "SheetName"
        Me.ColumnChangeSheet.FillWeight = 105.4146!
        Me.ColumnChangeSheet.HeaderText = "Sheet"
        Me.ColumnChangeSheet.MinimumWidth = 3
        Me.ColumnChangeSheet.Name = "ColumnChangeSheet"
        Me.ColumnChangeSheet.ReadOnly = True
        '
        'ColumnChangeTable
        '
        Me.ColumnChangeTable.DataPropertyName = "ListObjectName"
        Me.ColumnChangeTable.FillWeight = 105.4146!
        Me.ColumnChangeTable.HeaderText = "Table"
        Me.ColumnChangeTable.MinimumWidth = 3
        Me.ColumnChangeTable.Name = "ColumnChangeTable"
        Me.ColumnChangeTable.ReadOnly = True
        '
        'ColumnChangeServer
        '
        Me.ColumnChangeServer.DataPropertyName = "Server"
        Me.ColumnChangeServer.FillWeight = 105.4146!
        Me.ColumnChangeServer.HeaderText = "Server"
        Me.ColumnChangeServer.MinimumWidth = 3
        Me.ColumnChangeServer.Name = "ColumnChangeServer"
        Me.ColumnChangeServer.ReadOnly = True
        '
        'ColumnChangeDatabase
        '
        Me.ColumnChangeDatabase.DataPropertyName = "Database"
        Me.ColumnChangeDatabase.FillWeight = 105.4146!
        Me.ColumnChangeDatabase.HeaderText = "Database"
        Me.ColumnChangeDatabase.MinimumWidth = 3
        Me.ColumnChangeDatabase.Name = "ColumnChangeDatabase"
        Me.ColumnChangeDatabase.ReadOnly = True
        '
        'ColumnChangeUserName
        '
        Me.ColumnChangeUserName.DataPropertyName = "UserName"
        Me.ColumnChangeUserName.FillWeight = 105.4146!
        Me.ColumnChangeUserName.HeaderText = "User Name"
        Me.ColumnChangeUserName.MinimumWidth = 3
        Me.ColumnChangeUserName.Name = "ColumnChangeUserName"
        Me.ColumnChangeUserName.ReadOnly = True
        '
        'ColumnChangeObject
        '
        Me.ColumnChangeObject.DataPropertyName = "QueryObject"
        Me.ColumnChangeObject.FillWeight = 105.4146!
        Me.ColumnChangeObject.HeaderText = "Object"
        Me.ColumnChangeObject.MinimumWidth = 3
        Me.ColumnChangeObject.Name = "ColumnChangeObject"
        Me.ColumnChangeObject.ReadOnly = True
        '
        'PageChange
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.TableChangeConnection)
        Me.Name = "PageChange"
        CType(Me.TableChangeConnection, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableChangeConnection As System.Windows.Forms.DataGridView
    Friend WithEvents ColumnChangeUpdate As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents ColumnChangeSheet As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnChangeTable As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnChangeServer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnChangeDatabase As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnChangeUserName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnChangeObject As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
