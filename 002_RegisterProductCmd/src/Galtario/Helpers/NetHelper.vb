Imports System.IO
Imports System.Net

Namespace Galtario.Helpers
	Friend NotInheritable Class NetHelper
		Private Sub New()
		End Sub

		''' <summary>
		''' Posts postData (form-encoded) to url through the system's proxy settings; response gets the body. Returns the
		''' HTTP status, or ServiceUnavailable when no server answers.
		''' </summary>
		Friend Shared Function Download(url As Uri, postData As String, ByRef response As String) As HttpStatusCode
			Try
				Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
				request.Method = "POST"
				request.ContentType = "application/x-www-form-urlencoded"
				Dim data As Byte() = Text.Encoding.UTF8.GetBytes(postData)
				request.ContentLength = data.Length
				Using stream As Stream = request.GetRequestStream()
					stream.Write(data, 0, data.Length)
				End Using
				Using webResponse As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
					Using reader As New StreamReader(webResponse.GetResponseStream())
						response = reader.ReadToEnd()
					End Using
					Return webResponse.StatusCode
				End Using
			Catch ex As WebException
				Dim webResponse = TryCast(ex.Response, HttpWebResponse)
				Return If(webResponse Is Nothing, HttpStatusCode.ServiceUnavailable, webResponse.StatusCode)
			End Try
		End Function
	End Class
End Namespace
