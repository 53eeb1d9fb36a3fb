''' <summary>
''' Holds shared key names and default router and host endpoints; ID_DATA is the default value key
''' in IHostWebsocketSender.
''' </summary>
Public Module modWebsocketConstants
    Public Const ID_CALLBACKID As String = "c_id"
    Public Const ID_METHOD As String = "m"
    Public Const ID_DATA As String = "d"
    Public Const ID_CLIENTID As String = "clientID"

    Public Const DefaultRouterURL As String = "relay-server.example"
    Public Const DefaultRouterPort As Integer = 80
    Public Const DefaultHostPort As Integer = 80
End Module
