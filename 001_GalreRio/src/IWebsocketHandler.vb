''' <summary>
''' This has the same Socket property as IWebsocketSender, plus a CleanUp step.
''' </summary>
Public Interface IWebsocketHandler
    ReadOnly Property Socket As IWebsocket

    Sub CleanUp()
End Interface
