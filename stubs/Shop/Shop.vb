''' <summary>
''' Stand-in for the shop's web server, which can't be had here. It keeps its catalogue (item and
''' stock), carts, tokens and orders in memory, listens on 127.0.0.1 and answers the program's
''' requests in the names that the ResourceStrings stand-in gives (../shared/DESIGN.md lists them).
''' It prints one line for each request and for each order it records or submits.
''' Start: Shop.exe PORT ITEM:STOCK...
''' </summary>
Public Class ShopServer

    Public ReadOnly Items As New List(Of Integer)
    Public ReadOnly Stock As New Dictionary(Of Integer, Integer)
    Public ReadOnly Tokens As New Dictionary(Of Integer, String)
    Public ReadOnly Carts As New Dictionary(Of String, Dictionary(Of Integer, Integer))
    Public ReadOnly Orders As New List(Of Order)
    Public ReadOnly Log As New List(Of String)
    Public HomePage As String = "s5008s5035s5082"
    Private ReadOnly _listener As New HttpListener()

    Public Shared Sub Main(ByVal args() As String)
        Dim shop As New ShopServer(CInt(args(0)), args.Skip(1))
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Public Sub New(ByVal port As Integer, ByVal catalogue As IEnumerable(Of String))
        For Each entry As String In catalogue
            Dim parts() As String = entry.Split(":"c)
            Items.Add(CInt(parts(0)))
            Stock(CInt(parts(0))) = CInt(parts(1))
        Next
        _listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        _listener.Start()
        Dim server As New Thread(AddressOf Serve)
        server.IsBackground = True
        server.Start()
    End Sub

    Public Sub [Stop]()
        _listener.Close()
    End Sub

    Private Sub Serve()
        Dim context As HttpListenerContext
        Dim body, did, answer As String
        Dim data() As Byte
        Do
            Try
                context = _listener.GetContext()
            Catch ex As Exception When TypeOf ex Is HttpListenerException OrElse TypeOf ex Is ObjectDisposedException
                Return
            End Try
            Using reader As New StreamReader(context.Request.InputStream)
                body = reader.ReadToEnd()
            End Using
            did = "not served: 404"
            answer = Reply(context.Request.HttpMethod & " " & context.Request.Url.AbsolutePath, context.Request.Url.Query, body, did)
            Print(context.Request.HttpMethod & " " & context.Request.Url.PathAndQuery & ": " & did)
            If answer Is Nothing Then
                context.Response.StatusCode = 404
                answer = "not found"
            End If
            data = Encoding.UTF8.GetBytes(answer)
            context.Response.OutputStream.Write(data, 0, data.Length)
            context.Response.Close()
        Loop
    End Sub

    Private Sub Print(ByVal line As String)
        SyncLock Log
            Log.Add(line)
        End SyncLock
        Console.WriteLine(line)
    End Sub

    ''' <summary>
    ''' Answers one request, given as method and path, or gives Nothing where it serves none.
    ''' </summary>
    Private Function Reply(ByVal request As String, ByVal query As String, ByVal body As String, ByRef did As String) As String
        Dim item As Integer
        Dim token As String
        Dim found As Match
        Dim cart As Dictionary(Of Integer, Integer)
        Dim order As Order

        If request = "s1871 /s1878" Then
            did = "home page"
            Return HomePage
        End If
        If request = "s1871 /s5035" Then
            did = "listing"
            Return String.Concat(Items.Select(Function(i) "s5085s5144s3339" & i & "s5183s5082"))
        End If
        found = Regex.Match(request, "^s1871 /s5194(\d+)s5291\d+$")
        If found.Success AndAlso Stock.ContainsKey(CInt(found.Groups(1).Value)) Then
            item = CInt(found.Groups(1).Value)
            If Stock(item) > 0 Then
                did = "link of item " & item & ", in stock"
                Return "<s5348>s5355/" & item & "</s5348>"
            End If
            did = "link of item " & item & ", no stock"
            Return "<s5348></s5348>"
        End If
        found = Regex.Match(request, "^s1871 /s5355/(\d+)$")
        If found.Success AndAlso Stock.ContainsKey(CInt(found.Groups(1).Value)) Then
            item = CInt(found.Groups(1).Value)
            token = Guid.NewGuid().ToString("N")
            Tokens(item) = token
            did = "order page of item " & item & ", token " & token
            Return "s5384s4819s5453" & token & "s5082"
        End If
        If request = "s1871 /s5460" OrElse request = "s1871 /s5531" OrElse request = "s1871 /s6024" Then
            cart = CartOf(query)
            did = "cart " & query & ", " & cart.Count & " lines"
            Return String.Concat(cart.Select(Function(line) "s5082s5606" & line.Key & "s5082"))
        End If
        found = Regex.Match(request, "^s1871 /s5760(\d+)s5839$")
        If found.Success AndAlso Stock.ContainsKey(CInt(found.Groups(1).Value)) Then
            item = CInt(found.Groups(1).Value)
            cart = CartOf(query)
            cart(item) = If(cart.ContainsKey(item), cart(item), 0) + 1
            did = "added one of item " & item & " to cart " & query
            Return ""
        End If
        found = Regex.Match(request & " " & body, "^s1443 /s5930 s6009(\d+)s5731(\d+)$")
        If found.Success AndAlso CartOf(query).ContainsKey(CInt(found.Groups(1).Value)) Then
            item = CInt(found.Groups(1).Value)
            cart = CartOf(query)
            cart(item) = CInt(found.Groups(2).Value)
            did = "set the quantity of item " & item & " in cart " & query & " to " & cart(item)
            Return ""
        End If
        found = Regex.Match(request & " " & body, "^s1443 /s6475 s6135(.*)s6156(\d+)s6199$")
        If found.Success Then
            cart = CartOf(query)
            If cart.Count = 0 OrElse cart.Any(Function(line) Stock(line.Key) < line.Value) Then
                did = "refused the order of cart " & query
                Return "s5082"
            End If
            order = New Order()
            order.Address = found.Groups(1).Value
            order.PayType = CInt(found.Groups(2).Value)
            For Each line As KeyValuePair(Of Integer, Integer) In cart
                Stock(line.Key) -= line.Value
                order.Lines.Add(line.Key, line.Value)
            Next
            cart.Clear()
            Orders.Add(order)
            Print("order " & Orders.Count & " recorded: " & order.ToString())
            did = "placed order " & Orders.Count & " from cart " & query
            Return "s5082s6552" & Orders.Count & "s6594s5082"
        End If
        found = Regex.Match(request, "^s1871 /s65635082s6552(\d+)s4819$")
        If found.Success AndAlso CInt(found.Groups(1).Value) >= 1 AndAlso CInt(found.Groups(1).Value) <= Orders.Count Then
            order = Orders(CInt(found.Groups(1).Value) - 1)
            order.Submitted = True
            Print("order " & found.Groups(1).Value & " submitted: " & order.ToString())
            did = "submitted order " & found.Groups(1).Value
            Return ""
        End If
        Return Nothing
    End Function

    ''' <summary>The cart named by a query string, opened empty when new.</summary>
    Private Function CartOf(ByVal query As String) As Dictionary(Of Integer, Integer)
        If Not Carts.ContainsKey(query) Then
            Carts(query) = New Dictionary(Of Integer, Integer)
        End If
        Return Carts(query)
    End Function

End Class

Public Class Order
    Public ReadOnly Lines As New Dictionary(Of Integer, Integer)
    Public Address As String
    Public PayType As Integer
    Public Submitted As Boolean

    Public Overrides Function ToString() As String
        Return String.Join(", ", Lines.Select(Function(line) line.Value & " x item " & line.Key)) & ", address " & Address & ", pay type " & PayType
    End Function
End Class
