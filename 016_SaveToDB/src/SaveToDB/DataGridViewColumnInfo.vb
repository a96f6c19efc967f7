' Captures one grid column's display settings (name, width, format and alignment), taken either
' from a live DataGridViewColumn or from a row whose first cell holds the column name and whose
' second cell's style supplies format and alignment.
Imports System.Windows.Forms

Namespace SaveToDB
Friend Class DataGridViewColumnInfo
    Friend Property ListObjectName As String
    Friend Property Name As String
    Friend ReadOnly Property ID As String
        Get
            ' The null character separator keeps pairs such as ("ab","c") and ("a","bc") from
            ' producing the same ID.
            Return ListObjectName & vbNullChar & Name
        End Get
    End Property
    Friend Property ColumnName As String

    Friend Property ColumnWidth As Integer

    Friend Property Format As String

    Friend Property Alignment As DataGridViewContentAlignment

    Public Sub New()
    End Sub

    Public Sub New(column As DataGridViewColumn)
        ColumnName = column.Name
        ColumnWidth = column.Width
        With column.DefaultCellStyle
            Format = .Format
            Alignment = .Alignment
        End With
    End Sub

    ''' <summary>
    ''' Width is not read from the row, so ColumnWidth stays 0.
    ''' </summary>
    Public Sub New(row As DataGridViewRow)
        ColumnName = row.Cells(0).Value
        With row.Cells(1).Style
            Format = .Format
            Alignment = .Alignment
        End With
    End Sub

End Class
End Namespace
