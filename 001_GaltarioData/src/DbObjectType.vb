Namespace Galtario.Data
''' <summary>
''' The type of a query object, a value query or a handler, as the configuration queries name it
''' (TABLE, VIEW, PROCEDURE, FUNCTION, CODE, CUSTOMCODE, QUERY, HTTP, TEXT, EntitySet, FunctionImport,
''' MACRO, CMD, REFRESH, MENUSEPARATOR). Names compare without regard to case.
''' </summary>
Public Class DbObjectType

    Public Property TypeName As String

    Private Function [Is](ParamArray names As String()) As Boolean
        For Each n In names
            If String.Equals(TypeName, n, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return String.IsNullOrEmpty(TypeName)
        End Get
    End Property
    Public ReadOnly Property IsDbTable As Boolean
        Get
            Return [Is]("TABLE")
        End Get
    End Property
    Public ReadOnly Property IsDbTableOrView As Boolean
        Get
            Return [Is]("TABLE", "VIEW")
        End Get
    End Property
    Public ReadOnly Property IsDbRoutine As Boolean
        Get
            Return [Is]("PROCEDURE", "FUNCTION")
        End Get
    End Property
    Public ReadOnly Property IsDbCode As Boolean
        Get
            Return [Is]("CODE")
        End Get
    End Property
    Public ReadOnly Property IsDbCustomCode As Boolean
        Get
            Return [Is]("CUSTOMCODE")
        End Get
    End Property
    Public ReadOnly Property IsDbComplexSelect As Boolean
        Get
            Return [Is]("QUERY")
        End Get
    End Property
    Public ReadOnly Property IsDbObject As Boolean
        Get
            Return IsDbTableOrView OrElse IsDbRoutine
        End Get
    End Property
    Public ReadOnly Property IsDb As Boolean
        Get
            Return IsDbObject OrElse IsDbCode OrElse IsDbCustomCode OrElse IsDbComplexSelect
        End Get
    End Property
    Public ReadOnly Property IsHttp As Boolean
        Get
            Return [Is]("HTTP")
        End Get
    End Property
    Public ReadOnly Property IsText As Boolean
        Get
            Return [Is]("TEXT")
        End Get
    End Property
    Public ReadOnly Property IsODataEntitySet As Boolean
        Get
            Return [Is]("EntitySet")
        End Get
    End Property
    Public ReadOnly Property IsODataFunctionImport As Boolean
        Get
            Return [Is]("FunctionImport")
        End Get
    End Property
    Public ReadOnly Property IsOData As Boolean
        Get
            Return IsODataEntitySet OrElse IsODataFunctionImport
        End Get
    End Property
    Public ReadOnly Property IsWeb As Boolean
        Get
            Return IsHttp OrElse IsOData
        End Get
    End Property
    Public ReadOnly Property IsRunMacro As Boolean
        Get
            Return [Is]("MACRO")
        End Get
    End Property
    Public ReadOnly Property IsRunCmd As Boolean
        Get
            Return [Is]("CMD")
        End Get
    End Property
    Public ReadOnly Property IsRunRefresh As Boolean
        Get
            Return [Is]("REFRESH")
        End Get
    End Property
    Public ReadOnly Property IsMenuSeparator As Boolean
        Get
            Return [Is]("MENUSEPARATOR")
        End Get
    End Property
    ''' <summary>Objects whose rows are read through a SELECT or a web request (so a query list may hold them); no type yet: the object is still to be chosen.</summary>
    Public ReadOnly Property IsQueryListSupported As Boolean
        Get
            Return IsEmpty OrElse IsDb OrElse IsWeb OrElse IsText
        End Get
    End Property
    ''' <summary>Objects that take parameters: routines, code, web and text commands.</summary>
    Public ReadOnly Property IsParametersSupported As Boolean
        Get
            Return IsDbRoutine OrElse IsDbCode OrElse IsDbCustomCode OrElse IsWeb OrElse IsText OrElse IsRunCmd OrElse IsRunMacro
        End Get
    End Property
    ''' <summary>Tables and views take WHERE values from the command; other types take them as parameters.</summary>
    Public ReadOnly Property IsCommandValuesSupported As Boolean
        Get
            Return IsDbTableOrView OrElse IsParametersSupported
        End Get
    End Property
    ''' <summary>Objects Excel can load through a query table (plain SQL objects).</summary>
    Public ReadOnly Property IsQueryTableSupported As Boolean
        Get
            Return IsDb
        End Get
    End Property

End Class
End Namespace
