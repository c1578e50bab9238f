' Defines numeric codes for socket progress states and socket failure kinds; each value is set
' explicitly, so the numbers stay fixed.
Imports System.Net.Sockets


Public Enum SockStatuses
    Connecting = 1
    Connected = 2
    Sending = 3
    Sended = 4
    Receiving = 5
    Received = 6
    Binding = 7
    Binded = 8
    Listening = 9
    Listned = 10
    SendWaiting = 11
End Enum

Public Enum SockErrors
    BindErr = 1
    ListenErr = 2
    AcceptErr = 3
    ConnectErr = 4
    SendErr = 5
    SendRetryOver = 6
    ''' <summary>
    ''' No member uses the value 7.
    ''' </summary>
    RecvErr = 8
    BeginRecvErr = 9
    ConnectRetryOver = 10
    OtherErr = 999
End Enum
