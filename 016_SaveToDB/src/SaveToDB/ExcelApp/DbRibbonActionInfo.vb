' Plain data holder for one ribbon action or separator: label, tips, image name and a tag.
Namespace SaveToDB.ExcelApp
    Public Class DbRibbonActionInfo
        Friend IsSeparator As Boolean
        Friend Label As String
        Friend ScreenTip As String
        Friend SuperTip As String
        Friend ImageMso As String
        Friend MyTag As Object
    End Class
End Namespace
