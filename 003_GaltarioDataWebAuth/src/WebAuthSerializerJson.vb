Imports System.IO
Imports System.Runtime.Serialization.Json
Imports System.Text

''' <summary>
''' Writes IAuthData objects as JSON with their type name ("__type"), and reads them back.
''' </summary>
Friend Class WebAuthSerializerJson
    Implements IWebAuthSerializer

    ''' <summary>
    ''' Declared with Object as the root type and the five auth classes as known types, so
    ''' WriteObject records the concrete class in "__type" and ReadObject can rebuild that class.
    ''' </summary>
    Private Shared ReadOnly Serializer As New DataContractJsonSerializer(GetType(Object),
        {GetType(AuthDataNone), GetType(AuthDataWindows), GetType(AuthDataForms), GetType(AuthDataOAuth1), GetType(AuthDataOAuth2)})

    ''' <summary>
    ''' The JSON is decoded as UTF-8 bytes; a root object that is not an IAuthData comes back as
    ''' Nothing through TryCast instead of raising an error.
    ''' </summary>
    Friend Function ReadObject(authData As String) As IAuthData Implements IWebAuthSerializer.ReadObject
        Using ms As New MemoryStream(Encoding.UTF8.GetBytes(authData))
            Return TryCast(Serializer.ReadObject(ms), IAuthData)
        End Using
    End Function

    Friend Function WriteObject(authObject As Object) As String Implements IWebAuthSerializer.WriteObject
        Using ms As New MemoryStream()
            Serializer.WriteObject(ms, authObject)
            ' The serializer writes UTF-8, so decoding the buffer the same way gives the JSON
            ' text.
            Return Encoding.UTF8.GetString(ms.ToArray())
        End Using
    End Function

End Class
