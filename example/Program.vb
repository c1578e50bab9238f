''' <summary>
''' Sends the command-line text to itself over loopback TCP, printing each received chunk as text
''' and hex. Listening on port "0" lets the system pick a free port. SockListenEnd is raised inside
''' Listen, so port is set before Connect uses it.
''' </summary>
Module Program
    Sub Main(ByVal args As String())
        If args.Length = 0 Then Console.WriteLine("Usage: example ""text""") : Return
        Dim server As New Sock.Sock, client As New Sock.Sock, port As String = Nothing, count = 0
        Dim data = Sock.ByteStringConverter.String2Byte(args(0))
        AddHandler server.SockListenEnd, Sub(s, e) port = e.LocalPort
        AddHandler server.SockRecvEnd, Sub(s, e)
            Console.WriteLine(Sock.ByteStringConverter.Byte2String(e.Data) & " " & Sock.ByteStringConverter.Byte2HexChar(e.Data))
            count += e.Data.Length
        End Sub
        Dim showError As Sock.Sock.SockErrorEventHandler = Sub(s, e) Console.WriteLine("SockError " & CInt(e.Err) & ": " & e.Message)
        AddHandler server.SockError, showError
        AddHandler client.SockError, showError
        server.Listen("127.0.0.1", "0")
        client.Connect("127.0.0.1", port)
        ' Received data may come in several chunks, so count adds up their lengths; the wait ends
        ' when every sent byte is counted, or after 5000 ms.
        If client.SendData(data, "Example") Then Threading.SpinWait.SpinUntil(Function() count >= data.Length, 5000)
        client.Close() : server.Close()
    End Sub
End Module
