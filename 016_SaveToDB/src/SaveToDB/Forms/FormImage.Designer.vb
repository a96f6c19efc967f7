Namespace SaveToDB.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormImage
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PictureBoxEx1 = New SaveToDB.PictureBoxEx()
        CType(Me.PictureBoxEx1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBoxEx1
        '
        Me.PictureBoxEx1.AutoResizeMode = True
        Me.PictureBoxEx1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBoxEx1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBoxEx1.Name = "PictureBoxEx1"
        Me.PictureBoxEx1.Size = New System.Drawing.Size(284, 262)
        Me.PictureBoxEx1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBoxEx1.TabIndex = 0
        Me.PictureBoxEx1.TabStop = False
        '
        'FormImage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 262)
        Me.Controls.Add(Me.PictureBoxEx1)
        Me.Name = "FormImage"
        Me.ShowIcon = False
        Me.Text = "FormImage"
        CType(Me.PictureBoxEx1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PictureBoxEx1 As SaveToDB.PictureBoxEx
End Class
End Namespace
