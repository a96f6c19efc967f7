' Declares the TaskPane class in the SaveToDB namespace; it adds no members here.
Namespace SaveToDB
Public Class TaskPane

End Class
End Namespace
