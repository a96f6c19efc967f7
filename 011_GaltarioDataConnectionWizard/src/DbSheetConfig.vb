Imports Galtario.Globalization

''' <summary>
''' Represents configuration of SaveToDB.Framework workbook sheet.
''' </summary>
Public Class DbSheetConfig
    Inherits DbObjectInfo

    ''' <summary>
    ''' Filled only from the older workbook file format. It stays empty for entries from the
    ''' objects file.
    ''' </summary>
    Public Property SheetName As String
    Public Property QueryList As String
    Public Property QueryLocked As Boolean

    ''' <summary>
    ''' Returns true if the appropriate object is found in the database.
    ''' False - if object is not found or database does not contain workbook itself.
    ''' </summary>
    Public Property Found As Boolean

    ''' <summary>
    ''' Returns status of the workbook sheet corresponding to the <see cref="Found"/> property value.
    ''' </summary>
    Public ReadOnly Property Status As String
        Get
            ' Found is set by ManageFramework.UpdateObjectInfoFromDatabase. Until then it is
            ' False and the status reads "Not found".
            If Found Then
                Return LocalizationManager.GetString("Found")
            Else
                Return LocalizationManager.GetString("Not found")
            End If
        End Get
    End Property

End Class
