Imports System.Windows.Forms

Namespace Core
    ''' <summary>A single-line TextBox whose height follows its Size instead of its font.</summary>
    Public Class TextBoxSizable
        Inherits TextBox

        Public Sub New()
            AutoSize = False
        End Sub

    End Class
End Namespace
