''' <summary>
''' Uses real loopback sockets on system-chosen ports, read from SockListenEnd because Listen raises
''' it before returning. Covers a connect-send-receive round, bind and connect failures with
''' retries, and send failures after the server closes. Accept and receive run on other threads, so
''' their results are polled for up to five seconds.
''' </summary>
Public Class SockTests
    Const IP = "127.0.0.1"

    <Fact>
    Public Sub ListenConnectSendReceive()
        Dim server As New Sock.Sock, client As New Sock.Sock, port, accepted, connected As String, got As Byte() = Nothing
        AddHandler server.SockListenEnd, Sub(s, e) port = e.LocalPort
        AddHandler server.SockAcceptEnd, Sub(s, e) accepted = e.RemoteIP & e.RemotePort & e.LocalIP & e.LocalPort
        AddHandler client.SockConnectEnd, Sub(s, e) connected = e.LocalIP & e.LocalPort & e.RemoteIP & e.RemotePort
        AddHandler server.SockRecvEnd, Sub(s, e) got = e.Data
        server.Listen(IP, "0")
        Assert.Equal(SockStatuses.Listned, server.Status)
        client.Connect(IP, port)
        ' Connect returns only after connecting and starting the receive loop, so no wait is
        ' needed here.
        Assert.Equal(SockStatuses.Receiving, client.Status)
        Assert.EndsWith(IP & port, connected)
        ' Both strings are built from the same four endpoint values in mirrored order, so equal
        ' strings mean the server accepted this client.
        Assert.True(SpinWait.SpinUntil(Function() accepted = connected, 5000))
        Assert.True(client.SendData({1, 2, 3}, "K"))
        Assert.True(SpinWait.SpinUntil(Function() got IsNot Nothing, 5000))
        Assert.Equal(New Byte() {1, 2, 3}, got)
        server.Close() : client.Close()
    End Sub

    <Fact>
    Public Sub ConnectAndBindErrors()
        Dim a As New Sock.Sock, b As New Sock.Sock With {.RetryCount = 2}
        Dim port As String = Nothing, errs As New List(Of SockErrors), retries As New List(Of Long)
        AddHandler a.SockListenEnd, Sub(s, e) port = e.LocalPort
        AddHandler b.SockError, Sub(s, e) errs.Add(e.Err)
        AddHandler b.SockConnectRetry, Sub(s, e) retries.Add(e.RetryDo)
        a.Listen(IP, "0")
        ' Port is still held by a, so this fails with BindErr.
        b.Listen(IP, port)
        a.Close()
        ' Nothing listens after a closes: three refused tries give retries 1 and 2, then
        ' ConnectRetryOver. Then "x" gives ConnectErr.
        b.Connect(IP, port)
        b.Connect(IP, "x")
        Assert.Equal({1L, 2L}, retries)
        Assert.Equal({SockErrors.BindErr, SockErrors.ConnectRetryOver, SockErrors.ConnectErr}, errs.ToArray())
    End Sub

    <Fact>
    Public Sub SendErrors()
        Dim server As New Sock.Sock, client As New Sock.Sock With {.RetryCount = 2}
        Dim port As String = Nothing, errs As New List(Of SockErrors), retries As New List(Of String)
        AddHandler server.SockListenEnd, Sub(s, e) port = e.LocalPort
        AddHandler client.SockError, Sub(s, e) errs.Add(e.Err)
        AddHandler client.SockSendRetry, Sub(s, e) retries.Add(e.SendKey & e.RetryDo)
        server.Listen(IP, "0")
        client.Connect(IP, port)
        Assert.True(SpinWait.SpinUntil(Function() server.Status = SockStatuses.Receiving, 5000))
        server.Close()
        client.SendData({1}, "A") ' answered with a reset
        ' The pause lets the reset arrive, so every try of "B" fails: B1 and B2 retries, then
        ' SendRetryOver.
        Thread.Sleep(100)
        Assert.False(client.SendData({1}, "B"))
        Assert.Equal({"B1", "B2"}, retries)
        client.Close()
        ' After Close, conn is Nothing, so this fails at once with SendErr and no retries.
        Assert.False(client.SendData({1}, "C"))
        Assert.Equal({SockErrors.SendRetryOver, SockErrors.SendErr}, errs.ToArray())
    End Sub
End Class
