Namespace Global.Galtario.Core
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FormGrid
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
        Me.StatusStrip = New System.Windows.Forms.StatusStrip
        Me.LabelCommandText = New System.Windows.Forms.ToolStripStatusLabel
        Me.Table = New System.Windows.Forms.DataGridView
        Me.StatusStrip.SuspendLayout()
        CType(Me.Table, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LabelCommandText})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 240)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(284, 22)
        Me.StatusStrip.TabIndex = 1
        Me.StatusStrip.Text = "StatusStrip1"
        '
        'LabelCommandText
        '
        Me.LabelCommandText.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.LabelCommandText.Name = "LabelCommandText"
        Me.LabelCommandText.Size = New System.Drawing.Size(269, 17)
        Me.LabelCommandText.Spring = True
        Me.LabelCommandText.Text = "Command"
        Me.LabelCommandText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Table
        '
        Me.Table.AllowUserToAddRows = False
        Me.Table.AllowUserToDeleteRows = False
        Me.Table.AllowUserToResizeRows = False
        Me.Table.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Table.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.Table.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Table.CausesValidation = False
        Me.Table.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.Table.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.Table.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Table.GridColor = System.Drawing.SystemColors.Control
        Me.Table.Location = New System.Drawing.Point(0, 0)
        Me.Table.Name = "Table"
        Me.Table.ReadOnly = True
        Me.Table.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single
        Me.Table.RowHeadersVisible = False
        Me.Table.ShowCellErrors = False
        Me.Table.ShowCellToolTips = False
        Me.Table.ShowEditingIcon = False
        Me.Table.ShowRowErrors = False
        Me.Table.Size = New System.Drawing.Size(284, 240)
        Me.Table.TabIndex = 2
        '
        'FormGrid
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 262)
        Me.Controls.Add(Me.Table)
        Me.Controls.Add(Me.StatusStrip)
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(200, 100)
        Me.Name = "FormGrid"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Grid"
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        CType(Me.Table, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents LabelCommandText As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Table As System.Windows.Forms.DataGridView
End Class
End Namespace
