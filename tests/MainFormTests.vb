''' <summary>
''' Tests MainForm's Check and Submit handlers end to end against the shop stub, which runs in the
''' same process. Each test finds a free loopback port by briefly binding a TcpListener to port 0
''' and points AppSettings.ServerUrl there. It then starts a ShopServer with item:stock pairs, shows
''' a form as Sub Main would, clicks a button and reads the results back from the shop's tokens,
''' request log, carts, stock and orders. AppSettings fields are shared module state, so values set
''' by one test remain for the next. For that reason the Submit helper sets the item, address, cart
''' suffix, quantity, payment mode and start time before each click.
''' </summary>
Public Class MainFormTests

    <Fact>
    Public Sub StartShowsCheckAndSubmitOn()
        Using form As MainForm = ShowForm()
            Assert.True(form.Controls("CheckButton").Enabled)
            Assert.True(form.Controls("SubmitButton").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub CheckKeepsTokenOfFirstItemInStock()
        Dim shop As Shop.ShopServer = StartShop("7:0", "8:5")
        Try
            Using form As MainForm = ShowForm()
                form.CheckButton.PerformClick()
            End Using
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
            Using form As MainForm = ShowForm()
                form.CheckButton.PerformClick()
            End Using
            Assert.Equal("before", AppSettings.TokenValue)
            Assert.Equal(2, shop.Log.Where(Function(line) line.StartsWith("s1871 /s5194")).Count())
            Assert.DoesNotContain(shop.Log, Function(line) line.StartsWith("s1871 /s5355"))
        Finally
            shop.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub CheckStopsWhenTheHomePageLacksTheListingLink()
        Dim shop As Shop.ShopServer = StartShop("8:5")
        Try
            shop.HomePage = "s5008"
            Using form As MainForm = ShowForm()
                form.CheckButton.PerformClick()
            End Using
            Assert.Equal(1, shop.Log.Count)
        Finally
            shop.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub SubmitPlacesAndSubmitsTheOrder()
        Dim shop As Shop.ShopServer = StartShop("7:0", "8:5")
        Try
            Using form As MainForm = ShowForm()
                Submit(form, 3, 1)
                Assert.False(form.CheckButton.Enabled)
                Assert.False(form.SubmitButton.Enabled)
            End Using
            Dim order As Shop.Order = Assert.Single(shop.Orders)
            Assert.True(order.Submitted)
            Assert.Equal(3, order.Lines(8))
            Assert.Equal(1, order.Lines.Count)
            Assert.Equal("5", order.Address)
            Assert.Equal(1, order.PayType)
            Assert.Equal(2, shop.Stock(8))
        Finally
            shop.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub SubmitOfOneSetsNoQuantityAndPaysByType4()
        Dim shop As Shop.ShopServer = StartShop("8:5")
        Try
            Using form As MainForm = ShowForm()
                Submit(form, 1, 0)
            End Using
            Dim order As Shop.Order = Assert.Single(shop.Orders)
            Assert.Equal(1, order.Lines(8))
            Assert.Equal(4, order.PayType)
            Assert.DoesNotContain(shop.Log, Function(line) line.StartsWith("s1443 /s5930"))
        Finally
            shop.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub SubmitBeyondStockRecordsNoOrder()
        Dim shop As Shop.ShopServer = StartShop("8:2")
        Try
            Using form As MainForm = ShowForm()
                Submit(form, 3, 1)
            End Using
            Assert.Equal(3, shop.Carts("?cart=1")(8))
            Assert.Empty(shop.Orders)
            Assert.Equal(2, shop.Stock(8))
            Assert.DoesNotContain(shop.Log, Function(line) line.StartsWith("s1871 /s6563"))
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

    ''' <summary>A MainForm made and shown as Sub Main does.</summary>
    Private Shared Function ShowForm() As MainForm
        ShowForm = New MainForm()
        ShowForm.Show()
    End Function

    ''' <summary>Clicks Submit to order item 8 to address 5, with the start time 30 s ahead.</summary>
    Private Shared Sub Submit(ByVal form As MainForm, ByVal quantity As Integer, ByVal paymentMode As Integer)
        AppSettings.OrderItemId = "8"
        AppSettings.AddressId = "5"
        AppSettings.UrlSuffix = "?cart=1"
        AppSettings.Quantity = quantity
        AppSettings.PaymentMode = paymentMode
        AppSettings.StartTime = Now.AddSeconds(30)
        form.SubmitButton.PerformClick()
    End Sub

End Class
