' Stand-in for the quescall update server: a small HTTP server on 127.0.0.1 that serves one folder
' as http://quescall.example/update/. The installer reaches it through http_proxy, so requests come
' in absolute form (GET http://quescall.example/update/NAME); the last path segment names the file.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>
''' Serves the files of one folder over HTTP on the loopback address. The last path segment of each
''' request names the file, and every name asked for is recorded in order so that tests can read it
''' back through Requests.
''' </summary>
Public Class UpdateServer
    Private ReadOnly folder As String
    Private ReadOnly listener As TcpListener
    Private ReadOnly seen As New List(Of String)

    Public Sub New(folder As String, port As Integer)
        Me.folder = folder
        listener = New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Dim acceptThread As New Thread(AddressOf AcceptLoop) With {.IsBackground = True}
        acceptThread.Start()
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return CType(listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    ''' <summary>The names asked for so far, in order.</summary>
    Public Function Requests() As List(Of String)
        SyncLock seen
            Return New List(Of String)(seen)
        End SyncLock
    End Function

    Public Sub [Stop]()
        listener.Stop()
    End Sub

    Private Sub AcceptLoop()
        Try
            Do
                Dim client As TcpClient = listener.AcceptTcpClient()
                Dim clientThread As New Thread(Sub() Serve(client)) With {.IsBackground = True}
                clientThread.Start()
            Loop
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Private Sub Serve(client As TcpClient)
        Using client
            Dim stream As NetworkStream = client.GetStream()
            Dim reader As New StreamReader(stream, Encoding.ASCII)
            Dim requestLine As String = reader.ReadLine()
            Do While Not String.IsNullOrEmpty(reader.ReadLine())
            Loop
            If requestLine Is Nothing Then Return
            Dim target As String = requestLine.Split(" "c)(1)
            Dim name As String = Uri.UnescapeDataString(target.Substring(target.LastIndexOf("/"c) + 1))
            SyncLock seen
                seen.Add(name)
            End SyncLock
            Dim file As String = Path.Combine(folder, name)
            Dim body As Byte()
            Dim status As String
            If name <> "" AndAlso name.IndexOfAny(Path.GetInvalidFileNameChars()) < 0 AndAlso IO.File.Exists(file) Then
                status = "200 OK"
                body = IO.File.ReadAllBytes(file)
            Else
                status = "404 Not Found"
                body = Encoding.ASCII.GetBytes("not found")
            End If
            Dim head As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf & "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
            stream.Write(head, 0, head.Length)
            stream.Write(body, 0, body.Length)
        End Using
    End Sub

    ''' <summary>UpdateServer [folder] [port]: serves the folder (by default stubs/update) until it is stopped.</summary>
    Public Shared Sub Main(args As String())
        Dim folder As String = If(args.Length > 0, args(0), Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "update"))
        Dim server As New UpdateServer(Path.GetFullPath(folder), If(args.Length > 1, CInt(args(1)), 8080))
        Console.WriteLine("Serving " & Path.GetFullPath(folder) & " as http://quescall.example/update/ on 127.0.0.1:" & server.Port)
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Class
