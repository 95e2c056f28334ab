Public Class MainFormTests

    <Fact>
    Public Sub StartShowsCheckAndSubmitOn()
        Using form As New MainForm()
            form.Show()
            Assert.True(form.Controls("CheckButton").Enabled)
            Assert.True(form.Controls("SubmitButton").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub CheckKeepsTokenOfFirstItemInStock()
        Dim shop As Shop.ShopServer = StartShop("7:0", "8:5")
        Try
            Click(Function(form) form.CheckButton)
            Assert.Equal(shop.Tokens(8), AppSettings.TokenValue)
            Dim links As List(Of String) = shop.Log.Where(Function(line) line.StartsWith("s1871 /s5194")).ToList()
            Assert.Equal(2, links.Count)
            Assert.StartsWith("s1871 /s51947s5291", links(0))
            Assert.StartsWith("s1871 /s51948s5291", links(1))
        Finally
            shop.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub CheckWithNoStockAsksForNoOrderPage()
        Dim shop As Shop.ShopServer = StartShop("7:0", "8:0")
        Try
            AppSettings.TokenValue = "before"
            Click(Function(form) form.CheckButton)
            Assert.Equal("before", AppSettings.TokenValue)
            Assert.Equal(2, shop.Log.Where(Function(line) line.StartsWith("s1871 /s5194")).Count())
            Assert.DoesNotContain(shop.Log, Function(line) line.StartsWith("s1871 /s5355"))
        Finally
            shop.Stop()
        End Try
    End Sub

    ''' <summary>Starts the shop stand-in in this process on a free port and points the program at it.</summary>
    Private Shared Function StartShop(ParamArray catalogue() As String) As Shop.ShopServer
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        AppSettings.ServerUrl = "http://127.0.0.1:" & port & "/"
        Return New Shop.ShopServer(port, catalogue)
    End Function

    ''' <summary>Clicks one button of a MainForm made and shown as Sub Main does.</summary>
    Private Shared Sub Click(ByVal button As Func(Of MainForm, Button))
        Using form As New MainForm()
            form.Show()
            button(form).PerformClick()
        End Using
    End Sub

End Class
