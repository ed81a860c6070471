' Stand-in for the download servers that the launcher reaches (download.microsoft.com and
' downloads.example). A small HTTP server on 127.0.0.1: the launcher reaches it through
' http_proxy, so each request line carries the absolute URL. It answers a GET with the file under
' the served folder whose path is the URL's path, or with 404 when there is none.
' Usage: DownloadServer.exe PORT FOLDER
Module DownloadServer

    Sub Main(ByVal args As String())
        Dim root = IO.Path.GetFullPath(args(1))
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("Listening on " & listener.LocalEndpoint.ToString())

        Do
            Dim client = listener.AcceptTcpClient()
            Dim t As New Threading.Thread(Sub() Serve(client, root))
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

    Private Sub Serve(ByVal client As Net.Sockets.TcpClient, ByVal root As String)
        Using client
            Dim stream = client.GetStream()
            Dim reader As New IO.StreamReader(stream, Text.Encoding.ASCII)
            Dim requestLine = reader.ReadLine()
            If String.IsNullOrEmpty(requestLine) Then Return
            ' The headers end at the first blank line; a GET has no body.
            Do Until String.IsNullOrEmpty(reader.ReadLine())
            Loop
            Console.WriteLine(requestLine)

            Dim target = requestLine.Split(" "c)(1)
            Dim urlPath = If(target.StartsWith("/"), target.Split("?"c)(0), New Uri(target).AbsolutePath)
            Dim filePath = IO.Path.Combine(root, Uri.UnescapeDataString(urlPath).TrimStart("/"c))

            Dim body As Byte() = New Byte() {}
            Dim status = "404 Not Found"
            If IO.File.Exists(filePath) Then
                body = IO.File.ReadAllBytes(filePath)
                status = "200 OK"
            End If

            Dim head = String.Format("HTTP/1.1 {0}{1}Content-Type: application/octet-stream{1}Content-Length: {2}{1}Connection: close{1}{1}",
                                     status, vbCrLf, body.Length)
            Dim headBytes = Text.Encoding.ASCII.GetBytes(head)
            stream.Write(headBytes, 0, headBytes.Length)
            stream.Write(body, 0, body.Length)
        End Using
    End Sub

End Module
