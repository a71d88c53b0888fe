''' <summary>
''' Uploads a local file to Uploadcare's base upload endpoint as a multipart form and turns the
''' returned file identifier into a CDN address, returning Nothing when the file is missing, the
''' status is not OK or the reply cannot be parsed.
''' </summary>
Public Class cUploadCare

    Public Shared Function Envia_Arquivo(ByVal vPath As String) As String

        If cFile.Exists(vPath) = False Then Return Nothing

        Dim vFile As String = System.IO.Path.GetFileName(vPath)
        Dim _key As String = "YOUR_UPLOADCARE_PUB_KEY"

        Dim client As New RestSharp.RestClient("https://upload.uploadcare.com/base/")
        Dim request As New RestSharp.RestRequest(RestSharp.Method.POST)

        request.AddHeader("Content-Type", "multipart/form-data")
        request.AddParameter("UPLOADCARE_PUB_KEY", _key)
        ' The form field is named after the file name, and the JSON reply is keyed by field name,
        ' so the identifier is read back with vFile.
        request.AddFile(vFile, vPath)
        Dim response As RestSharp.RestResponse = CType(client.Execute(request), RestSharp.RestResponse)


        If response.StatusCode = Net.HttpStatusCode.OK Then
            Try
                Dim resJSON As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(response.Content)
                Dim idF As String = CStr(resJSON.Item(vFile))
                Dim url As String = String.Format("https://ucarecdn.com/{0}/", idF)
                Return url
            Catch ex As Exception
                Return Nothing
            End Try
        Else
            Return Nothing
        End If

    End Function

End Class
