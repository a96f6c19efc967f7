<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PageIntro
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PageIntro))
        Me.LabelWizardSteps = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'LabelWizardSteps
        '
        Me.LabelWizardSteps.AutoSize = True
        Me.LabelWizardSteps.Location = New System.Drawing.Point(13, 15)
        Me.LabelWizardSteps.Name = "LabelWizardSteps"
        Me.LabelWizardSteps.Size = New System.Drawing.Size(446, 208)
        Me.LabelWizardSteps.TabIndex = 1
        Me.LabelWizardSteps.Text = resources.GetString("LabelWizardSteps.Text")
        '
        'PageIntro
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.LabelWizardSteps)
        Me.Name = "PageIntro"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelWizardSteps As System.Windows.Forms.Label

End Class
