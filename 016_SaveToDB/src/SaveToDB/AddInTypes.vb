Imports System.Runtime.InteropServices
Imports Excel = Microsoft.Office.Interop.Excel

Namespace SaveToDB

''' <summary>
''' The VSTO Globals module: the factory and the add-in instance that ThisAddIn publishes at start.
''' </summary>
Friend NotInheritable Class Globals
    ''' <summary>
    ''' The constructor is private so the class cannot be instantiated; all of its members are
    ''' Shared.
    ''' </summary>
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Shared, so every caller in the process reads the same factory; it is Nothing until it is
    ''' assigned.
    ''' </summary>
    Friend Shared Property Factory As Global.Microsoft.Office.Tools.Excel.ApplicationFactory
    ''' <summary>
    ''' Shared like Factory; code that reads it before it is assigned gets Nothing.
    ''' </summary>
    Friend Shared Property ThisAddIn As ThisAddIn
End Class

''' <summary>
''' Called after a change of the active table to refresh the ribbon.
''' </summary>
Friend Delegate Sub UpdateRibbonDelegate()

''' <summary>
''' The COM interface of AddInUtilities for VBA callers.
''' </summary>
<ComVisible(True), InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IAddInUtilities
    ''' <summary>
    ''' InterfaceIsDual lets VBA call these members early-bound or late-bound, so early-bound
    ''' callers depend on the declaration order; reordering or inserting members changes the layout
    ''' those callers were compiled against. Nothing is the default for the table, so a VBA caller
    ''' may omit the argument.
    ''' </summary>
    Sub Save(Optional ByVal ListObject As Excel.ListObject = Nothing)
    Sub SavePivotTable(ByVal PivotTable As Excel.PivotTable)
    Sub SaveByMerge(Optional ByVal ListObject As Excel.ListObject = Nothing)
    Sub SaveAllSheetTables(Optional ByVal Worksheet As Excel.Worksheet = Nothing)
    ''' <summary>
    ''' UseWizard defaults to True, so a VBA call without the second argument passes True.
    ''' </summary>
    Sub SaveAllWorkbookTables(Optional ByVal Workbook As Excel.Workbook = Nothing, Optional ByVal UseWizard As Boolean = True)
    ''' <summary>
    ''' ReloadMetadata and IgnoreChanges both default to False, here and in the three Load variants
    ''' below.
    ''' </summary>
    Sub Load(Optional ByVal ListObject As Excel.ListObject = Nothing, Optional ByVal ReloadMetadata As Boolean = False, Optional ByVal IgnoreChanges As Boolean = False)
    Sub LoadPivotTable(ByVal PivotTable As Excel.PivotTable, Optional ByVal ReloadMetadata As Boolean = False, Optional ByVal IgnoreChanges As Boolean = False)
    Sub LoadAllSheetTables(Optional ByVal Worksheet As Excel.Worksheet = Nothing, Optional ByVal ReloadMetadata As Boolean = False, Optional ByVal IgnoreChanges As Boolean = False)
    Sub LoadAllWorkbookTables(Optional ByVal Workbook As Excel.Workbook = Nothing, Optional ByVal ReloadMetadata As Boolean = False, Optional ByVal IgnoreChanges As Boolean = False, Optional ByVal UseWizard As Boolean = True)
    Sub RebuildCommandTextFromNamedCells(Optional ByVal Worksheet As Excel.Worksheet = Nothing)
    Sub RunCmd(ByVal command As String)
    Sub CopyAndInsertRows(Optional ByVal Range As Excel.Range = Nothing)
    Sub ActivateTab()
    Sub MoveFirst(Optional ByVal ListObject As Excel.ListObject = Nothing)
    Sub MoveLast(Optional ByVal ListObject As Excel.ListObject = Nothing)
    ''' <summary>
    ''' Unlike MoveFirst and MoveLast, MoveNext and MovePrevious return a Boolean to the caller.
    ''' </summary>
    Function MoveNext(Optional ByVal ListObject As Excel.ListObject = Nothing) As Boolean
    Function MovePrevious(Optional ByVal ListObject As Excel.ListObject = Nothing) As Boolean
End Interface

''' <summary>
''' The worksheet functions of XLFunctions.
''' </summary>
<ComVisible(True), InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IXLFunctions
    ''' <summary>
    ''' The first four functions take Object parameters, so a worksheet caller may pass a value of
    ''' any type; the last five take a String code.
    ''' </summary>
    Function OptionCodeFromTOS(OptionCode As Object) As Object
    Function OptionCodeToTOS(OptionCode As Object) As Object
    Function OptionCodeTOS(Symbol As Object, ExpDate As Object, OptionType As Object, Strike As Object) As Object
    Function OptionCode(Symbol As Object, ExpDate As Object, OptionType As Object, Strike As Object) As Object
    Function OptionSymbol(OptionCode As String) As Object
    Function OptionStockSymbol(OptionCode As String) As Object
    Function OptionExpDate(OptionCode As String) As Object
    Function OptionType(OptionCode As String) As Object
    Function OptionStrike(OptionCode As String) As Object
End Interface

End Namespace
