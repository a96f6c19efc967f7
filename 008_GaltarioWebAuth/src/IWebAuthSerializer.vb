''' <summary>
''' Converts between a string form and auth data: ReadObject yields an IAuthData, and WriteObject
''' turns an object into a string.
''' </summary>
Friend Interface IWebAuthSerializer
    Function ReadObject(ByVal authData As String) As IAuthData
    Function WriteObject(ByVal authObject As Object) As String
End Interface
