''' <summary>
''' Do not change the GUID! Build to COM.
''' </summary>
''' <remarks></remarks>
<System.Runtime.InteropServices.Guid("58451B0E-10A7-44E4-B91A-A06E42A95575")>
<System.Runtime.InteropServices.ComVisible(True)>
Public Interface IDataProvider
    ''' <summary>
    ''' Returns the cache file name for the request, or Nothing when no symbol is given.
    ''' </summary>
    Function GetDataKey(keys As IList(Of String)) As String
    ''' <summary>
    ''' Returns 0 when values were filled, a negative code otherwise.
    ''' </summary>
    Function GetDataFromFile(ByVal keys As IList(Of String), ByVal values As IDictionary(Of String, Object), ByVal fileName As String) As Integer
    Function GetDataUrl(ByVal keys As IList(Of String)) As String
End Interface
