<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PageSqlResults
    Inherits PageBase

    Friend WithEvents TextBoxSqlResult As System.Windows.Forms.TextBox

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
        Me.TextBoxSqlResult = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'TextBoxSqlResult
        '
        Me.TextBoxSqlResult.AcceptsReturn = True
        Me.TextBoxSqlResult.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBoxSqlResult.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxSqlResult.Location = New System.Drawing.Point(0, 0)
        Me.TextBoxSqlResult.Margin = New System.Windows.Forms.Padding(0)
        Me.TextBoxSqlResult.Multiline = True
        Me.TextBoxSqlResult.Name = "TextBoxSqlResult"
        Me.TextBoxSqlResult.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TextBoxSqlResult.Size = New System.Drawing.Size(509, 280)
        Me.TextBoxSqlResult.TabIndex = 3
        '
        'PageFinish
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.TextBoxSqlResult)
        Me.Name = "PageFinish"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
