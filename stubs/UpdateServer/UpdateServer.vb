' Stand-in for the update server of updates.example, which cannot be had here.
' Usage: UpdateServer.exe PORT FOLDER
' Listens on 127.0.0.1:PORT and answers each HTTP GET with the file under FOLDER at the request's
' URL path, or 404. Requests sent through http_proxy carry the full URL; the path is taken from it.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

Module UpdateServer

    Sub Main(ByVal args() As String)
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("Listening on 127.0.0.1:" & args(0))
        Do
            Using client As TcpClient = listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream()
                Dim reader As New StreamReader(stream)
                Dim requestLine() As String = reader.ReadLine().Split(" "c)
                Do While reader.ReadLine() <> ""
                Loop
                Dim urlPath As String = requestLine(1)
                If Uri.IsWellFormedUriString(urlPath, UriKind.Absolute) Then urlPath = New Uri(urlPath).AbsolutePath
                Dim filePath As String = Path.Combine(args(1), Uri.UnescapeDataString(urlPath).TrimStart("/"c))
                Dim status As String = "404 Not Found"
                Dim body() As Byte = {}
                If requestLine(0) = "GET" AndAlso File.Exists(filePath) Then
                    status = "200 OK"
                    body = File.ReadAllBytes(filePath)
                End If
                Dim head() As Byte = Text.Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf & "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                stream.Write(head, 0, head.Length)
                stream.Write(body, 0, body.Length)
            End Using
        Loop
    End Sub

End Module
