' Restores a saved formatting set onto an Excel pivot table. LoadFormat first fills the shared
' PropertiesCache through LoadPropertiesCache, which also collects the saved column keys into
' loadedColumns. It then runs a fixed sequence of steps: reset the layout, apply the style and
' table properties, rebuild grouping, place page fields, place row and column fields, then handle
' data fields, sort order, items and alignments. The steps here read saved values through
' GetProperty, with keys built from a column key plus a suffix such as "_Orientation" or
' "_Position". OLAP pivots are handled on a separate path, because their fields are moved through
' their CubeField.
Imports Galtario.Data
Imports Microsoft.Office.Interop.Excel
Imports Excel = Microsoft.Office.Interop.Excel

Namespace Galtario.ExcelFormats

Partial Friend NotInheritable Class ExcelTableFormat


#Region "Pivot Format Elements"

#Region "LoadFormat Pivot Table"

    ''' <summary>
    ''' Returns False without touching the pivot when setName is empty or the cache comes back
    ''' empty, and True after every step has run.
    ''' </summary>
    Friend Shared Function LoadFormat(ByVal pt As PivotTable, ByVal setName As String,
                               ByVal dataSheetName As String) As Boolean
        If String.IsNullOrEmpty(setName) Then Return False
        ' Parent of the pivot is its worksheet, whose Parent is the workbook the saved set is read
        ' from.
        Dim ws As Worksheet = pt.Parent
        Dim Wb As Workbook = ws.Parent
        Dim loadedColumns As New List(Of String)
        LoadPropertiesCache(Wb, setName, dataSheetName, loadedColumns)
        ' PropertiesCache is shared state filled by the call above, and every later step reads
        ' from it, so this check guards the whole sequence.
        If PropertiesCache.Count = 0 Then Return False
        Dim isOLAP As Boolean = pt.PivotCache.OLAP
        ' Case-insensitive map from cube field name to CubeField, so the page and axis steps can
        ' find the field named in a saved "_CubeField.Name" value.
        Dim CubeFields As New Dictionary(Of String, CubeField)(StringComparer.OrdinalIgnoreCase)
        If isOLAP Then
            For Each c As CubeField In pt.CubeFields
                CubeFields(c.Name) = c
            Next
        End If
        ' ManualUpdate defers the pivot refresh while many fields are moved; setting it back to
        ' False below lets the table recalculate once.
        pt.ManualUpdate = True

        ' The reset must come first, so the later steps place fields onto an empty layout.
        LoadPivotResetLayout(pt, isOLAP)
        LoadPivotLayout(pt, isOLAP)
        LoadPivotGroupFields(pt, loadedColumns)
        LoadPivotPageFields(pt, isOLAP, CubeFields, loadedColumns)
        LoadPivotAxes(pt, isOLAP, CubeFields, loadedColumns)
        LoadPivotDataFields(pt, isOLAP, CubeFields, loadedColumns)
        LoadPivotSortOrder(pt)
        LoadPivotItems(pt, isOLAP)
        LoadPivotAlignments(pt)

        pt.ManualUpdate = False
        Return True
    End Function

    ''' <summary>
    ''' Clears the current layout so the saved one can be rebuilt from scratch. The OLAP path walks
    ''' every pivot field, while the other path walks only the visible fields. Both skip the data
    ''' pivot field and clear filters where items are hidden.
    ''' </summary>
    Private Shared Sub LoadPivotResetLayout(ByVal pt As PivotTable, ByVal isOLAP As Boolean)
        Dim dataFieldName As String = If(pt.DataPivotField Is Nothing, Nothing, pt.DataPivotField.Name)
        If isOLAP Then
            For Each PF As PivotField In pt.PivotFields
                If PF.Name = dataFieldName Then
                    Continue For
                End If
                ' The numeric cases match the XlPivotFieldOrientation values named in the comments
                ' beside them.
                Dim CubeField As CubeField = PF.CubeField
                Select Case CubeField.Orientation
                    '0: xlHidden
                    Case 0
                        ' An already hidden cube field is never moved; only its filters are
                        ' cleared, and only if some items are hidden.
                        If CubeField.AllItemsVisible Then
                            Continue For
                        End If
                        PF.ClearAllFilters() 'show all items not visible
                        Continue For
                        '4: xlDataField
                    Case 4
                        CubeField.Orientation = XlPivotFieldOrientation.xlHidden
                        Continue For
                        '3: xlPageField
                    Case 3
                        PF.ClearAllFilters()
                        CubeField.Orientation = XlPivotFieldOrientation.xlHidden
                        Continue For
                End Select
                ' Row and column fields (orientations 1 and 2) fall through to here, where they
                ' are unfiltered and then hidden.
                If Not CubeField.AllItemsVisible Then
                    PF.ClearAllFilters()  'show all items not visible
                End If
                CubeField.Orientation = XlPivotFieldOrientation.xlHidden
            Next
            Return
        End If
        ' Hidden fields are not visited on this path, so their filters stay as they are.
        For Each PF As PivotField In pt.VisibleFields
            If PF.Name = dataFieldName Then
                Continue For
            End If
            ' Cases 0 and 4 skip the filter reset, but every visited field is still set to hidden
            ' below.
            Select Case PF.Orientation
                '0: xlHidden
                Case 0
                    '4: xlDataField
                Case 4
                Case Else
                    If Not PF.AllItemsVisible Then
                        PF.ClearAllFilters()  'show all items not visible
                    End If
            End Select
            PF.Orientation = 0
        Next

    End Sub

#Region "Load Pivot Layout"

    ''' <summary>
    ''' Applies table-wide settings, whose keys begin with "_" rather than a column key. The style
    ''' is written only when it differs from the current one, and any COMException from the style or
    ''' the row layout is ignored. The current settings are then left in place. The base property
    ''' list is always applied, then the OLAP list or the regular list, never both.
    ''' </summary>
    Private Shared Sub LoadPivotLayout(ByVal pt As PivotTable, ByVal isOLAP As Boolean)

        Dim tableStyleName As Object = GetProperty("_TableStyle2.Name")
        If tableStyleName IsNot Nothing Then
            ' TableStyle2 can be either a style name string or a TableStyle object, so both forms
            ' are reduced to a name before they are compared.
            If Not Equals(tableStyleName,
                      If(TypeOf pt.TableStyle2 Is String, pt.TableStyle2, pt.TableStyle2.Name)) Then
                Try
                    pt.TableStyle2 = tableStyleName
                Catch ex As _
                  System.Runtime.InteropServices.COMException
                End Try

            End If
        End If
        Dim layoutRowDefault As Object = GetProperty("_LayoutRowDefault")
        If layoutRowDefault IsNot Nothing Then
            Try
                ' The saved layout value is passed as an integer to RowAxisLayout.
                pt.RowAxisLayout(CInt(layoutRowDefault))
            Catch ex As _
                System.Runtime.InteropServices.COMException
            End Try
        End If
        LoadObjectProperties(pt, Properties.PivotTableBase, "", "", Nothing)
        If isOLAP Then
            LoadObjectProperties(pt, Properties.PivotTableOLAP, "", "", Nothing)
            Return
        End If
        LoadObjectProperties(pt, Properties.PivotTable, "", "", Nothing)

    End Sub

#End Region

#Region "Load GroupFields"

    ''' <summary>
    ''' Rebuilds number or date grouping in two passes. The first pass builds GroupParameters per
    ''' column key; the second finds each pivot field whose SourceName matches a key, moves the
    ''' field to its saved row or column axis and groups it there.
    ''' </summary>
    Private Shared Sub LoadPivotGroupFields _
      (ByVal pt As PivotTable, ByVal loadedColumns As List(Of String))
        Dim Groups As New Dictionary(Of String, GroupParameters)
        For Each c As String In loadedColumns
            Dim GroupBy As Object = GetProperty(c _
              & "_GroupBy")
            Dim gp As GroupParameters = Nothing
            ' A numeric "_GroupBy" interval wins; the Continue For means any period settings saved
            ' for the same column are ignored.
            If GroupBy IsNot Nothing Then
                gp = New GroupParameters
                gp.GroupBy = CDbl(GroupBy)
                Groups(c) = gp
                Continue For
            End If
            Dim GroupPeriod As Object = GetProperty(c & "_GroupPeriod")
            If GroupPeriod Is Nothing Then Continue For
            ' Period flags from several columns gather under one parent. For example, column A
            ' with period P1 and column B with period P2 and parent A give a single entry for A
            ' with both flags set.
            Dim parent As Object = GetProperty(c & "_GroupParent")
            Dim GroupParent As String = IIf(parent Is Nothing, c, parent)
            If Not Groups.TryGetValue(GroupParent, gp) Then
                gp = New GroupParameters
                Groups(GroupParent) = gp
            End If
            gp(CStr(GroupPeriod)) = True
        Next
        Dim dataFieldName As String = _
          If(pt.DataPivotField Is Nothing, Nothing, pt.DataPivotField.Name)
        For Each PF As PivotField In pt.PivotFields
            If PF.Name = dataFieldName Then
                Continue For
            End If
            Dim component As String = PF.SourceName
            Dim gp As GroupParameters = Nothing
            ' Groups uses the default case-sensitive comparer, so SourceName must match the saved
            ' key exactly.
            If Not Groups.TryGetValue(component, gp) Then
                Continue For
            End If
            Dim orientation As Object = GetProperty(component _
            & "_Orientation")
            ' Only row and column fields are grouped; a missing orientation compares as zero here
            ' and is skipped.
            If (orientation <> XlPivotFieldOrientation.xlColumnField) _
              AndAlso (orientation <> XlPivotFieldOrientation.xlRowField) _
              Then
                Continue For
            End If
            PF.Orientation = orientation
            ' Grouping is applied through Range.Group on the first cell of the field's data range.
            Dim c As Excel.Range = PF.DataRange.Cells(1, 1)
            Try
                If gp.GroupByPeriod Then
                    With gp
                        ' The Periods argument is a seven-element boolean array, ordered seconds,
                        ' minutes, hours, days, months, quarters, years.
                        c.Group(
                          , , , {.GroupBySeconds, .GroupByMinutes,
                            .GroupByHours, .GroupByDays, .GroupByMonths,
                            .GroupByQuarters, .GroupByYears})
                    End With
                Else
                    ' The third argument of Range.Group is the By step, so a value of 10 on a
                    ' numeric field makes bands of width 10.
                    c.Group(,, gp.GroupBy)
                End If

            Catch ex As _
              System.Runtime.InteropServices.COMException
                ' A failed grouping is shown in a message box and the loop continues with the next
                ' field.
                MsgBox(ex.Message)
            End Try

        Next

    End Sub

#End Region

#Region "Load PageFields("

    ''' <summary>
    ''' Places the fields saved as page fields, applies their captions and restores their order.
    ''' Valid saved positions are collected in a sorted map and then renumbered 1, 2, 3 in that
    ''' order, so gaps are closed. For example, saved positions 2, 5 and 9 become 1, 2 and 3.
    ''' </summary>
    Private Shared Sub LoadPivotPageFields(ByVal pt As PivotTable,
      ByVal isOLAP As Boolean,
      ByVal cubeFields As IDictionary(Of String, CubeField),
      ByVal loadedColumns As List(Of String))
        '1 PageField = 3, check pivot items, position
        Dim pages As New SortedDictionary(Of Integer, PivotField)
        ' Maps SourceName to PivotField without regard to case; if two fields share a SourceName,
        ' the last one wins.
        Dim rawFields As New Dictionary _
          (Of String, PivotField)(StringComparer.OrdinalIgnoreCase)
        For Each PF As PivotField In pt.PivotFields
            rawFields(PF.SourceName) = PF
        Next
        For Each c As String In loadedColumns
            Dim orientation As Object = GetProperty(c & _
              "_Orientation")
            If orientation Is Nothing OrElse _
              orientation <> XlPivotFieldOrientation.xlPageField Then
                Continue For
            End If

            Dim ComponentName As String
            If isOLAP Then
                ' OLAP fields are found by the saved cube field name, and other fields by the
                ' saved source name.
                ComponentName = CStr(GetProperty(c & "_CubeField.Name"))
            Else
                ComponentName = CStr(GetProperty(c & "_SourceName"))
            End If
            If String.IsNullOrEmpty(ComponentName) Then Continue For
            Dim PF As PivotField = Nothing

            Dim CubeField As CubeField = Nothing
            If isOLAP Then
                If Not cubeFields.TryGetValue(ComponentName, CubeField) Then
                    Continue For
                End If
                Try
                    CubeField.Orientation = CType(orientation, _
                      XlPivotFieldOrientation)
                    ' Setting the cube field's orientation places it on the axis, and the last
                    ' entry of its PivotFields is taken as the field to caption and position.
                    With CubeField.PivotFields
                        PF = CType(.Item(.Count), _
                          PivotField)
                    End With
                Catch ex As _
                  System.Runtime.InteropServices.COMException
                    Continue For
                End Try

            Else
                If Not rawFields.TryGetValue(ComponentName, PF) Then
                    Continue For
                End If
                Try
                    PF.Orientation = CType(orientation, _
                      XlPivotFieldOrientation)
                Catch ex As _
                  System.Runtime.InteropServices.COMException
                    Continue For
                End Try

            End If
            Dim caption As String = CStr(GetProperty(c _
              & "_Caption"))
            If Not String.IsNullOrEmpty(caption) Then
                PF.Caption = caption
            End If
            Dim position As Object
            If isOLAP Then
                position = GetProperty(c & "_CubeField.Position")
            Else
                position = GetProperty(c & "_Position")
            End If
            ' A position that is missing, not a Double, or not positive leaves the field on the
            ' page axis in whatever place Excel gave it.
            If position Is Nothing OrElse _
              Not TypeOf position Is Double OrElse _
              CInt(position) <= 0 Then
                Continue For
            End If

            ' Two columns saved with the same position overwrite each other here, and only the
            ' later one is repositioned.
            pages(CInt(position)) = PF

        Next
        Dim currentIndex As Integer = 0
        For Each PF As PivotField In pages.Values
            currentIndex += 1
            If isOLAP Then
                PF.CubeField.Position = currentIndex
            Else
                PF.Position = currentIndex

            End If

        Next

    End Sub

#End Region

#Region "Load Column- and RowFields"

    ''' <summary>
    ''' Same pattern as LoadPivotPageFields, applied to row and column fields. Each axis keeps its
    ''' own sorted position map and is renumbered from 1 on its own. The saved formatting of each
    ''' field's data range is also applied, with the column key and "_" as the key prefix.
    ''' </summary>
    Private Shared Sub LoadPivotAxes(ByVal pt As PivotTable,
      ByVal isOLAP As Boolean,
      ByVal cubeFields As IDictionary(Of String, CubeField),
      ByVal loadedColumns As List(Of String))
        '1 ColumnField = 2, 1 RowField = 1
        Dim columns As New SortedDictionary(Of Integer, PivotField)
        Dim rows As New SortedDictionary(Of Integer, PivotField)
        Dim index As Integer
        Dim rawFields As New Dictionary _
          (Of String, PivotField)(StringComparer.OrdinalIgnoreCase)
        For Each PF As PivotField In pt.PivotFields
            rawFields(PF.SourceName) = PF
        Next
        For Each c As String In loadedColumns
            Dim orientation As Object = GetProperty(c & _
              "_Orientation")
            ' AndAlso binds tighter than OrElse, so a column is skipped when it has no orientation
            ' or when it is neither a column field nor a row field.
            If orientation Is Nothing _
            OrElse orientation <> _
              XlPivotFieldOrientation.xlColumnField _
            AndAlso orientation <> _
              XlPivotFieldOrientation.xlRowField Then
                Continue For
            End If

            Dim ComponentName As String
            If isOLAP Then
                ComponentName = CStr(GetProperty(c & "_CubeField.Name"))
            Else
                ComponentName = CStr(GetProperty(c & "_SourceName"))
            End If
            If String.IsNullOrEmpty(ComponentName) Then Continue For

            Dim PF As PivotField = Nothing

            Dim CubeField As CubeField = Nothing
            If isOLAP Then

                If Not cubeFields.TryGetValue(ComponentName, CubeField) Then
                    Continue For
                End If
                Try
                    CubeField.Orientation = CType(orientation, _
                      XlPivotFieldOrientation)

                    With CubeField.PivotFields
                        PF = CType(.Item(.Count), _
                          PivotField)
                    End With

                Catch ex As _
                  System.Runtime.InteropServices.COMException
                    Continue For
                End Try

            Else

                If Not rawFields.TryGetValue(ComponentName, PF) Then
                    Continue For
                End If

                Try
                    PF.Orientation = CType(orientation, _
                      XlPivotFieldOrientation)
                Catch ex As _
                  System.Runtime.InteropServices.COMException
                    Continue For
                End Try

            End If
            Dim caption As String = CStr(GetProperty(c _
              & "_Caption"))
            If Not String.IsNullOrEmpty(caption) Then
                PF.Caption = caption
            End If
            ' Unlike the page fields, this path reads "_Position" on both the OLAP and the regular
            ' path.
            Dim position As Object = GetProperty(c & "_Position")
            If Not position Is Nothing AndAlso TypeOf position Is Double _
              AndAlso CInt(position) > 0 Then
                Select Case orientation
                    Case XlPivotFieldOrientation.xlColumnField
                        columns(CInt(position)) = PF
                    Case XlPivotFieldOrientation.xlRowField
                        rows(CInt(position)) = PF
                End Select
            End If
            ' The range formatting is applied even when the field has no valid saved position.
            Dim PFR As Excel.Range = PF.DataRange
            Select Case orientation
                Case XlPivotFieldOrientation.xlColumnField
                    LoadObjectProperties(PFR, _
                      Properties.PivotFieldColumnRange, c, "_", Nothing)
                Case XlPivotFieldOrientation.xlRowField

                    LoadObjectProperties(PFR, _
                      Properties.PivotFieldRowRange, c, "_", Nothing)
            End Select
        Next
        ' Column fields are numbered 1..n in ascending order of their saved positions, through
        ' CubeField.Position on OLAP pivots.
        index = 0
        For Each PF As PivotField In columns.Values
            index += 1
            If isOLAP Then
                PF.CubeField.Position = index
            Else
                PF.Position = index
            End If
        Next
        ' Row fields are numbered the same way, starting again at 1.
        index = 0
        For Each PF As PivotField In rows.Values
            index += 1
            If isOLAP Then
                PF.CubeField.Position = index
            Else
                PF.Position = index

            End If
        Next
    End Sub


#End Region

#End Region

#End Region

End Class

End Namespace
