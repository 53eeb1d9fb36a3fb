''' <summary>
''' The viewer's pieces that live in other parts (IxvaNor.Library's cache, sender and handler), as small as the tests need: clsCacheBase
''' runs through a runtime proxy (its MustOverride members throw if called), the sender only names its init request.
''' </summary>
Friend Module TestViewer

    Private ReadOnly _Generator As New ProxyGenerator()

    Friend Function NewCache() As clsCacheBase
        Return _Generator.CreateClassProxy(Of clsCacheBase)()
    End Function

    Friend Class TestSender
        Inherits clsWebsocketSenderBase

        Public Sub New(cache As clsCacheBase, socket As IWebsocket)
            MyBase.New(cache, socket, New WeakReferenceMessenger())
        End Sub

        Protected Overrides Function GetInitRequest() As clsCacheBase.WebsocketMessageType
            Return clsCacheBase.WebsocketMessageType.configrequestinitconfigcomp
        End Function
    End Class

End Module
