''' <summary>
''' Lists websocket connection kinds, with unknown first at 0.
''' </summary>
Public Enum WSConnectionType
    unknown

    clientRouter

    clientHost

    hostRouter

    hostclientRouter

    hostclientClient
End Enum
