''' <summary>TCP socket</summary>
Public Class Sock
    ''' <summary>
    ''' listener comes from Listen, and conn from Opened after accept or connect; SendData uses
    ''' conn. Close sets both to Nothing, and the callbacks check that to treat a failure after
    ''' Close as shutdown and raise no error.
    ''' </summary>
    Private listener, conn As Socket
    ''' <summary>
    ''' These are filled by Opened from the socket's actual endpoints and copied into event args.
    ''' </summary>
    Private remoteIP, remotePort, localIP, localPort As String

    ''' <summary>Last state reached</summary>
    Public Property Status As SockStatuses
    ''' <summary>Retries after the first try</summary>
    Public Property RetryCount As Integer
    ''' <summary>Milliseconds between tries</summary>
    Public Property RetryInterval As Integer

    ''' <summary>Listening</summary>
    Public Event SockListenEnd(ByVal sender As Object, ByVal e As SockListenEndEventArgs)
    ''' <summary>Peer accepted</summary>
    Public Event SockAcceptEnd(ByVal sender As Object, ByVal e As SockAcceptEndEventArgs)
    ''' <summary>Connected</summary>
    Public Event SockConnectEnd(ByVal sender As Object, ByVal e As SockConnectEndEventArgs)
    ''' <summary>Connect is retried</summary>
    Public Event SockConnectRetry(ByVal sender As Object, ByVal e As SockConnectRetryEventArgs)
    ''' <summary>Send is retried</summary>
    Public Event SockSendRetry(ByVal sender As Object, ByVal e As SockSendRetryEventArgs)
    ''' <summary>Data received</summary>
    Public Event SockRecvEnd(ByVal sender As Object, ByVal e As SockRecvEndEventArgs)
    ''' <summary>Error</summary>
    Public Event SockError(ByVal sender As Object, ByVal e As SockErrorEventArgs)

    ''' <summary>Bind, listen and accept</summary>
    Public Sub Listen(ByVal LocalIP As String, ByVal LocalPort As String)
        ' Status is set before each step, so the catch can tell which one failed: still Binding
        ' gives BindErr, anything later gives ListenErr.
        Status = SockStatuses.Binding
        Try
            Dim ip As IPAddress = IPAddress.Parse(LocalIP)
            listener = New Socket(ip.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
            listener.Bind(New IPEndPoint(ip, CInt(LocalPort)))
            Status = SockStatuses.Binded
            Status = SockStatuses.Listening
            listener.Listen(10)
        Catch ex As Exception
            Fail(If(Status = SockStatuses.Binding, SockErrors.BindErr, SockErrors.ListenErr), ex.Message) : Exit Sub
        End Try
        Status = SockStatuses.Listned
        ' With LocalPort "0" the system chooses the port, so the real one is read back here and
        ' reported before accepting starts.
        Dim ep As IPEndPoint = listener.LocalEndPoint
        RaiseEvent SockListenEnd(Me, New SockListenEndEventArgs With {.LocalIP = ep.Address.ToString, .LocalPort = ep.Port.ToString})
        listener.BeginAccept(AddressOf AcceptEnd, listener)
    End Sub

    ''' <summary>
    ''' Each accepted socket becomes conn, replacing any earlier one, and gets its own receive loop.
    ''' Accepting is then armed again for the next peer.
    ''' </summary>
    Private Sub AcceptEnd(ByVal ar As IAsyncResult)
        Dim l As Socket = ar.AsyncState
        Try
            Dim s As Socket = l.EndAccept(ar)
            Opened(s)
            RaiseEvent SockAcceptEnd(Me, New SockAcceptEndEventArgs With {.RemoteIP = remoteIP, .RemotePort = remotePort, .LocalIP = localIP, .LocalPort = localPort})
            BeginRecv(s)
            l.BeginAccept(AddressOf AcceptEnd, l)
        Catch ex As Exception
            ' Once Close has set listener to Nothing, EndAccept fails on the closed socket; that
            ' case raises no error.
            If listener IsNot Nothing Then Fail(SockErrors.AcceptErr, ex.Message)
        End Try
    End Sub

    ''' <summary>Connect with retries, then receive</summary>
    Public Sub Connect(ByVal RemoteIP As String, ByVal RemotePort As String)
        Status = SockStatuses.Connecting
        Dim ep As IPEndPoint, s As Socket
        Try
            ep = New IPEndPoint(IPAddress.Parse(RemoteIP), CInt(RemotePort))
        Catch ex As Exception
            ' A bad address or port, such as "x", fails here with ConnectErr before any try is
            ' made.
            Fail(SockErrors.ConnectErr, ex.Message) : Exit Sub
        End Try
        ' Makes RetryCount + 1 blocking tries on the calling thread, each with a new socket. With
        ' RetryCount 2, tries 1 and 2 raise SockConnectRetry with RetryDo 1 and 2, and a failed
        ' try 3 gives ConnectRetryOver. Only SocketException is caught.
        For RetryDo As Integer = 1 To RetryCount + 1
            s = New Socket(ep.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
            Try
                s.Connect(ep)
                Exit For
            Catch ex As SocketException
                s.Close()
                If RetryDo > RetryCount Then Fail(SockErrors.ConnectRetryOver, ex.Message) : Exit Sub
                RaiseEvent SockConnectRetry(Me, New SockConnectRetryEventArgs With {.RemoteIP = RemoteIP, .RemotePort = RemotePort, .RetryDo = RetryDo})
                ByteStringConverter.Wait(RetryInterval)
            End Try
        Next
        Opened(s)
        ' VB names are case-insensitive, so remoteIP and remotePort here are the Connect
        ' parameters as passed, while LocalIP and LocalPort come from the fields set by Opened.
        RaiseEvent SockConnectEnd(Me, New SockConnectEndEventArgs With {.RemoteIP = remoteIP, .RemotePort = remotePort, .LocalIP = localIP, .LocalPort = localPort})
        BeginRecv(s)
    End Sub

    ''' <summary>Send with retries; False on failure</summary>
    Public Function SendData(ByVal Data As Byte(), ByVal SendKey As String) As Boolean
        ' conn exists only after an accept or a connect; after Close this returns False with
        ' SendErr and no tries.
        If conn Is Nothing Then Fail(SockErrors.SendErr, "Not connected") : Return False
        For RetryDo As Integer = 1 To RetryCount + 1
            Status = SockStatuses.Sending
            Try
                ' A blocking send, tried RetryCount + 1 times. With RetryCount 2, failures raise
                ' SockSendRetry with RetryDo 1 and 2, and a third failure raises SendRetryOver and
                ' returns False.
                conn.Send(Data)
                Status = SockStatuses.Sended
                Return True
            Catch ex As Exception
                If RetryDo > RetryCount Then Fail(SockErrors.SendRetryOver, ex.Message) : Return False
                RaiseEvent SockSendRetry(Me, New SockSendRetryEventArgs With {.RemoteIP = remoteIP, .RemotePort = remotePort, .LocalIP = localIP, .LocalPort = localPort, .RetryDo = RetryDo, .SendKey = SendKey})
                Status = SockStatuses.SendWaiting
                ByteStringConverter.Wait(RetryInterval)
            End Try
        Next
    End Function

    ''' <summary>Close the listener and the connection</summary>
    Public Sub Close()
        ' The fields are cleared before the sockets are closed, so callbacks that wake with errors
        ' from the close already see Nothing.
        Dim l As Socket = listener, c As Socket = conn
        listener = Nothing : conn = Nothing
        l?.Close()
        c?.Close()
    End Sub

    Private Sub Opened(ByVal s As Socket)
        Dim r As IPEndPoint = s.RemoteEndPoint, l As IPEndPoint = s.LocalEndPoint
        remoteIP = r.Address.ToString : remotePort = r.Port.ToString
        localIP = l.Address.ToString : localPort = l.Port.ToString
        conn = s
        Status = SockStatuses.Connected
    End Sub

    Private Sub BeginRecv(ByVal s As Socket)
        ' A new 8192-byte buffer for each receive means the array passed in one SockRecvEnd is
        ' never reused by the next.
        Dim buf(8191) As Byte
        Status = SockStatuses.Receiving
        Try
            s.BeginReceive(buf, 0, buf.Length, SocketFlags.None, Sub(ar) RecvEnd(s, buf, ar), Nothing)
        Catch ex As Exception
            Fail(SockErrors.BeginRecvErr, ex.Message)
        End Try
    End Sub

    Private Sub RecvEnd(ByVal s As Socket, ByVal buf As Byte(), ByVal ar As IAsyncResult)
        Try
            ' Shrinks the local buffer to the byte count read; 3 bytes received gives a 3-element
            ' array.
            Array.Resize(buf, s.EndReceive(ar))
        Catch ex As Exception
            If conn IsNot Nothing Then Fail(SockErrors.RecvErr, ex.Message)
            Exit Sub
        End Try
        ' A zero-byte read means the peer closed its side, so the loop ends without an event.
        If buf.Length = 0 Then Exit Sub
        Status = SockStatuses.Received
        RaiseEvent SockRecvEnd(Me, New SockRecvEndEventArgs With {.Data = buf})
        ' The next receive starts only after handlers return, so SockRecvEnd calls for one socket
        ' do not overlap.
        BeginRecv(s)
    End Sub

    ''' <summary>
    ''' Status is left unchanged, so it still shows the step that was reached.
    ''' </summary>
    Private Sub Fail(ByVal Err As SockErrors, ByVal Message As String)
        RaiseEvent SockError(Me, New SockErrorEventArgs With {.Err = Err, .Message = Message})
    End Sub
End Class
