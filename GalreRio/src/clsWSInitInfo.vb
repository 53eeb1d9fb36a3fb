Imports WebSockets.Common

''' <summary>
''' Where and how a clsWSBase connects. The URL is ws://targetIP:targetPort/targetChannel; without
''' a channel a direct connection goes to the host's "simon" endpoint, the router is "router".
''' </summary>
Public Class clsWSInitInfo
    Public Property isHost As Boolean
    Public Property isRemoteConnection As Boolean
    Public Property targetIP As String
    Public Property targetPort As Integer
    Public Property targetChannel As String = "simon"
    Public Property networkname As String = ""
    Public Property forceRouterConnection As Boolean
    ''' <summary>
    ''' Sent to the router by a host: "*" allows all networks, "^" none, else names split on "|".
    ''' </summary>
    Public Property AllowedCrossNetworks As String = ""
    ''' <summary>
    ''' Left Nothing, clsWSBase creates one and writes it back here.
    ''' </summary>
    Public Property logginObj As WebSocketLogger

    Public Function GetWSURL() As String
        Return $"ws://{targetIP}:{targetPort}/{targetChannel}"
    End Function
End Class
