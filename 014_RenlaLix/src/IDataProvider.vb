''' <summary>
''' Provides method to create data URL and to read data from the data file loaded by the Stock Option RTD Server.
''' </summary>
<System.Runtime.InteropServices.ComImport(), System.Runtime.InteropServices.Guid("58451B0E-10A7-44E4-B91A-A06E42A95575"), System.Runtime.InteropServices.TypeIdentifier()> _
Public Interface IDataProvider
  ''' <summary>
  ''' Creates the name of the file in which data is retrieved by the Stock Option RTD Server from the data source. Each file is shared by all RTD requests that ask for the options with the same underlying symbol and expiration dates.
  ''' </summary>
  ''' <param name="keys">The keys supplied to the Stock Option RTD Server by the RTD call (keys(0), keys(1)).</param>
  ''' <returns>The name of the file to be created by the Stock Option RTD Server in the directory specified by Data_Directory name.</returns>
  ''' <remarks>The function is invoked by the Stock Option RTD Server for every new RTD request. The file is created outside of this module to avoid any possible issues from IDataProvider implementer locking the file for any period of time even if IDataProvider implementer is unable to process the file due to changes in the source.</remarks>
  Function GetDataKey(ByVal keys As IList(Of String)) As String

  ''' <summary>
  ''' Reads the data file created by the Stock Option RTD Server and provides the real-time values to the Stock Option RTD Server.
  ''' </summary>
  ''' <param name="keys">The keys supplied to the Stock Option RTD Server by the RTD call (keys(0), keys(1)).</param>
  ''' <param name="values">A dictionary of key-value pairs representing the real-time data to be provided back to Excel by the RTD server.</param>
  ''' <param name="fileName">The full name of the option file to be read by the IDataProvider implementer.</param>
  ''' <returns>Zero in case of successful execution of the function, or a non-zero result code. The RTD function returns error code to Excel if non-zero value is returned from the function.</returns>
  ''' <remarks>The function is invoked by the Stock Option RTD Server when a new file has been created by the Stock Option RTD Server or when an existing file has been modified by the Stock Option RTD Server.</remarks>
  Function GetDataFromFile(ByVal keys As IList(Of String), ByVal values As IDictionary(Of String, Object), ByVal fileName As String) As Integer

  ''' <summary>
  ''' Creates the data URL to be used by the Stock Option RTD Server to retrieve the data for the specified request.
  ''' </summary>
  ''' <param name="keys">The keys supplied to the Stock Option RTD Server by the RTD call (keys(0), keys(1)).</param>
  ''' <returns>The data source URL that can be used by HttpWebRequest.Create(uri As String).</returns>
  ''' <remarks>The function is invoked by the Stock Option RTD Server when a new file has to be created.</remarks>
  Function GetDataUrl(ByVal keys As IList(Of String)) As String

End Interface
