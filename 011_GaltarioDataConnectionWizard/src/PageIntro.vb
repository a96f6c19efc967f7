''' <summary>
''' Wizard introduction page that adds no behaviour of its own.
''' </summary>
Public Class PageIntro

End Class
