' Describes a host-side holder of websocket state. It has a settable instance name, type and
' start-up time, and read-only information objects for the webserver, router, redundancy,
' connectors, punch-through and UDP. Getters return the server and client objects behind every
' entry except UDP, and LoadAfterCacheReload refills the holder from a clsCacheBase.
Imports SiMon_Classes
Imports WebSockets.Common
Imports WebSockets.Server

Public Interface IHostWebsocketCache
    Property InstanceName As String
    Property InstanceType As clsSiMonInstanz.InstanzTyp
    Property StartUpTime As DateTime

    ReadOnly Property WebserverInfo As WebserverInformation
    ReadOnly Property RouterInfo As RouterInformation
    ReadOnly Property RedundancyInfo As RedundancyInformation
    ReadOnly Property WebsocketConnectorInfo As WebsocketConnectorsInformation
    ReadOnly Property PunchThroughInfo As PunchThroughInformation
    ReadOnly Property UDPInfo As UDPInformation

    Function GetWebserver() As WebServer
    Function GetRouterClient() As clsWSClientHostRouter
    Function GetRedundancyClient() As clsWSClient
    Function GetWebsocketConnectorClients() As IEnumerable(Of clsWebsocketConnectorMatch)
    Function GetPunchThroughClients() As IEnumerable(Of clsActivePunchThrough)

    Sub LoadAfterCacheReload(cache As clsCacheBase)
End Interface
