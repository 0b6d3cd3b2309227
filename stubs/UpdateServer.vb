' Stand-in for the StockX update server (https://updates.example/stockx/), which can't be had here.
' It listens on 127.0.0.1 only, takes a proxy's CONNECT for any host, and answers over TLS, with the
' key and certificate for updates.example in updates.pfx (made for this stand-in alone), a GET for
' .../version.txt or .../stockx.exe with the file of that name from the folder it serves (404 where
' there is none, or without TLS), so that http_proxy pointed at it serves the program's fixed address.
' Usage: mono UpdateServer.exe <port> [folder, stubs/updates by default]
Public Class UpdateServer
    Private ReadOnly folder As String
    Private ReadOnly listener As TcpListener

    Public Sub New(folder As String, port As Integer)
        Me.folder = folder
        listener = New TcpListener(IPAddress.Loopback, port)
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return CType(listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Public Sub Start()
        listener.Start()
        Dim worker As New Thread(AddressOf Serve)
        worker.IsBackground = True
        worker.Start()
    End Sub

    Private Sub Serve()
        Do
            Using client As TcpClient = listener.AcceptTcpClient()
                Answer(client.GetStream())
            End Using
        Loop
    End Sub

    Private Sub Answer(stream As Stream)
        Dim reader As New StreamReader(stream, Encoding.ASCII)
        Dim requestLine() As String = reader.ReadLine().Split(" "c)
        Do While reader.ReadLine() <> ""
        Loop

        If requestLine(0) = "CONNECT" Then
            Dim established() As Byte = Encoding.ASCII.GetBytes("HTTP/1.1 200 Connection established" & vbCrLf & vbCrLf)
            stream.Write(established, 0, established.Length)
            Using tls As New SslStream(stream)
                tls.AuthenticateAsServer(New X509Certificate2(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "updates.pfx")))
                Answer(tls)
            End Using
            Return
        End If

        Dim url As String = requestLine(1)
        Dim filePath As String = Path.Combine(folder, url.Substring(url.LastIndexOf("/"c) + 1))
        Dim status As String = "404 Not Found"
        Dim body() As Byte = {}
        If requestLine(0) = "GET" AndAlso TypeOf stream Is SslStream AndAlso File.Exists(filePath) Then
            status = "200 OK"
            body = File.ReadAllBytes(filePath)
        End If

        Dim head() As Byte = Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf & "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
        stream.Write(head, 0, head.Length)
        stream.Write(body, 0, body.Length)
    End Sub
End Class

Module Program
    Sub Main(args() As String)
        Dim server As New UpdateServer(If(args.Length > 1, args(1), Path.Combine("stubs", "updates")), Integer.Parse(args(0)))
        server.Start()
        Console.WriteLine("Update server stand-in listening on 127.0.0.1:" & server.Port)
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
