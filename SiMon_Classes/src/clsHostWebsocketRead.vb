''' <summary>
''' Read mapping for a websocket connector; it adds nothing to the shared base.
''' </summary>
Public Class clsHostWebsocketRead
    Inherits clsHostWebsocketReadWriteBase

End Class
