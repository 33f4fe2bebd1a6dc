' Stand-in for the program's update server, which can't be had here: a small local web server on
' 127.0.0.1 that serves the files of one folder (by default www/ beside this file: Update.dat and
' the .zip files it names). A request is answered with the file of the same name as the last part
' of its path, whatever host or folder it names, so the program's own address reaches it through a
' proxy setting (http_proxy=http://127.0.0.1:<port>).
'   mono updateserver.exe [folder] [port]      (port 8080 by default)
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module UpdateServer

    Sub Main(ByVal args() As String)
        Dim sFolder As String = Path.GetFullPath(If(args.Length > 0, args(0), "www"))
        Dim nPort As Integer = If(args.Length > 1, CInt(args(1)), 8080)
        Dim listener As New TcpListener(IPAddress.Loopback, nPort)

        listener.Start()
        Console.WriteLine("Serving " & sFolder & " on http://127.0.0.1:" & nPort & "/")
        Do
            Using client As TcpClient = listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream()
                Try
                    ' Request line "GET <url> HTTP/1.1", then headers up to a blank line.
                    Dim reader As New StreamReader(stream, Encoding.ASCII)
                    Dim sRequest As String = reader.ReadLine()
                    Do While reader.ReadLine() <> ""
                    Loop
                    Console.WriteLine(sRequest)
                    Dim sUrl As String = sRequest.Split(" "c)(1)
                    Dim sFile As String = Path.Combine(sFolder, Path.GetFileName(sUrl.Split("?"c)(0)))
                    Dim body() As Byte = If(File.Exists(sFile), File.ReadAllBytes(sFile), New Byte() {})
                    Dim sHead As String = If(File.Exists(sFile), "HTTP/1.0 200 OK", "HTTP/1.0 404 Not Found") & vbCrLf &
                        "Content-Type: application/octet-stream" & vbCrLf & "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf
                    stream.Write(Encoding.ASCII.GetBytes(sHead), 0, sHead.Length)
                    stream.Write(body, 0, body.Length)
                Catch ex As Exception
                    Console.WriteLine(ex.Message)
                End Try
            End Using
        Loop
    End Sub

End Module
