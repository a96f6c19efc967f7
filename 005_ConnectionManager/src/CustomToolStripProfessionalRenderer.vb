' Provides a professional-style tool strip renderer that draws square edges instead of rounded
' ones.
Imports System.Windows.Forms

Public Class CustomToolStripProfessionalRenderer
   Inherits ToolStripProfessionalRenderer

   Public Sub New()
      Me.RoundedEdges = False
   End Sub

End Class
