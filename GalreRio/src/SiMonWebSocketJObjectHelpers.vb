Imports Newtonsoft.Json.Linq

''' <summary>
''' Builds the JSON frames of the SiMon websocket protocol: "m" method, "clientID" the connection
''' the message is about, "c_id" callback id, the value under its own key and any extra parameters.
''' </summary>
Public Module SiMonWebSocketJObjectHelpers

    ''' <summary>
    ''' serviceId is the WebSocketServiceID the partner gave this connection; the router sends a host's
    ''' answer back to the viewer named by it, and an empty one sends a host's message to all viewers.
    ''' An empty callbackId is left out. socket and the two flags are taken as callers pass them (the
    ''' last is True for postdk and realtimedk); nothing reads a message differently for them.
    ''' </summary>
    Public Function GenerateJObjectForSiMonWebsocket(serviceId As String,
                                                     method As String,
                                                     Optional value As String = "",
                                                     Optional callbackId As String = "",
                                                     Optional nameForValue As String = "value",
                                                     Optional paramKeyValues As Dictionary(Of String, String) = Nothing,
                                                     Optional socket As clsWSBase = Nothing,
                                                     Optional reservedFlag As Boolean = False,
                                                     Optional isDKValue As Boolean = False) As JObject
        Dim message As New JObject From {{ID_METHOD, method}}
        If Not String.IsNullOrEmpty(serviceId) Then message(ID_CLIENTID) = serviceId
        If Not String.IsNullOrEmpty(callbackId) Then message(ID_CALLBACKID) = callbackId
        message(nameForValue) = If(value, "")
        If paramKeyValues IsNot Nothing Then
            For Each param In paramKeyValues
                message(param.Key) = param.Value
            Next
        End If
        Return message
    End Function

End Module
