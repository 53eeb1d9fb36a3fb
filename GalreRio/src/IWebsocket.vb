' Abstracts one websocket connection for JSON messaging. Outgoing JObjects go through
' SendWebSocket, which returns a Boolean result, and incoming text and JObjects arrive through
' events. Connection changes are raised twice, once as a Boolean and once as an
' enumConnectionInformation value.
Imports Newtonsoft.Json.Linq
Imports WebSockets.Common
Imports WebSockets.Events

Public Interface IWebsocket
    Sub InitConnection()

    Function SendWebSocket(ByVal websocketmessage As JObject) As Boolean
    Function GetActiveClient() As WebSocketBase

    Function GetWSBase() As clsWSBase


    Property ConnectionInformationEnumValue As enumConnectionInformation


    Property ConnectionUsable As Boolean
    Property WasManuallyKilled As Boolean
    Sub ManuallyClose()


    ''' <summary>
    ''' The current last received ping information
    ''' </summary>
    Property LastReceivedPing As Double


    Event TextReceived(sender As Object, e As TextFrameEventArgs)
    Event JObjectReceived(sender As Object, e As JObject)

    Event ConnectionStateChanged(sender As Object, isConnected As Boolean)
    Event ConnectionInformationAsEnumChanged(sender As Object, e As enumConnectionInformation)
End Interface
