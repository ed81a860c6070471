' Stand-in for the download servers that the launcher reaches (download.microsoft.com and
' downloads.example). A small HTTPS server on 127.0.0.1: the launcher reaches it through
' http_proxy, so each https URL comes as CONNECT HOST:443, after which the launcher speaks TLS to
' the host and the stand-in answers with the certificate in CERT_PFX (stubs/certs.sh makes it for
' both hosts, signed by a CA that the launcher's Mono is made to trust). It answers a GET with the
' file under the served folder whose path is the URL's path, or with 404 when there is none.
' Usage: DownloadServer.exe PORT FOLDER CERT_PFX
Module DownloadServer

    Sub Main(ByVal args As String())
        Dim root = IO.Path.GetFullPath(args(1))
        Dim certificate As New Security.Cryptography.X509Certificates.X509Certificate2(args(2), "")
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("Listening on " & listener.LocalEndpoint.ToString())

        Do
            Dim client = listener.AcceptTcpClient()
            Dim t As New Threading.Thread(Sub() Serve(client, root, certificate))
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

    ' Reads a request line and its headers, which end at the first blank line; a GET has no body.
    Private Function ReadRequest(ByVal reader As IO.StreamReader) As String
        Dim requestLine = reader.ReadLine()
        If String.IsNullOrEmpty(requestLine) Then Return Nothing
        Do Until String.IsNullOrEmpty(reader.ReadLine())
        Loop
        Console.WriteLine(requestLine)
        Return requestLine
    End Function

    Private Sub Serve(ByVal client As Net.Sockets.TcpClient, ByVal root As String, ByVal certificate As Security.Cryptography.X509Certificates.X509Certificate)
        Using client
            Dim stream As IO.Stream = client.GetStream()
            Dim requestLine = ReadRequest(New IO.StreamReader(stream, Text.Encoding.ASCII))
            If requestLine Is Nothing Then Return
            If requestLine.StartsWith("CONNECT ") Then
                Dim established = Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 Connection established" & vbCrLf & vbCrLf)
                stream.Write(established, 0, established.Length)
                Dim tls As New Net.Security.SslStream(stream)
                tls.AuthenticateAsServer(certificate)
                stream = tls
                requestLine = ReadRequest(New IO.StreamReader(stream, Text.Encoding.ASCII))
                If requestLine Is Nothing Then Return
            End If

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
            stream.Flush()
        End Using
    End Sub

End Module
