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

        If request = "s1871 /s1878" Then
            did = "home page"
            Return "s5008s5035s5082"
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
        Return Nothing
    End Function

End Class

Public Class Order
    Public ReadOnly Lines As New Dictionary(Of Integer, Integer)
    Public Address As String
    Public PayType As Integer
    Public Submitted As Boolean
End Class
