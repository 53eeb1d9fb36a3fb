' Declares how a host pushes clsDataKonfig values and JSON messages outward: to its clients, to
' the router, to redundancy hosts or to a single socket.
Imports Newtonsoft.Json.Linq
Imports SiMon_Classes
Imports WebSockets.Common

Public Interface IHostWebsocketSender
    Sub PushAllDKToClients()
    Sub PushSingleDKToClients(ByVal input As clsDataKonfig)
    Sub PushSomeDKToClients(ByVal input As List(Of clsDataKonfig))

    ''' <summary>
    ''' Any socket in connectionsToIgnore is left out of the send; dk is ByRef, so an implementation
    ''' can hand a clsDataKonfig back to the caller.
    ''' </summary>
    Sub SendDK2Websocket(ByVal dksName As String,
                         ByVal dkValue As String,
                         ByVal dkDate As String,
                         Optional ByRef dk As clsDataKonfig = Nothing,
                         Optional ByVal wasReceived As Boolean = False,
                         Optional ByVal connectionsToIgnore As List(Of WebSocketBase) = Nothing)

    Sub SendMessageToRouter(ByVal input As JObject,
                            Optional ByVal isCrossNetworkMessage As Boolean = False)

    Sub SendToRedundanzHosts(ByVal stringToSend As JObject)

    Sub SendWebsocketToAll(ByVal websocketMethod As String,
                           ByVal value As String,
                           Optional ByVal idForValue As String = ID_DATA,
                           Optional ByVal callbackID As String = "")

    ''' <summary>
    ''' The defaults differ from SendWebsocketToAll: callbackID here is "0" rather than empty, and
    ''' socket is passed ByRef.
    ''' </summary>
    Sub SendWebsocketToSingle(ByRef socket As WebSocketBase,
                              ByVal websocketMethod As String,
                              ByVal value As String,
                              Optional ByVal idForValue As String = ID_DATA,
                              Optional ByVal callbackID As String = "0")

    ''' <summary>
    ''' Separate JObject payloads for hosts and for clients let one call route the value named
    ''' dkname both ways.
    ''' </summary>
    Sub WebsocketSendDKFunction(ByVal myClient As WebSocketBase,
                                ByVal wasReceived As Boolean,
                                ByVal dkname As String,
                                ByVal messageForHosts As JObject,
                                ByVal messageForClients As JObject)
End Interface
