''' <summary>
''' Declares the intro page; no members are defined here.
''' </summary>
Public Class PageIntro
End Class
