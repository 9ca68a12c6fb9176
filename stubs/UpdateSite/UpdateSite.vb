' Stand-in for the APM update web site, which can't be had here. Usage: UpdateSite PORT FOLDER
' Listens on 127.0.0.1:PORT for requests in proxy form and answers each with the file of FOLDER
' that the request path's last segment names, or 404.
Module UpdateSite
    Sub Main(ByVal args() As String)
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("UpdateSite listening on port " & args(0))
        Do
            Using client As TcpClient = listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream()
                Dim reader As New StreamReader(stream)
                Dim target As String = reader.ReadLine().Split(" "c)(1)
                Do Until reader.ReadLine() = ""
                Loop
                Dim name As String = target.Substring(target.LastIndexOf("/"c) + 1)
                Dim filePath As String = Path.Combine(args(1), name)
                Dim status As String = "200 OK"
                Dim body() As Byte = {}
                If name <> "" AndAlso File.Exists(filePath) Then body = File.ReadAllBytes(filePath) Else status = "404 Not Found"
                Dim head() As Byte = Text.Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf & "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                stream.Write(head, 0, head.Length)
                stream.Write(body, 0, body.Length)
            End Using
        Loop
    End Sub
End Module
