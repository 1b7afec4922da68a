' Stand-in for the update server that serves the version list (Versions.txt), which can't be had
' here. It listens on 127.0.0.1 at the port given as its first argument and answers a GET of
' /Versions.txt with the file given as its second argument (one "name version" a line); any other
' path gets 404.
Module Program
    Sub Main(Args As String())
        Dim Listener As New TcpListener(IPAddress.Loopback, CInt(Args(0)))
        Listener.Start()
        Console.WriteLine($"Update server stand-in listens on 127.0.0.1:{Args(0)}")
        Do
            Dim Client = Listener.AcceptTcpClient()
            Threading.ThreadPool.QueueUserWorkItem(Sub() Serve(Client, Args(1)))
        Loop
    End Sub

    ''' <summary>
    ''' Answers the requests of one connection until the client closes it.
    ''' </summary>
    Private Sub Serve(Client As TcpClient, Versions As String)
        Try
            Using Stream = Client.GetStream()
                Dim Reader As New StreamReader(Stream)
                Dim RequestLine = Reader.ReadLine()
                Do While RequestLine IsNot Nothing
                    Do While Reader.ReadLine() <> String.Empty
                    Loop
                    ' Through a proxy the request names the whole address, e.g.
                    ' GET http://updates.example/Versions.txt HTTP/1.1.
                    Dim Words = RequestLine.Split(" "c)
                    Dim Target = If(Uri.IsWellFormedUriString(Words(1), UriKind.Absolute), New Uri(Words(1)).AbsolutePath, Words(1))
                    Dim Found = Words(0) = "GET" AndAlso Target = "/Versions.txt"
                    Dim Body = If(Found, File.ReadAllBytes(Versions), New Byte() {})
                    Dim Head = Text.Encoding.ASCII.GetBytes($"HTTP/1.1 {If(Found, "200 OK", "404 Not Found")}{vbCrLf}Content-Length: {Body.Length}{vbCrLf}{vbCrLf}")
                    Stream.Write(Head, 0, Head.Length)
                    Stream.Write(Body, 0, Body.Length)
                    RequestLine = Reader.ReadLine()
                Loop
            End Using
        Catch ex As IOException
            ' The client went away.
        End Try
        Client.Close()
    End Sub
End Module
