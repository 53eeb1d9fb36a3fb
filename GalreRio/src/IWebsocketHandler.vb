''' <summary>
''' This has the same Socket property as IWebsocketSender, plus that Sender and a CleanUp step.
''' </summary>
Public Interface IWebsocketHandler
    ReadOnly Property Socket As IWebsocket
    ReadOnly Property Sender As IWebsocketSender

    Sub CleanUp()
End Interface
