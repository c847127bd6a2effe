' Stand-in for the update server http://www.invoice-updates.example/, which is not to be had here:
' a small HTTP server on 127.0.0.1 that serves the files of a folder (Instalacije/Verzija.txt,
' Instalacije/FaktureUpdate.exe, Razvoj.htm) and answers 404 for what is not there.
' The updater reaches it through its http_proxy setting, so a request line carries the whole URL.
' Start: mono UpdateServer.exe <folder> <port>
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Module UpdateServer

    Sub Main(args As String())
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(1)))
        listener.Start()
        Serve(args(0), listener)
    End Sub

    Public Sub Serve(folder As String, listener As TcpListener)
        Do
            Using client As TcpClient = listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream()
                Dim reader As New StreamReader(stream, Encoding.ASCII)
                Dim target As String = reader.ReadLine().Split(" "c)(1)
                Do While reader.ReadLine() <> ""
                Loop

                Dim requested As String = Uri.UnescapeDataString(New Uri(New Uri("http://localhost/"), target).AbsolutePath)
                Dim file As String = Path.Combine(folder, requested.TrimStart("/"c))
                Dim found As Boolean = System.IO.File.Exists(file)
                Dim body As Byte() = If(found, System.IO.File.ReadAllBytes(file), Encoding.ASCII.GetBytes("Not found"))
                Dim head As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 " & If(found, "200 OK", "404 Not Found") & vbCrLf &
                    "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                stream.Write(head, 0, head.Length)
                stream.Write(body, 0, body.Length)
            End Using
        Loop
    End Sub

End Module
