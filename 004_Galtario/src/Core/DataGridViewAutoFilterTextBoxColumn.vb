Imports System.Globalization
Imports System.Windows.Forms

Namespace Core
    ''' <summary>
    ''' A text column whose header click lists the column's values: picking one adds "([column] = 'value')" to the filter
    ''' of the grid's BindingSource (ANDed with the terms already there), "(All)" takes it out again.
    ''' With AutomaticSortingEnabled the list also offers to sort by the column.
    ''' </summary>
    Public Class DataGridViewAutoFilterTextBoxColumn
        Inherits DataGridViewTextBoxColumn

        ''' <summary>
        ''' When both this and AutomaticSortingEnabled are False, a header click shows no menu.
        ''' </summary>
        Public Property FilteringEnabled As Boolean = True
        Public Property AutomaticSortingEnabled As Boolean = True
        ''' <summary>
        ''' The filter term this column last added to the BindingSource's Filter, so it can be found
        ''' and taken out again without touching other columns' terms.
        ''' </summary>
        Private CurrentTerm As String = ""
        Private Grid As DataGridView

        Protected Overrides Sub OnDataGridViewChanged()
            MyBase.OnDataGridViewChanged()
            ' Unhooks the previous grid so a column that is moved or removed no longer reacts to
            ' that grid's header clicks.
            If Grid IsNot Nothing Then RemoveHandler Grid.ColumnHeaderMouseClick, AddressOf HeaderClick
            Grid = DataGridView
            If Grid IsNot Nothing Then AddHandler Grid.ColumnHeaderMouseClick, AddressOf HeaderClick
        End Sub

        Private Sub HeaderClick(sender As Object, e As DataGridViewCellMouseEventArgs)
            Dim binding As BindingSource = TryCast(Grid.DataSource, BindingSource)
            ' Works only for clicks on this column's own header and only when the grid is bound
            ' through a BindingSource, because Sort and Filter are set on that object.
            If e.ColumnIndex <> Index OrElse binding Is Nothing OrElse Not (FilteringEnabled OrElse AutomaticSortingEnabled) Then Return
            Dim menu As New ContextMenuStrip()
            If AutomaticSortingEnabled Then
                menu.Items.Add("Sort ascending", Nothing, Sub() binding.Sort = "[" & DataPropertyName & "] ASC")
                menu.Items.Add("Sort descending", Nothing, Sub() binding.Sort = "[" & DataPropertyName & "] DESC")
            End If
            If FilteringEnabled Then
                menu.Items.Add("(All)", Nothing, Sub() SetFilter(binding, ""))
                For Each value As String In GetValues(binding)
                    Dim v As String = value
                    ' Single quotes are doubled for the DataView expression syntax: a value of
                    ' O'Brien becomes ([Name] = 'O''Brien').
                    menu.Items.Add(v, Nothing, Sub() SetFilter(binding, String.Format(CultureInfo.InvariantCulture, "([{0}] = '{1}')", DataPropertyName, v.Replace("'", "''"))))
                Next
            End If
            ' Cursor.Position is in screen coordinates; the menu wants a point relative to the
            ' grid.
            menu.Show(Grid, Grid.PointToClient(Cursor.Position))
        End Sub

        ''' <summary>The distinct values of the column among the rows that the other filter terms keep.</summary>
        Friend Function GetValues(binding As BindingSource) As List(Of String)
            Dim view As DataView = TryCast(binding.List, DataView)
            If view Is Nothing Then Return New List(Of String)
            ' Leaving out only this column's own term lists every value that the other columns'
            ' filters still allow, so the user can switch to another value. Sorting on the column
            ' gives the list in value order.
            Dim rows As New DataView(view.Table, RemoveTerm(binding.Filter, CurrentTerm), DataPropertyName, DataViewRowState.CurrentRows)
            ' ToTable(True, ...) keeps distinct values only; DBNull cells are dropped, so no empty
            ' entry shows up.
            Return rows.ToTable(True, DataPropertyName).Rows.Cast(Of DataRow)().Where(Function(r) Not IsDBNull(r(0))).Select(Function(r) CStr(r(0))).ToList()
        End Function

        Friend Sub SetFilter(binding As BindingSource, term As String)
            Dim rest As String = RemoveTerm(binding.Filter, CurrentTerm)
            ' An empty term only removes this column's term. Otherwise the term is ANDed to the
            ' rest: rest "([A] = 'x')" and term "([B] = 'y')" give "([A] = 'x') AND ([B] = 'y')".
            binding.Filter = If(String.IsNullOrEmpty(term), rest, If(String.IsNullOrEmpty(rest), "", rest & " AND ") & term)
            CurrentTerm = term
        End Sub

        Private Shared Function RemoveTerm(filter As String, term As String) As String
            If String.IsNullOrEmpty(filter) OrElse String.IsNullOrEmpty(term) Then Return filter
            If filter = term Then Return ""
            ' 5 is the length of " AND ". With filter "([B] = 'y') AND ([A] = 'x')" and term "([B]
            ' = 'y')", this returns "([A] = 'x')".
            If filter.StartsWith(term & " AND ", StringComparison.Ordinal) Then Return filter.Substring(term.Length + 5)
            ' A term that is not at the start is removed together with the " AND " in front of it.
            Return filter.Replace(" AND " & term, "")
        End Function

        Public Overrides Function Clone() As Object
            ' The base Clone copies only the base column's settings, so the two flags are copied
            ' here. CurrentTerm and the grid hook are not copied, so a clone starts with no filter
            ' term of its own.
            Dim column = CType(MyBase.Clone(), DataGridViewAutoFilterTextBoxColumn)
            column.FilteringEnabled = FilteringEnabled
            column.AutomaticSortingEnabled = AutomaticSortingEnabled
            Return column
        End Function

    End Class
End Namespace
