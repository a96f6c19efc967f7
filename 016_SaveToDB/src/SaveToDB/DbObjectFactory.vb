Imports Galtario.Data

Namespace SaveToDB
''' <summary>
''' Creates the add-in's own info classes for the data layer and the connection wizard.
''' </summary>
Friend NotInheritable Class DbObjectFactory
    Implements IDbObjectFactory

    ''' <summary>
    ''' A single shared instance, built once together with the class; the factory keeps no state of
    ''' its own, so every caller can share it.
    ''' </summary>
    Private Shared ReadOnly _ObjectFactory As New DbObjectFactory()

    ''' <summary>
    ''' Returns the instance typed as the interface, so callers see only the IDbObjectFactory
    ''' members.
    ''' </summary>
    Friend Shared ReadOnly Property GetObjectFactory As IDbObjectFactory
        Get
            Return _ObjectFactory
        End Get
    End Property

    ''' <summary>
    ''' Each Create method returns a new object of the add-in's own info class on every call;
    ''' nothing is cached or reused.
    ''' </summary>
    Public Function CreateQueryListInfo() As IDbQueryListInfo Implements IDbObjectFactory.CreateQueryListInfo
        Return New DbQueryListInfo()
    End Function

    Public Function CreateObjectInfo() As IDbObjectInfo Implements IDbObjectFactory.CreateObjectInfo
        Return New DbObjectInfo()
    End Function

    Public Function CreateFieldInfo() As IDbFieldInfo Implements IDbObjectFactory.CreateFieldInfo
        Return New DbFieldInfo()
    End Function

    Public Function CreateParameterInfo() As IDbParameterInfo Implements IDbObjectFactory.CreateParameterInfo
        Return New DbParameterInfo()
    End Function

    Public Function CreateHandlerInfo() As IDbHandlerInfo Implements IDbObjectFactory.CreateHandlerInfo
        Return New DbHandlerInfo()
    End Function
End Class
End Namespace
