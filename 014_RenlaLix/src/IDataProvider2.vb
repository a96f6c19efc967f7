''' <summary>
''' Provides method to initialize the data providser.
''' </summary>
<System.Runtime.InteropServices.Guid("58451B0E-10A7-44E4-B91A-A06E42A95578"), System.Runtime.InteropServices.ComVisible(True)> _
Public Interface IDataProvider2
  Inherits IDataProvider

  ''' <summary>
  ''' Initializes the data provider.
  ''' </summary>
  ''' <param name="settings">Specifies dictionary containing the same settings as the Excel_Workbook.Names() collection in the Excel_Workbook connected to the RTD server. Dictionary also contains the following objects defining the data server and the workbook to which it is connected:
  ''' The following keys are defined:
  '''    String   "data_directory" - the directory used by RTD server to create files containing the data input for map types defined with IDataProvider(.NET) or DataPath-TagPath(XML) if the directory is not redirected to the InputCsvDirectory in Excel_Workbook.Names(). Files are created outside of this module to avoid any possible issues from IDataProvider implementer locking the file for any period of time even if IDataProvider implementer is unable to process the file due to changes in the source.
  '''    DataProvider  reserved key
  '''    String  "rtd_delayed", "rtd_externalapp", "rtd_historical"
  '''   ExcelWorkbook  "rtd_workbook"
  '''   ExcelApplication, Only when rtd_externalapp is not defined(IDataProvider2 only) "rtd_application" For .NET provider, rtd_application variable is passed by reference, so the provider can disconnect from Excel on xlExit event by setting this to null.</param>
  ''' <remarks>The function is invoked when a data provider is loaded by the Stock Option RTD Server.</remarks>
  Sub Initialize(ByVal settings As IDictionary(Of String, Object))

End Interface
