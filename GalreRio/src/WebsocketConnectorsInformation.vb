Imports System.Collections.ObjectModel

''' <summary>
''' holds information on my webserver connectors
''' </summary>
Public Class WebsocketConnectorsInformation
    ''' <summary>
    ''' Initializes a new websocketconnectorsinformation
    ''' </summary>
    Public Sub New()
        ' Created here, so GetWebsocketConnectorClients returns a collection unless Clients is
        ' replaced with Nothing.
        Clients = New ObservableCollection(Of clsWebsocketConnectorMatch)
    End Sub

    Public Property Clients As ObservableCollection(Of clsWebsocketConnectorMatch)

End Class
