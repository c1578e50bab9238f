''' <summary>
''' SockListenEndイベントで使用するパラメーター
''' </summary>
Public Class SockListenEndEventArgs
    Inherits System.EventArgs
    ''' <summary>
    ''' LocalIPアドレス
    ''' </summary>
    Public Property LocalIP As String
    ''' <summary>
    ''' Localポート
    ''' </summary>
    Public Property LocalPort As String
End Class
''' <summary>
''' SockConnectEndイベントで使用するパラメーター
''' </summary>
Public Class SockConnectEndEventArgs
    Inherits System.EventArgs
    ''' <summary>
    ''' 相手先IPアドレス
    ''' </summary>
    Public Property RemoteIP As String
    ''' <summary>
    '''相手先ポート
    ''' </summary>
    Public Property RemotePort As String
    ''' <summary>
    ''' LocalIPアドレス
    ''' </summary>
    Public Property LocalIP As String
    ''' <summary>
    ''' Localポート
    ''' </summary>
    Public Property LocalPort As String
End Class
''' <summary>
''' SockConnectRetryイベントで使用するパラメーター
''' </summary>
Public Class SockConnectRetryEventArgs
    Inherits System.EventArgs
    ''' <summary>
    ''' 相手先IPアドレス
    ''' </summary>
    Public Property RemoteIP As String
    ''' <summary>
    ''' 相手先ポート
    ''' </summary>
    Public Property RemotePort As String
    ''' <summary>
    ''' 何回目のリトライか
    ''' </summary>
    Public Property RetryDo As Long
End Class
''' <summary>
''' SockAcceptEndイベントで使用するパラメーター
''' </summary>
Public Class SockAcceptEndEventArgs
    Inherits System.EventArgs
    ''' <summary>
    ''' 相手先IPアドレス
    ''' </summary>
    Public Property RemoteIP As String
    ''' <summary>
    ''' 相手先ポート
    ''' </summary>
    Public Property RemotePort As String
    ''' <summary>
    ''' LocalIPアドレス
    ''' </summary>
    Public Property LocalIP As String
    ''' <summary>
    ''' Localポート
    ''' </summary>
    Public Property LocalPort As String
End Class
''' <summary>
''' SockSendRetryイベントで使用するパラメーター
''' </summary>
Public Class SockSendRetryEventArgs
    Inherits System.EventArgs
    ''' <summary>
    ''' 相手先IPアドレス
    ''' </summary>
    Public Property RemoteIP As String
    ''' <summary>
    ''' 相手先ポート
    ''' </summary>
    Public Property RemotePort As String
    ''' <summary>
    ''' LocalIP
    ''' </summary>
    Public Property LocalIP As String
    ''' <summary>
    ''' Localポート
    ''' </summary>
    Public Property LocalPort As String
    ''' <summary>
    ''' 何回目のリトライか
    ''' </summary>
    Public Property RetryDo As Long
    ''' <summary>
    ''' SendData関数に渡されたSendKey
    ''' </summary>
    Public Property SendKey As String
End Class
''' <summary>
''' SockRecvEndイベントで使用するパラメーター
''' </summary>
Public Class SockRecvEndEventArgs
    Inherits System.EventArgs
    ''' <summary>
    ''' 受信したデータ
    ''' </summary>
    Public Property Data As Byte()
End Class
''' <summary>
''' SockErrorイベントで使用するパラメーター
''' </summary>
Public Class SockErrorEventArgs
    Inherits System.EventArgs
    ''' <summary>
    ''' エラーの種類
    ''' </summary>
    Public Property Err As SockErrors
    ''' <summary>
    ''' 例外のメッセージ
    ''' </summary>
    Public Property Message As String
End Class
