Imports Galtario.ExcelRibbon
Imports TableViews.DvExcelEvents

Namespace SaveToDB.DbExcelEvents
''' <summary>
''' The SaveToDB ribbon, which holds the TableViews groups too, so ThisAddIn passes it to the TableViews modules.
''' </summary>
Friend Class RibbonSaveToDB
    Inherits RibbonTableViews

    ''' <summary>
    ''' An array property that this class never assigns, so it stays Nothing until other code sets
    ''' it. It is separate from the ComboBoxParameter1 to ComboBoxParameter6 properties created in
    ''' the constructor.
    ''' </summary>
    Friend Property ComboBoxParameters As MyRibbonControl()
    ''' <summary>
    ''' Like ComboBoxParameters, an array that stays Nothing until other code sets it; it is
    ''' separate from the DropDownParameter1 to DropDownParameter6 properties.
    ''' </summary>
    Friend Property DropDownParameters As MyRibbonControl()
    ''' <summary>
    ''' A plain read-write flag that defaults to False; nothing in this class reads or sets it.
    ''' </summary>
    Friend Property IsDbRibbonActive As Boolean

    ''' <summary>
    ''' The resource name is passed unchanged to the base constructor. Visual Basic requires
    ''' MyBase.New as the first statement, so the base object exists before any inherited
    ''' CreateRibbonControl call below.
    ''' </summary>
    Friend Sub New(ByVal ribbonXmlResourceName As String)
        MyBase.New(ribbonXmlResourceName)
        ' Each call passes the same text as the name of the property it fills. ReadOnly
        ' auto-properties can be assigned only in a constructor, so adding a control needs both a
        ' line here and a property below.
        GroupSaveToDB = CreateRibbonControl("GroupSaveToDB")
        GroupTableData = CreateRibbonControl("GroupTableData")
        GroupQueryList = CreateRibbonControl("GroupQueryList")
        GroupQueryParameters = CreateRibbonControl("GroupQueryParameters")
        GroupInfo = CreateRibbonControl("GroupInfo")
        GroupHelp = CreateRibbonControl("GroupHelp")
        ' Save buttons: four plain and merge variants, then table, sheet and workbook scopes, then
        ' two DataAs buttons.
        ButtonDbSave = CreateRibbonControl("ButtonDbSave")
        ButtonDbSaveSQL = CreateRibbonControl("ButtonDbSaveSQL")
        ButtonDbSaveByMerge = CreateRibbonControl("ButtonDbSaveByMerge")
        ButtonDbSaveByMergeSQL = CreateRibbonControl("ButtonDbSaveByMergeSQL")
        ButtonDbSaveTable = CreateRibbonControl("ButtonDbSaveTable")
        ButtonDbSaveSheet = CreateRibbonControl("ButtonDbSaveSheet")
        ButtonDbSaveWorkbook = CreateRibbonControl("ButtonDbSaveWorkbook")
        ButtonDbSaveTableDataAs = CreateRibbonControl("ButtonDbSaveTableDataAs")
        ButtonDbSaveQueryDataAs = CreateRibbonControl("ButtonDbSaveQueryDataAs")
        ' Four filter buttons; ButtonFilterClear is created last in the group.
        ButtonFilterNewAndChangedRows = CreateRibbonControl("ButtonFilterNewAndChangedRows")
        ButtonFilterNewRows = CreateRibbonControl("ButtonFilterNewRows")
        ButtonFilterChangedRows = CreateRibbonControl("ButtonFilterChangedRows")
        ButtonFilterClear = CreateRibbonControl("ButtonFilterClear")
        ' Five load buttons, parallel to the table, sheet and workbook save buttons above, with
        ' one extra ButtonDbLoadTableFull.
        ButtonDbLoad = CreateRibbonControl("ButtonDbLoad")
        ButtonDbLoadTable = CreateRibbonControl("ButtonDbLoadTable")
        ButtonDbLoadTableFull = CreateRibbonControl("ButtonDbLoadTableFull")
        ButtonDbLoadSheet = CreateRibbonControl("ButtonDbLoadSheet")
        ButtonDbLoadWorkbook = CreateRibbonControl("ButtonDbLoadWorkbook")
        ' The two configure buttons and the actions menu are created between the load buttons and
        ' the query list controls.
        ButtonConfigureQuery = CreateRibbonControl("ButtonConfigureQuery")
        ButtonConfigureParameters = CreateRibbonControl("ButtonConfigureParameters")
        MenuActions = CreateRibbonControl("MenuActions")
        ' The query list group has a label, a drop-down, and reload and configure buttons.
        LabelQueryList = CreateRibbonControl("LabelQueryList")
        DropDownQueryList = CreateRibbonControl("DropDownQueryList")
        ButtonReloadQueryList = CreateRibbonControl("ButtonReloadQueryList")
        ButtonConfigureQueryList = CreateRibbonControl("ButtonConfigureQueryList")
        ' Six numbered combo boxes, followed by six drop-downs with the same numbers 1 to 6,
        ' twelve parameter controls in all.
        ComboBoxParameter1 = CreateRibbonControl("ComboBoxParameter1")
        ComboBoxParameter2 = CreateRibbonControl("ComboBoxParameter2")
        ComboBoxParameter3 = CreateRibbonControl("ComboBoxParameter3")
        ComboBoxParameter4 = CreateRibbonControl("ComboBoxParameter4")
        ComboBoxParameter5 = CreateRibbonControl("ComboBoxParameter5")
        ComboBoxParameter6 = CreateRibbonControl("ComboBoxParameter6")
        ' The drop-down numbering matches the combo boxes, so each index from 1 to 6 has one
        ' control of each kind.
        DropDownParameter1 = CreateRibbonControl("DropDownParameter1")
        DropDownParameter2 = CreateRibbonControl("DropDownParameter2")
        DropDownParameter3 = CreateRibbonControl("DropDownParameter3")
        DropDownParameter4 = CreateRibbonControl("DropDownParameter4")
        DropDownParameter5 = CreateRibbonControl("DropDownParameter5")
        DropDownParameter6 = CreateRibbonControl("DropDownParameter6")
        ' The dialog button is created after all twelve numbered parameter controls.
        ButtonParameterDialog = CreateRibbonControl("ButtonParameterDialog")
        ' Wizard controls: connect, publish, merge and change-connection buttons, then framework,
        ' format, form, pivot and window menus with their buttons.
        MenuWizards = CreateRibbonControl("MenuWizards")
        ButtonConnectToDB = CreateRibbonControl("ButtonConnectToDB")
        ButtonConnectPivotToDB = CreateRibbonControl("ButtonConnectPivotToDB")
        ButtonPublishToDB = CreateRibbonControl("ButtonPublishToDB")
        ButtonMergeToDB = CreateRibbonControl("ButtonMergeToDB")
        ButtonChangeConnection = CreateRibbonControl("ButtonChangeConnection")
        ButtonManageFramework = CreateRibbonControl("ButtonManageFramework")
        ButtonMakeFrameworkWorkbook = CreateRibbonControl("ButtonMakeFrameworkWorkbook")
        ButtonManageFormats = CreateRibbonControl("ButtonManageFormats")
        MenuWorkbookTemplates = CreateRibbonControl("MenuWorkbookTemplates")
        MenuFormWizard = CreateRibbonControl("MenuFormWizard")
        ' Each add button is paired with a remove button: table cursor and form fields.
        ButtonAddTableCursor = CreateRibbonControl("ButtonAddTableCursor")
        ButtonRemoveTableCursor = CreateRibbonControl("ButtonRemoveTableCursor")
        ButtonAddFormFields = CreateRibbonControl("ButtonAddFormFields")
        ButtonRemoveFormFields = CreateRibbonControl("ButtonRemoveFormFields")
        ButtonCleanNamedCells = CreateRibbonControl("ButtonCleanNamedCells")
        MenuPivotWizard = CreateRibbonControl("MenuPivotWizard")
        ButtonCleanPivotItems = CreateRibbonControl("ButtonCleanPivotItems")
        MenuWindowWizard = CreateRibbonControl("MenuWindowWizard")
        MenuAddWindow = CreateRibbonControl("MenuAddWindow")
        ' MenuExternalTools is created first; after it, each tool's menu is created directly
        ' before its own buttons.
        MenuExternalTools = CreateRibbonControl("MenuExternalTools")
        MenuRealTimeToDB = CreateRibbonControl("MenuRealTimeToDB")
        ' ButtonRealTimeToDBStart has a 32 variant created right after it; ConnectionManager and
        ' SqlCmd follow the same pairing, while WebCmd has a single Start button.
        ButtonRealTimeToDBStart = CreateRibbonControl("ButtonRealTimeToDBStart")
        ButtonRealTimeToDB32Start = CreateRibbonControl("ButtonRealTimeToDB32Start")
        ButtonRealTimeToDBDataWorkbook = CreateRibbonControl("ButtonRealTimeToDBDataWorkbook")
        ButtonRealTimeToDBConfigWorkbook = CreateRibbonControl("ButtonRealTimeToDBConfigWorkbook")
        ButtonRealTimeToDBHelp = CreateRibbonControl("ButtonRealTimeToDBHelp")
        ButtonRealTimeToDBRegister = CreateRibbonControl("ButtonRealTimeToDBRegister")
        ' ButtonProviderManagerStart is created within the RealTimeToDB run, between its Register
        ' button and MenuRealTimeToExcel.
        ButtonProviderManagerStart = CreateRibbonControl("ButtonProviderManagerStart")
        ' MenuRealTimeToExcel has Help and Register buttons but no Start button.
        MenuRealTimeToExcel = CreateRibbonControl("MenuRealTimeToExcel")
        ButtonRealTimeToExcelHelp = CreateRibbonControl("ButtonRealTimeToExcelHelp")
        ButtonRealTimeToExcelRegister = CreateRibbonControl("ButtonRealTimeToExcelRegister")
        MenuConnectionManager = CreateRibbonControl("MenuConnectionManager")
        ButtonConnectionManagerStart = CreateRibbonControl("ButtonConnectionManagerStart")
        ButtonConnectionManager32Start = CreateRibbonControl("ButtonConnectionManager32Start")
        ButtonConnectionManagerHelp = CreateRibbonControl("ButtonConnectionManagerHelp")
        ' MenuSqlCmd is followed by four buttons: Start, the 32 variant of Start, Help and
        ' Register.
        MenuSqlCmd = CreateRibbonControl("MenuSqlCmd")
        ButtonSqlCmdStart = CreateRibbonControl("ButtonSqlCmdStart")
        ButtonSqlCmd32Start = CreateRibbonControl("ButtonSqlCmd32Start")
        ButtonSqlCmdHelp = CreateRibbonControl("ButtonSqlCmdHelp")
        ButtonSqlCmdRegister = CreateRibbonControl("ButtonSqlCmdRegister")
        ' MenuWebCmd is followed by Start, Help and Register buttons.
        MenuWebCmd = CreateRibbonControl("MenuWebCmd")
        ButtonWebCmdStart = CreateRibbonControl("ButtonWebCmdStart")
        ButtonWebCmdHelp = CreateRibbonControl("ButtonWebCmdHelp")
        ButtonWebCmdRegister = CreateRibbonControl("ButtonWebCmdRegister")
        ' Options are two buttons and three check boxes.
        ButtonOptions = CreateRibbonControl("ButtonOptions")
        ButtonExcelOptions = CreateRibbonControl("ButtonExcelOptions")
        CheckBoxHideAdvancedMenuItems = CreateRibbonControl("CheckBoxHideAdvancedMenuItems")
        CheckBoxShowTaskPanes = CreateRibbonControl("CheckBoxShowTaskPanes")
        CheckBoxShowEditor = CreateRibbonControl("CheckBoxShowEditor")
        ' Help and product information controls follow, ending with the About button and a label.
        ButtonHelp = CreateRibbonControl("ButtonHelp")
        ButtonViewHelp = CreateRibbonControl("ButtonViewHelp")
        ButtonOnlineHelp = CreateRibbonControl("ButtonOnlineHelp")
        ButtonSupport = CreateRibbonControl("ButtonSupport")
        ButtonVisitWebsite = CreateRibbonControl("ButtonVisitWebsite")
        ButtonWorkbookInfo = CreateRibbonControl("ButtonWorkbookInfo")
        ButtonPurchase = CreateRibbonControl("ButtonPurchase")
        ButtonRegisterProduct = CreateRibbonControl("ButtonRegisterProduct")
        ButtonRateProduct = CreateRibbonControl("ButtonRateProduct")
        ButtonCheckUpdates = CreateRibbonControl("ButtonCheckUpdates")
        ButtonAbout = CreateRibbonControl("ButtonAbout")
        LabelCopyrightInfo3 = CreateRibbonControl("LabelCopyrightInfo3")
        ' The last two controls carry the TableViews prefix but are created in this constructor,
        ' the same way as the others.
        ButtonTableViewsCheckUpdates = CreateRibbonControl("ButtonTableViewsCheckUpdates")
        MenuTableViewsLanguage = CreateRibbonControl("MenuTableViewsLanguage")
    End Sub

    ''' <summary>
    ''' 108 read-only properties are declared here, one for each CreateRibbonControl call above. A
    ''' property whose constructor line is removed stays Nothing.
    ''' </summary>
    Friend ReadOnly Property GroupSaveToDB As MyRibbonControl
    Friend ReadOnly Property GroupTableData As MyRibbonControl
    Friend ReadOnly Property GroupQueryList As MyRibbonControl
    Friend ReadOnly Property GroupQueryParameters As MyRibbonControl
    Friend ReadOnly Property GroupInfo As MyRibbonControl
    Friend ReadOnly Property GroupHelp As MyRibbonControl
    ''' <summary>
    ''' The save button properties are declared in the same order as they are created in the
    ''' constructor.
    ''' </summary>
    Friend ReadOnly Property ButtonDbSave As MyRibbonControl
    Friend ReadOnly Property ButtonDbSaveSQL As MyRibbonControl
    Friend ReadOnly Property ButtonDbSaveByMerge As MyRibbonControl
    Friend ReadOnly Property ButtonDbSaveByMergeSQL As MyRibbonControl
    Friend ReadOnly Property ButtonDbSaveTable As MyRibbonControl
    Friend ReadOnly Property ButtonDbSaveSheet As MyRibbonControl
    Friend ReadOnly Property ButtonDbSaveWorkbook As MyRibbonControl
    Friend ReadOnly Property ButtonDbSaveTableDataAs As MyRibbonControl
    Friend ReadOnly Property ButtonDbSaveQueryDataAs As MyRibbonControl
    Friend ReadOnly Property ButtonFilterNewAndChangedRows As MyRibbonControl
    Friend ReadOnly Property ButtonFilterNewRows As MyRibbonControl
    Friend ReadOnly Property ButtonFilterChangedRows As MyRibbonControl
    Friend ReadOnly Property ButtonFilterClear As MyRibbonControl
    ''' <summary>
    ''' The load button properties follow the save and filter buttons, in the same order as the
    ''' constructor.
    ''' </summary>
    Friend ReadOnly Property ButtonDbLoad As MyRibbonControl
    Friend ReadOnly Property ButtonDbLoadTable As MyRibbonControl
    Friend ReadOnly Property ButtonDbLoadTableFull As MyRibbonControl
    Friend ReadOnly Property ButtonDbLoadSheet As MyRibbonControl
    Friend ReadOnly Property ButtonDbLoadWorkbook As MyRibbonControl
    Friend ReadOnly Property ButtonConfigureQuery As MyRibbonControl
    Friend ReadOnly Property ButtonConfigureParameters As MyRibbonControl
    Friend ReadOnly Property MenuActions As MyRibbonControl
    Friend ReadOnly Property LabelQueryList As MyRibbonControl
    Friend ReadOnly Property DropDownQueryList As MyRibbonControl
    Friend ReadOnly Property ButtonReloadQueryList As MyRibbonControl
    Friend ReadOnly Property ButtonConfigureQueryList As MyRibbonControl
    ''' <summary>
    ''' The combo box properties 1 to 6 come before the drop-down properties 1 to 6, matching the
    ''' creation order.
    ''' </summary>
    Friend ReadOnly Property ComboBoxParameter1 As MyRibbonControl
    Friend ReadOnly Property ComboBoxParameter2 As MyRibbonControl
    Friend ReadOnly Property ComboBoxParameter3 As MyRibbonControl
    Friend ReadOnly Property ComboBoxParameter4 As MyRibbonControl
    Friend ReadOnly Property ComboBoxParameter5 As MyRibbonControl
    Friend ReadOnly Property ComboBoxParameter6 As MyRibbonControl
    Friend ReadOnly Property DropDownParameter1 As MyRibbonControl
    Friend ReadOnly Property DropDownParameter2 As MyRibbonControl
    Friend ReadOnly Property DropDownParameter3 As MyRibbonControl
    Friend ReadOnly Property DropDownParameter4 As MyRibbonControl
    Friend ReadOnly Property DropDownParameter5 As MyRibbonControl
    Friend ReadOnly Property DropDownParameter6 As MyRibbonControl
    Friend ReadOnly Property ButtonParameterDialog As MyRibbonControl
    ''' <summary>
    ''' The wizard and window menu properties follow the query parameter controls.
    ''' </summary>
    Friend ReadOnly Property MenuWizards As MyRibbonControl
    Friend ReadOnly Property ButtonConnectToDB As MyRibbonControl
    Friend ReadOnly Property ButtonConnectPivotToDB As MyRibbonControl
    Friend ReadOnly Property ButtonPublishToDB As MyRibbonControl
    Friend ReadOnly Property ButtonMergeToDB As MyRibbonControl
    Friend ReadOnly Property ButtonChangeConnection As MyRibbonControl
    Friend ReadOnly Property ButtonManageFramework As MyRibbonControl
    Friend ReadOnly Property ButtonMakeFrameworkWorkbook As MyRibbonControl
    Friend ReadOnly Property ButtonManageFormats As MyRibbonControl
    Friend ReadOnly Property MenuWorkbookTemplates As MyRibbonControl
    Friend ReadOnly Property MenuFormWizard As MyRibbonControl
    Friend ReadOnly Property ButtonAddTableCursor As MyRibbonControl
    Friend ReadOnly Property ButtonRemoveTableCursor As MyRibbonControl
    Friend ReadOnly Property ButtonAddFormFields As MyRibbonControl
    Friend ReadOnly Property ButtonRemoveFormFields As MyRibbonControl
    Friend ReadOnly Property ButtonCleanNamedCells As MyRibbonControl
    Friend ReadOnly Property MenuPivotWizard As MyRibbonControl
    Friend ReadOnly Property ButtonCleanPivotItems As MyRibbonControl
    Friend ReadOnly Property MenuWindowWizard As MyRibbonControl
    Friend ReadOnly Property MenuAddWindow As MyRibbonControl
    ''' <summary>
    ''' The external tool properties keep each menu followed by its buttons, as in the constructor.
    ''' </summary>
    Friend ReadOnly Property MenuExternalTools As MyRibbonControl
    Friend ReadOnly Property MenuRealTimeToDB As MyRibbonControl
    Friend ReadOnly Property ButtonRealTimeToDBStart As MyRibbonControl
    Friend ReadOnly Property ButtonRealTimeToDB32Start As MyRibbonControl
    Friend ReadOnly Property ButtonRealTimeToDBDataWorkbook As MyRibbonControl
    Friend ReadOnly Property ButtonRealTimeToDBConfigWorkbook As MyRibbonControl
    Friend ReadOnly Property ButtonRealTimeToDBHelp As MyRibbonControl
    Friend ReadOnly Property ButtonRealTimeToDBRegister As MyRibbonControl
    Friend ReadOnly Property ButtonProviderManagerStart As MyRibbonControl
    Friend ReadOnly Property MenuRealTimeToExcel As MyRibbonControl
    Friend ReadOnly Property ButtonRealTimeToExcelHelp As MyRibbonControl
    Friend ReadOnly Property ButtonRealTimeToExcelRegister As MyRibbonControl
    Friend ReadOnly Property MenuConnectionManager As MyRibbonControl
    Friend ReadOnly Property ButtonConnectionManagerStart As MyRibbonControl
    Friend ReadOnly Property ButtonConnectionManager32Start As MyRibbonControl
    Friend ReadOnly Property ButtonConnectionManagerHelp As MyRibbonControl
    Friend ReadOnly Property MenuSqlCmd As MyRibbonControl
    Friend ReadOnly Property ButtonSqlCmdStart As MyRibbonControl
    Friend ReadOnly Property ButtonSqlCmd32Start As MyRibbonControl
    Friend ReadOnly Property ButtonSqlCmdHelp As MyRibbonControl
    Friend ReadOnly Property ButtonSqlCmdRegister As MyRibbonControl
    Friend ReadOnly Property MenuWebCmd As MyRibbonControl
    Friend ReadOnly Property ButtonWebCmdStart As MyRibbonControl
    Friend ReadOnly Property ButtonWebCmdHelp As MyRibbonControl
    Friend ReadOnly Property ButtonWebCmdRegister As MyRibbonControl
    ''' <summary>
    ''' The options, help and information properties come last, apart from the two TableViews
    ''' controls.
    ''' </summary>
    Friend ReadOnly Property ButtonOptions As MyRibbonControl
    Friend ReadOnly Property ButtonExcelOptions As MyRibbonControl
    Friend ReadOnly Property CheckBoxHideAdvancedMenuItems As MyRibbonControl
    Friend ReadOnly Property CheckBoxShowTaskPanes As MyRibbonControl
    Friend ReadOnly Property CheckBoxShowEditor As MyRibbonControl
    Friend ReadOnly Property ButtonHelp As MyRibbonControl
    Friend ReadOnly Property ButtonViewHelp As MyRibbonControl
    Friend ReadOnly Property ButtonOnlineHelp As MyRibbonControl
    Friend ReadOnly Property ButtonSupport As MyRibbonControl
    Friend ReadOnly Property ButtonVisitWebsite As MyRibbonControl
    Friend ReadOnly Property ButtonWorkbookInfo As MyRibbonControl
    Friend ReadOnly Property ButtonPurchase As MyRibbonControl
    Friend ReadOnly Property ButtonRegisterProduct As MyRibbonControl
    Friend ReadOnly Property ButtonRateProduct As MyRibbonControl
    Friend ReadOnly Property ButtonCheckUpdates As MyRibbonControl
    Friend ReadOnly Property ButtonAbout As MyRibbonControl
    Friend ReadOnly Property LabelCopyrightInfo3 As MyRibbonControl
    ''' <summary>
    ''' The two TableViews properties close the list, matching the last two constructor lines.
    ''' </summary>
    Friend ReadOnly Property ButtonTableViewsCheckUpdates As MyRibbonControl
    Friend ReadOnly Property MenuTableViewsLanguage As MyRibbonControl

End Class
End Namespace
