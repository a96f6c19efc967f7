' Plain data holder describing one database object shown in a grid: its query names, save key,
' server and database identity, and edit procedures. DbTableFormatInfo.Load reads only
' ObjectSaveKey and ServerDatabaseKey from it, to map each object to its connection key.
Imports Galtario.Data
Namespace SaveToDB
    Friend Class DbObjectGridInfo
        Public Property QueryList As String
        Public Property QueryObject As String
        Public Property ObjectSaveKey As String

        Public Property TranslatedType As String

        Public Property DisplayIsEditable As String

        Public Property ServerKey As String
        Public Property ServerType As DbServerType
        Public Property Server As String
        Public Property ServerDatabaseKey As String
        Public Property Database As String


        Public Property InsertProcedure As String
        Public Property UpdateProcedure As String
        Public Property DeleteProcedure As String
        Public Property EditProcedureType As String

        Public Property TranslatedName As String
        Public Property TranslatedDesc As String
    End Class
End Namespace
