<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PageSql
    Inherits PageBase

    Friend WithEvents ButtonExecuteSQL As System.Windows.Forms.Button
    Friend WithEvents TextBoxSQL As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As Panel

    'UserControl1 overrides dispose to clean up the component list.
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
        Me.TextBoxSQL = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ButtonExecuteSQL = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TextBoxSQL
        '
        Me.TextBoxSQL.AcceptsReturn = True
        Me.TextBoxSQL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBoxSQL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxSQL.Location = New System.Drawing.Point(0, 0)
        Me.TextBoxSQL.Margin = New System.Windows.Forms.Padding(0)
        Me.TextBoxSQL.MaxLength = 0
        Me.TextBoxSQL.Multiline = True
        Me.TextBoxSQL.Name = "TextBoxSQL"
        Me.TextBoxSQL.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TextBoxSQL.Size = New System.Drawing.Size(509, 251)
        Me.TextBoxSQL.TabIndex = 2
        Me.TextBoxSQL.WordWrap = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ButtonExecuteSQL)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 251)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(509, 29)
        Me.Panel1.TabIndex = 0
        '
        'ButtonExecuteSQL
        '
        Me.ButtonExecuteSQL.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonExecuteSQL.Location = New System.Drawing.Point(427, 3)
        Me.ButtonExecuteSQL.Name = "ButtonExecuteSQL"
        Me.ButtonExecuteSQL.Size = New System.Drawing.Size(73, 23)
        Me.ButtonExecuteSQL.TabIndex = 0
        Me.ButtonExecuteSQL.Text = "Execute"
        Me.ButtonExecuteSQL.UseVisualStyleBackColor = True
        '
        'PageSQL
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.TextBoxSQL)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "PageSQL"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
