' Holds fixed lists of Excel object-model property names, grouped by the kind of object they apply
' to: pivot tables, OLAP pivot tables, pivot fields on each axis, cube fields, and the cell ranges
' of fields. Lists ending in "Base" hold names common to a group, and the other lists hold extra
' names for one variant. A delegate type for mapping an Excel table to string pairs is declared
' alongside.
Imports Microsoft.Office.Interop.Excel

Namespace Galtario.ExcelFormats
Partial Friend NotInheritable Class ExcelTableFormat

    Partial Friend NotInheritable Class Properties
        ''' <summary>
        ''' Each entry matches the name of a property on an Excel PivotTable, so a misspelled entry
        ''' would not correspond to any property.
        ''' </summary>
        Friend Shared PivotTableBase As String() = {
            "GrandTotalName", "ColumnGrand", _
            "DisplayFieldCaptions", "DisplayImmediateItems", "DisplayNullString", _
            "EnableDataValueEditing", "EnableDrilldown", "EnableFieldDialog", _
            "EnableFieldList", "EnableWizard", "EnableWriteback", _
            "ErrorString", "HasAutoFormat", _
            "NullString", _
            "ShowTableStyleColumnHeaders", "ShowTableStyleColumnStripes", _
            "ShowTableStyleLastColumn", "ShowTableStyleRowHeaders", _
            "ShowTableStyleRowStripes", "ShowValuesRow", _
            "SmallGrid", _
            "SortUsingCustomLists", "SubtotalHiddenPageItems", "TotalsAnnotation", _
            "VisualTotals", "VisualTotalsForSets"
        }

        Friend Shared PivotTable As String() = {"FieldListSortAscending"}

        ''' <summary>
        ''' These three names are kept out of the two lists above, in their own list for OLAP-based
        ''' pivot tables.
        ''' </summary>
        Friend Shared PivotTableOLAP As String() = {"DisplayEmptyColumn", "DisplayEmptyRow", "ViewCalculatedMembers"}

        ''' <summary>
        ''' Applies to row and column fields; the Cube and Pivot lists below add names for each
        ''' field kind.
        ''' </summary>
        Friend Shared PivotFieldAxisBase As String() = {
            "SourceName", "Name", "Caption", _
            "DataType", "Orientation", "Position", "EnableItemSelection", _
            "Subtotals", "SubtotalName", "RepeatLabels"
        }

        ''' <summary>
        ''' Name and Caption appear here as well as in the base list, so combining the two lists
        ''' gives duplicate names.
        ''' </summary>
        Friend Shared CubeFieldAxis As String() = {"Name", "Caption", "AllItemsVisible", "IncludeNewItemsInFilter"}

        Friend Shared PivotFieldAxis As String() = {"AllItemsVisible", "IncludeNewItemsInFilter"}

        Friend Shared PivotFieldRow As String() = {
            "LayoutBlankLine", "LayoutCompactRow", "LayoutForm", _
            "LayoutPageBreak", "LayoutSubtotalLocation"
        }

        Friend Shared PivotFieldPageBase As String() = {"SourceName", "Name", "Caption", "Orientation", "EnableItemSelection"}

        Friend Shared CubeFieldPage As String() = {"Name", "Caption", "Position", "EnableMultiplePageItems", "AllItemsVisible", "IncludeNewItemsInFilter"}

        Friend Shared PivotFieldPage As String() = {"Position", "EnableMultiplePageItems", "AllItemsVisible", "IncludeNewItemsInFilter"}

        Friend Shared PivotFieldDataBase As String() = {"SourceName", "Name", "Caption", "Orientation", "Position", "DataType", "NumberFormat"}

        Friend Shared CubeFieldData As String() = {} ' No extra properties to save or restore as none supported

        Friend Shared PivotFieldData As String() = {"Function"}

        Friend Shared PivotFieldDrag As String() = {"DragToColumn", "DragToRow", "DragToPage", "DragToData"}

        Friend Shared PivotFieldAuto As String() = {"AutoSortCustomSubtotal", "AutoSortField", "AutoSortOrder", "AutoSortPivotLine", "AutoShowCount", "AutoShowField", "AutoShowType"}

        ''' <summary>
        ''' Unlike the lists above, these three lists name properties of an Excel Range, such as
        ''' alignment and column width.
        ''' </summary>
        Friend Shared PivotFieldColumnRange As String() = {"HorizontalAlignment"}

        Friend Shared PivotFieldRowRange As String() = {"ColumnWidth"}

        Friend Shared PivotFieldDataRange As String() = {"ColumnWidth"}

        ''' <summary>
        ''' The private constructor stops instances, so the lists are reached only through the
        ''' shared fields.
        ''' </summary>
        Private Sub New()
        End Sub

    End Class

    ''' <summary>
    ''' The delegate receives an Excel table (ListObject) and returns a dictionary from strings to
    ''' strings.
    ''' </summary>
    Public Delegate Function ColumnTranslationDelegate(ByVal lo As ListObject) As IDictionary(Of String, String)

End Class
End Namespace
