' Reads how an Excel pivot field is grouped, either into numeric ranges or into date and time
' periods, from the text of its pivot items. LoadGroup stores the start and end marker strings and
' the index of the first real group item. It also stores either a numeric step in GroupBy or a
' detected period name in GroupPeriod. CalculateGroupFields runs LoadGroup over every field of a
' pivot table and collects the grouped ones. It links each period field that uses no memory to a
' field with the same markers and first index, storing that field's source name in GroupParent and
' the linked period as a flag on it.
Imports Excel = Microsoft.Office.Interop.Excel
Imports Globalization = System.Globalization
Imports System.Runtime.InteropServices
Imports Galtario.Core

Namespace Galtario.ExcelFormats

    Friend Class GroupParameters
        Private _GroupByPeriod As Boolean
        Private _StartString As String
        Private _EndString As String
        Private _FirstIndex As Integer

        ''' <summary>
        ''' True when a positive numeric step was found or period grouping is on; a field without
        ''' both range markers has neither.
        ''' </summary>
        Public ReadOnly Property IsGroup() As Boolean
            Get
                Return _GroupBy > 0.0# OrElse _GroupByPeriod
            End Get
        End Property
        Public Property GroupParent() As String
        Public Property GroupByYears() As Boolean
        Public Property GroupByQuarters() As Boolean
        Public Property GroupByMonths() As Boolean
        Public Property GroupByDays() As Boolean
        Public Property GroupByHours() As Boolean
        Public Property GroupByMinutes() As Boolean
        Public Property GroupBySeconds() As Boolean
        ''' <summary>
        ''' Maps period names to the seven flags; unknown names read as False. Setting True also
        ''' turns on GroupByPeriod, even for an unknown name, while setting False never turns it
        ''' off.
        ''' </summary>
        Default Public Property GroupPeriods(ByVal period As String) As Boolean
            Get
                Select Case period
                    Case "Years" : Return Me.GroupByYears
                    Case "Quarters" : Return Me.GroupByQuarters
                    Case "Months" : Return Me.GroupByMonths
                    Case "Days" : Return Me.GroupByDays
                    Case "Hours" : Return Me.GroupByHours
                    Case "Minutes" : Return Me.GroupByMinutes
                    Case "Seconds" : Return Me.GroupBySeconds
                End Select
                Return False
            End Get
            Set(ByVal value As Boolean)
                If value Then GroupByPeriod = True
                Select Case period
                    Case "Years" : Me.GroupByYears = value
                    Case "Quarters" : Me.GroupByQuarters = value
                    Case "Months" : Me.GroupByMonths = value
                    Case "Days" : Me.GroupByDays = value
                    Case "Hours" : Me.GroupByHours = value
                    Case "Minutes" : Me.GroupByMinutes = value
                    Case "Seconds" : Me.GroupBySeconds = value
                End Select
            End Set
        End Property
        Public Property GroupBy() As Double
        Public Property GroupByPeriod() As Boolean
            Get
                Return _GroupByPeriod
            End Get
            Private Set(ByVal value As Boolean)
                _GroupByPeriod = value
            End Set
        End Property
        Public Property GroupPeriod() As String
        Public Property StartString() As String
            Get
                Return _StartString
            End Get
            Private Set(ByVal value As String)
                _StartString = value
            End Set
        End Property
        Public Property EndString() As String
            Get
                Return _EndString
            End Get
            Private Set(ByVal value As String)
                _EndString = value
            End Set
        End Property
        Public Property FirstIndex() As Integer
            Get
                Return _FirstIndex
            End Get
            Private Set(ByVal value As Integer)
                _FirstIndex = value
            End Set
        End Property
        ''' <summary>
        ''' The field last passed to LoadGroup; stays Nothing after the parameterless constructor.
        ''' </summary>
        Public ReadOnly Property PivotField() As Excel.PivotField

        Public Sub New()
        End Sub

        Public Sub New(ByVal pf As Excel.PivotField)
            LoadGroup(pf)
        End Sub

        ''' <summary>
        ''' Needs the last item to start with "&gt;" and the start item, starting with "&lt;", to be
        ''' either the first or the second-to-last item; otherwise it returns early and leaves the
        ''' step and period unset.
        ''' </summary>
        Public Sub LoadGroup(ByVal f As Excel.PivotField)
            _PivotField = f
            Dim Items As Excel.PivotItems = CType(f.PivotItems, Excel.PivotItems)
            Dim ItemsCount As Integer = Items.Count
            ' Two or fewer items cannot hold both markers and a group item, so the field counts as
            ' ungrouped.
            If ItemsCount <= 2 Then
                Return
            End If
            Dim LastPivotItem As Excel.PivotItem = CType(Items.Item(ItemsCount), Excel.PivotItem)
            ' A COMException while reading the last item is handled like a missing end marker.
            Try
                Me.EndString = LastPivotItem.SourceNameStandard
            Catch ex As COMException
                Me.EndString = Nothing
            End Try
            If String.IsNullOrEmpty(Me.EndString) OrElse Me.EndString(0) <> ">"c Then
                Me.EndString = Nothing
                Return
            End If
            Me.StartString = CType(Items.Item(1), Excel.PivotItem).SourceNameStandard
            If String.IsNullOrEmpty(Me.StartString) OrElse Me.StartString(0) <> "<"c Then
                ' With the start marker second to last, group items begin at item 1; with it
                ' first, they begin at item 2.
                Me.StartString = CType(Items.Item(ItemsCount - 1), Excel.PivotItem).SourceNameStandard
                If String.IsNullOrEmpty(Me.StartString) OrElse Me.StartString(0) <> "<"c Then
                    Me.StartString = Nothing
                    Return
                End If
                Me.FirstIndex = 1
            Else
                Me.FirstIndex = 2
            End If

            ' Period grouping is assumed when both markers contain a slash after their first
            ' character.
            Me.GroupByPeriod = (Me.StartString.IndexOf("/"c) > 0 AndAlso Me.EndString.IndexOf("/"c) > 0)
            Dim FirstPivotItem As Excel.PivotItem = CType(Items.Item(Me.FirstIndex), Excel.PivotItem)
            Dim FirstString As String = FirstPivotItem.SourceNameStandard

            If Me.GroupByPeriod Then
                ' The period is guessed from the first group item's text; a four-character item
                ' means Years, and any other unmatched text leaves GroupPeriod unset.
                Select Case FirstString
                    Case "Qtr1" : Me.GroupPeriod = "Quarters"
                    Case "Jan" : Me.GroupPeriod = "Months"
                    Case "1/Jan" : Me.GroupPeriod = "Days"
                    Case ":00" : Me.GroupPeriod = "Minutes"
                    Case "0" : Me.GroupPeriod = "Hours"
                    Case Else
                        If FirstString.Length = 4 Then Me.GroupPeriod = "Years"
                End Select
            Else
                ' Reads "start-end" in invariant culture, and the step is end minus start: "0-9"
                ' gives 9, and "5-5" gives 0, which becomes 1 so IsGroup stays true. A hyphen only
                ' in first place, or more than one hyphen, leaves GroupBy at 0.
                If FirstString.IndexOf("-"c) > 0 Then
                    Dim a() As String = FirstString.Split("-"c)
                    Dim di As Double
                    Dim fi As Double
                    If a.Length = 2 AndAlso Double.TryParse(a(0), Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, fi) AndAlso Double.TryParse(a(1), Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, di) Then
                        Me.GroupBy = di - fi
                        If Me.GroupBy = 0.0# Then Me.GroupBy = 1.0#
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Compares only FirstIndex and the two markers, ordinal and case-sensitive, so fields over
        ''' the same range match whatever their period; neither argument may be Nothing.
        ''' </summary>
        Public Shared Function Equals(ByVal a As GroupParameters, ByVal b As GroupParameters) As Boolean
            Return a.FirstIndex = b.FirstIndex AndAlso String.Equals(a.StartString, b.StartString, StringComparison.Ordinal) AndAlso String.Equals(a.EndString, b.EndString, StringComparison.Ordinal)
        End Function

        Friend Shared Sub CalculateGroupFields(ByVal pt As Excel.PivotTable, ByVal groupFields As IList(Of GroupParameters))
            Dim IdentifyGroupFields As New Generic.List(Of GroupParameters)
            Dim EmptyGroupFields As New Generic.List(Of GroupParameters)

            Dim PivotFields As Excel.PivotFields = CType(pt.PivotFields, Excel.PivotFields)
            For Each f As Excel.PivotField In PivotFields
                Dim gp As New GroupParameters(f)
                If Not gp.IsGroup Then Continue For
                groupFields.Add(gp)
                If Not gp.GroupByPeriod Then Continue For
                ' A field using memory marks its own detected period; a field using none waits to
                ' be linked to one.
                If f.MemoryUsed > 0 Then
                    IdentifyGroupFields.Add(gp)
                    gp.GroupPeriods(gp.GroupPeriod) = True
                Else
                    EmptyGroupFields.Add(gp)
                End If
            Next

            ' Each empty field links to the first matching field that does not already carry its
            ' period, and the link sets that period on it. For example, two empty Months fields
            ' attach to two different parents.
            For Each egf As GroupParameters In EmptyGroupFields
                For Each igf As GroupParameters In IdentifyGroupFields
                    If Not Equals(igf, egf) Then Continue For
                    ' An empty Minutes field makes a matching field without the Seconds flag take
                    ' Seconds as its own period before linking, and Minutes is then flagged on it
                    ' as well.
                    If igf.GroupPeriod = igf.GroupPeriod AndAlso egf.GroupPeriod = "Minutes" AndAlso Not igf.GroupBySeconds Then
                        igf.GroupPeriod = "Seconds"
                        igf.GroupPeriods(igf.GroupPeriod) = True
                    Else
                        If igf.GroupPeriods(egf.GroupPeriod) Then Continue For
                    End If
                    egf.GroupParent = igf.PivotField.SourceName
                    igf.GroupPeriods(egf.GroupPeriod) = True
                    Exit For
                Next
            Next
        End Sub
    End Class

End Namespace
