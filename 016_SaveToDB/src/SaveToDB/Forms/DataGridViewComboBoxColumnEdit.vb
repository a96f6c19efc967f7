Imports System.Windows.Forms

Namespace SaveToDB
    ''' <summary>
    ''' A combo box column whose cells also take typed values that are not among the items.
    ''' </summary>
    Public Class DataGridViewComboBoxColumnEdit
        Inherits DataGridViewComboBoxColumn

        ''' <summary>
        ''' Every cell of the column is cloned from this template, so all of its cells take free
        ''' text.
        ''' </summary>
        Public Sub New()
            CellTemplate = New DataGridViewComboBoxCellEdit()
        End Sub
    End Class

    Public Class DataGridViewComboBoxCellEdit
        Inherits DataGridViewComboBoxCell

        ''' <summary>
        ''' After the base sets up the combo box, this switches it to DropDown style so the user can
        ''' type. It also puts the cell's formatted text in the edit box, so a value that is not
        ''' among the items still shows.
        ''' </summary>
        Public Overrides Sub InitializeEditingControl(rowIndex As Integer, initialFormattedValue As Object, dataGridViewCellStyle As DataGridViewCellStyle)
            MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
            Dim comboBox As ComboBox = TryCast(DataGridView.EditingControl, ComboBox)
            If comboBox Is Nothing Then Return
            comboBox.DropDownStyle = ComboBoxStyle.DropDown
            comboBox.Text = CStr(initialFormattedValue)
        End Sub

        Public Overrides Function ParseFormattedValue(formattedValue As Object, cellStyle As DataGridViewCellStyle, formattedValueTypeConverter As System.ComponentModel.TypeConverter, valueTypeConverter As System.ComponentModel.TypeConverter) As Object
            ' The typed text becomes the cell value as it is, without type conversion and without
            ' looking it up among the items.
            Return formattedValue
        End Function

        Protected Overrides Function GetFormattedValue(value As Object, rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle, valueTypeConverter As System.ComponentModel.TypeConverter, formattedValueTypeConverter As System.ComponentModel.TypeConverter, context As DataGridViewDataErrorContexts) As Object
            ' Any value is shown as its ToString text, and Nothing as an empty string, again
            ' without looking it up among the items.
            Return If(value Is Nothing, String.Empty, value.ToString())
        End Function
    End Class
End Namespace
