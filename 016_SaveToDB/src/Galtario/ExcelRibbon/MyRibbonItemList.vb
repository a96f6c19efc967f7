' The item list of one ribbon control, which keeps that control's SelectedItemIndex and Changed
' flag in step with changes made through Add, Insert, Remove, RemoveAt and Clear. These members
' shadow List methods, so calls made through a plain List reference skip the bookkeeping.
Namespace Galtario.ExcelRibbon
Friend Class MyRibbonItemList
    Inherits System.Collections.Generic.List(Of MyRibbonItem)

    Private _Control As MyRibbonControl

    <System.Diagnostics.DebuggerStepThrough()> _
    Friend Sub New(ByVal control As MyRibbonControl)
        _Control = control
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Friend Overloads Sub Clear()
        ' Clearing an empty list leaves the selection and the Changed flag untouched.
        If Me.Count > 0 Then
            MyBase.Clear()
            _Control.SelectedItemIndex = 0
            _Control.Changed = True
        End If
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Friend Overloads Sub Insert(ByVal index As Integer, ByVal item As MyRibbonItem)
        MyBase.Insert(index, item)
        ' Keeps the selection on the same item: with item 3 selected, an insert at 2 moves it to
        ' 4, while an insert at 5 leaves it at 3.
        If _Control.SelectedItemIndex >= index Then _Control.SelectedItemIndex = _Control.SelectedItemIndex + 1
        _Control.Changed = True
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Friend Shadows Sub Add(ByVal item As MyRibbonItem)
        MyBase.Add(item)
        _Control.Changed = True
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Friend Overloads Function Remove(ByVal item As MyRibbonItem) As Boolean
        ' Goes through this class's RemoveAt so the selection is adjusted too.
        Dim index As Integer = Me.IndexOf(item)
        If index >= 0 Then
            Me.RemoveAt(index)
            Return True
        End If
        Return False
    End Function

    <System.Diagnostics.DebuggerStepThrough()> _
    Friend Overloads Sub RemoveAt(ByVal index As Integer)
        MyBase.RemoveAt(index)
        ' Removing the selected item resets the selection to 0; removing an earlier item shifts it
        ' down, so selected 4 becomes 3 after removing item 1.
        If _Control.SelectedItemIndex = index Then
            _Control.SelectedItemIndex = 0
        ElseIf _Control.SelectedItemIndex > index Then
            _Control.SelectedItemIndex = _Control.SelectedItemIndex - 1
        End If
        _Control.Changed = True
    End Sub
End Class
End Namespace
