' Stand-in for an FSHost server, the host of multiplayer flight-simulator sessions; the game's
' server is not rebuilt. It serves the current content of a status XML file at
' http://localhost:PORT/xml, reading the file again on every request, and 404 elsewhere. It
' listens on the loopback address only.
' Usage: mono FSHostServer.exe PORT STATUSFILE
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module FSHostServer

    Sub Main(ByVal args() As String)
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("Serving " & args(1) & " at http://localhost:" & args(0) & "/xml")

        Do
            Using client As TcpClient = listener.AcceptTcpClient()
                Try
                    Answer(client.GetStream(), args(1))
                Catch ex As Exception
                    Console.WriteLine(ex.Message)
                End Try
            End Using
        Loop
    End Sub

    Private Sub Answer(ByVal stream As NetworkStream, ByVal statusFile As String)
        Dim reader As New StreamReader(stream, Encoding.ASCII)
        Dim requestLine() As String = reader.ReadLine().Split(" "c)
        ' The headers are read to their blank line and left unused.
        Do While reader.ReadLine() <> ""
        Loop

        Dim status As String = "404 Not Found"
        Dim body() As Byte = Encoding.ASCII.GetBytes("Not found")
        If requestLine(0) = "GET" AndAlso requestLine(1) = "/xml" Then
            status = "200 OK"
            body = File.ReadAllBytes(statusFile)
        End If

        Dim head() As Byte = Encoding.ASCII.GetBytes("HTTP/1.0 " & status & vbCrLf & _
            "Content-Type: text/xml; charset=utf-8" & vbCrLf & _
            "Content-Length: " & body.Length & vbCrLf & _
            "Connection: close" & vbCrLf & vbCrLf)
        stream.Write(head, 0, head.Length)
        stream.Write(body, 0, body.Length)
    End Sub

End Module
