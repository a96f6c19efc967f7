''' <summary> What CsvReader.ReadNext has just read </summary>
Public Enum CsvReaderState
    RowStart
    ColumnEnd
    RowEnd
    FileEnd
End Enum

''' <summary>
''' Reads CSV text value by value. Rows end at CR, LF or CRLF outside a quoted value; inside the
''' string delimiter a doubled delimiter stands for one.
''' </summary>
Public Class CsvReader
    Private ReadOnly Text As String
    Private ReadOnly ColumnSeparator As String
    Private ReadOnly StringDelimiter As Char
    Private Position As Integer
    Private State As CsvReaderState = CsvReaderState.RowEnd
    Private Value As String
    Private AfterSeparator As Boolean

    Public Sub New(text As String, columnSeparator As String, stringDelimiter As Char)
        Me.Text = If(text, String.Empty)
        Me.ColumnSeparator = columnSeparator
        Me.StringDelimiter = stringDelimiter
    End Sub

    ''' <summary> RowStart, then ColumnEnd for each value, then RowEnd; FileEnd at the end of the text </summary>
    Public Function ReadNext() As CsvReaderState
        Select Case State
            Case CsvReaderState.RowEnd, CsvReaderState.FileEnd
                State = If(Position < Text.Length, CsvReaderState.RowStart, CsvReaderState.FileEnd)
            Case CsvReaderState.ColumnEnd
                If AfterSeparator Then
                    ReadValue()
                Else
                    If Position < Text.Length Then Position += If(Text(Position) = ControlChars.Cr AndAlso Position + 1 < Text.Length AndAlso Text(Position + 1) = ControlChars.Lf, 2, 1)
                    State = CsvReaderState.RowEnd
                End If
            Case Else
                ReadValue()
        End Select
        Return State
    End Function

    ''' <summary> Reads one value up to a separator (another value follows), a line break or the end </summary>
    Private Sub ReadValue()
        Dim start As Integer = Position
        Dim quoted As Boolean = False
        AfterSeparator = False
        Do While Position < Text.Length
            Dim c As Char = Text(Position)
            If c = StringDelimiter Then
                quoted = Not quoted
            ElseIf Not quoted AndAlso (c = ControlChars.Cr OrElse c = ControlChars.Lf) Then
                Exit Do
            ElseIf Not quoted AndAlso Not String.IsNullOrEmpty(ColumnSeparator) AndAlso String.CompareOrdinal(Text, Position, ColumnSeparator, 0, ColumnSeparator.Length) = 0 Then
                AfterSeparator = True
                Exit Do
            End If
            Position += 1
        Loop
        Value = Text.Substring(start, Position - start)
        If AfterSeparator Then Position += ColumnSeparator.Length
        State = CsvReaderState.ColumnEnd
    End Sub

    ''' <summary> The last value as written, delimiters included </summary>
    Public Sub GetValue(ByRef value As String)
        value = Me.Value
    End Sub

    ''' <summary> The last value without its string delimiters, doubled delimiters made single </summary>
    Public Sub GetUnquotedValue(ByRef value As String)
        value = Me.Value
        If value IsNot Nothing AndAlso value.Length >= 2 AndAlso value(0) = StringDelimiter AndAlso value(value.Length - 1) = StringDelimiter Then
            value = value.Substring(1, value.Length - 2).Replace(StringDelimiter & StringDelimiter, StringDelimiter)
        End If
    End Sub

    ''' <summary> Number of rows: line breaks outside string delimiters, plus a last line without one </summary>
    Public Shared Function GetRowCount(text As String, stringDelimiter As Char) As Integer
        If String.IsNullOrEmpty(text) Then Return 0
        Dim count As Integer = 0
        Dim quoted As Boolean = False
        For i = 0 To text.Length - 1
            Dim c As Char = text(i)
            If c = stringDelimiter Then
                quoted = Not quoted
            ElseIf Not quoted AndAlso (c = ControlChars.Lf OrElse (c = ControlChars.Cr AndAlso (i + 1 = text.Length OrElse text(i + 1) <> ControlChars.Lf))) Then
                count += 1
            End If
        Next
        Dim last As Char = text(text.Length - 1)
        Return If(last = ControlChars.Cr OrElse last = ControlChars.Lf, count, count + 1)
    End Function
End Class
