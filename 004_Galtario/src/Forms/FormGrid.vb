' A form that shows a DataTable in a grid, with a status text label, and closes when Escape is
' released. On load it sizes the form and grid columns, then centres the first column through the
' shared grid helpers. Grid data errors are cancelled instead of surfacing.
Imports System.Windows.Forms


Namespace Forms
Partial Public Class FormGrid


#Region "Variables Privadas"

    Private __Data As DataTable

#End Region


#Region "Métodos Privados"

    Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ResizeFormAndDataGridViewColumns(Me, Table)
        SetDataGridViewAlignment(Table)

    End Sub

    Private Sub Form_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyUp

        If (e.KeyCode = Keys.Escape) Then
            Me.Close()
        End If

    End Sub

    Private Sub Table_DataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs) Handles Table.DataError

        ' Handling DataError keeps the grid from showing its default error dialog, and Cancel
        ' marks the failing operation as cancelled.
        e.Cancel = True

    End Sub

#End Region


#Region "Propiedades e Indizadores"

    Private Property _Data() As DataTable
        Get
            Return Me.__Data
        End Get
        Set(ByVal Value As DataTable)
            Me.__Data = Value
        End Set
    End Property

    Public Property Data() As DataTable
        Get
            Return Me._Data
        End Get
        Set(ByVal Value As DataTable)
            Me._Data = Value

            ' Only the first assigned table is bound. Later assignments update the stored field,
            ' but the grid keeps showing the earlier table while its DataSource is set.
            If (Me.Table.DataSource Is Nothing = True) Then
                Me.Table.DataSource = Me._Data
            End If
        End Set
    End Property

    Public Property StatusString() As String
        Get
            Return Me.LabelCommandText.Text
        End Get
        Set(ByVal Value As String)
            Me.LabelCommandText.Text = Value
        End Set
    End Property

#End Region

End Class
End Namespace
