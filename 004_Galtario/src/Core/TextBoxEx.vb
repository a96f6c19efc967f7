Imports System.Windows.Forms

Namespace Core
    ''' <summary>A TextBox with a multi-level undo of the user's edits (Undo2); setting Text is not an edit.</summary>
    Public Class TextBoxEx
        Inherits TextBox

        ''' <summary>
        ''' Earlier texts, newest on top; each user edit pushes the text it replaced.
        ''' </summary>
        Private ReadOnly UndoStack As New Stack(Of String)
        ''' <summary>
        ''' The text before the latest change, since TextChanged does not provide the old value.
        ''' </summary>
        Private LastText As String = ""
        ''' <summary>
        ''' True while the Text setter runs, so OnTextChanged does not record programmatic changes
        ''' as edits.
        ''' </summary>
        Private Setting As Boolean

        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                Setting = True
                Try
                    MyBase.Text = value
                Finally
                    ' Reset in Finally so that a failing set does not leave later user edits
                    ' unrecorded.
                    Setting = False
                End Try
            End Set
        End Property

        Public ReadOnly Property CanUndo2 As Boolean
            Get
                Return UndoStack.Count > 0
            End Get
        End Property

        Public Sub Undo2()
            If UndoStack.Count = 0 Then Return
            ' Going through the Text setter keeps the undo itself off the stack. OnTextChanged
            ' still updates LastText to the restored text.
            Text = UndoStack.Pop()
            SelectionStart = TextLength
        End Sub

        Public Sub ClearUndo2()
            UndoStack.Clear()
            ' Resetting LastText makes the next edit push the current text, not one from before
            ' the clear. ClearUndo also clears the TextBox's own undo buffer.
            LastText = MyBase.Text
            ClearUndo()
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            ' After typing "a" then "b", the stack holds "" and "a"; two Undo2 calls give "a" then
            ' "". A text set in code is not pushed, but it becomes LastText, so the next edit can
            ' be undone back to it.
            If Not Setting AndAlso MyBase.Text <> LastText Then UndoStack.Push(LastText)
            LastText = MyBase.Text
            MyBase.OnTextChanged(e)
        End Sub

    End Class
End Namespace
