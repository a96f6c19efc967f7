Namespace SaveToDB
Partial Public Class ThisAddIn

	' 1.2 : Ribbon is built by CreateRibbonExtensibilityObject at addin startup
	' Replace the ribbon object with our custom one
	Private MyRibbon As DbExcelEvents.RibbonSaveToDB

End Class
End Namespace
