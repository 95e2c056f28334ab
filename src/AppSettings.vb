''' <summary>
''' The program's settings, read from App.config's appSettings under their own names (a missing
''' key leaves the type's default), the values that the jobs keep, and the helpers they call.
''' </summary>
Module AppSettings

    Public ServerUrl As String = ConfigurationManager.AppSettings("ServerUrl")
    Public OrderItemId As String = ConfigurationManager.AppSettings("OrderItemId")
    Public AddressId As String = ConfigurationManager.AppSettings("AddressId")
    Public UrlSuffix As String = ConfigurationManager.AppSettings("UrlSuffix")
    Public Quantity As Integer = CInt(ConfigurationManager.AppSettings("Quantity"))
    Public PaymentMode As Integer = CInt(ConfigurationManager.AppSettings("PaymentMode"))
    ' The file holds a time of day, taken as today's.
    Public StartTime As Date = If(ConfigurationManager.AppSettings("StartTime") Is Nothing, Nothing, Date.Today.Add(CDate(ConfigurationManager.AppSettings("StartTime")).TimeOfDay))

    Public TokenValue As String
    Public OrderData As String
    Public Client As New HttpSession()

    ''' <summary>Milliseconds since 1970-01-01 UTC.</summary>
    Public Function GetTimeStamp() As Long
        Return DateTimeOffset.UtcNow.ToUnixTimeMilliseconds()
    End Function

    Public Function CurrentTicks() As Integer
        Return Environment.TickCount
    End Function

    ''' <summary>
    ''' The text between the first &lt;tag&gt; and the &lt;/tag&gt; after it, or "" where there is
    ''' none; HTML-decoded when decode is True.
    ''' </summary>
    Public Function ExtractTag(ByVal text As String, ByVal tag As String, ByVal decode As Boolean) As String
        Dim start, finish As Integer
        start = InStr(1, text, "<" & tag & ">", CompareMethod.Binary)
        If start = 0 Then
            Return ""
        End If
        start = start + Len(tag) + 2
        finish = InStr(start, text, "</" & tag & ">", CompareMethod.Binary)
        If finish = 0 Then
            Return ""
        End If
        ExtractTag = Mid(text, start, finish - start)
        If decode Then
            ExtractTag = WebUtility.HtmlDecode(ExtractTag)
        End If
    End Function

    Public Function BuildParam(ByVal value As String, ByVal name As String) As String
        Return name & "=" & value
    End Function

End Module
