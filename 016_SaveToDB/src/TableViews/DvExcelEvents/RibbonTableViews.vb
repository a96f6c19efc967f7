Imports System.Globalization
Imports Galtario.ExcelRibbon
Imports Excel = Microsoft.Office.Interop.Excel

Namespace TableViews.DvExcelEvents
''' <summary>
''' The TableViews ribbon: one MyRibbonControl for each control id of the ribbon XML that the code names.
''' </summary>
Friend Class RibbonTableViews
    Inherits MyRibbonBase

    Friend Property Application As Excel.Application
    Friend Property AddInCultureInfo As CultureInfo
    ''' <summary>True when the ribbon is the TableViews product's own, not a part of the SaveToDB ribbon.</summary>
    Friend Property IsTableViews As Boolean
    Friend Property LastListObject As DvListObject

    ''' <summary>
    ''' Each string passed to CreateRibbonControl is the id of a control in the ribbon XML named by
    ''' ribbonXmlResourceName. The property that receives the control has the same name as that id.
    ''' </summary>
    Friend Sub New(ByVal ribbonXmlResourceName As String)
        MyBase.New(ribbonXmlResourceName)
        DropDownTableView = CreateRibbonControl("DropDownTableView")
        LabelTableView = CreateRibbonControl("LabelTableView")
        ButtonShowAll = CreateRibbonControl("ButtonShowAll")
        ButtonSave = CreateRibbonControl("ButtonSave")
        ButtonCopyAndInsertRows = CreateRibbonControl("ButtonCopyAndInsertRows")
        ButtonOrganizeTableViews = CreateRibbonControl("ButtonOrganizeTableViews")
        ButtonTableViewsDialog = CreateRibbonControl("ButtonTableViewsDialog")
        ButtonAddWindowRight = CreateRibbonControl("ButtonAddWindowRight")
        ButtonAddWindowLeft = CreateRibbonControl("ButtonAddWindowLeft")
        ButtonAddWindowTop = CreateRibbonControl("ButtonAddWindowTop")
        ButtonAddWindowBottom = CreateRibbonControl("ButtonAddWindowBottom")
        ButtonArrangeWindows = CreateRibbonControl("ButtonArrangeWindows")
        ' Groups are created the same way as buttons, so the code can reach a whole group through
        ' a MyRibbonControl as well.
        GroupData = CreateRibbonControl("GroupData")
        GroupView = CreateRibbonControl("GroupView")
        GroupDesign = CreateRibbonControl("GroupDesign")
    End Sub

    ''' <summary>
    ''' These read-only auto-properties can be set only in the constructor, so the set of controls
    ''' is fixed once the ribbon object exists.
    ''' </summary>
    Friend ReadOnly Property DropDownTableView As MyRibbonControl
    Friend ReadOnly Property LabelTableView As MyRibbonControl
    Friend ReadOnly Property ButtonShowAll As MyRibbonControl
    Friend ReadOnly Property ButtonSave As MyRibbonControl
    Friend ReadOnly Property ButtonCopyAndInsertRows As MyRibbonControl
    Friend ReadOnly Property ButtonOrganizeTableViews As MyRibbonControl
    Friend ReadOnly Property ButtonTableViewsDialog As MyRibbonControl
    Friend ReadOnly Property ButtonAddWindowRight As MyRibbonControl
    Friend ReadOnly Property ButtonAddWindowLeft As MyRibbonControl
    Friend ReadOnly Property ButtonAddWindowTop As MyRibbonControl
    Friend ReadOnly Property ButtonAddWindowBottom As MyRibbonControl
    Friend ReadOnly Property ButtonArrangeWindows As MyRibbonControl
    Friend ReadOnly Property GroupData As MyRibbonControl
    Friend ReadOnly Property GroupView As MyRibbonControl
    Friend ReadOnly Property GroupDesign As MyRibbonControl

End Class
End Namespace
