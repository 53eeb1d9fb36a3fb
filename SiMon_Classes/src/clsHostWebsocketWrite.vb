''' <summary>
''' Write mapping for a websocket connector; it adds nothing to the shared base.
''' </summary>
Public Class clsHostWebsocketWrite
    Inherits clsHostWebsocketReadWriteBase

End Class
