''' <summary>
''' The client that talks to the shop at AppSettings.ServerUrl.
''' </summary>
Public Class HttpSession

    ''' <summary>
    ''' Sends one request and returns the answer's text, whatever its HTTP status. Throws when no
    ''' server answers. A timeout of -1 waits without limit.
    ''' </summary>
    Public Function SendHttpRequest(ByVal url As String, ByVal method As String, ByVal postData As String, ByVal allowRedirect As Boolean, ByVal keepAlive As Boolean, ByVal timeout As Integer, ByVal retries As Integer, ByVal referer As String, ByVal isAjax As Boolean, ByVal extraHeaders As String, ByVal noCache As Boolean) As String
        Dim request As HttpWebRequest
        Dim data() As Byte
        Dim response As WebResponse

        request = CType(WebRequest.Create(New Uri(New Uri(AppSettings.ServerUrl), url)), HttpWebRequest)
        request.Method = method
        request.AllowAutoRedirect = allowRedirect
        request.Timeout = timeout
        If referer <> "" Then
            request.Referer = referer
        End If
        If postData IsNot Nothing Then
            data = Encoding.UTF8.GetBytes(postData)
            request.ContentType = "application/x-www-form-urlencoded"
            Using stream As Stream = request.GetRequestStream()
                stream.Write(data, 0, data.Length)
            End Using
        End If
        Try
            response = request.GetResponse()
        Catch ex As WebException When ex.Response IsNot Nothing
            response = ex.Response
        End Try
        Using reader As New StreamReader(response.GetResponseStream())
            Return reader.ReadToEnd()
        End Using
    End Function

End Class
