Namespace SaveToDB
    ''' <summary>
    ''' A row of the event handler grid of FormWorkbookInfo.
    ''' </summary>
    Public Class DbHandlerGridInfo
        ''' <summary>
        ''' All properties are plain strings with no logic, one per grid column when bound. Every
        ''' value, MenuOrder and EditParameters included, is kept and shown as the text that was
        ''' set.
        ''' </summary>
        Public Property SheetName As String
        Public Property QueryObject As String
        Public Property Server As String
        Public Property Database As String
        Public Property ObjectSchema As String
        Public Property ObjectName As String
        Public Property ColumnName As String
        Public Property EventName As String
        Public Property HandlerSchema As String
        Public Property HandlerName As String
        Public Property HandlerType As String
        Public Property TargetSheet As String
        Public Property TranslatedHandlerName As String
        Public Property TranslatedHandlerDescription As String
        Public Property MenuOrder As String
        Public Property EditParameters As String
    End Class
End Namespace
