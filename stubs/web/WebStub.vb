' Stand-in for the two web services the program calls: the QuariRo publish service, which
' stores the usage record posted on close (PublishURL in QuariRo.Publish.dll.config), and the
' vendor's web site, which serves the update file HelpAndVersion.Check reads (reached through
' http_proxy). Usage: mono WebStub.exe [port]   (default 8765, bound to 127.0.0.1)
' Records go to $BATCHPLOT_WEB_DATA/records.json (else /tmp/web-stub), one JSON line each.
' A TcpListener, not HttpListener: Mono's HttpListener answers "400 Invalid host" itself to a
' proxy request (full URL in the request line) unless it listens on all addresses.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module WebStub

    Sub Main(args As String())
        Dim iPort As Integer = If(args.Length > 0, CInt(args(0)), 8765)
        Dim sDataFolder As String = Environment.GetEnvironmentVariable("BATCHPLOT_WEB_DATA")
        If String.IsNullOrEmpty(sDataFolder) Then sDataFolder = "/tmp/web-stub"
        Directory.CreateDirectory(sDataFolder)
        ' The update files lie in stubs/web, three folders above bin/Debug/net48.
        Dim sFilesFolder As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", ".."))

        Dim listener As New TcpListener(IPAddress.Loopback, iPort)
        listener.Start()
        Console.WriteLine("WebStub listening on 127.0.0.1:" & iPort.ToString)

        Do
            Using client As TcpClient = listener.AcceptTcpClient()
                Try
                    Answer(client.GetStream(), sDataFolder, sFilesFolder)
                Catch ex As Exception
                    Console.Error.WriteLine(ex.ToString)
                End Try
            End Using
        Loop
    End Sub

    Sub Answer(stream As NetworkStream, sDataFolder As String, sFilesFolder As String)
        ' The request line and the headers, up to the empty line.
        Dim lines As New List(Of String)
        Dim sb As New StringBuilder
        Do
            Dim b As Integer = stream.ReadByte()
            If b < 0 Then Return
            If b <> 10 Then
                sb.Append(ChrW(b))
            ElseIf sb.ToString.TrimEnd(vbCr(0)) = "" Then
                Exit Do
            Else
                lines.Add(sb.ToString.TrimEnd(vbCr(0)))
                sb.Clear()
            End If
        Loop

        Dim parts As String() = lines(0).Split(" "c)
        ' Sent through a proxy the request names the full URL, sent direct only the path.
        Dim sPath As String = New Uri(New Uri("http://127.0.0.1/"), parts(1)).AbsolutePath
        Console.WriteLine(lines(0))
        Dim iLength As Integer = 0
        For Each sHeader As String In lines.Skip(1)
            Dim sName As String = sHeader.Split(":"c)(0).Trim.ToLowerInvariant
            Dim sValue As String = sHeader.Substring(sHeader.IndexOf(":"c) + 1).Trim
            If sName = "content-length" Then iLength = CInt(sValue)
            If sName = "expect" Then Send(stream, "HTTP/1.1 100 Continue" & vbCrLf & vbCrLf)
        Next

        If parts(0) = "POST" Then
            Dim body(iLength - 1) As Byte
            Dim iRead As Integer = 0
            While iRead < iLength
                Dim n As Integer = stream.Read(body, iRead, iLength - iRead)
                If n = 0 Then Exit While
                iRead += n
            End While
            ' Line breaks outside JSON strings are only whitespace; inside them they are escaped.
            Dim sRecord As String = Encoding.UTF8.GetString(body, 0, iRead).Replace(vbCr, " ").Replace(vbLf, " ")
            File.AppendAllText(Path.Combine(sDataFolder, "records.json"), sRecord & vbLf)
            Reply(stream, "201 Created", "application/json", Encoding.UTF8.GetBytes(sRecord))
        ElseIf parts(0) = "GET" AndAlso sPath.EndsWith(".xml") AndAlso File.Exists(Path.Combine(sFilesFolder, Path.GetFileName(sPath))) Then
            Reply(stream, "200 OK", "text/xml", File.ReadAllBytes(Path.Combine(sFilesFolder, Path.GetFileName(sPath))))
        Else
            Reply(stream, "404 Not Found", "text/plain", Encoding.UTF8.GetBytes("Not found"))
        End If
    End Sub

    Sub Reply(stream As NetworkStream, sStatus As String, sType As String, body As Byte())
        Send(stream, "HTTP/1.1 " & sStatus & vbCrLf & "Content-Type: " & sType & vbCrLf &
             "Content-Length: " & body.Length.ToString & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
        stream.Write(body, 0, body.Length)
    End Sub

    Sub Send(stream As NetworkStream, s As String)
        Dim b As Byte() = Encoding.ASCII.GetBytes(s)
        stream.Write(b, 0, b.Length)
    End Sub

End Module
