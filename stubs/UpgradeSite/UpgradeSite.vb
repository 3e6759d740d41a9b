' Stand-in for the maker's download site, reached through the web proxy set on the page. It is
' the proxy itself: it accepts CONNECT www.cybenex.example:443, then serves TLS with the given
' certificate and answers GET /getupgradefile.aspx with a zip of the new build, made per request
' from the passwordstate/ folder of BUILDFOLDER.
Module UpgradeSite

    Const SiteHost As String = "www.cybenex.example:443"

    Dim certificate As X509Certificate2
    Dim buildFolder As String

    ' Arguments: PORT CERT.pfx PFXPASSWORD BUILDFOLDER
    Sub Main(ByVal args() As String)
        certificate = New X509Certificate2(args(1), args(2))
        buildFolder = Path.GetFullPath(args(3))
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim worker As New Thread(Sub() Serve(client))
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub

    ' One connection: CONNECT, then TLS, then one request and its response.
    Sub Serve(ByVal client As TcpClient)
        Try
            Dim stream As NetworkStream = client.GetStream()
            Dim request() As String = ReadHead(stream).Split(" "c)
            If request(0) <> "CONNECT" OrElse Not String.Equals(request(1), SiteHost, StringComparison.OrdinalIgnoreCase) Then
                Write(stream, "HTTP/1.1 403 Forbidden" & vbCrLf & "Content-Length: 0" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
            Else
                Write(stream, "HTTP/1.1 200 Connection established" & vbCrLf & vbCrLf)
                Using tls As New SslStream(stream)
                    tls.AuthenticateAsServer(certificate, False, SslProtocols.Tls12, False)
                    request = ReadHead(tls).Split(" "c)
                    If request(0) = "GET" AndAlso request(1).Split("?"c)(0) = "/getupgradefile.aspx" Then
                        Dim zip() As Byte = MakeZip()
                        Write(tls, "HTTP/1.1 200 OK" & vbCrLf & "Content-Type: application/zip" & vbCrLf & "Content-Length: " & zip.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                        tls.Write(zip, 0, zip.Length)
                    Else
                        Write(tls, "HTTP/1.1 404 Not Found" & vbCrLf & "Content-Length: 0" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                    End If
                End Using
            End If
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
        End Try
        client.Close()
    End Sub

    ' The zip of the new build: every file under BUILDFOLDER/passwordstate as passwordstate/...
    Function MakeZip() As Byte()
        Using memory As New MemoryStream()
            Using archive As New ZipArchive(memory, ZipArchiveMode.Create)
                For Each file As String In Directory.GetFiles(Path.Combine(buildFolder, "passwordstate"), "*", SearchOption.AllDirectories)
                    archive.CreateEntryFromFile(file, file.Substring(buildFolder.Length + 1))
                Next
            End Using
            Return memory.ToArray()
        End Using
    End Function

    ' Reads a request line and its headers, up to the empty line, and returns the request line.
    Function ReadHead(ByVal stream As Stream) As String
        Dim head As New StringBuilder()
        Do
            Dim b As Integer = stream.ReadByte()
            If b < 0 Then Throw New IOException("connection closed")
            head.Append(ChrW(b))
        Loop Until head.ToString().EndsWith(vbCrLf & vbCrLf)
        Return head.ToString().Split({vbCrLf}, StringSplitOptions.None)(0)
    End Function

    Sub Write(ByVal stream As Stream, ByVal text As String)
        Dim data() As Byte = Encoding.ASCII.GetBytes(text)
        stream.Write(data, 0, data.Length)
    End Sub

End Module
