Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Xunit

Public Class UpdateTests

    ' Answers every request, whatever its address, with the version list.
    Private Shared Sub ServeVersionList(Listener As TcpListener)
        While True
            Using Client = Listener.AcceptTcpClient(), Stream = Client.GetStream()
                Dim Reader As New StreamReader(Stream)
                ' Skips the request headers up to the blank line that ends them.
                While Reader.ReadLine() <> String.Empty
                End While
                Dim Body = "SlowStarter 1.10.0" & vbCrLf & "Other 2.0.0" & vbCrLf
                ' Content-Length counts characters, which matches the byte count only because the
                ' body is ASCII.
                Dim Response = Text.Encoding.ASCII.GetBytes($"HTTP/1.0 200 OK{vbCrLf}Content-Length: {Body.Length}{vbCrLf}{vbCrLf}{Body}")
                Stream.Write(Response, 0, Response.Length)
            End Using
        End While
    End Sub

    <Fact>
    Public Sub OnlyANewerListedVersionIsReturned()
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        Dim Server As New Thread(Sub() ServeVersionList(Listener)) With {.IsBackground = True}
        Server.Start()
        ' The default proxy sends every WebRequest to the local listener, so CheckUpdate is
        ' answered here whatever address it asks for.
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", CType(Listener.LocalEndpoint, IPEndPoint).Port)

        ' This needs a numeric comparison of each part, because as text 1.10.0 sorts before 1.9.5.
        Assert.Equal("1.10.0", clsUpdate.CheckUpdate("SlowStarter", "1.9.5"))
        ' Equal and older versions, and an unlisted product, all give an empty string.
        Assert.Equal(String.Empty, clsUpdate.CheckUpdate("SlowStarter", "1.10.0"))
        Assert.Equal(String.Empty, clsUpdate.CheckUpdate("SlowStarter", "2.0.0"))
        Assert.Equal(String.Empty, clsUpdate.CheckUpdate("Unlisted", "1.0.0"))
    End Sub

End Class
