' Marks a DbFieldBaseInfo as a parameter by clearing _IsField, switching the base class's
' parameter rules.
Imports Galtario.Data

Namespace SaveToDB
Friend Class DbParameterInfo : Inherits DbFieldBaseInfo : Implements IDbParameterInfo

    Friend Sub CopyFrom([field] As DbParameterInfo)
        MyBase.CopyFrom(field)
    End Sub

    Friend Sub New()
        MyBase.New()
        _IsField = False
    End Sub

End Class
End Namespace
